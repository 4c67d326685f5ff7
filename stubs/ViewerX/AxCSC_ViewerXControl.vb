' Stand-in for the ViewerX ActiveX VNC viewer control. It speaks plain RFB (3.3, 3.7 and 3.8, with
' no or VNC authentication) over TCP, directly or through a repeater, paints the remote screen
' (Raw and CopyRect) and sends the user's mouse and keys. Chat uses the text-chat message (11).
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Threading

Namespace Global.AxViewerX
    Public Class AxCSC_ViewerXControl
        Inherits Control
        Implements ISupportInitialize

        Public Event Connecting As EventHandler
        Public Event ConnectedEvent As EventHandler
        Public Event AuthenticationFailed(sender As Object, e As _ISmartCodeVNCViewerEvents_AuthenticationFailedEvent)
        Public Event OnChatMessageReceived(sender As Object, e As _ISmartCodeVNCViewerEvents_OnChatMessageReceivedEvent)
        Public Event OnChatMessageSend(sender As Object, e As _ISmartCodeVNCViewerEvents_OnChatMessageSendEvent)

        Public Property HostIP As String = ""
        Public Property Port As Integer = 5900
        Public Property Password As String = ""
        Public Property ProxyIP As String = ""
        Public Property ProxyPort As Integer
        ' 0 connects straight to HostIP:Port; 3 goes through the repeater at ProxyIP:ProxyPort,
        ' with HostIP as the repeater ID.
        Public Property ProxyType As Integer
        Public Property ProxyPassword As String
        Public Property EncryptionPlugin As Integer
        Public ReadOnly Property UltraVNCSecurity_SecureVNC As New ViewerX.SecureVNCSettings
        Public Property Encoding As ViewerX.VNCEncoding
        Public Property JPEGCompression As Boolean
        Public Property JPEGCompressionLevel As Integer
        Public Property CustomCompression As Boolean
        Public Property CustomCompressionLevel As Integer
        Public Property CopyRect As Boolean
        Public Property ViewOnly As Boolean
        Public Property DisableClipboard As Boolean
        ' Kept as set: x11vnc has no switch for the remote keyboard and mouse.
        Public Property remoteInputEnabled As Boolean = True
        Public ReadOnly Property Capabilities As New ViewerX.ServerCapabilities
        Public Property MouseCursorMode As ViewerX.CursorMode = ViewerX.CursorMode.Invisible

        Private client As TcpClient
        Private stream As NetworkStream
        Private ReadOnly sendLock As New Object
        Private state As ViewerX.VncConnectionState = ViewerX.VncConnectionState.Disconnected
        Private serverName As String = ""
        Private chatWindow As Form
        Private chatHistory As TextBox

        ' The remote screen: pixels as 32-bit RGB, shared with the bitmap that paints them.
        Private ReadOnly screenLock As New Object
        Private pixels() As Integer
        Private pixelsHandle As GCHandle
        Private screen As Bitmap
        Private depth As ViewerX.ColorDepth = ViewerX.ColorDepth.TrueColor24Bit
        Private bytesPerPixel As Integer = 4
        Private stretch As ViewerX.ScreenStretchMode = ViewerX.ScreenStretchMode.ResizeWhileKeepAspectRatio
        Private buttons As Integer

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.Selectable, True)
            BackColor = Color.Black
        End Sub

        ''' <summary>No persisted state: the designer's value, Nothing, is taken and dropped.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property OcxState As AxHost.State

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Property ColorDepth As ViewerX.ColorDepth
            Get
                Return depth
            End Get
            Set(value As ViewerX.ColorDepth)
                depth = value
                If state = ViewerX.VncConnectionState.Connected Then SendPixelFormat()
            End Set
        End Property

        Public Property StretchMode As ViewerX.ScreenStretchMode
            Get
                Return stretch
            End Get
            Set(value As ViewerX.ScreenStretchMode)
                stretch = value
                Invalidate()
            End Set
        End Property

        Public Function GetConnectionState() As ViewerX.VncConnectionState
            Return state
        End Function

        Public Sub ConnectAsync()
            Disconnect()
            state = ViewerX.VncConnectionState.Connecting
            RaiseEvent Connecting(Me, EventArgs.Empty)
            Dim session As New TcpClient
            client = session
            Dim reader As New Thread(Sub() Run(session))
            reader.IsBackground = True
            reader.Start()
        End Sub

        Public Sub Disconnect()
            If client IsNot Nothing Then client.Close()
            client = Nothing
            state = ViewerX.VncConnectionState.Disconnected
        End Sub

        Private Sub Run(session As TcpClient)
            Try
                session.Connect(If(ProxyType = 3, ProxyIP, HostIP), If(ProxyType = 3, ProxyPort, Port))
                stream = session.GetStream()
                If ProxyType = 3 Then
                    ReadBytes(12)
                    Dim id(249) As Byte
                    Dim idText As String = "ID:" & HostIP
                    System.Text.Encoding.ASCII.GetBytes(idText, 0, Math.Min(idText.Length, 250), id, 0)
                    Send(id)
                End If
                If Not Handshake() Then
                    session.Close()
                    OnUi(Sub() RaiseEvent AuthenticationFailed(Me, New _ISmartCodeVNCViewerEvents_AuthenticationFailedEvent))
                    Return
                End If
                state = ViewerX.VncConnectionState.Connected
                OnUi(Sub() RaiseEvent ConnectedEvent(Me, EventArgs.Empty))
                SendPixelFormat()
                ' SetEncodings: Raw and CopyRect.
                Send(New Byte() {2, 0, 0, 2, 0, 0, 0, 1, 0, 0, 0, 0})
                RequestUpdate(False)
                Do
                    ReadServerMessage()
                Loop
            Catch ex As Exception
                Console.WriteLine("VNC: " & ex.Message)
            Finally
                session.Close()
                If client Is session Then state = ViewerX.VncConnectionState.Disconnected
            End Try
        End Sub

        ''' <summary>
        ''' Version, security and init. Returns False when the server refuses the password.
        ''' </summary>
        Private Function Handshake() As Boolean
            Dim minor As Integer = CInt(System.Text.Encoding.ASCII.GetString(ReadBytes(12)).Substring(8, 3))
            Capabilities.Chat = (minor = 4 Or minor = 6)
            Capabilities.FileTransfer = Capabilities.Chat
            If minor > 8 Then minor = 8
            Send(System.Text.Encoding.ASCII.GetBytes("RFB 003.00" & minor & vbLf))
            Dim security As Integer
            If minor >= 7 Then
                Dim types() As Byte = ReadBytes(ReadBytes(1)(0))
                If types.Length = 0 Then Throw New Exception(ReadString())
                security = If(Array.IndexOf(types, CByte(1)) >= 0, 1, 2)
                Send(New Byte() {CByte(security)})
            Else
                security = ReadInt(4)
                If security = 0 Then Throw New Exception(ReadString())
            End If
            If security = 2 Then
                Send(EncryptChallenge(ReadBytes(16), Password))
            End If
            If security = 2 Or minor >= 8 Then
                If ReadInt(4) <> 0 Then Return False
            End If
            Send(New Byte() {1})
            Dim width As Integer = ReadInt(2)
            Dim height As Integer = ReadInt(2)
            ReadBytes(16)
            serverName = ReadString()
            SyncLock screenLock
                If screen IsNot Nothing Then
                    screen.Dispose()
                    pixelsHandle.Free()
                End If
                ReDim pixels(width * height - 1)
                pixelsHandle = GCHandle.Alloc(pixels, GCHandleType.Pinned)
                screen = New Bitmap(width, height, width * 4, PixelFormat.Format32bppRgb, pixelsHandle.AddrOfPinnedObject())
            End SyncLock
            Return True
        End Function

        ''' <summary>
        ''' VNC authentication: the challenge encrypted by DES with the password (8 bytes at most,
        ''' each byte's bits in reverse order) as the key.
        ''' </summary>
        Public Shared Function EncryptChallenge(challenge() As Byte, password As String) As Byte()
            Dim key(7) As Byte
            For i As Integer = 0 To Math.Min(password.Length, 8) - 1
                Dim b As Integer = AscW(password(i)) And &HFF
                Dim r As Integer = 0
                For bit As Integer = 0 To 7
                    If (b And (1 << bit)) <> 0 Then r = r Or (&H80 >> bit)
                Next
                key(i) = CByte(r)
            Next
            Using des As New DESCryptoServiceProvider
                des.Mode = CipherMode.ECB
                des.Padding = PaddingMode.None
                Return des.CreateEncryptor(key, Nothing).TransformFinalBlock(challenge, 0, 16)
            End Using
        End Function

        Private Sub ReadServerMessage()
            Select Case ReadBytes(1)(0)
                Case 0
                    ReadBytes(1)
                    Dim count As Integer = ReadInt(2)
                    For r As Integer = 1 To count
                        Dim x As Integer = ReadInt(2), y As Integer = ReadInt(2)
                        Dim w As Integer = ReadInt(2), h As Integer = ReadInt(2)
                        Dim encoding As Integer = ReadInt(4)
                        If encoding = 0 Then
                            ReadRaw(x, y, w, h)
                        ElseIf encoding = 1 Then
                            CopyArea(ReadInt(2), ReadInt(2), x, y, w, h)
                        Else
                            Throw New Exception("Encoding not supported: " & encoding)
                        End If
                    Next
                    OnUi(AddressOf Invalidate)
                    RequestUpdate(True)
                Case 1
                    ReadBytes(3)
                    ReadBytes(ReadInt(2) * 6)
                Case 2
                Case 3
                    ReadBytes(3)
                    Dim text As String = ReadString()
                    If Not DisableClipboard Then OnUi(Sub() Clipboard.SetText(text))
                Case 11
                    ReadBytes(3)
                    Dim length As Long = ReadInt(4) And &HFFFFFFFFL
                    If length < &HFFFFFFFDL Then
                        Dim text As String = System.Text.Encoding.UTF8.GetString(ReadBytes(CInt(length))).TrimEnd(ChrW(0))
                        OnUi(Sub() ChatMessageReceived(text))
                    End If
                Case Else
                    Throw New Exception("Unknown server message")
            End Select
        End Sub

        Private Sub ReadRaw(x As Integer, y As Integer, w As Integer, h As Integer)
            Dim size As Integer = bytesPerPixel
            Dim data() As Byte = ReadBytes(w * h * size)
            Dim i As Integer = 0
            SyncLock screenLock
                For row As Integer = y To y + h - 1
                    For col As Integer = x To x + w - 1
                        pixels(row * screen.Width + col) = ToRgb(data, i, size)
                        i += size
                    Next
                Next
            End SyncLock
        End Sub

        ''' <summary>One pixel of the format asked for in SendPixelFormat, as 32-bit RGB.</summary>
        Private Shared Function ToRgb(data() As Byte, i As Integer, size As Integer) As Integer
            Select Case size
                Case 4
                    Return BitConverter.ToInt32(data, i) And &HFFFFFF
                Case 2
                    Dim v As Integer = data(i) Or (CInt(data(i + 1)) << 8)
                    Return (((v >> 11) And 31) * 255 \ 31) << 16 Or (((v >> 5) And 63) * 255 \ 63) << 8 Or ((v And 31) * 255 \ 31)
                Case Else
                    Dim v As Integer = data(i)
                    Return ((v And 7) * 255 \ 7) << 16 Or (((v >> 3) And 7) * 255 \ 7) << 8 Or (((v >> 6) And 3) * 255 \ 3)
            End Select
        End Function

        Private Sub CopyArea(srcX As Integer, srcY As Integer, x As Integer, y As Integer, w As Integer, h As Integer)
            SyncLock screenLock
                Dim stride As Integer = screen.Width
                Dim copy(w * h - 1) As Integer
                For row As Integer = 0 To h - 1
                    Array.Copy(pixels, (srcY + row) * stride + srcX, copy, row * w, w)
                Next
                For row As Integer = 0 To h - 1
                    Array.Copy(copy, row * w, pixels, (y + row) * stride + x, w)
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' Asks for true colour at the picked depth: 32 bits (8 per colour), 16 bits (5-6-5) or
        ''' 8 bits (3-3-2, red lowest).
        ''' </summary>
        Private Sub SendPixelFormat()
            Dim format() As Byte
            Select Case depth
                Case ViewerX.ColorDepth.TrueColor16Bit
                    format = {0, 0, 0, 0, 16, 16, 0, 1, 0, 31, 0, 63, 0, 31, 11, 5, 0, 0, 0, 0}
                Case ViewerX.ColorDepth.TrueColor8Bit
                    format = {0, 0, 0, 0, 8, 8, 0, 1, 0, 7, 0, 7, 0, 3, 0, 3, 6, 0, 0, 0}
                Case Else
                    format = {0, 0, 0, 0, 32, 24, 0, 1, 0, 255, 0, 255, 0, 255, 16, 8, 0, 0, 0, 0}
            End Select
            SyncLock screenLock
                bytesPerPixel = format(4) \ 8
                Send(format)
            End SyncLock
        End Sub

        ''' <summary>Asks for a full update of the remote screen.</summary>
        Public Sub RequestRefresh()
            RequestUpdate(False)
        End Sub

        Private Sub RequestUpdate(incremental As Boolean)
            If screen Is Nothing Then Return
            Dim msg() As Byte = {3, If(incremental, 1, 0), 0, 0, 0, 0, 0, 0, 0, 0}
            msg(6) = CByte(screen.Width >> 8)
            msg(7) = CByte(screen.Width And 255)
            msg(8) = CByte(screen.Height >> 8)
            msg(9) = CByte(screen.Height And 255)
            Send(msg)
        End Sub

        ''' <summary>An HBITMAP copy of the current remote screen.</summary>
        Public Function ScreenBitmap() As IntPtr
            SyncLock screenLock
                Return screen.GetHbitmap()
            End SyncLock
        End Function

        Public Sub SendCustomKeyEx(keysym As Integer, down As Boolean)
            If ViewOnly Then Return
            Send(New Byte() {4, If(down, 1, 0), 0, 0, CByte((keysym >> 24) And 255), CByte((keysym >> 16) And 255), CByte((keysym >> 8) And 255), CByte(keysym And 255)})
        End Sub

        Public Sub SendCAD()
            For Each keysym As Integer In {&HFFE3, &HFFE9, &HFFFF}
                SendCustomKeyEx(keysym, True)
            Next
            For Each keysym As Integer In {&HFFFF, &HFFE9, &HFFE3}
                SendCustomKeyEx(keysym, False)
            Next
        End Sub

        Private Sub Send(data() As Byte)
            SyncLock sendLock
                If state <> ViewerX.VncConnectionState.Disconnected AndAlso stream IsNot Nothing Then stream.Write(data, 0, data.Length)
            End SyncLock
        End Sub

        Private Function ReadBytes(count As Integer) As Byte()
            Dim data(count - 1) As Byte
            Dim done As Integer = 0
            While done < count
                Dim n As Integer = stream.Read(data, done, count - done)
                If n <= 0 Then Throw New Exception("Connection closed")
                done += n
            End While
            Return data
        End Function

        ''' <summary>A big-endian unsigned number of 2 or 4 bytes.</summary>
        Private Function ReadInt(size As Integer) As Integer
            Dim value As Integer = 0
            For Each b As Byte In ReadBytes(size)
                value = (value << 8) Or b
            Next
            Return value
        End Function

        Private Function ReadString() As String
            Return System.Text.Encoding.GetEncoding(28591).GetString(ReadBytes(ReadInt(4)))
        End Function

        Private Sub OnUi(action As MethodInvoker)
            If IsHandleCreated Then BeginInvoke(action)
        End Sub

        ' The screen is drawn unscaled from the top left, or fitted and centred keeping its aspect.
        Private Function ScreenArea() As Rectangle
            If screen Is Nothing Then Return Rectangle.Empty
            If stretch = ViewerX.ScreenStretchMode.DoNotScale Then Return New Rectangle(Point.Empty, screen.Size)
            Dim scale As Double = Math.Min(ClientSize.Width / screen.Width, ClientSize.Height / screen.Height)
            Dim w As Integer = CInt(screen.Width * scale), h As Integer = CInt(screen.Height * scale)
            Return New Rectangle((ClientSize.Width - w) \ 2, (ClientSize.Height - h) \ 2, w, h)
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            SyncLock screenLock
                If screen IsNot Nothing Then e.Graphics.DrawImage(screen, ScreenArea())
            End SyncLock
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            Invalidate()
        End Sub

        Private Sub SendPointer(location As Point)
            Dim area As Rectangle = ScreenArea()
            If ViewOnly Or area.Width = 0 Or area.Height = 0 Then Return
            Dim x As Integer = Math.Max(0, Math.Min(screen.Width - 1, (location.X - area.X) * screen.Width \ area.Width))
            Dim y As Integer = Math.Max(0, Math.Min(screen.Height - 1, (location.Y - area.Y) * screen.Height \ area.Height))
            Send(New Byte() {5, CByte(buttons), CByte(x >> 8), CByte(x And 255), CByte(y >> 8), CByte(y And 255)})
        End Sub

        Private Shared Function ButtonMask(button As MouseButtons) As Integer
            Return If(button = MouseButtons.Left, 1, 0) Or If(button = MouseButtons.Middle, 2, 0) Or If(button = MouseButtons.Right, 4, 0)
        End Function

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            SendPointer(e.Location)
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            buttons = buttons Or ButtonMask(e.Button)
            SendPointer(e.Location)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            buttons = buttons And Not ButtonMask(e.Button)
            SendPointer(e.Location)
        End Sub

        ' The wheel is buttons 4 (up) and 5 (down), pressed and released.
        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            Dim wheel As Integer = If(e.Delta > 0, 8, 16)
            buttons = buttons Or wheel
            SendPointer(e.Location)
            buttons = buttons And Not wheel
            SendPointer(e.Location)
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            MyBase.OnMouseEnter(e)
            If MouseCursorMode = ViewerX.CursorMode.Invisible Then Cursor.Hide()
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            Cursor.Show()
        End Sub

        ' Keys that type no character. Tab, Escape, Alt, Ctrl and the Windows key are left to the
        ' host, which forwards them with SendCustomKeyEx.
        Private Shared ReadOnly SpecialKeys As New Dictionary(Of Keys, Integer) From {
            {Keys.Back, &HFF08}, {Keys.Enter, &HFF0D}, {Keys.Delete, &HFFFF}, {Keys.Home, &HFF50},
            {Keys.Left, &HFF51}, {Keys.Up, &HFF52}, {Keys.Right, &HFF53}, {Keys.Down, &HFF54},
            {Keys.PageUp, &HFF55}, {Keys.PageDown, &HFF56}, {Keys.End, &HFF57}, {Keys.Insert, &HFF63},
            {Keys.ShiftKey, &HFFE1}}

        Private Shared Function KeySym(key As Keys) As Integer
            If key >= Keys.F1 And key <= Keys.F12 Then Return &HFFBE + (key - Keys.F1)
            If SpecialKeys.ContainsKey(key) Then Return SpecialKeys(key)
            Return 0
        End Function

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Return KeySym(keyData And Keys.KeyCode) <> 0 OrElse MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If KeySym(e.KeyCode) <> 0 Then SendCustomKeyEx(KeySym(e.KeyCode), True)
        End Sub

        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            If KeySym(e.KeyCode) <> 0 Then SendCustomKeyEx(KeySym(e.KeyCode), False)
        End Sub

        ' Typed characters as keysyms: Latin-1 as they are, others as &H1000000 + the code point;
        ' Ctrl with a letter as that letter.
        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            Dim code As Integer = AscW(e.KeyChar)
            If code >= 1 And code <= 26 And (ModifierKeys And Keys.Control) = Keys.Control Then code += &H60
            If code < 32 Then Return
            Dim keysym As Integer = If(code < 256, code, &H1000000 Or code)
            SendCustomKeyEx(keysym, True)
            SendCustomKeyEx(keysym, False)
        End Sub

        Public Sub OpenChat()
            If chatWindow Is Nothing OrElse chatWindow.IsDisposed Then
                chatWindow = New Form With {.Text = "Chat - " & HostIP, .Size = New Size(360, 300)}
                chatHistory = New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
                Dim input As New TextBox With {.Dock = DockStyle.Bottom}
                Dim sendButton As New Button With {.Text = "Enviar", .Dock = DockStyle.Bottom}
                AddHandler sendButton.Click, Sub()
                                                 If input.Text <> "" Then SendChatMessage(input.Text)
                                                 input.Clear()
                                             End Sub
                chatWindow.AcceptButton = sendButton
                chatWindow.Controls.AddRange(New Control() {chatHistory, input, sendButton})
            End If
            chatWindow.Show()
            chatWindow.Activate()
        End Sub

        Private Sub SendChatMessage(text As String)
            Dim body() As Byte = System.Text.Encoding.UTF8.GetBytes(text)
            Dim msg(7 + body.Length) As Byte
            msg(0) = 11
            msg(4) = CByte(body.Length >> 24)
            msg(5) = CByte((body.Length >> 16) And 255)
            msg(6) = CByte((body.Length >> 8) And 255)
            msg(7) = CByte(body.Length And 255)
            body.CopyTo(msg, 8)
            Send(msg)
            chatHistory.AppendText("> " & text & vbCrLf)
            RaiseEvent OnChatMessageSend(Me, New _ISmartCodeVNCViewerEvents_OnChatMessageSendEvent(text))
        End Sub

        Private Sub ChatMessageReceived(text As String)
            OpenChat()
            chatHistory.AppendText("< " & text & vbCrLf)
            RaiseEvent OnChatMessageReceived(Me, New _ISmartCodeVNCViewerEvents_OnChatMessageReceivedEvent(text))
        End Sub

        ''' <summary>Plain stand-in: a window naming the host; no files are moved.</summary>
        Public Sub OpenFileTransfer()
            Dim window As New Form With {.Text = "Transferência de arquivos - " & HostIP, .Size = New Size(400, 120)}
            window.Controls.Add(New Label With {.Text = "Transferência de arquivos com " & HostIP, .Dock = DockStyle.Fill})
            window.Show()
        End Sub

        ''' <summary>The server here has one screen: switching only asks for a full refresh.</summary>
        Public Sub SwitchMultiMonitor()
            RequestRefresh()
        End Sub

        Public Sub ShowConnectionInfo()
            MsgBox("Host: " & HostIP & ":" & Port & vbCrLf & "Tela: " & If(screen Is Nothing, "-", screen.Width & "x" & screen.Height) & vbCrLf & "Servidor: " & serverName)
        End Sub
    End Class
End Namespace
