' Stand-in for the ViewerX VNC viewer, a Windows ActiveX control (enums and settings in namespace
' ViewerX, the control and its event arguments in AxViewerX). It keeps only the members that the
' viewer form calls.
Namespace Global.ViewerX
    Public Enum VncConnectionState
        Disconnected = 0
        Connecting = 1
        Connected = 2
    End Enum

    Public Enum ColorDepth
        TrueColor24Bit = 0
        TrueColor16Bit = 1
        TrueColor8Bit = 2
    End Enum

    Public Enum VNCEncoding
        RREHextile = 0
        HextileCustomCompression = 1
    End Enum

    Public Enum ScreenStretchMode
        DoNotScale = 0
        ResizeWhileKeepAspectRatio = 1
    End Enum

    Public Enum CursorMode
        RemoteCursorLocal = 0
        Invisible = 1
    End Enum

    ''' <summary>
    ''' SecureVNC key settings, kept as set: the stand-in encrypts nothing, as x11vnc speaks plain
    ''' RFB.
    ''' </summary>
    Public Class SecureVNCSettings
        Public Property PrivateKeyFilePath As String
        Public Property Passphrase As String
    End Class

    ''' <summary>
    ''' What the server offers, from its greeting: the extended minor versions 3.4 and 3.6 name
    ''' chat and file transfer.
    ''' </summary>
    Public Class ServerCapabilities
        Public Property Chat As Boolean
        Public Property FileTransfer As Boolean
    End Class
End Namespace

Namespace Global.AxViewerX
    Public Class _ISmartCodeVNCViewerEvents_AuthenticationFailedEvent
        Inherits EventArgs
    End Class

    Public Class _ISmartCodeVNCViewerEvents_OnChatMessageReceivedEvent
        Inherits EventArgs
        Public messageText As String

        Public Sub New(messageText As String)
            Me.messageText = messageText
        End Sub
    End Class

    Public Class _ISmartCodeVNCViewerEvents_OnChatMessageSendEvent
        Inherits EventArgs
        Public messageText As String

        Public Sub New(messageText As String)
            Me.messageText = messageText
        End Sub
    End Class
End Namespace
