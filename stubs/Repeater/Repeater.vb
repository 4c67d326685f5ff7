' Stand-in for the VNC repeater: viewers connect on one port (5901 by default) and are greeted with
' "RFB 000.000\n"; servers connect on another (5500 by default). Each side sends "ID:..." padded
' to 250 bytes; a viewer and a server with the same ID are joined and bytes are relayed both ways
' until either side closes. Usage: Repeater [viewerPort] [serverPort]
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Repeater
    Private ReadOnly Waiting As New Dictionary(Of String, TcpClient)

    Sub Main(args As String())
        Dim viewerPort As Integer = If(args.Length > 0, CInt(args(0)), 5901)
        Dim serverPort As Integer = If(args.Length > 1, CInt(args(1)), 5500)
        Dim serverSide As New Thread(Sub() Listen(serverPort, False))
        serverSide.Start()
        Listen(viewerPort, True)
    End Sub

    Private Sub Listen(port As Integer, viewers As Boolean)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("Repeater listening for " & If(viewers, "viewers", "servers") & " on " & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Pair(client, viewers))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    Private Sub Pair(client As TcpClient, viewer As Boolean)
        Try
            Dim stream As NetworkStream = client.GetStream()
            If viewer Then stream.Write(Encoding.ASCII.GetBytes("RFB 000.000" & vbLf), 0, 12)
            Dim id(249) As Byte
            Dim done As Integer = 0
            While done < 250
                Dim n As Integer = stream.Read(id, done, 250 - done)
                If n <= 0 Then Throw New Exception("closed before its ID")
                done += n
            End While
            ' Viewers and servers wait under separate keys, so two of the same side never pair.
            Dim key As String = Encoding.ASCII.GetString(id).TrimEnd(ChrW(0))
            Dim otherSide As String = If(viewer, "S", "V") & key
            Dim other As TcpClient = Nothing
            SyncLock Waiting
                If Waiting.TryGetValue(otherSide, other) Then
                    Waiting.Remove(otherSide)
                Else
                    Waiting(If(viewer, "V", "S") & key) = client
                End If
            End SyncLock
            If other Is Nothing Then Return
            Console.WriteLine("Paired " & key)
            Dim back As New Thread(Sub() Relay(other, client))
            back.IsBackground = True
            back.Start()
            Relay(client, other)
        Catch ex As Exception
            Console.WriteLine("Repeater: " & ex.Message)
            client.Close()
        End Try
    End Sub

    Private Sub Relay(source As TcpClient, target As TcpClient)
        Dim buffer(65535) As Byte
        Try
            Do
                Dim n As Integer = source.GetStream().Read(buffer, 0, buffer.Length)
                If n <= 0 Then Exit Do
                target.GetStream().Write(buffer, 0, n)
            Loop
        Catch ex As Exception
        End Try
        source.Close()
        target.Close()
    End Sub
End Module
