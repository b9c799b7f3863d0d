' Applies a hotfix to an installed application from a disclaimer dialog, driven from
' HKLM\Software\ACT. After the user clicks OK it checks admin rights, the installed version and
' the product, reads the install path and locale, and waits until the listed programs are closed.
' It then copies files and swaps GAC entries using the hotfix's own folder as the source. Every
' step shares the public fields below, so btnOK_Click must run them in a fixed order, with the log
' opened first. Each failed check shows a message and ends the process with End; other failures
' only set bFailed, which picks the closing message.
Option Explicit On
Imports System.IO
Imports System.Security.Principal
Imports Microsoft.Win32
Imports System.Globalization

Public Class Form1
    Public sFullActVersion As String
    Public sOSType As String
    ''' <summary>
    ''' Always ends with a backslash once GatherInfo has run, so later code appends file and folder
    ''' names directly.
    ''' </summary>
    Public sInstallPath As String
    Public sLanguage As String
    Public sInstallLocale As String
    Public sCommonPath As String
    Public sProtexisPath As String
    Public bIsAdmin As Boolean
    ''' <summary>
    ''' Reset to False per run. Any logged copy, GAC or licensing failure sets it, and btnOK_Click
    ''' reads it to pick the closing message. Regasm failures do not set it.
    ''' </summary>
    Public bFailed As Boolean
    Public sDocumentsFolder As String
    Public sLogFile As String
    ''' <summary>
    ''' Opened by CreateLogFile before any step writes to it. Paths that exit through End flush it
    ''' first, because End stops the process without reaching CloseLogFile.
    ''' </summary>
    Public swLog As StreamWriter

    ''' <summary>
    ''' InitializeText must follow InitializeComponent, because it sets text on controls that the
    ''' designer code creates.
    ''' </summary>
    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        InitializeText()


    End Sub

    ''' <summary>
    ''' The order of the calls below is required. CreateLogFile comes first because every step
    ''' writes to swLog. GatherInfo sets sInstallPath, which CheckForLanguage and ProcessHotFix
    ''' build paths from. CheckForLocale sets sInstallLocale, which CopyLocaleSpecificFiles reads.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Hide()
        ' Cleared before any step so only failures from this run decide the final message.
        bFailed = False

        CreateLogFile()

        CheckForAdmin()
        ValidateVersion()
        ValidateProduct()
        GatherInfo()
        CheckForLanguage()
        CheckForLocale()
        CheckForOpenACT()
        CheckForOpenMicrosoft()
        ProcessHotFix()
        CloseLogFile()

        ' After the message the End statement terminates the whole process instead of just closing
        ' the form.
        If bFailed = False Then
            MsgBox(My.Resources.HotfixSuccessful, MsgBoxStyle.OkOnly, My.Resources.SuccessTitle)
        Else
            MsgBox(My.Resources.HotfixFailed, MsgBoxStyle.OkOnly, My.Resources.FailTitle)
        End If

        End

    End Sub

    Sub InitializeText()
        Me.Text = My.Resources.DisclaimerTitle
        btnOK.Text = My.Resources.OKBtn
        btnCancel.Text = My.Resources.CancelBtn
        ' Joins the two disclaimer resources with a line feed followed by a carriage return.
        RichTextBox1.Text = My.Resources.DisclaimerText1 & vbLf & vbCr & My.Resources.DisclaimerText2
    End Sub

    Sub CheckForLanguage()
        ' Name is the culture tag of the running user, for example "fr-FR".
        sLanguage = CultureInfo.CurrentCulture.Name
        swLog.WriteLine("Culture Info is " & sLanguage)

        ' The en-US files need no extra copy.
        If sLanguage <> "en-US" Then
            ' This path is relative, so it is looked up in the current working directory, which is
            ' the hotfix's own folder at this point.
            If Directory.Exists(sLanguage) = True Then
                If Directory.Exists(sInstallPath & sLanguage) = False Then
                    Directory.CreateDirectory(sInstallPath & sLanguage)
                End If

                Dim sFile As String
                Dim files() As String = Directory.GetFiles(sLanguage)

                For Each sFile In files
                    ' GetFiles returns paths that keep the relative folder prefix. For sLanguage
                    ' "fr-FR" an entry is "fr-FR\x.dll", so the target becomes sInstallPath &
                    ' "fr-FR\x.dll", inside the folder created above. Copy overwrites an existing
                    ' file.
                    File.Copy(sFile, sInstallPath & sFile, True)
                    swLog.WriteLine("Copied " & sInstallPath & sFile)
                Next
            Else
                swLog.WriteLine("Didn't find the language directory for " & sLanguage)
            End If
        End If
    End Sub

    Sub CheckForLocale()
        Try
            ' If the key or the "Language" value is missing, ToString on Nothing throws. The empty
            ' Catch swallows that, sInstallLocale stays Nothing, and CopyLocaleSpecificFiles then
            ' falls to its Case Else.
            Dim rkVersionKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ACT\Install", True)
            Dim sKey As String
            If Not rkVersionKey Is Nothing Then
                sKey = "Language"
                sInstallLocale = rkVersionKey.GetValue(sKey).ToString()
                rkVersionKey.Close()
            End If
        Catch ex As Exception
        End Try

        swLog.WriteLine("ACT! locale is " & sInstallLocale)
    End Sub

    Sub CheckForAdmin()
        Try
            Dim objUser As WindowsIdentity = WindowsIdentity.GetCurrent()
            Dim objPrincipal As New WindowsPrincipal(objUser)

            ' If an exception is thrown here it is only logged, bIsAdmin stays False, and the run
            ' continues.
            If objPrincipal.IsInRole(WindowsBuiltInRole.Administrator) Then
                ' A non-admin user is told and the process ends here, before any registry or file
                ' work.
                bIsAdmin = True
            Else
                'User is not an administrator, warn out and exit.
                Dim sMessage As String = My.Resources.NotAdmin & vbLf & My.Resources.Closing
                MsgBox(sMessage, MsgBoxStyle.Critical, My.Resources.AdminTitle)

                swLog.WriteLine("Not a member of Administrators")
                swLog.Flush()
                End
            End If
        Catch ex As System.Security.SecurityException
            swLog.WriteLine("SecurityException: " & ex.Message)
        Catch ex As Exception
            swLog.WriteLine("Exception: " & ex.Message)
        End Try
    End Sub

    Private Sub ValidateVersion()
        Try
            ' The Act7Updater key is tried first. ActUpdater is read only when that key is absent.
            ' A missing value throws inside the Try and leaves sFullActVersion as Nothing.
            Dim rkVersionKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\ACT\Act7Updater", True)
            Dim sKey As String

            If Not rkVersionKey Is Nothing Then
                sKey = "LastAppliedUpdateVersion"
                sFullActVersion = rkVersionKey.GetValue(sKey).ToString()
                rkVersionKey.Close()
            Else
                'Check under ACT 7.0 key
                rkVersionKey = Registry.LocalMachine.OpenSubKey("Software\ACT\ActUpdater", True)
                If Not rkVersionKey Is Nothing Then
                    sKey = "LastAppliedUpdateVersion"
                    sFullActVersion = rkVersionKey.GetValue(sKey).ToString()
                    rkVersionKey.Close()
                End If
            End If

        Catch ex As Exception

        End Try
        swLog.WriteLine("ACT! version is " & sFullActVersion)

        If sFullActVersion IsNot Nothing AndAlso sFullActVersion.StartsWith("9.1") Then
        Else
            'Not a version 9.1
            Dim sMessage As String = My.Resources.Not90a & vbLf & My.Resources.Closing
            MsgBox(sMessage, MsgBoxStyle.Critical, My.Resources.VersionTitle)
            swLog.WriteLine("Not version 9.1")
            swLog.Flush()
            End
        End If
    End Sub

    Private Sub ValidateProduct()
        'We can only patch ACT! Windows versions
        Dim sProductID As String = ""
        Try
            Dim rkVersionKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\ACT\Install", True)
            Dim sKey As String
            If Not rkVersionKey Is Nothing Then
                sKey = "ProductID"
                sProductID = CStr(rkVersionKey.GetValue(sKey))
                rkVersionKey.Close()
            End If
        Catch ex As Exception
        End Try

        swLog.WriteLine("ACT! product is " & sProductID)

        'This hotfix applies to ACT! for Windows only, exit if the machine does not have ACT! for Windows installed
        If sProductID.IndexOf("Web") >= 0 Then
            Dim sMessage As String
            sMessage = My.Resources.NotWeb & vbLf & My.Resources.Closing
            MsgBox(sMessage, MsgBoxStyle.Critical, My.Resources.VersionTitle)
            swLog.WriteLine("Not Windows")
            swLog.Flush()
            End
        End If
        swLog.WriteLine("")
        swLog.Flush()
    End Sub

    Sub CheckForOpenACT()
        'True if ACT is running
        'Call these EXEs so that we can check to see if they are running
        Dim sACT As Process() = Process.GetProcessesByName("ActSage")

        'If one of these processes is true, then ACT is running
        If sACT.Length > 0 Then
            'If the user doesn't close ACT, try again
            Dim retVal As MsgBoxResult
            Dim sMessage As String = My.Resources.ActOpen & " " & My.Resources.Cancel
            ' OK means the user says the program is closed; Cancel ends the process. When the
            ' recursion unwinds, each frame that found the process writes its own blank log line.
            retVal = MsgBox(sMessage, MsgBoxStyle.OkCancel, My.Resources.ActTitle)
            ' After OK the check runs again by recursion until the process is gone or the user
            ' cancels. Each retry adds a stack frame.
            If retVal = MsgBoxResult.Cancel Then
                swLog.WriteLine("ACT! application(s) open.  User chose to cancel.")
                swLog.Flush()
                End
            Else
                CheckForOpenACT()
            End If
            swLog.WriteLine("")
            swLog.Flush()
        End If


    End Sub

    Sub CheckForOpenMicrosoft()
        'True if a Microsoft application is running
        Dim bIsMicrosoftOpen As Boolean

        'These are the specific Microsoft applications we will check for
        Dim sMSProcesses() As String = {"OUTLOOK", "Word", "Winword", "Excel", "iexplore"}

        Dim sProcess As String

        'Call these EXEs so that we can check to see if they are running
        'First check to determine if ANY of the specified Microsoft applications are open
        For Each sProcess In sMSProcesses
            ' GetProcessesByName takes the name without ".exe". The loop stops at the first name
            ' that has a running process, since one hit is enough to show the shared warning.
            Dim sMS() As Process = Process.GetProcessesByName(sProcess)
            If sMS.Length > 0 Then
                bIsMicrosoftOpen = True
                Exit For
            End If
        Next

        'If one of these processes is true, then an Microsoft Office application(s) is/are running.
        'We need to check for each application so we can provide a meaningful MsgBox
        If bIsMicrosoftOpen Then
            Dim retVal As MsgBoxResult
            Dim sMessage As String = My.Resources.MSOpen & " " & My.Resources.Cancel
            retVal = MsgBox(sMessage, MsgBoxStyle.OkCancel, My.Resources.MsTitle)
            If retVal = MsgBoxResult.Cancel Then
                swLog.WriteLine("Microsoft application(s) open.  User chose to cancel.")
                swLog.Flush()
                End
            Else
                ' This re-checks by recursion, the same way CheckForOpenACT does. Only Cancel
                ' ends the program.
                CheckForOpenMicrosoft()
            End If
        End If
    End Sub

    Sub GatherInfo()
        Try
            Dim rkVersionKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\ACT\Install", True)
            Dim sKey As String

            If Not rkVersionKey Is Nothing Then
                sKey = "InstallPath"
                ' A missing key or value leaves sInstallPath as Nothing, which the check below
                ' turns into a failure message and an exit.
                sInstallPath = rkVersionKey.GetValue(sKey).ToString()
                rkVersionKey.Close()
            End If

        Catch ex As Exception

        End Try

        'Without an install path there is nothing to patch
        If sInstallPath Is Nothing Then
            swLog.WriteLine("Install path not found")
            swLog.Flush()
            MsgBox(My.Resources.HotfixFailed, MsgBoxStyle.Critical, My.Resources.FailTitle)
            End
        End If

        'Make sure it ends with a \
        If sInstallPath.EndsWith("\") = False Then
            ' For example, an install path of "D:\App" becomes "D:\App\", so that sInstallPath &
            ' "x.dll" gives "D:\App\x.dll".
            sInstallPath = sInstallPath & "\"
        End If

        'Gather common files path
        sCommonPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles)
    End Sub

    Private Sub ProcessHotFix()
        ' The files are copied first. Old GAC entries are removed before the new ones are
        ' installed, so a name is never uninstalled right after being added. RunRegasm runs last
        ' because it changes the working directory that the earlier relative source paths depend
        ' on.
        CopyApplicationFiles()
        CopyLocaleSpecificFiles()
        DeleteOldAssemblyFiles()
        InstallAssemblyFiles()
        RunLicensingService()
        RunRegasm()
    End Sub

    Private Sub CopyApplicationFiles()
        Dim sFile As String
        Dim sAppFiles() As String = {"PSIClient.dll", "Act.Hotfix.dll", "EmailShared.dll", "ActOut.ame", "Act.Office.Addin.dll", "Act.Shared.Utilities.dll", "Act.UI.WordProcessor.dll"}


        For Each sFile In sAppFiles
            Try
                ' The source is a bare file name, so it resolves against the hotfix's working
                ' folder. A failed copy is logged, sets bFailed, and the loop goes on to the next
                ' file.
                File.Copy(sFile, sInstallPath & sFile, True)
                swLog.WriteLine("Copied " & sInstallPath & sFile)
            Catch ex As Exception
                swLog.WriteLine(sFile & " failed to copy." & vbCrLf & ex.Message)
                bFailed = True
            End Try
        Next

        swLog.WriteLine("")
        swLog.Flush()
    End Sub

    Private Sub CopyLocaleSpecificFiles()
        Dim sFile As String
        Dim sLanguageFiles() As String = {"Act.Shared.LicProvider.resources.dll", "Act.UI.WordProcessor.resources.dll"}
        Dim sLocaleTarget As String = ""
        Dim sLanguagePath As String
        ' Maps the registry locale code to a culture folder name. For example, "UK" gives "en-gb".
        ' Any other code, including Nothing, gives "" and skips locale files entirely.
        Select Case sInstallLocale
            Case "AU"
                sLanguagePath = "en-au"
            Case "EU"
                sLanguagePath = "en-ie"
            Case "LA"
                sLanguagePath = "en-jm"
            Case "CA"
                sLanguagePath = "en-ca"
            Case "UK"
                sLanguagePath = "en-gb"
            Case Else
                sLanguagePath = ""
        End Select

        If sLanguagePath <> "" Then
            ' If the mapped folder exists under the install path, sLocaleTarget stays "" here and
            ' is set to that folder below.
            If Directory.Exists(sInstallPath & sLanguagePath) Then
            Else
                Try
                    ' Otherwise the code looks for any culture-style subfolder ("*-*") that
                    ' already holds the licensing resource DLL and takes the first one found.
                    ' Because sInstallPath is absolute, the results are full paths.
                    Dim sLocales() As String = Directory.GetDirectories(sInstallPath, "*-*")
                    Dim sLocale As String
                    For Each sLocale In sLocales
                        If File.Exists(sLocale & "\Act.Shared.LicProvider.resources.dll") Then
                            sLocaleTarget = sLocale
                            swLog.WriteLine("Target path for locale specific files is " & sLocaleTarget)
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    swLog.WriteLine("Couldn't verify language directory.")
                End Try
                swLog.WriteLine("Couldn't verify directory " & sInstallPath & sLanguagePath)
            End If
            ' This covers two cases: the mapped folder exists, or the search found nothing. In the
            ' second case the target folder may not exist, and the copy then fails into the
            ' DirectoryNotFoundException handler.
            If sLocaleTarget = "" Then
                sLocaleTarget = sInstallPath & sLanguagePath
            End If
            For Each sFile In sLanguageFiles
                ' The source folder has the same culture name inside the working folder. A file
                ' missing there is skipped without logging and without setting bFailed.
                If File.Exists(Path.Combine(sLanguagePath, sFile)) Then
                    ' The Catch clauses go from specific to general. DirectoryNotFoundException,
                    ' FileNotFoundException and PathTooLongException derive from IOException, so
                    ' they must stay above it or they would never be reached.
                    Try
                        File.Copy(Path.Combine(sLanguagePath, sFile), sLocaleTarget & "\" & sFile, True)
                        swLog.WriteLine("Copied " & sLocaleTarget & "\" & sFile)
                    Catch exu As UnauthorizedAccessException
                        swLog.WriteLine(sFile & " UnauthorizedAccessException." & vbCrLf & exu.Message)
                        bFailed = True
                    Catch exa As ArgumentNullException
                        swLog.WriteLine(sFile & " ArgumentNullException." & vbCrLf & exa.Message)
                        bFailed = True
                    Catch exp As PathTooLongException
                        swLog.WriteLine(sFile & " PathTooLongException." & vbCrLf & exp.Message)
                        bFailed = True
                    Catch exd As DirectoryNotFoundException
                        swLog.WriteLine(sFile & " DirectoryNotFoundException." & vbCrLf & exd.Message)
                        bFailed = True
                    Catch exf As FileNotFoundException
                        swLog.WriteLine(sFile & " FileNotFoundException." & vbCrLf & exf.Message)
                        bFailed = True
                    Catch exio As IOException
                        swLog.WriteLine(sFile & " IOException." & vbCrLf & exio.Message)
                        bFailed = True
                    Catch exns As NotSupportedException
                        swLog.WriteLine(sFile & " NotSupportedException." & vbCrLf & exns.Message)
                        bFailed = True
                    Catch ex As Exception
                        swLog.WriteLine(sFile & " generic exception" & vbCrLf & ex.Message)
                        bFailed = True
                    End Try
                End If
            Next
        End If
    End Sub

    Private Sub DeleteOldAssemblyFiles()
        Dim sFile As String
        Dim sPolicy As String
        Dim sAssemblyInfo() As String = {"7.0", "7.1", "7.2", "7.3", "7.4", "8.0", "8.1", "8.2", "9.0", "9.1"}

        Dim sAssembly() As String = {"Act.Shared.LicProvider", "Act.Shared.Utilities", "Act.UI.WordProcessor", "Act.Office.Addin"}

        ' One ProcessStartInfo is reused for every gacutil run, with only Arguments changed.
        ' gacutil is started from the install folder, not from the hotfix folder.
        Dim psi As ProcessStartInfo = New ProcessStartInfo(sInstallPath & "gacutil.exe")
        Dim pGacutil As Process
        psi.WindowStyle = ProcessWindowStyle.Hidden

        'UnGAC the assemblies
        For Each sFile In sAssembly
            Try
                psi.Arguments = "/silent /u " & sFile & ",Version=9.1.162.0"
                ' Each gacutil call is awaited, so no uninstall is still running when
                ' InstallAssemblyFiles starts, and a non-zero exit code counts as a failure.
                ' gacutil exits 0 when nothing matches the name.
                pGacutil = Process.Start(psi)
                pGacutil.WaitForExit()
                If pGacutil.ExitCode <> 0 Then Throw New Exception("gacutil exit code " & pGacutil.ExitCode)
                swLog.WriteLine("unGACed " & sFile)
            Catch ex As Exception
                swLog.WriteLine(sFile & " failed unGAC." & vbCrLf & ex.Message)
                bFailed = True
            End Try
        Next
        swLog.WriteLine("")
        swLog.Flush()

        'UnGAC the policy files
        For Each sFile In sAssembly
            For Each sPolicy In sAssemblyInfo
                Try
                    psi.Arguments = "/silent /u policy." & sPolicy & "." & sFile & ",Version=9.1.162.0"
                    pGacutil = Process.Start(psi)
                    pGacutil.WaitForExit()
                    If pGacutil.ExitCode <> 0 Then Throw New Exception("gacutil exit code " & pGacutil.ExitCode)
                Catch ex As Exception
                    swLog.WriteLine("policy." & sPolicy & "." & sFile & " failed unGAC." & vbCrLf & ex.Message)
                    bFailed = True
                End Try
            Next
        Next
    End Sub

    Private Sub InstallAssemblyFiles()
        Dim sFile As String
        Dim sPolicy As String
        Dim sAssemblyInfo() As String = {"7.0", "7.1", "7.2", "7.3", "7.4", "8.0", "8.1", "8.2", "9.0", "9.1"}
        Dim sAssembly() As String = {"Act.Shared.LicProvider.dll", "Act.Shared.Utilities.dll", "Act.UI.WordProcessor.dll", "Act.Office.Addin.dll"}

        Dim psi As ProcessStartInfo = New ProcessStartInfo(sInstallPath & "gacutil.exe")
        Dim pGacutil As Process
        psi.WindowStyle = ProcessWindowStyle.Hidden

        'GAC the assemblies
        For Each sFile In sAssembly
            Try
                ' With /i, gacutil takes a file path. The names here are relative, so they are
                ' read from the working folder, where the hotfix ships them.
                psi.Arguments = "/silent /i " & sFile
                pGacutil = Process.Start(psi)
                pGacutil.WaitForExit()
                If pGacutil.ExitCode <> 0 Then Throw New Exception("gacutil exit code " & pGacutil.ExitCode)
                swLog.WriteLine("GACed " & sFile)
            Catch ex As Exception
                swLog.WriteLine(sFile & " failed GAC." & vbCrLf & ex.Message)
                bFailed = True
            End Try
        Next

        For Each sFile In sAssembly
            For Each sPolicy In sAssemblyInfo
                Try
                    ' Installs the matching policy files, for example
                    ' "policy.8.2.Act.Office.Addin.dll", for all 40 combinations. Only failures
                    ' are logged.
                    psi.Arguments = "/silent /i policy." & sPolicy & "." & sFile
                    pGacutil = Process.Start(psi)
                    pGacutil.WaitForExit()
                    If pGacutil.ExitCode <> 0 Then Throw New Exception("gacutil exit code " & pGacutil.ExitCode)
                Catch ex As Exception
                    swLog.WriteLine("policy." & sPolicy & "." & sFile & " failed GAC." & vbCrLf & ex.Message)
                    bFailed = True
                End Try
            Next
        Next

        swLog.WriteLine("")
        swLog.Flush()
    End Sub

    Private Sub RunLicensingService()
        ' The name is relative and is run from the hotfix's working folder.
        Dim psi As ProcessStartInfo = New ProcessStartInfo("LicensingService.exe")
        psi.WindowStyle = ProcessWindowStyle.Hidden
        psi.Arguments = "/quiet /qn"
        ' The launch is not awaited. A failure to launch is logged and fails the hotfix, and the
        ' later steps still run.
        Try
            Process.Start(psi)
            swLog.WriteLine("Ran Licensing Service")
        Catch ex As Exception
            swLog.WriteLine("LicensingService.exe failed to run." & vbCrLf & ex.Message)
            bFailed = True
        End Try
        swLog.WriteLine("")
        swLog.Flush()
    End Sub

    Private Sub RunRegasm()
        Dim Assembly As String
        Dim psi As ProcessStartInfo = New ProcessStartInfo(sInstallPath & "regasm.exe")
        Dim sLocaleDir As String = ""
        Dim sArguments As String
        Dim sAssembly() As String = {"Act.Framework.Interop.dll", "Act.Application.Interop.dll", "Act.Office.Addin.dll", "ActOutlookAddin.dll", "COleDBSecurity.dll"}
        ' Finds the first direct subfolder of the install path that contains the plugin DLL.
        ' Errors on single folders are ignored so the search can go on.
        If Directory.Exists(sInstallPath) Then
            Dim sLocaleDirectory As String
            Dim sLocaleDirectories() As String = Directory.GetDirectories(sInstallPath)
            For Each sLocaleDirectory In sLocaleDirectories
                Try
                    If File.Exists(sLocaleDirectory & "\Act.UI.InternetExplorer.Plugins.AttachFile.dll") Then
                        sLocaleDir = sLocaleDirectory
                        Exit For
                    End If
                Catch
                End Try
            Next
        End If

        ' From here on, relative paths in this process resolve against the install folder. Nothing
        ' after this step relies on the hotfix folder.
        Directory.SetCurrentDirectory(sInstallPath)

        For Each Assembly In sAssembly
            Try
                ' The path is quoted so spaces survive. For example, "D:\App\" gives /codebase
                ' "D:\App\Act.Office.Addin.dll". Launches are not awaited, and failures are only
                ' logged without setting bFailed.
                sArguments = " /silent /codebase """ & sInstallPath & Assembly & """"
                psi.WindowStyle = ProcessWindowStyle.Hidden
                psi.Arguments = sArguments
                Process.Start(psi)
                swLog.WriteLine("Regasm'd " & Assembly)
            Catch ex As Exception
                swLog.WriteLine(Assembly & " failed to regasm." & vbCrLf & ex.Message)
            End Try
        Next

        Try
            ' If no subfolder holds the plugin, the throw sends the case into the same logging
            ' Catch that a failed launch uses.
            If sLocaleDir = "" Then Throw New FileNotFoundException("No install subfolder holds the plugin.")
            sArguments = " /silent /codebase """ & sLocaleDir & "\Act.UI.InternetExplorer.Plugins.AttachFile.dll"""
            psi.WindowStyle = ProcessWindowStyle.Hidden
            psi.Arguments = sArguments
            Process.Start(psi)
            swLog.WriteLine("Regasm'd Act.UI.InternetExplorer.Plugins.AttachFile.dll")
        Catch ex As Exception
            swLog.WriteLine("Act.UI.InternetExplorer.Plugins.AttachFile.dll failed to regasm." & vbCrLf & ex.Message)
        End Try

    End Sub

    Sub CreateLogFile()
        ' Personal is the user's documents folder, so the log sits there regardless of where the
        ' hotfix runs.
        sDocumentsFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        sLogFile = sDocumentsFolder & "\Hotfix_LogFile.txt"
        ' Any log left by an earlier run is removed, so the file holds only this run's output.
        If File.Exists(sLogFile) Then
            File.Delete(sLogFile)
        End If
        swLog = File.CreateText(sLogFile)
        swLog.WriteLine("This is the ACT! for Windows 9.0.1.2 hotfix.")
        swLog.WriteLine("")
        ' DateString and TimeString give the current local date and time as text.
        swLog.WriteLine("Applied " & DateString & " at " & TimeString)
        swLog.WriteLine("")
        swLog.Flush()
    End Sub

    Sub CloseLogFile()
        ' Errors while writing the footer or closing are swallowed, so a log problem cannot change
        ' the success or failure message shown next.
        Try
            swLog.WriteLine("")
            swLog.Flush()
            swLog.WriteLine("")
            swLog.WriteLine("HotFix completed")
            swLog.WriteLine("*********************")
            swLog.WriteLine("")
            swLog.Flush()
            swLog.Close()
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Exits before CreateLogFile runs, so a cancelled run leaves no log and makes no changes.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        End
    End Sub

End Class
