''' <summary>
''' A small top-of-screen toolbar that controls Form_viewer: one button minimizes it, and the other
''' restores it to a sizable, maximized window with its first split panel shown and then closes the
''' toolbar. After Load, a one-shot timer centres the bar on the first screen and tucks it mostly
''' above the top edge. Gaining focus or activation slides it back to Top 0, and losing it hides it
''' again. OcultouBarra records the current state so MouseMove only re-shows a hidden bar.
''' </summary>
Public Class Form_top
    Private Sub PictureBox2_Click(sender As Object, e As EventArgs)
        Form_viewer.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub Timer_ini_Tick(sender As Object, e As EventArgs) Handles Timer_ini.Tick
        ' Disabled first so the layout runs once per Load rather than on every tick.
        Timer_ini.Enabled = False
        Dim w As Integer = Screen.AllScreens(0).WorkingArea.Width
        ' Centres using the form's width at this moment, before Width is set to 140 below. For
        ' example, w 1920 and Width 300 give 960 - 150 = 810.
        Dim Centro_x As Integer = (w / 2) - (Me.Width / 2)
        Dim centro_y As Integer = 0
        Me.Left = Centro_x
        Me.Top = 0
        Me.Height = Button2.Height + 10
        Me.Width = 140
        OcultarBarra()
    End Sub

    Private Sub Form_top_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Timer_ini.Enabled = True
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Form_viewer.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        Form_viewer.SplitContainer1.Panel1Collapsed = False
        Form_viewer.WindowState = FormWindowState.Maximized
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Form_viewer.WindowState = FormWindowState.Minimized
    End Sub
    Private Sub Form_top_GotFocus(sender As Object, e As EventArgs) Handles Me.GotFocus
        MostrarBarra()
        Console.WriteLine("GotFocus")
    End Sub

    Private Sub Form_top_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        MostrarBarra()
        Console.WriteLine("Activated")
    End Sub

    Private Sub Form_top_Deactivate(sender As Object, e As EventArgs) Handles MyBase.Deactivate
        OcultarBarra()
        Console.WriteLine("Deactivate")
    End Sub

    Private Sub Form_top_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
        OcultarBarra()
        Console.WriteLine("LostFocus")
    End Sub
    Dim OcultouBarra As Boolean = False
    Sub OcultarBarra()
        ' Leaves about a tenth of the bar visible so the mouse can still reach it. For example,
        ' Height 40 gives Top -36, with 4 pixels showing.
        Me.Top = (0 - Me.Height) * 0.9
        OcultouBarra = True
    End Sub
    Sub MostrarBarra()
        Me.Top = 0
        OcultouBarra = False
        Me.BringToFront()
        ' Activating the form fires Activated, which calls MostrarBarra again; the repeat just
        ' re-applies Top 0.
        Me.Activate()
    End Sub

    Private Sub Form_top_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        If OcultouBarra = True Then
            MostrarBarra()
        End If
        Console.WriteLine("MouseMove")
    End Sub
End Class
