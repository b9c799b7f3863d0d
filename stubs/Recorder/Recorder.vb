' Stand-in for regasm.exe and LicensingService.exe, which the host copies this program to: there is
' no COM here, and the licensing-service installer of the application's maker can't be had. Each call
' writes its arguments to a file of its own beside the program, <program name>.<process id>.call (the
' wrapper starts them without waiting, so calls run side by side), then exits 0.
Module Recorder
    Sub Main(ByVal args() As String)
        Dim sCall As String = Process.GetCurrentProcess().Id & ".call"
        File.WriteAllText(Path.ChangeExtension(Reflection.Assembly.GetEntryAssembly().Location, sCall), String.Join(" ", args))
    End Sub
End Module
