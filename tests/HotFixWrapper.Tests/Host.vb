<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' A stand-in host for one run of the wrapper, laid out and started through stubs/host.sh as a user
' starts it, with its dialogs answered through xdotool under Xvfb. The user's Documents folder (HOME
' under Mono) is DIR/home, open to the user that the wrapper runs as.
Public Class Host
    Implements IDisposable

    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "hotfix-" & Guid.NewGuid().ToString("N"))
    Public Wrapper As Process
    ReadOnly Programs As New List(Of Process)

    ' The settings are host.sh's variables, such as HOST_LANGUAGE=UK.
    Public Sub New(Optional ByVal settings As String = "")
        Run("env " & settings & " bash stubs/host.sh " & Dir & " layout && mkdir -m 777 " & Dir & "/home").WaitForExit()
    End Sub

    ' The prefix comes before host.sh, such as LANG=fr_FR.UTF-8.
    Public Sub Start(Optional ByVal prefix As String = "")
        Wrapper = Run("exec env HOME=" & Dir & "/home " & prefix & " bash stubs/host.sh " & Dir & " start")
    End Sub

    ' OK on the disclaimer, then OK on the closing message.
    Public Sub Apply(Optional ByVal result As String = "SuccessTitle", Optional ByVal prefix As String = "")
        Start(prefix)
        Answer("DisclaimerTitle", "Return")
        Answer(result, "Return")
        Assert.True(Ended())
    End Sub

    ' OK on the disclaimer, then the key on the message that stops the wrapper: it must end with the
    ' install and package folders untouched.
    Public Sub Refused(ByVal title As String, Optional ByVal key As String = "Return", Optional ByVal prefix As String = "")
        Dim before As String() = Snapshot()
        Start(prefix)
        Answer("DisclaimerTitle", "Return")
        Answer(title, key)
        Assert.True(Ended())
        Assert.Equal(before, Snapshot())
    End Sub

    ' Waits for a visible window titled with the resource string, other than the previous one.
    Public Function WaitFor(ByVal title As String, Optional ByVal previous As String = "") As String
        For i As Integer = 1 To 120
            Dim search As Process = Run("xdotool search --onlyvisible --name '^" & Text(title) & "$'")
            Dim window As String = search.StandardOutput.ReadToEnd().Split(ControlChars.Lf).FirstOrDefault(Function(w) w <> "" AndAlso w <> previous)
            If window IsNot Nothing Then Return window
            Thread.Sleep(500)
        Next
        Throw New TimeoutException("No window titled " & title)
    End Function

    Public Function Answer(ByVal title As String, ByVal key As String, Optional ByVal previous As String = "") As String
        Dim window As String = WaitFor(title, previous)
        Thread.Sleep(500)
        Run("xdotool key --window " & window & " " & key).WaitForExit()
        Return window
    End Function

    ' A copy of sleep under the process name, running until it is killed or the host is disposed.
    Public Function Running(ByVal name As String) As Process
        Dim program As Process = Run("cp /bin/sleep " & Dir & "/" & name & " && exec " & Dir & "/" & name & " 300")
        Programs.Add(program)
        Thread.Sleep(500)
        Return program
    End Function

    Public Function Ended() As Boolean
        Return Wrapper.WaitForExit(30000)
    End Function

    Public Function Log() As String
        Dim sFile As String = Dir & "/home/Hotfix_LogFile.txt"
        Return If(File.Exists(sFile), File.ReadAllText(sFile), Nothing)
    End Function

    Public Function Snapshot() As String()
        Return {"/install", "/package"}.SelectMany(Function(f) Directory.GetFileSystemEntries(Dir & f, "*", SearchOption.AllDirectories)).OrderBy(Function(f) f).ToArray()
    End Function

    ' The arguments each stand-in call recorded, with the paths' separators made plain.
    Public Function Calls(ByVal program As String) As String()
        Return Directory.GetFiles(Dir, program & ".*.call", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f).Replace("\", "/").Replace("//", "/")).ToArray()
    End Function

    Public Shared Function Text(ByVal name As String) As String
        Return XDocument.Load(Root & "/src/My Project/Resources.resx").Root.Elements("data").First(Function(d) d.@name = name).<value>.Value
    End Function

    Shared Function Run(ByVal command As String) As Process
        Dim psi As New ProcessStartInfo("bash", "-c """ & command & """")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.WorkingDirectory = Root
        Return Process.Start(psi)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each program As Process In Programs.Append(Wrapper)
            If program IsNot Nothing AndAlso Not program.HasExited Then program.Kill()
        Next
        Directory.Delete(Dir, True)
    End Sub
End Class
