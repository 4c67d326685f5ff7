Imports System.Data.SQLite
Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading

''' <summary>
''' The remote PC for the tests: x11vnc (password "secret") on an Xvfb display of its own, and
''' ways to start the viewer, drive it and read what it wrote.
''' </summary>
Public Module Remote
    Public Const RemoteDisplay As String = ":77"
    Public ReadOnly Folder As String = Path.GetDirectoryName(GetType(Remote).Assembly.Location)
    Private ReadOnly Screen As Process = Run("Xvfb", RemoteDisplay & " -screen 0 800x600x24")

    Public Function Run(program As String, args As String, Optional display As String = Nothing) As Process
        Dim info As New ProcessStartInfo(program, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        If display IsNot Nothing Then info.EnvironmentVariables("DISPLAY") = display
        Dim p As Process = Process.Start(info)
        p.BeginErrorReadLine()
        Return p
    End Function

    Public Function StartServer(port As Integer, Optional extra As String = "") As Process
        Dim p As Process = Run("x11vnc", "-display " & RemoteDisplay & " -passwd secret -rfbport " & port & " -localhost -forever -shared -o " & Path.Combine(Folder, "x11vnc_" & port & ".log") & " " & extra)
        p.BeginOutputReadLine()
        WaitFor(Function() Listening(port), 15000)
        Return p
    End Function

    Private Function Listening(port As Integer) As Boolean
        Try
            Using c As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Function ServerLog(port As Integer) As String
        Using s As New FileStream(Path.Combine(Folder, "x11vnc_" & port & ".log"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite), r As New StreamReader(s)
            Return r.ReadToEnd()
        End Using
    End Function

    Public Function LaunchArgument(fields As String) As String
        Return EncodeString64(CrpEnptData(fields))
    End Function

    ''' <summary>The viewer as its users start it: the exe under mono with one argument.</summary>
    Public Function StartViewer(Optional fields As String = Nothing) As Process
        Dim p As Process = Run("mono", "OrangeViewer.exe" & If(fields Is Nothing, "", " " & LaunchArgument(fields)))
        p.StartInfo.WorkingDirectory = Folder
        p.BeginOutputReadLine()
        Return p
    End Function

    Public Function Rows(remoteId As String) As List(Of String())
        Dim result As New List(Of String())
        Dim db As String = Path.Combine(Folder, "remote_pc.db")
        If Not File.Exists(db) Then Return result
        Using con As New SQLiteConnection("Data Source=" & db & ";Version=3;")
            con.Open()
            Using cmd As SQLiteCommand = con.CreateCommand
                cmd.CommandText = "select logs_action, logs_time_minutes, logs_link_file, logs_description_chat from tb_logs where logs_remote_id = @id"
                cmd.Parameters.AddWithValue("@id", remoteId)
                Using r As SQLiteDataReader = cmd.ExecuteReader
                    While r.Read
                        result.Add({r.GetString(0), r.GetString(1), r.GetString(2), r.GetString(3)})
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    Public Function Actions(remoteId As String) As String
        Return String.Join(",", Rows(remoteId).Select(Function(r) r(0)))
    End Function

    ''' <summary>Pumps the test thread's window messages until the condition holds.</summary>
    Public Function WaitFor(condition As Func(Of Boolean), Optional milliseconds As Integer = 20000) As Boolean
        Dim until As DateTime = DateTime.Now.AddMilliseconds(milliseconds)
        While DateTime.Now < until
            If condition() Then Return True
            Application.DoEvents()
            Thread.Sleep(50)
        End While
        Return condition()
    End Function

    ''' <summary>
    ''' The viewer form in this process. The test host's own command line is not a launch argument,
    ''' so the fields that Form_viewer_Load would have read are set as it sets them.
    ''' </summary>
    Public Function OpenViewer(port As Integer, remoteId As String) As Form_viewer
        Dim form As New Form_viewer
        form.Show()
        Dim timerIni As Timer = CType(Field(form, "Timer_ini"), Timer)
        WaitFor(Function() Not timerIni.Enabled)
        For Each pair In {({"PC_Remote_ID", remoteId}), ({"MyID", "7"}), ({"curr_pc_name", "PC-" & remoteId}), ({"curr_user_login", "maria"})}
            form.GetType().GetField(pair(0), BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, pair(1))
        Next
        form.ConectarDireto("127.0.0.1", "secret", port)
        WaitFor(Function() form.Viewx0.GetConnectionState = ViewerX.VncConnectionState.Connected)
        Return form
    End Function

    Public Function Field(target As Object, name As String) As Object
        Return target.GetType().GetField("_" & name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    ''' <summary>xev on the remote display, under the pointer, printing what reaches it.</summary>
    Public Function Watch() As Process
        Dim p As Process = Run("xev", "-geometry 800x600+0+0 -event keyboard -event button", RemoteDisplay)
        Thread.Sleep(1500)
        Run("xdotool", "mousemove 400 300", RemoteDisplay).WaitForExit()
        Return p
    End Function

    Public Function Seen(xev As Process, milliseconds As Integer) As String
        Thread.Sleep(milliseconds)
        xev.Kill()
        Return xev.StandardOutput.ReadToEnd()
    End Function
End Module
