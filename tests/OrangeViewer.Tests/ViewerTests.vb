Imports System.Diagnostics
Imports System.IO
Imports System.Reflection

''' <summary>The viewer form in the test's own process, driven through its menus and buttons.</summary>
Public Class ViewerTests
    Private Shared Function Connected(form As Form_viewer) As Boolean
        Return form.Viewx0.GetConnectionState = ViewerX.VncConnectionState.Connected
    End Function

    ''' <summary>
    ''' Tears down a form from OpenViewer: it stops the update timer, disconnects, disposes the form
    ''' and then kills the given processes.
    ''' </summary>
    Private Shared Sub Leave(form As Form_viewer, ParamArray processes() As Process)
        form.Timer_update.Enabled = False
        form.Viewx0.Disconnect()
        form.Dispose()
        Finish(processes)
    End Sub

    <Fact>
    Public Sub ConnectButtonShowsWhileDisconnectedAndReconnects()
        Dim form As Form_viewer = OpenViewer(5971, "70")
        Dim server As Process = Nothing
        Try
            ' Nothing listens yet, so the connect button must show while ToolStripButton2, the
            ' chat button used in the chat test, stays disabled.
            Assert.True(WaitFor(Function() form.ToolStripButton_connect.Available And Not form.ToolStripButton2.Enabled, 5000))
            Assert.False(Connected(form))
            server = StartServer(5971)
            form.ToolStripButton_connect.PerformClick()
            Assert.True(WaitFor(Function() Connected(form) And Not form.ToolStripButton_connect.Available And form.ToolStripButton2.Enabled))
        Finally
            Leave(form, server)
        End Try
    End Sub

    <Fact>
    Public Sub QualityPickChangesThePixelFormatAndLocksTheMenu()
        Dim server As Process = StartServer(5972)
        Dim form As Form_viewer = OpenViewer(5972, "71")
        Try
            ' x11vnc's log reports the pixel format the viewer asked for: 16 bpp at first, then 8
            ' bpp after the Rápido pick.
            Assert.True(WaitFor(Function() Connected(form) And ServerLog(5972).Contains("16 bpp, depth 16")))
            form.RápidoToolStripMenuItem.PerformClick()
            Assert.True(WaitFor(Function() ServerLog(5972).Contains("8 bpp, depth 8")))
            Assert.True(form.RápidoToolStripMenuItem.Checked)
            Assert.False(form.EquilibradoToolStripMenuItem.Checked)
            ' After one pick all three quality items are disabled.
            Assert.False(form.OriginalToolStripMenuItem.Enabled Or form.EquilibradoToolStripMenuItem.Enabled Or form.RápidoToolStripMenuItem.Enabled)
        Finally
            Leave(form, server)
        End Try
    End Sub

    <Fact>
    Public Sub HookedKeysAndCtrlAltDelReachTheRemoteDesktopUnlessViewOnly()
        Dim server As Process = StartServer(5973)
        ' xev starts before the viewer with the pointer moved over it, so the keys that x11vnc
        ' injects land in its window.
        Dim xev As Process = Watch()
        Dim form As Form_viewer = OpenViewer(5973, "72")
        Try
            Assert.True(WaitFor(Function() Connected(form)))
            ' The form's private keyboard hook is fetched by reflection and fed window messages
            ' directly through IMessageFilter.
            Dim hook As IMessageFilter = CType(form.GetType().GetField("_kbHook", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), IMessageFilter)
            WindowsGotFocus = True
            ' A Tab press and release through the hook, then Ctrl+Alt+Del from the menu, must all
            ' reach the remote display.
            hook.PreFilterMessage(Message.Create(IntPtr.Zero, WM_KEYDOWN, New IntPtr(Keys.Tab), New IntPtr(&H170001)))
            hook.PreFilterMessage(Message.Create(IntPtr.Zero, WM_KEYUP, New IntPtr(Keys.Tab), New IntPtr(&HC0170001)))
            form.EnviarCtrlAltDelToolStripMenuItem.PerformClick()
            ' Switching to view-only shows the status label in IndianRed, and the Escape sent
            ' afterwards must not reach the remote display.
            form.UtilizarTecladoEMouseToolStripMenuItem.PerformClick()
            Assert.True(form.label_status_info.Available)
            Assert.Equal(Drawing.Color.IndianRed, form.label_status_info.ForeColor)
            hook.PreFilterMessage(Message.Create(IntPtr.Zero, WM_KEYDOWN, New IntPtr(Keys.Escape), New IntPtr(&H90001)))
            Dim reached As String = Seen(xev, 1500)
            Assert.Contains("KeyPress event", reached)
            For Each key As String In {"Tab", "Control_L", "Alt_L", "Delete"}
                ' xev prints each key name followed by ")", which keeps "Tab" from matching other
                ' text.
                Assert.Contains(key & ")", reached)
            Next
            Assert.DoesNotContain("Escape", reached)
        Finally
            Leave(form, server, xev)
        End Try
    End Sub

    <Fact>
    Public Sub KeyboardHookTellsLeftAndRightApart()
        Dim hook As New KeyboardHook
        Dim seen As New List(Of String)
        AddHandler hook.KeyDown, Sub(key) seen.Add("down " & key.ToString)
        AddHandler hook.KeyUp, Sub(key) seen.Add("up " & key.ToString)
        Dim filter As IMessageFilter = hook
        ' The three messages show that the hook names the side from the message's lParam rather
        ' than from wParam: Menu becomes RMenu, ControlKey becomes LControlKey, and a zero key
        ' code becomes LWin.
        filter.PreFilterMessage(Message.Create(IntPtr.Zero, WM_SYSKEYDOWN, New IntPtr(Keys.Menu), New IntPtr(&H206C0001)))
        filter.PreFilterMessage(Message.Create(IntPtr.Zero, WM_KEYUP, New IntPtr(Keys.ControlKey), New IntPtr(&HC0250001)))
        filter.PreFilterMessage(Message.Create(IntPtr.Zero, WM_KEYDOWN, IntPtr.Zero, New IntPtr(&H850001)))
        Assert.Equal({"down RMenu", "up LControlKey", "down LWin"}, seen.ToArray())
        hook.Dispose()
    End Sub

    <Fact>
    Public Sub ChatOpensWhereTheServerOffersItAndLogsSentMessages()
        Dim plain As Process = StartServer(5974)
        Dim form As Form_viewer = OpenViewer(5974, "73")
        Dim server As Process = Nothing
        Try
            Assert.True(WaitFor(Function() Connected(form)))
            ' Plain x11vnc does not offer chat. A second server greeting with RFB version 3.6 is
            ' started so that the chat window opens.
            Assert.False(form.Viewx0.Capabilities.Chat)
            Leave(form, plain)
            server = StartServer(5975, "-rfbversion 3.6")
            form = OpenViewer(5975, "74")
            Assert.True(WaitFor(Function() Connected(form)))
            form.ToolStripButton2.PerformClick()
            ' The chat form is found by its title. Its single-line text box is the input, and its
            ' first button sends the text.
            Dim chat As Form = Application.OpenForms.Cast(Of Form).First(Function(f) f.Text.StartsWith("Chat"))
            chat.Controls.OfType(Of TextBox).First(Function(t) Not t.Multiline).Text = "bom dia"
            chat.Controls.OfType(Of Button).First.PerformClick()
            ' A sent message is logged as action "7" with the text in the chat-description column.
            Assert.True(WaitFor(Function() Rows("74").Any(Function(r) r(0) = "7" And r(3) = "bom dia")))
            chat.Close()
        Finally
            Leave(form, server)
        End Try
    End Sub

    <Fact>
    Public Sub CaptureSavesTheRemoteScreenAndACancelledDialogSavesNothing()
        Dim server As Process = StartServer(5976)
        Dim form As Form_viewer = OpenViewer(5976, "76")
        Dim picture As String = Path.Combine(Folder, "capture_76.jpeg")
        File.Delete(picture)
        Try
            Assert.True(WaitFor(Function() Connected(form)))
            form.SaveFileDialog1.FileName = picture
            ' The save dialog is modal and PerformClick blocks until it closes, so a delayed
            ' xdotool key in the background answers it.
            Run("sh", "-c ""sleep 3; xdotool key Return""")
            form.CapturarTelaToolStripMenuItem.PerformClick()
            Using saved As Drawing.Image = Drawing.Image.FromFile(picture)
                ' The saved picture matches the 800x600 Xvfb screen and is a JPEG.
                Assert.Equal(New Drawing.Size(800, 600), saved.Size)
                Assert.Equal(Drawing.Imaging.ImageFormat.Jpeg.Guid, saved.RawFormat.Guid)
            End Using
            Dim earlier As New DateTime(2026, 1, 2)
            ' The write time is set back so that the cancelled second capture can be shown to
            ' leave the file untouched.
            File.SetLastWriteTime(picture, earlier)
            Run("sh", "-c ""sleep 3; xdotool key Escape""")
            form.CapturarTelaToolStripMenuItem.PerformClick()
            Assert.Equal(earlier, File.GetLastWriteTime(picture))
        Finally
            Leave(form, server)
        End Try
    End Sub

    <Fact>
    Public Sub RecordingWritesAVideoOfTheScreenAndItsRow()
        ' No server listens on 5999, so this test records the screen without a live session.
        Dim form As Form_viewer = OpenViewer(5999, "75")
        Try
            Dim clock As Stopwatch = Stopwatch.StartNew()
            form.IniciarRecord()
            Assert.True(form.ToolStripButton6.Available And Not form.ToolStripButton8.Available)
            ' Waiting on a condition that never holds pumps the form's messages for four seconds
            ' instead of blocking them.
            WaitFor(Function() False, 4000)
            form.PararGravacao()
            Dim seconds As Double = clock.Elapsed.TotalSeconds
            Assert.True(WaitFor(Function() Rows("75").Any(Function(r) r(0) = "6")))
            ' The stored path uses backslashes, which are turned into forward slashes for ffprobe.
            Dim video As String = Rows("75").First(Function(r) r(0) = "6")(2).Replace("\", "/")
            Dim probe As Process = Run("ffprobe", "-v error -count_frames -show_entries stream=codec_name,nb_read_frames -of csv=p=0 """ & video & """")
            Dim info() As String = probe.StandardOutput.ReadToEnd().Trim().Split(","c)
            ' For example, a 4.2-second recording passes with between 36 and 48 frames counted,
            ' that is, 3.57 to 4.83 seconds of video.
            Assert.Equal("mpeg4", info(0))
            ' The file is 10 frames per second and plays as long as the recording took.
            Assert.InRange(CInt(info(1)) / 10, seconds * 0.85, seconds * 1.15)
            Assert.True(form.ToolStripButton8.Available)
        Finally
            Leave(form)
        End Try
    End Sub
End Class
