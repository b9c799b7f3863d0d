''' <summary>
''' Checks the cases where the wrapper must stop before changing anything: a user without admin
''' rights, a host version or product it does not accept, a missing install path, and a running
''' application or Office program. Most cases go through Host.Refused, which answers the disclaimer,
''' then answers the named message and asserts that the install and package folders are unchanged.
''' One test instead shows that the older updater key is enough for a full run. The
''' running-application case also shows that OK on its message repeats the check until the process
''' is gone.
''' </summary>
Public Class CheckTests
    <Fact>
    Public Sub NotAnAdministratorStops()
        Using host As New Host()
            ' setpriv starts the wrapper as user and group 65534 with no supplementary groups, so
            ' it runs without administrator rights.
            host.Refused("AdminTitle", prefix:="setpriv --reuid=65534 --regid=65534 --clear-groups")
        End Using
    End Sub

    <Fact>
    Public Sub VersionOtherThan91Stops()
        Using host As New Host("HOST_VERSION=8.2.0.0")
            host.Refused("VersionTitle")
        End Using
    End Sub

    <Fact>
    Public Sub OlderUpdaterKeyIsReadWhenTheNewerIsMissing()
        Using host As New Host()
            Dim sKeys As String = host.Dir & "/registry/LocalMachine/software/act/"
            ' Renaming the key leaves only actupdater under act, and Apply still expects the
            ' success message.
            Directory.Move(sKeys & "act7updater", sKeys & "actupdater")
            host.Apply()
        End Using
    End Sub

    <Fact>
    Public Sub WebEditionStops()
        Using host As New Host("HOST_PRODUCT=WebPremium")
            host.Refused("VersionTitle")
        End Using
    End Sub

    <Fact>
    Public Sub MissingInstallPathFails()
        Using host As New Host()
            ' Without the install key the wrapper has no install path, so it ends on the failure
            ' message.
            Directory.Delete(host.Dir & "/registry/LocalMachine/software/act/install", True)
            host.Refused("FailTitle")
        End Using
    End Sub

    <Fact>
    Public Sub RunningApplicationHoldsTheHotfix()
        Using host As New Host()
            host.Running("ActSage")
            host.Refused("ActTitle", "Escape")
        End Using
        Using host As New Host()
            ' The process is kept so that it can be killed partway through the test.
            Dim application As Process = host.Running("ActSage")
            host.Start()
            host.Answer("DisclaimerTitle", "Return")
            Dim first As String = host.Answer("ActTitle", "Return")
            ' Still running: asked again. Once it is gone, OK goes on.
            host.WaitFor("ActTitle", first)
            ' After the process exits, OK on the newer message window (a window other than first)
            ' passes the check and the hotfix runs to success.
            application.Kill()
            application.WaitForExit()
            host.Answer("ActTitle", "Return", first)
            host.Answer("SuccessTitle", "Return")
            Assert.True(host.Ended())
            Assert.True(File.Exists(host.Dir & "/install/PSIClient.dll"))
        End Using
    End Sub

    <Fact>
    Public Sub RunningOfficeProgramStops()
        Using host As New Host()
            ' A process named OUTLOOK brings up the Office message, and Escape on it ends the
            ' wrapper.
            host.Running("OUTLOOK")
            host.Refused("MsTitle", "Escape")
        End Using
    End Sub
End Class
