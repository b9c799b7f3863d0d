''' <summary>
''' Runs the full hotfix through the disclaimer and checks its effects. These are the copied payload
''' files, the assemblies removed from and re-added to the GAC, and the regasm and licensing-service
''' calls read back from their recorded arguments. The tests also check that a failed step is logged
''' while later steps still run. Other cases cover how the host's Language value and the process
''' culture pick the folders that localized files go to.
''' </summary>
Public Class HotfixTests
    <Fact>
    Public Sub OkAppliesTheHotfix()
        Using host As New Host()
            host.Apply()
            Dim install As String = host.Dir & "/install/"
            ' Each file name is passed as the assertion message so that a failure names the
            ' missing file.
            For Each sFile As String In {"PSIClient.dll", "Act.Hotfix.dll", "EmailShared.dll", "ActOut.ame", "Act.Office.Addin.dll", "Act.Shared.Utilities.dll", "Act.UI.WordProcessor.dll"}
                Assert.True(File.Exists(install & sFile), sFile)
            Next
            Dim log As String = host.Log()
            For Each sAssembly As String In {"Act.Shared.LicProvider", "Act.Shared.Utilities", "Act.UI.WordProcessor", "Act.Office.Addin"}
                ' The trailing line feed makes each match a whole log line, and the .dll suffix on
                ' the second check keeps it from matching the unGACed line.
                Assert.Contains("unGACed " & sAssembly & vbLf, log)
                Assert.Contains("GACed " & sAssembly & ".dll" & vbLf, log)
                Assert.True(Directory.Exists(host.Dir & "/gac/mono/gac/" & sAssembly), sAssembly)
            Next
            Assert.DoesNotContain("fail", log)
            Assert.Contains("HotFix completed", log)
            ' The licensing service must be called exactly once, with only these switches.
            Assert.Equal({"/quiet /qn"}, host.Calls("LicensingService"))
            Dim regasm As String() = host.Calls("regasm")
            For Each sAssembly As String In {"Act.Framework.Interop.dll", "Act.Application.Interop.dll", "Act.Office.Addin.dll", "ActOutlookAddin.dll", "COleDBSecurity.dll", "en-US/Act.UI.InternetExplorer.Plugins.AttachFile.dll"}
                ' Calls turns backslashes into slashes and collapses doubled slashes, so the
                ' recorded paths compare against the forward-slash install path.
                Assert.Contains("/silent /codebase " & install & sAssembly, regasm)
            Next
            ' The host's Language, US, maps to no culture folder: no locale file is copied.
            Assert.False(File.Exists(install & "en-US/Act.UI.WordProcessor.resources.dll"))
        End Using
    End Sub

    <Fact>
    Public Sub MissingPayloadFileFails()
        Using host As New Host()
            ' A file to copy, one that gacutil refuses, and the licensing service: each is logged,
            ' and the later steps still run.
            For Each sFile As String In {"EmailShared.dll", "Act.Shared.LicProvider.dll", "LicensingService.exe"}
                ' A missing payload file, a missing GAC assembly and a missing licensing-service
                ' executable each make their step fail.
                File.Delete(host.Dir & "/package/" & sFile)
            Next
            host.Apply("FailTitle")
            Dim log As String = host.Log()
            Assert.Contains("EmailShared.dll failed to copy.", log)
            Assert.Contains("Act.Shared.LicProvider.dll failed GAC.", log)
            Assert.Contains("LicensingService.exe failed to run.", log)
            ' All six regasm registrations still happen after the earlier failures.
            Assert.Equal(6, host.Calls("regasm").Length)
        End Using
    End Sub

    <Fact>
    Public Sub LanguageValuePicksTheLocaleFolder()
        ' UK maps to en-gb, which the install path holds here.
        Using host As New Host("HOST_LANGUAGE=UK")
            ' With en-gb present, the UK setting sends the locale file there.
            Directory.CreateDirectory(host.Dir & "/install/en-gb")
            host.Apply()
            Assert.True(File.Exists(host.Dir & "/install/en-gb/Act.UI.WordProcessor.resources.dll"))
        End Using
        ' Without en-gb the files go to the culture subfolder that holds the LicProvider resources.
        Using host As New Host("HOST_LANGUAGE=UK")
            host.Apply()
            ' en-US holds the LicProvider resources in this layout, so it takes the file.
            Assert.True(File.Exists(host.Dir & "/install/en-US/Act.UI.WordProcessor.resources.dll"))
        End Using
    End Sub

    <Fact>
    Public Sub CultureFolderIsCopied()
        Using host As New Host()
            Directory.CreateDirectory(host.Dir & "/package/fr-FR")
            File.WriteAllText(host.Dir & "/package/fr-FR/Act.Hotfix.resources.dll", "")
            ' With LANG set to fr_FR the culture is fr-FR, so the package's fr-FR folder is copied
            ' into the install path.
            host.Apply(prefix:="LANG=fr_FR.UTF-8")
            Assert.True(File.Exists(host.Dir & "/install/fr-FR/Act.Hotfix.resources.dll"))
        End Using
    End Sub
End Class
