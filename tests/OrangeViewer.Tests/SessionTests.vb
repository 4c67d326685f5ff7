Imports System.Diagnostics
Imports System.IO

''' <summary>The viewer started as its users start it, against x11vnc on this machine.</summary>
Public Class SessionTests
    Private Shared Function Fields(mode As String, port As Integer, remoteId As String, Optional password As String = "secret", Optional repeaterId As String = "0") As String
        Return mode & "||127.0.0.1||" & password & "||" & port & "||0||" & repeaterId & "||maria||PC-" & remoteId & "||0||" & remoteId & "||7||11||3||1"
    End Function

    <Fact>
    Public Sub LaunchArgumentGivesBackTheFourteenFields()
        Dim sent As String = Fields("1", 5901, "42", "s3cret", "1234")
        ' Decodes the launch argument and passes it through EncryptData a second time, so the test
        ' holds only if EncryptData undoes itself when applied twice.
        Dim read() As String = Split(EncryptData(DecodeString64(LaunchArgument(sent))), "||")
        Assert.Equal(14, read.Length)
        Assert.Equal(Split(sent, "||"), read)
    End Sub

    <Fact>
    Public Sub StartShowsTheTitleAndMasksThePassword()
        ' The database is deleted first so that the later File.Exists check proves this viewer
        ' created it.
        File.Delete(Path.Combine(Folder, "remote_pc.db"))
        Dim viewer As Process = StartViewer(Fields("0", 5999, "60"))
        Try
            ' xdotool matches the name as a regular expression, so the square brackets of the
            ' title are escaped.
            Assert.True(WaitFor(Function() WindowOf("Orange Remote Access Viewer - PC-60 \[ maria \]") <> ""))
            ' The log must show the launch values with the password replaced by "***".
            Assert.Contains("Valores: 0||127.0.0.1||***||5999||", File.ReadAllText(Path.Combine(Folder, "remote_viewer.log")))
            Assert.True(File.Exists(Path.Combine(Folder, "remote_pc.db")))
            ' No server listens on 5999. The wait gives the failed connection time to settle, and
            ' afterwards the viewer must still be running with no row logged.
            Threading.Thread.Sleep(4000)
            Assert.False(viewer.HasExited)
            Assert.Equal("", Actions("60"))
        Finally
            Finish(viewer)
        End Try
    End Sub

    <Fact>
    Public Sub StartWithoutArgumentStillOpensTheWindow()
        Dim viewer As Process = StartViewer()
        Try
            ' With no argument the PC name and user are empty, which leaves the doubled space and
            ' the empty brackets in the title.
            Assert.True(WaitFor(Function() WindowOf("Orange Remote Access Viewer -  \[  \]") <> ""))
            Threading.Thread.Sleep(3000)
            Assert.False(viewer.HasExited)
        Finally
            Finish(viewer)
        End Try
    End Sub

    <Fact>
    Public Sub DirectSessionLogsItsStartThumbnailAndEnd()
        Dim thumbnail As String = Path.Combine(Folder, "thumbs", "61_pic.jpeg")
        File.Delete(thumbnail)
        Dim server As Process = StartServer(5931)
        Dim viewer As Process = StartViewer(Fields("0", 5931, "61"))
        Try
            ' Action "2" is the single row written once the session is up. Its link-file column
            ' points at the thumbnail under thumbs.
            Assert.True(WaitFor(Function() Actions("61") = "2"))
            Assert.EndsWith("\thumbs\61_pic.jpeg", Rows("61")(0)(2))
            Assert.True(WaitFor(Function() File.Exists(thumbnail)))
            ' Killing the server ends the session from the remote side, which must add the rows
            ' "4" and "5".
            server.Kill()
            Assert.True(WaitFor(Function() Actions("61") = "2,4,5"))
            Assert.True(CInt(Rows("61")(2)(1)) >= 10)
        Finally
            Finish(viewer, server)
        End Try
    End Sub

    <Fact>
    Public Sub RepeaterSessionConnectsByItsID()
        ' The repeater listens on 5941 for viewers and on 5942 for servers, the two ports the
        ' viewer and x11vnc use below.
        Dim repeater As Process = Run("mono", Path.Combine(Folder, "Repeater.exe") & " 5941 5942")
        Threading.Thread.Sleep(1500)
        ' Port 0 skips the listening check, because x11vnc dials out to the repeater under ID 4321
        ' instead of listening; the viewer then asks for the same ID.
        Dim server As Process = StartServer(0, "-connect repeater=ID:4321+127.0.0.1:5942")
        Dim viewer As Process = StartViewer(Fields("1", 5941, "62", repeaterId:="4321"))
        Try
            Assert.True(WaitFor(Function() Actions("62") = "2"))
        Finally
            Finish(viewer, server, repeater)
        End Try
    End Sub

    <Fact>
    Public Sub WrongPasswordLeavesTheViewerDisconnected()
        Dim server As Process = StartServer(5951)
        Dim viewer As Process = StartViewer(Fields("0", 5951, "63", "wrong"))
        Try
            ' The wrong password is seen through x11vnc's own log. After that the viewer must stay
            ' open and log nothing.
            Assert.True(WaitFor(Function() ServerLog(5951).Contains("authentication failed")))
            Threading.Thread.Sleep(3000)
            Assert.False(viewer.HasExited)
            Assert.Equal("", Actions("63"))
        Finally
            Finish(viewer, server)
        End Try
    End Sub

    <Fact>
    Public Sub ClosingAsksAndYesEndsTheSession()
        Dim server As Process = StartServer(5961)
        Dim viewer As Process = StartViewer(Fields("0", 5961, "64"))
        Try
            Assert.True(WaitFor(Function() Actions("64") = "2"))
            Dim window As String = WindowOf("PC-64")
            CloseWindow(window)
            Threading.Thread.Sleep(1500)
            ' Tab moves the focus off the dialog's default button before Return, so the session
            ' must survive with only row "2".
            Run("xdotool", "key Tab Return").WaitForExit()
            Threading.Thread.Sleep(3000)
            Assert.False(viewer.HasExited)
            Assert.Equal("2", Actions("64"))
            CloseWindow(window)
            Threading.Thread.Sleep(1500)
            ' Return alone takes the default answer, so the viewer must exit and write the end
            ' rows "4" and "5".
            Run("xdotool", "key Return").WaitForExit()
            Assert.True(viewer.WaitForExit(10000))
            Assert.Equal("2,4,5", Actions("64"))
        Finally
            Finish(viewer, server)
        End Try
    End Sub
End Class
