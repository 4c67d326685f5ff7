Imports System.Data.SQLite
Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(CollectionBehavior.CollectionPerAssembly)>

''' <summary>
''' The remote PC for the tests: x11vnc (password "secret") on an Xvfb display of its own, and
''' ways to start the viewer, drive it and read what it wrote.
''' </summary>
Public Module Remote
    Public Const RemoteDisplay As String = ":77"
    Public ReadOnly Folder As String = Path.GetDirectoryName(GetType(Remote).Assembly.Location)
    Private Screen As Process

    Public Function Run(program As String, args As String, Optional display As String = Nothing) As Process
        Dim info As New ProcessStartInfo(program, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        If display IsNot Nothing Then info.EnvironmentVariables("DISPLAY") = display
        Dim p As Process = Process.Start(info)
        p.BeginErrorReadLine()
        Return p
    End Function

    ''' <summary>Kills the processes that a test started and that are still running.</summary>
    Public Sub Finish(ParamArray processes() As Process)
        For Each p As Process In processes
            If Not p.HasExited Then p.Kill()
        Next
    End Sub

    Public Function StartServer(port As Integer, Optional extra As String = "") As Process
        If Screen Is Nothing Then
            Screen = Run("Xvfb", RemoteDisplay & " -screen 0 800x600x24")
            Thread.Sleep(1000)
        End If
        Dim p As Process = Run("x11vnc", "-display " & RemoteDisplay & " -passwd secret -rfbport " & port & " -localhost -forever -shared -o " & Path.Combine(Folder, "x11vnc_" & port & ".log") & " " & extra)
        p.BeginOutputReadLine()
        If port > 0 Then WaitFor(Function() Listening(port), 15000) Else Thread.Sleep(2000)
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
        Return EncodeString64(EncryptData(fields))
    End Function

    ''' <summary>The viewer as its users start it: the exe under mono with one argument.</summary>
    Public Function StartViewer(Optional fields As String = Nothing) As Process
        Dim p As Process = Run("mono", Path.Combine(Folder, "OrangeViewer.exe") & If(fields Is Nothing, "", " " & LaunchArgument(fields)))
        p.BeginOutputReadLine()
        Return p
    End Function

    ''' <summary>The rows that this test run's viewers wrote for a remote PC.</summary>
    Public Function Rows(remoteId As String) As List(Of String())
        Dim result As New List(Of String())
        Dim db As String = Path.Combine(Folder, "remote_pc.db")
        If Not File.Exists(db) Then Return result
        Using con As New SQLiteConnection("Data Source=" & db & ";Version=3;")
            con.Open()
            Using cmd As SQLiteCommand = con.CreateCommand
                cmd.CommandText = "select logs_action, logs_time_minutes, logs_link_file, logs_description_chat from tb_logs where logs_remote_id = @id and logs_date_created >= @since"
                cmd.Parameters.AddWithValue("@id", remoteId)
                cmd.Parameters.AddWithValue("@since", Process.GetCurrentProcess().StartTime.ToString("yyyy-MM-dd HH:mm:ss"))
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
        RemoveHandler AppDomain.CurrentDomain.ProcessExit, AddressOf EndAsTheProgramDoes
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf EndAsTheProgramDoes
        Dim form As New Form_viewer
        form.Show()
        WaitFor(Function() Not form.Timer_ini.Enabled)
        For Each pair In {({"mod_Conex", "0"}), ({"ipRep_ConDir", "127.0.0.1"}), ({"passwrd_conn", "secret"}), ({"porta1_conn", CStr(port)}),
                          ({"PC_Remote_ID", remoteId}), ({"MyID", "7"}), ({"curr_pc_name", "PC-" & remoteId}), ({"curr_user_login", "maria"})}
            form.GetType().GetField(pair(0), BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, pair(1))
        Next
        form.ReiniciaConexao()
        Return form
    End Function

    ''' <summary>
    ''' The form's recording and thumbnail threads never end: the program leaves with End. Under
    ''' Mono they would keep the test process alive, so it ends the same way.
    ''' </summary>
    Private Sub EndAsTheProgramDoes(sender As Object, e As EventArgs)
        Environment.Exit(Environment.ExitCode)
    End Sub

    ''' <summary>xev on the remote display, under the pointer, printing what reaches it.</summary>
    Public Function Watch() As Process
        Dim p As Process = Run("xev", "-geometry 800x600+0+0 -event keyboard -event button", RemoteDisplay)
        Thread.Sleep(1500)
        Run("xdotool", "mousemove 400 300", RemoteDisplay).WaitForExit()
        Return p
    End Function

    ''' <summary>The X window id of the local window whose title matches, or "" when none.</summary>
    Public Function WindowOf(title As String) As String
        Dim p As Process = Run("xdotool", "search --name """ & title & """")
        Dim id As String = p.StandardOutput.ReadToEnd().Trim()
        p.WaitForExit()
        Return id
    End Function

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (name As IntPtr) As IntPtr
    Private Declare Function XInternAtom Lib "libX11.so.6" (display As IntPtr, name As String, onlyIfExists As Boolean) As Long
    Private Declare Function XSendEvent Lib "libX11.so.6" (display As IntPtr, window As Long, propagate As Boolean, mask As Long, xevent() As Long) As Integer
    Private Declare Function XFlush Lib "libX11.so.6" (display As IntPtr) As Integer

    ''' <summary>What the close button of a window manager sends: WM_DELETE_WINDOW.</summary>
    Public Sub CloseWindow(window As String)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim xevent(23) As Long
        xevent(0) = 33
        xevent(4) = CLng(window)
        xevent(5) = XInternAtom(display, "WM_PROTOCOLS", False)
        xevent(6) = 32
        xevent(7) = XInternAtom(display, "WM_DELETE_WINDOW", False)
        XSendEvent(display, xevent(4), False, 0, xevent)
        XFlush(display)
    End Sub

    Public Function Seen(xev As Process, milliseconds As Integer) As String
        Thread.Sleep(milliseconds)
        xev.Kill()
        Return xev.StandardOutput.ReadToEnd()
    End Function
End Module
