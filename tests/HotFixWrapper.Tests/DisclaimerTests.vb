''' <summary>
''' Checks the disclaimer that opens each run: other keys leave it waiting, and Escape ends the run
''' with no log and no file changed.
''' </summary>
Public Class DisclaimerTests
    <Fact>
    Public Sub StartOpensTheDisclaimer()
        Using host As New Host()
            host.Start()
            ' Tab only moves focus, so the wrapper must still be running afterwards.
            host.Answer("DisclaimerTitle", "Tab")
            Assert.False(host.Wrapper.HasExited)
        End Using
    End Sub

    <Fact>
    Public Sub CancelEndsWithNothingWritten()
        Using host As New Host()
            Dim before As String() = host.Snapshot()
            host.Start()
            host.Answer("DisclaimerTitle", "Escape")
            Assert.True(host.Ended())
            ' A null result means the log file was never created.
            Assert.Null(host.Log())
            Assert.Equal(before, host.Snapshot())
        End Using
    End Sub
End Class
