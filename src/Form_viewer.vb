Imports System.ComponentModel
Imports Accord.Math
Imports Accord.Video.FFMPEG

''' <summary>
''' Viewer window for one remote session. It parses the launch parameters, connects directly or
''' through a relay, and logs connect, disconnect, chat and video events. The process ends when this
''' window is closed, not when the form itself closes.
''' </summary>
Public Class Form_viewer
    Dim mod_Conex As String
    Dim ipRep_ConDir As String
    Dim passwrd_conn As String
    Dim porta1_conn As String
    Dim porta2_conn As String
    Dim id_repetidor As String
    Dim curr_user_login As String
    Dim curr_pc_name As String
    Dim StartRec As String
    Dim PC_Remote_ID As String

    Dim MyID As String
    Dim HoraConectou As DateTime
    Dim CurrentQuality As String = "2"

    Dim FinalizarTudoAgora As Boolean = False

    Dim ValortmpCmd As String

    Private WithEvents kbHook As New KeyboardHook

    Private Sub kbHook_KeyDown(ByVal Key As Keys) Handles kbHook.KeyDown
        Console.WriteLine("Down: " & Key.ToString)
        Dim Delay_Steps As Integer = 120
        Call GeraLog("Down: " & Key.ToString & " - " & Key & " - WindowsGotFocus: " & WindowsGotFocus)
        ' Only the Windows, Alt, Ctrl, Tab and Escape keys are forwarded, and only while this form
        ' has focus. Each send blocks for Delay_Steps (120 ms).
        If WindowsGotFocus = True Then
            Dim KeyValue As Object
            Dim KeyPress As Boolean = True

            If Key = Keys.LWin Or Key = Keys.RWin Then
                KeyValue = &HFFEB
                Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                Threading.Thread.Sleep(Delay_Steps)
            End If

            If Key = Keys.LMenu Then
                KeyValue = &HFFE9
                Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                Threading.Thread.Sleep(Delay_Steps)
            End If

            If Key = Keys.RMenu Then
                KeyValue = &HFFEA
                Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                Threading.Thread.Sleep(Delay_Steps)
            End If

            If Key = Keys.LControlKey Then
                KeyValue = &HFFE3
                Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                Threading.Thread.Sleep(Delay_Steps)
            End If

            If Key = Keys.RControlKey Then
                KeyValue = &HFFE4
                Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                Threading.Thread.Sleep(Delay_Steps)
            End If

            If Key = Keys.Tab Then
                KeyValue = &HFF09
                Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                Threading.Thread.Sleep(Delay_Steps)
            End If

            If Key = Keys.Escape Then
                KeyValue = &HFF1B
                Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                Threading.Thread.Sleep(Delay_Steps)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Mirror of KeyDown with KeyPress False, sending the release of the same key values.
    ''' </summary>
    Private Sub kbHook_KeyUp(ByVal Key As Keys) Handles kbHook.KeyUp

        Console.WriteLine("Up: " & Key)
        Dim Delay_Steps As Integer = 120
        Call GeraLog("Up: " & Key.ToString & " - " & Key & " - WindowsGotFocus: " & WindowsGotFocus)
        If WindowsGotFocus = True Then

            Dim KeyValue As Object
            Dim KeyPress As Boolean = False

            If WindowsGotFocus = True Then
                If Key = Keys.LWin Or Key = Keys.RWin Then
                    KeyValue = &HFFEB
                    Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                    Threading.Thread.Sleep(Delay_Steps)
                End If

                If Key = Keys.LMenu Then
                    KeyValue = &HFFE9
                    Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                    Threading.Thread.Sleep(Delay_Steps)
                End If

                If Key = Keys.RMenu Then
                    KeyValue = &HFFEA
                    Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                    Threading.Thread.Sleep(Delay_Steps)
                End If

                If Key = Keys.LControlKey Then
                    KeyValue = &HFFE3
                    Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                    Threading.Thread.Sleep(Delay_Steps)
                End If

                If Key = Keys.RControlKey Then
                    KeyValue = &HFFE4
                    Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                    Threading.Thread.Sleep(Delay_Steps)
                End If

                If Key = Keys.Tab Then
                    KeyValue = &HFF09
                    Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                    Threading.Thread.Sleep(Delay_Steps)
                End If


                If Key = Keys.Escape Then
                    KeyValue = &HFF1B
                    Viewx0.SendCustomKeyEx(KeyValue, KeyPress)
                    Threading.Thread.Sleep(Delay_Steps)
                End If
            End If
        End If
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        On Error Resume Next

        If Viewx0.Capabilities.FileTransfer = True Then
            ' The form is TopMost from the designer; clearing it lets the file-transfer window
            ' show above it. It stays cleared afterwards.
            Me.TopMost = False
            Viewx0.OpenFileTransfer()
        Else
            MsgBox("Esta função não esta liberada no momento. Tente novamente mais tarde.")
        End If


    End Sub


    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        On Error Resume Next
        ' Chat is opened only when the control's Capabilities report it; otherwise the user gets a
        ' message.
        If Viewx0.Capabilities.Chat = True Then
            Me.TopMost = False
            Viewx0.OpenChat()
        Else
            MsgBox("Esta função não esta liberada no momento. Tente novamente mais tarde.")
        End If

    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        On Error Resume Next
        Viewx0.SwitchMultiMonitor()
    End Sub

    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click
        On Error Resume Next

        Select Case MsgBox("Deseja realmente desconectar?", MsgBoxStyle.YesNo + MsgBoxStyle.Question)
            Case MsgBoxResult.Yes


                Me.Hide()

                ' While recording, Timer_end finishes the exit after 2000 ms. Otherwise
                ' disconnect, the recording log and exit all start at once on background threads.
                If IniciouRecScreen = True Then
                    Call PararGravacao()

                    FinalizarTudoAgora = True
                    Timer_end.Enabled = True

                    Timer_update.Enabled = False
                    Dim thread_DesconectaNow As New Threading.Thread(AddressOf DesconectaNow)
                    thread_DesconectaNow.IsBackground = True
                    thread_DesconectaNow.Start()

                Else
                    Timer_update.Enabled = False



                    Dim thread_DesconectaNow As New Threading.Thread(AddressOf DesconectaNow)
                    thread_DesconectaNow.IsBackground = True
                    thread_DesconectaNow.Start()

                    Dim thread_FinalizaThread As New Threading.Thread(AddressOf FinalizaThread)
                    thread_FinalizaThread.IsBackground = True
                    thread_FinalizaThread.Start()

                    Dim thread_FinalizaProgNow As New Threading.Thread(AddressOf FinalizaProgNow)
                    thread_FinalizaProgNow.IsBackground = True
                    thread_FinalizaProgNow.Start()

                End If
        End Select
    End Sub

    Sub FinalizaProgNow()
        On Error Resume Next

        If TurnOn_RecScreen = True Then
            Call PararGravacao()
        End If


        Call GeraLogDesconectou()
        ' Ten waits of 200 ms give about 2 seconds for the other threads started alongside, such
        ' as FinalizaThread, before End stops the process and every background thread.
        For Crr_Time As Integer = 1 To 10
            Application.DoEvents()
            Threading.Thread.Sleep(200)
        Next
        End
    End Sub

    Sub DesconectaNow()
        On Error Resume Next
        Viewx0.Disconnect()
    End Sub
    ''' <summary>
    ''' Relay path: HostIP carries the relay id, and ProxyIP and ProxyPort carry the relay server.
    ''' The connection password is also used as the key passphrase and the proxy password.
    ''' </summary>
    Sub ConectarRepeater(ByVal rep_PID As String, ByVal rep_pwd As String, ByVal rep_IPServer As String, ByVal rep_Porta2 As String, ByVal rep_Porta1 As String)
        On Error Resume Next
        Viewx0.EncryptionPlugin = 2

        Viewx0.ProxyType = 3


        Viewx0.UltraVNCSecurity_SecureVNC.PrivateKeyFilePath = Application.StartupPath & "\Melvolio_Viewer_ClientAuth.pkey"
        Viewx0.UltraVNCSecurity_SecureVNC.Passphrase = rep_pwd


        Viewx0.ProxyIP = rep_IPServer
        Viewx0.ProxyPort = rep_Porta2

        Viewx0.HostIP = rep_PID
        Viewx0.Password = rep_pwd
        Viewx0.ProxyPassword = rep_pwd
        Viewx0.Port = rep_Porta1

        Call MudaTipoConexao()


        Viewx0.ConnectAsync()


    End Sub


    ''' <summary>
    ''' Direct path: the port defaults to "5900" when omitted, and ProxyType is 0 here against 3 for
    ''' the relay.
    ''' </summary>
    Sub ConectarDireto(ByVal pc_IP As String, ByVal pc_pwd As String, Optional pc_port As String = "5900")
        On Error Resume Next
        Viewx0.EncryptionPlugin = 2


        Viewx0.UltraVNCSecurity_SecureVNC.PrivateKeyFilePath = Application.StartupPath & "\Melvolio_Viewer_ClientAuth.pkey"
        Viewx0.UltraVNCSecurity_SecureVNC.Passphrase = "YOUR_KEY_PASSPHRASE"


        Viewx0.HostIP = pc_IP
        Viewx0.Password = pc_pwd
        Viewx0.ProxyPassword = pc_pwd
        Viewx0.Port = pc_port

        Viewx0.ProxyType = 0

        Call MudaTipoConexao()


        Viewx0.ConnectAsync()


    End Sub

    Sub MudaTipoConexao()
        ' Only "1", "2" and "3" change settings; any other value leaves the control as it is. It
        ' runs before ConnectAsync so the preset applies from the start of the connection.
        If CurrentQuality = "1" Then
            status_altaqualidade()
        End If
        If CurrentQuality = "2" Then
            status_equilibrado()
        End If
        If CurrentQuality = "3" Then
            status_rapido()
        End If
    End Sub
    Private Sub Form_viewer_Load(sender As Object, e As EventArgs) Handles Me.Load
        On Error Resume Next
        Dim tmp_cmdline As String
        Dim tmp_cmdline_user As String = ""
        tmp_cmdline = ValortmpCmd

        ' With no command-line argument, reading index 0 raises and is skipped, so the value
        ' already taken from ValortmpCmd is used.
        tmp_cmdline_user = My.Application.CommandLineArgs(0)
        If Trim(tmp_cmdline_user) <> "" Then
            tmp_cmdline = tmp_cmdline_user
        End If

        ' The parameter is Base64-decoded first and then passed to EncryptData. The result must be
        ' 14 fields joined by "||", indices 0 to 13. A missing field raises on its index, is
        ' skipped, and leaves that field Nothing.
        tmp_cmdline = DecodeString64(tmp_cmdline)

        tmp_cmdline = EncryptData(tmp_cmdline)
        Dim LogArg() As String = Split(tmp_cmdline, "||")
        ' Index 2 is the password. Only the copy used for logging is masked; SplitArg below is
        ' split again from the unmasked text.
        If UBound(LogArg) >= 2 Then LogArg(2) = "***"
        Call GeraLog("Valores: " & Join(LogArg, "||"))
        Dim SplitArg() As String = Split(tmp_cmdline, "||")

        mod_Conex = SplitArg(0)
        ipRep_ConDir = SplitArg(1)
        passwrd_conn = SplitArg(2)
        porta1_conn = SplitArg(3)
        porta2_conn = SplitArg(4)
        id_repetidor = SplitArg(5)

        curr_user_login = SplitArg(6)
        curr_pc_name = SplitArg(7)
        StartRec = SplitArg(8)
        PC_Remote_ID = SplitArg(9)
        MyID = SplitArg(10)

        User_user_id = SplitArg(11)
        User_sector_id = SplitArg(12)
        User_emp_id = SplitArg(13)

        HoraConectou = DateTime.Now


        Timer_ini.Enabled = True
    End Sub

    Private Sub Timer_ini_Tick(sender As Object, e As EventArgs) Handles Timer_ini.Tick
        On Error Resume Next
        ' Timer_ini disables itself first, so the connection is started only once.
        Timer_ini.Enabled = False

        ToolStripButton6.Visible = False
        label_status_info.Visible = False


        Call InicializeCore()
        Call CreateDatabase()

        ToolStrip_PCNAME.Text = curr_pc_name
        Me.Text = Me.Text & " - " & curr_pc_name & " [ " & curr_user_login & " ]"

        If mod_Conex = "1" Then
            ' The fourth parameter of ConectarRepeater is rep_Porta2, so porta1_conn becomes
            ' ProxyPort and porta2_conn becomes Port. Check the parameter order before swapping
            ' these arguments.
            Call ConectarRepeater(id_repetidor, passwrd_conn, ipRep_ConDir, porta1_conn, porta2_conn)
        Else
            Call ConectarDireto(ipRep_ConDir, passwrd_conn, porta1_conn)
        End If

        ' A running recording thread is reused; a new one starts only if none exists or the old
        ' one has ended.
        If IsNothing(thread_RecScreen) Then
            thread_RecScreen = New Threading.Thread(AddressOf Thread_Rec_Screen)
            thread_RecScreen.IsBackground = True
            thread_RecScreen.Start()
        End If

        If thread_RecScreen.IsAlive = False Then
            thread_RecScreen = New Threading.Thread(AddressOf Thread_Rec_Screen)
            thread_RecScreen.IsBackground = True
            thread_RecScreen.Start()
        End If


        ' thread_thumbail is Nothing on the first run, so IsAlive raises. Under On Error Resume
        ' Next, execution resumes at the next statement, which is inside this If, so the thumbnail
        ' thread still starts. Replacing On Error with Try here would change that.
        If thread_thumbail.IsAlive = False Then
            thread_thumbail = New Threading.Thread(AddressOf thread_captureScreensThumb)
            thread_thumbail.IsBackground = True
            thread_thumbail.Start()
        End If

        ' StartRec "1" from the launch parameters starts recording without a click.
        If StartRec = "1" Then
            Call IniciarRecord()
        End If
    End Sub

    Sub thread_ScanKeys()
        On Error Resume Next
        Do While True
            If Atual_Alt_State = StatusKeyPress.up Then
                If Atual_Alt_State <> Last_Alt_State Then
                    Last_Alt_State = Atual_Alt_State
                    Call LeaveAlt()
                End If
            End If
            If Atual_Alt_State = StatusKeyPress.Down Then
                If Atual_Alt_State <> Last_Alt_State Then
                    Last_Alt_State = Atual_Alt_State
                    Call HoldAlt()
                End If
            End If


            Threading.Thread.Sleep(50)
        Loop
    End Sub

    Dim thread_thumbail As Threading.Thread

    Sub thread_captureScreensThumb()
        On Error Resume Next
        Dim tempo_capture As Integer = 10000
        Dim PathPic2 As String

        PathPic2 = Application.StartupPath & "\thumbs\"
        If My.Computer.FileSystem.DirectoryExists(PathPic2) = False Then
            My.Computer.FileSystem.CreateDirectory(PathPic2)
        End If

        ' The same path is rebuilt in Timer_update_Tick and GeraLogDesconectou and passed to
        ' InsertLog, so keep the three in step. There is one file per PC_Remote_ID, overwritten on
        ' each capture.
        PathPic2 = PathPic2 & PC_Remote_ID & "_pic.jpeg"


        Do While True
            ' The first check comes after 10 s. After the first capture while connected, the
            ' interval becomes 120 s and stays there, even after a disconnect.
            Threading.Thread.Sleep(tempo_capture)
            If StatusVNC = ViewerX.VncConnectionState.Connected Then

                tempo_capture = 120000

                Call CapturaThumbnail(PathPic2)
            End If
        Loop
    End Sub
    Sub CapturaThumbnail(ByVal PathPic2Save As String)
        On Error Resume Next
        Dim myImage As System.Drawing.Image = Nothing
        myImage = System.Drawing.Image.FromHbitmap(Viewx0.ScreenBitmap)

        Dim original = New System.Drawing.Bitmap(myImage.Width, myImage.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g = System.Drawing.Graphics.FromImage(original)
        g.DrawImageUnscaled(myImage, System.Drawing.Point.Empty)
        g.Dispose()
        ' redimensiona original em imagem menor
        Dim scaleX As Single = 0.4
        Dim scaleY As Single = 0.4
        Dim scaled = New System.Drawing.Bitmap(CInt(original.Width * scaleX), CInt(original.Height * scaleY))
        g = System.Drawing.Graphics.FromImage(scaled)
        g.DrawImage(original, 0, 0, scaled.Width + 1, scaled.Height + 1)

        ' salva imagem no arquivo (libgdiplus ignores MONO_IOMAP, so it gets the system's separators)
        scaled.Save(PathPic2Save.Replace("\"c, IO.Path.DirectorySeparatorChar), System.Drawing.Imaging.ImageFormat.Png)
        ' libera recursos
        myImage.Dispose()
        g.Dispose()
        original.Dispose()
        scaled.Dispose()
        scaled = Nothing
        g = Nothing
        original = Nothing
    End Sub

    Dim thread_RecScreen As Threading.Thread

    Sub Thread_Rec_Screen()
        On Error Resume Next
        Dim Last_Time_Screen As DateTime = DateTime.Now
        Do While True

            If TurnOn_RecScreen = True Then
                Dim timeDif As Integer
                timeDif = CInt((DateTime.Now - Last_Time_Screen).TotalMilliseconds)

                ' Time2DelayRecScreen is in milliseconds. With the 5 ms sleep below, a frame is
                ' captured at most about every 55 ms. Each frame carries its time since the start,
                ' so the 10 frames per second file plays as long as the recording took.
                If timeDif > Time2DelayRecScreen Then

                    Dim image As New Drawing.Bitmap(Size_W, Size_H, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Dim g = System.Drawing.Graphics.FromImage(image)
                    ' This records the local desktop from (0,0), not the viewer control. The area
                    ' is the primary screen size fixed in IniciarRecord.
                    g.CopyFromScreen(0, 0, 0, 0, New Size(image.Width, image.Height))

                    SyncLock vf
                        vf.WriteVideoFrame(image, DateTime.Now - InicioRecScreen)
                    End SyncLock
                    g.Dispose()
                    image.Dispose()

                    Last_Time_Screen = DateTime.Now
                End If
            Else
                Threading.Thread.Sleep(1000)
            End If

            Threading.Thread.Sleep(5)
        Loop
    End Sub
    Private Sub Viewx0_ConnectedEvent(sender As Object, e As EventArgs) Handles Viewx0.ConnectedEvent
    End Sub
    Private Sub Viewx0_AuthenticationFailed(sender As Object, e As AxViewerX._ISmartCodeVNCViewerEvents_AuthenticationFailedEvent) Handles Viewx0.AuthenticationFailed
        On Error Resume Next
    End Sub
    Private Sub Timer_update_Tick(sender As Object, e As EventArgs) Handles Timer_update.Tick
        On Error Resume Next
        StatusVNC = Viewx0.GetConnectionState


        If StatusVNC = ViewerX.VncConnectionState.Connected Then
            ToolStripButton_connect.Visible = False
            ToolStripButton1.Enabled = True
            ToolStripButton2.Enabled = True
            ToolStripButton3.Enabled = True
            ToolStripButton5.Enabled = True
            ToolStripDropDownButton1.Enabled = True
            ToolStripDropDownButton2.Enabled = True
            Call AtualizaTempoConectado()


            ' While connected, CurrentUpdate steps once per 2000 ms tick from 0 to 40 and then
            ' returns to 0.
            If CurrentUpdate < QuantUpdate2Save Then
                CurrentUpdate = CurrentUpdate + 1
            Else
                CurrentUpdate = 0
            End If

            ' The connect entry is written once per transition into Connected. HoraConectou is
            ' reset here, so elapsed time counts from the first tick that saw the connection, up
            ' to 2000 ms late.
            If StatusConectadoAnterior = False Then
                StatusConectadoAnterior = True
                HoraConectou = DateTime.Now
                Dim PathPic2 As String
                PathPic2 = Application.StartupPath & "\thumbs\"
                PathPic2 = PathPic2 & PC_Remote_ID & "_pic.jpeg"
                Dim TextLog As String = curr_pc_name
                Call InsertLog(LogsAction.ConectouComSucesso, TextLog, PathPic2, PC_Remote_ID, MyID, "0", curr_user_login, Environ("USERNAME"))
            End If
        Else
            ToolStripButton_connect.Visible = True
            ToolStripButton1.Enabled = False
            ToolStripButton2.Enabled = False
            ToolStripButton3.Enabled = False
            ToolStripButton5.Enabled = False
            ToolStripDropDownButton1.Enabled = False
            ToolStripDropDownButton2.Enabled = False


            ' Only the Disconnected state logs the end; other states that are not connected just
            ' disable the buttons.
            If StatusConectadoAnterior = True And StatusVNC = ViewerX.VncConnectionState.Disconnected Then
                Call GeraLogDesconectou()
            End If

        End If
    End Sub
    Sub AtualizaTempoConectado()
        On Error Resume Next
        Dim timeDif As Long
        Dim textpercent As Double

        Dim t As TimeSpan
        textpercent = 0


        timeDif = CLng((DateTime.Now - HoraConectou).TotalSeconds)
        t = TimeSpan.FromSeconds(timeDif)
        ' Days are not shown and Hours wraps at 24. For example, 3725 s shows as 01:02:05, but
        ' 90000 s (25 h) shows as 01:00:00.
        Dim answer As String = String.Format("{0}:{1}:{2}",
                                   t.Hours.ToString().PadLeft(2, "0"),
                           t.Minutes.ToString().PadLeft(2, "0"),
                                    t.Seconds.ToString().PadLeft(2, "0"))

        Label_Time.Text = answer


    End Sub

    Sub GeraLogDesconectou()
        On Error Resume Next
        Dim timeDif As Long
        Dim PathPic2 As String
        PathPic2 = Application.StartupPath & "\thumbs\"
        PathPic2 = PathPic2 & PC_Remote_ID & "_pic.jpeg"

        timeDif = CLng((DateTime.Now - HoraConectou).TotalSeconds)

        Dim TextLog As String = curr_pc_name


        ' Timer_update_Tick and FinalizaProgNow both call this method. The flag lets only the
        ' first call after a connection write the entries.
        If StatusConectadoAnterior = True Then
            StatusConectadoAnterior = False

            TextLog = curr_pc_name

            Dim textpercent As Double

            Dim t As TimeSpan
            textpercent = 0


            t = TimeSpan.FromSeconds(timeDif)
            Dim answer As String = String.Format("{0}:{1}:{2}",
                                       t.Hours.ToString().PadLeft(2, "0"),
                               t.Minutes.ToString().PadLeft(2, "0"),
                                        t.Seconds.ToString().PadLeft(2, "0"))

            Call InsertLog(LogsAction.DesconectouDoAcessoRemoto, TextLog, PathPic2, PC_Remote_ID, MyID, "0", curr_user_login, Environ("USERNAME"))
            ' timeDif is in whole seconds; a session of 3725 seconds is logged as 3725.
            Call InsertLog(LogsAction.TempoTotalUtilizado, TextLog, PathPic2, PC_Remote_ID, MyID, timeDif, curr_user_login, Environ("USERNAME"))

        End If
    End Sub

    Private Sub ToolStripButton_connect_Click(sender As Object, e As EventArgs) Handles ToolStripButton_connect.Click
        Call ReiniciaConexao()
    End Sub


    Sub ReiniciaConexao()
        On Error Resume Next
        If mod_Conex = "1" Then
            Call ConectarRepeater(id_repetidor, passwrd_conn, ipRep_ConDir, porta1_conn, porta2_conn)
        Else
            Call ConectarDireto(ipRep_ConDir, passwrd_conn, porta1_conn)
        End If
    End Sub

    Private Sub OriginalToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OriginalToolStripMenuItem.Click
        CurrentQuality = "1"
        Call ConexaoImagemOriginal()

        Call MudaTipoConexao()

        Viewx0.RequestRefresh()
    End Sub
    Sub status_altaqualidade()

        Viewx0.Encoding = ViewerX.VNCEncoding.HextileCustomCompression
        Viewx0.ColorDepth = ViewerX.ColorDepth.TrueColor24Bit
        Viewx0.JPEGCompression = True
        Viewx0.JPEGCompressionLevel = 3
        Viewx0.CustomCompression = True
        Viewx0.CustomCompressionLevel = 9
        Viewx0.CopyRect = True
    End Sub

    Sub status_equilibrado()
        Viewx0.Encoding = ViewerX.VNCEncoding.RREHextile
        Viewx0.ColorDepth = ViewerX.ColorDepth.TrueColor16Bit
        Viewx0.JPEGCompression = True
        Viewx0.JPEGCompressionLevel = 1
        Viewx0.CustomCompression = True
        Viewx0.CustomCompressionLevel = 9
        Viewx0.CopyRect = True
    End Sub

    ''' <summary>
    ''' Unlike the other presets, this one does not set JPEGCompression or CopyRect, so they keep
    ''' whatever an earlier preset left.
    ''' </summary>
    Sub status_rapido()
        Viewx0.Encoding = ViewerX.VNCEncoding.RREHextile
        Viewx0.ColorDepth = ViewerX.ColorDepth.TrueColor8Bit
        Viewx0.CustomCompression = True
        Viewx0.JPEGCompressionLevel = 1
        Viewx0.CustomCompression = True
        Viewx0.CustomCompressionLevel = 9
    End Sub

    Sub ConexaoImagemOriginal()
        On Error Resume Next

        OriginalToolStripMenuItem.Checked = True
        EquilibradoToolStripMenuItem.Checked = False
        RápidoToolStripMenuItem.Checked = False
        Call DesativaUmaVez()
    End Sub
    Sub DesativaUmaVez()


        ' All three quality entries are disabled after any pick, so quality can be changed only
        ' once per run.
        OriginalToolStripMenuItem.Enabled = False
        EquilibradoToolStripMenuItem.Enabled = False
        RápidoToolStripMenuItem.Enabled = False
    End Sub
    Private Sub EquilibradoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EquilibradoToolStripMenuItem.Click
        CurrentQuality = "2"
        Call ConexaoEquilibrado()

        Call MudaTipoConexao()

        Viewx0.RequestRefresh()

    End Sub
    Sub ConexaoEquilibrado()
        On Error Resume Next

        OriginalToolStripMenuItem.Checked = False
        EquilibradoToolStripMenuItem.Checked = True
        RápidoToolStripMenuItem.Checked = False
        Call DesativaUmaVez()

    End Sub
    Private Sub RápidoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RápidoToolStripMenuItem.Click
        CurrentQuality = "3"
        Call ConexaoRapida()

        Call MudaTipoConexao()

        Viewx0.RequestRefresh()

    End Sub
    Sub ConexaoRapida()
        On Error Resume Next
        OriginalToolStripMenuItem.Checked = False
        EquilibradoToolStripMenuItem.Checked = False
        RápidoToolStripMenuItem.Checked = True
        Call DesativaUmaVez()
    End Sub

    Private Sub TelaInteiraToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TelaInteiraToolStripMenuItem.Click
        SplitContainer1.Panel1Collapsed = True
        Me.FormBorderStyle = FormBorderStyle.None
        Me.WindowState = FormWindowState.Maximized
        Me.TopMost = True
        Dim win_top As New Form_top
        win_top.Show(Me)
    End Sub

    Private Sub TamanhoOriginalToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TamanhoOriginalToolStripMenuItem.Click
        On Error Resume Next

        Viewx0.StretchMode = ViewerX.ScreenStretchMode.DoNotScale

        TamanhoOriginalToolStripMenuItem.Checked = True
        ReduzidoToolStripMenuItem.Checked = False
    End Sub

    Private Sub ReduzidoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReduzidoToolStripMenuItem.Click
        On Error Resume Next

        Viewx0.StretchMode = ViewerX.ScreenStretchMode.ResizeWhileKeepAspectRatio
        TamanhoOriginalToolStripMenuItem.Checked = False
        ReduzidoToolStripMenuItem.Checked = True
    End Sub

    Private Sub UtilizarTecladoEMouseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UtilizarTecladoEMouseToolStripMenuItem.Click
        On Error Resume Next

        ' Switching to view-only shows a red notice that Timer_hide_status hides after 10000 ms.
        If Viewx0.ViewOnly = True Then
            Viewx0.ViewOnly = False
            UtilizarTecladoEMouseToolStripMenuItem.Checked = True
            UtilizarTecladoEMouseToolStripMenuItem.BackColor = SystemColors.Control
        Else
            Viewx0.ViewOnly = True
            UtilizarTecladoEMouseToolStripMenuItem.Checked = False
            UtilizarTecladoEMouseToolStripMenuItem.BackColor = Color.IndianRed

            label_status_info.Text = "Você esta no modo de visualização. Não conseguirá controlar o teclado e mouse remotamente."
            label_status_info.ForeColor = Color.IndianRed
            label_status_info.Visible = True
            Timer_hide_status.Enabled = True
        End If

    End Sub

    Private Sub SincronizarAÁreaDeTransferênciaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SincronizarAÁreaDeTransferênciaToolStripMenuItem.Click
        On Error Resume Next

        If Viewx0.DisableClipboard = True Then
            Viewx0.DisableClipboard = False
            SincronizarAÁreaDeTransferênciaToolStripMenuItem.Checked = True
        Else
            Viewx0.DisableClipboard = True
            SincronizarAÁreaDeTransferênciaToolStripMenuItem.Checked = False
        End If
    End Sub

    Private Sub EnviarCtrlAltDelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EnviarCtrlAltDelToolStripMenuItem.Click
        On Error Resume Next

        Viewx0.SendCAD()
    End Sub

    Private Sub ExibirPonteiroDoMouseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExibirPonteiroDoMouseToolStripMenuItem.Click
        If Viewx0.MouseCursorMode = ViewerX.CursorMode.RemoteCursorLocal Then
            ExibirPonteiroDoMouseToolStripMenuItem.Checked = False
            Viewx0.MouseCursorMode = ViewerX.CursorMode.Invisible
        Else
            ExibirPonteiroDoMouseToolStripMenuItem.Checked = True
            Viewx0.MouseCursorMode = ViewerX.CursorMode.RemoteCursorLocal
        End If
    End Sub

    Private Sub CapturarTelaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CapturarTelaToolStripMenuItem.Click
        Try
            Dim myImage As System.Drawing.Image = Nothing
            myImage = System.Drawing.Image.FromHbitmap(Viewx0.ScreenBitmap)
            PictureBox1.Image = myImage
            myImage = Nothing

            SaveFileDialog1.Filter = "Jpeg Files|*.Jpeg"
            ' A cancelled dialog saves nothing. An empty name throws into the Catch below.
            If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
            PictureBox1.Image.Save(SaveFileDialog1.FileName, System.Drawing.Imaging.ImageFormat.Jpeg)
        Catch ex As Exception
            MsgBox("Falhou ao tentar salvar a imagem! Erro: " & ex.Message)
        End Try

    End Sub

    Private Sub Timer_hide_status_Tick(sender As Object, e As EventArgs) Handles Timer_hide_status.Tick
        Timer_hide_status.Enabled = False
        label_status_info.ForeColor = Color.Black
        label_status_info.Visible = False
    End Sub

    Private Sub ToolStripButton6_Click(sender As Object, e As EventArgs) Handles ToolStripButton6.Click

        Call PararGravacao()

    End Sub
    Sub PararGravacao()
        On Error Resume Next
        ' This flag is cleared before FinalizaThread closes vf, so Thread_Rec_Screen stops calling
        ' WriteVideoFrame; a frame being written when the flag clears finishes before the close.
        TurnOn_RecScreen = False
        Timer_blink.Enabled = False
        ToolStripButton6.Visible = False
        ToolStripButton8.Visible = True

        Dim thread_FinalizaThread As New Threading.Thread(AddressOf FinalizaThread)
        thread_FinalizaThread.IsBackground = True
        thread_FinalizaThread.Start()

    End Sub

    ''' <summary>
    ''' This logs the video path and closes the writer, and does nothing if no recording was
    ''' started.
    ''' </summary>
    Sub FinalizaThread()
        On Error Resume Next

        If IniciouRecScreen = True Then

            Dim PathPic2 As String

            PathPic2 = Application.StartupPath & "\videos\"

            Dim TextLog As String = curr_pc_name
            Call InsertLog(LogsAction.VideoGeradoAcesso, TextLog, (PathPic2 & NomeFileVideo), PC_Remote_ID, MyID, "0", curr_user_login, Environ("USERNAME"))
            ' The flag is cleared before Close, so a later FinalizaThread from another exit path
            ' skips both the log entry and the close.
            IniciouRecScreen = False
            SyncLock vf
                vf.Close()
            End SyncLock
        End If
    End Sub

    Private Sub Timer_record_Tick(sender As Object, e As EventArgs) Handles Timer_record.Tick

    End Sub


    Private Sub ToolStripButton8_Click(sender As Object, e As EventArgs) Handles ToolStripButton8.Click
        Call IniciarRecord()
    End Sub

    Sub IniciarRecord()
        Try

            ' Size_W and Size_H fix the frame size when the file is opened and also size every
            ' captured bitmap, so they must not change while recording.
            Size_H = Screen.AllScreens(0).Bounds.Height   'Imagem tamanho y
            Size_W = Screen.AllScreens(0).Bounds.Width ' Imagem tamanho x

            Dim date_rec As DateTime = DateTime.Now
            ' Hour and minute are zero-padded (9:05 gives 0905), so each minute of a day has its own name.
            NomeFileVideo = "V_Ora_" & Environ("USERNAME") & "_" & Environ("COMPUTERNAME") & "_Rem_" & curr_user_login & "_" & curr_pc_name & "_M" & DateAndTime.Month(date_rec) & "_D" & DateAndTime.Day(date_rec) & "_Y" & DateAndTime.Year(date_rec) & "-" & Format(DateAndTime.Hour(date_rec), "00") & Format(DateAndTime.Minute(date_rec), "00") & ".mp4"
            vf = New VideoFileWriter
            Dim bitRate_PARAM As Integer = 1250000

            Dim path_fileExp As String = Application.StartupPath & "\videos\"

            If My.Computer.FileSystem.DirectoryExists(path_fileExp) = False Then
                My.Computer.FileSystem.CreateDirectory(path_fileExp)
            End If

            ' The file uses 10 frames per second, MPEG-4 and 1,250,000 bits per second. If
            ' anything here throws, a message is shown and recording stays off with the buttons
            ' unchanged.
            vf.Open(path_fileExp & NomeFileVideo, Size_W, Size_H, New Rational(10), VideoCodec.MPEG4, bitRate_PARAM)
            ToolStripButton8.Visible = False
            ToolStripButton6.Visible = True
            InicioRecScreen = DateTime.Now
            TurnOn_RecScreen = True
            Timer_blink.Enabled = True

            IniciouRecScreen = True
        Catch ex As Exception
            MsgBox("Erro ao iniciar gravação. Erro: " & ex.Message)
        End Try

    End Sub

    Private Sub Timer_blink_Tick(sender As Object, e As EventArgs) Handles Timer_blink.Tick
        ' Alternates ImageList images 0 and 1 every 400 ms; image 2 is not used here.
        If Vl_BlinkCrr = 1 Then
            Vl_BlinkCrr = 0
        Else
            Vl_BlinkCrr = 1
        End If
        ToolStripButton6.Image = ImageList1.Images(Vl_BlinkCrr)
    End Sub

    Dim CurrentUpdate As Integer = 40
    Dim QuantUpdate2Save As Integer = 40

    Dim Time2DelayRecScreen As Integer = 50

    Dim vf As VideoFileWriter
    Dim Size_W As Integer
    Dim Size_H As Integer
    Dim Vl_BlinkCrr As Integer = 1

    Dim TurnOn_RecScreen As Boolean = False
    Dim IniciouRecScreen As Boolean = False
    Dim InicioRecScreen As DateTime
    Dim NomeFileVideo As String
    Dim StatusVNC As ViewerX.VncConnectionState

    Private Sub Form_viewer_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If MsgBox("Deseja realmente sair deste acesso remoto? - " & curr_pc_name & " [" & curr_user_login & "] ", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.No Then

            e.Cancel = True
            Exit Sub
        End If

        ' Cancel is set on both paths. The process is ended by End inside FinalizaProgNow, not by
        ' this close.
        e.Cancel = True
        Me.Hide()


        ' While recording, exit is deferred. PararGravacao stops frame writing and closes the file
        ' on a thread, and Timer_end disconnects and exits 2000 ms later.
        If IniciouRecScreen = True Then
            Call PararGravacao()

            FinalizarTudoAgora = True
            Timer_end.Enabled = True

        Else
            Viewx0.Disconnect()

            Dim thread_FinalizaThread As New Threading.Thread(AddressOf FinalizaThread)
            thread_FinalizaThread.IsBackground = True
            thread_FinalizaThread.Start()
            Call FinalizaProgNow()


        End If

    End Sub

    Private Sub Viewx0_OnChatMessageReceived(sender As Object, e As AxViewerX._ISmartCodeVNCViewerEvents_OnChatMessageReceivedEvent) Handles Viewx0.OnChatMessageReceived

        ' Chat text is written in full to both GeraLog and the local log store.
        Call GeraLog("Mensagem RX: " & e.messageText)

        Dim TextLog As String = e.messageText

        Call InsertLog(LogsAction.RecebeuMensagemChat, TextLog, "", PC_Remote_ID, MyID, "0", curr_user_login, Environ("USERNAME"))
    End Sub

    Private Sub Viewx0_OnChatMessageSend(sender As Object, e As AxViewerX._ISmartCodeVNCViewerEvents_OnChatMessageSendEvent) Handles Viewx0.OnChatMessageSend
        Call GeraLog("Mensagem TX: " & e.messageText)

        Dim TextLog As String = e.messageText

        Call InsertLog(LogsAction.EnviouMensagemChat, TextLog, "", PC_Remote_ID, MyID, "0", curr_user_login, Environ("USERNAME"))
    End Sub

    Private Sub Form_viewer_GotFocus(sender As Object, e As EventArgs) Handles Me.GotFocus
        WindowsGotFocus = True
        Call GeraLog("GOTFOCUS")
    End Sub

    Private Sub Form_viewer_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
        WindowsGotFocus = False
        Call GeraLog("LOSTFOCUS")
    End Sub

    Private Sub Form_viewer_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Call GeraLog("Activated")
        ' Activated/Deactivate and GotFocus/LostFocus all set WindowsGotFocus, which gates key
        ' forwarding in the keyboard hook handlers.
        WindowsGotFocus = True


    End Sub

    Private Sub Form_viewer_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        Call GeraLog("Deactivate")
        WindowsGotFocus = False
    End Sub

    Private Sub Original1ToolStripMenuItem_Click(sender As Object, e As EventArgs)
        On Error Resume Next

        Viewx0.Encoding = ViewerX.VNCEncoding.RREHextile
        Viewx0.ColorDepth = ViewerX.ColorDepth.TrueColor24Bit
        Viewx0.JPEGCompression = True
        Viewx0.JPEGCompressionLevel = 1
        Viewx0.CustomCompression = True
        Viewx0.CustomCompressionLevel = 9
        Viewx0.CopyRect = True

        OriginalToolStripMenuItem.Checked = True
        EquilibradoToolStripMenuItem.Checked = False
        RápidoToolStripMenuItem.Checked = False

    End Sub

    Private Sub Original2ToolStripMenuItem_Click(sender As Object, e As EventArgs)
        On Error Resume Next

        Viewx0.Encoding = ViewerX.VNCEncoding.HextileCustomCompression
        Viewx0.ColorDepth = ViewerX.ColorDepth.TrueColor24Bit
        Viewx0.JPEGCompression = True
        Viewx0.JPEGCompressionLevel = 1
        Viewx0.CustomCompression = True
        Viewx0.CustomCompressionLevel = 9
        Viewx0.CopyRect = True

        OriginalToolStripMenuItem.Checked = True
        EquilibradoToolStripMenuItem.Checked = False
        RápidoToolStripMenuItem.Checked = False

    End Sub

    Private Sub Equilibrado1ToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Viewx0.Encoding = ViewerX.VNCEncoding.RREHextile
        Viewx0.ColorDepth = ViewerX.ColorDepth.TrueColor16Bit
        Viewx0.JPEGCompression = True
        Viewx0.JPEGCompressionLevel = 1
        Viewx0.CustomCompression = True
        Viewx0.CustomCompressionLevel = 9
        OriginalToolStripMenuItem.Checked = False
        EquilibradoToolStripMenuItem.Checked = True
        RápidoToolStripMenuItem.Checked = False
    End Sub

    Private Sub Equilibrado2ToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Viewx0.Encoding = ViewerX.VNCEncoding.RREHextile
        Viewx0.ColorDepth = ViewerX.ColorDepth.TrueColor16Bit
        Viewx0.JPEGCompression = True
        Viewx0.JPEGCompressionLevel = 1
        Viewx0.CustomCompression = True
        Viewx0.CustomCompressionLevel = 9
        Viewx0.CopyRect = True

        OriginalToolStripMenuItem.Checked = False
        EquilibradoToolStripMenuItem.Checked = True
        RápidoToolStripMenuItem.Checked = False
    End Sub

    Private Sub ToolStripButton7_Click(sender As Object, e As EventArgs)
        Viewx0.ShowConnectionInfo()
    End Sub

    Private Sub EquilibradoTighToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EquilibradoTighToolStripMenuItem.Click
        On Error Resume Next

        Viewx0.Encoding = ViewerX.VNCEncoding.HextileCustomCompression
        Viewx0.ColorDepth = ViewerX.ColorDepth.TrueColor16Bit

        Viewx0.JPEGCompression = True
        Viewx0.JPEGCompressionLevel = 1
        Viewx0.CustomCompression = True
        Viewx0.CustomCompressionLevel = 9
        Viewx0.CopyRect = True

        OriginalToolStripMenuItem.Checked = False
        EquilibradoToolStripMenuItem.Checked = True
        RápidoToolStripMenuItem.Checked = False
    End Sub

    Private Sub DesativarEntradasDeTecladoEMouseRemotasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DesativarEntradasDeTecladoEMouseRemotasToolStripMenuItem.Click
        If Viewx0.remoteInputEnabled = False Then
            DesativarEntradasDeTecladoEMouseRemotasToolStripMenuItem.Checked = False
            Viewx0.remoteInputEnabled = True
        Else
            DesativarEntradasDeTecladoEMouseRemotasToolStripMenuItem.Checked = True
            Viewx0.remoteInputEnabled = False
        End If
    End Sub

    Private Sub Viewx0_Connecting(sender As Object, e As EventArgs) Handles Viewx0.Connecting
        On Error Resume Next

    End Sub

    Private Sub Timer_end_Tick(sender As Object, e As EventArgs) Handles Timer_end.Tick
        On Error Resume Next
        ' Runs once: it disables itself and then starts the same three exit threads used when not
        ' recording.
        Timer_end.Enabled = False

        Timer_update.Enabled = False
        Dim thread_DesconectaNow As New Threading.Thread(AddressOf DesconectaNow)
        thread_DesconectaNow.IsBackground = True
        thread_DesconectaNow.Start()

        Dim thread_FinalizaThread As New Threading.Thread(AddressOf FinalizaThread)
        thread_FinalizaThread.IsBackground = True
        thread_FinalizaThread.Start()


        Dim thread_FinalizaProgNow As New Threading.Thread(AddressOf FinalizaProgNow)
        thread_FinalizaProgNow.IsBackground = True
        thread_FinalizaProgNow.Start()

    End Sub
End Class
