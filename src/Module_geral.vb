Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Holds the program's shared state and helpers: application and database paths filled by
''' InicializeCore, user identifiers, key-state trackers, and small text utilities for hashing,
''' Base64 and a repeating-key XOR. The two log writers append timestamped lines to files beside the
''' executable and delete a file once it passes twenty million bytes. The key helpers drive the
''' remote session by calling Form_viewer.Viewx0.SendCustomKeyEx with a key code and a press flag,
''' pausing with Thread.Sleep, so a key sent with True stays down remotely until a later call sends
''' it with False. InicializeCore must run before GeraLog_err, which builds its path from
''' PathAppHome.
''' </summary>
Module Module_geral

    ''' <summary>
    ''' Each action has an explicit number starting at 1, so reordering the members does not change
    ''' the integer a value converts to.
    ''' </summary>
    Public Enum LogsAction As Integer
        EnviouAcessoRemoto = 1
        ConectouComSucesso = 2
        RecebeuConexaoRemoto = 3
        DesconectouDoAcessoRemoto = 4
        TempoTotalUtilizado = 5
        VideoGeradoAcesso = 6
        EnviouMensagemChat = 7
        RecebeuMensagemChat = 8
    End Enum


    Public StatusConectadoAnterior As Boolean = False


    Public PathAppHome As String
    Public PathDatabase As String
    Public PathApp As String
    Public User_user_id As String
    Public User_sector_id As String
    Public User_emp_id As String
    Public WindowsGotFocus As Boolean = False


    ''' <summary>
    ''' Errors are swallowed by On Error Resume Next, so a failed step leaves its path variable
    ''' unset rather than stopping startup.
    ''' </summary>
    Public Sub InicializeCore()

        On Error Resume Next
        PathAppHome = System.Windows.Forms.Application.StartupPath

        If My.Computer.FileSystem.DirectoryExists(PathAppHome) = False Then
            My.Computer.FileSystem.CreateDirectory(PathAppHome)
        End If
        ' The database path is built with a literal backslash, so it assumes a Windows path
        ' layout.
        PathDatabase = PathAppHome & "\remote_pc.db"

        ' PathApp comes from the entry assembly's file location, which can differ from
        ' StartupPath, so both are kept.
        PathApp = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location)

    End Sub


    ''' <summary>
    ''' Needs PathAppHome from InicializeCore; if it is unset, the path resolves to a file named
    ''' remote_viewer_err.log under the root of the current drive. Any error, including a locked log
    ''' file, is ignored.
    ''' </summary>
    Public Sub GeraLog_err(ByVal Valor As String)
        On Error Resume Next

        Dim TimeExe As DateTime
        Dim TimeString As String
        TimeExe = DateTime.Now
        ' Day and month are not zero-padded, while the time part is; the resulting lines therefore
        ' do not have a fixed width.
        TimeString = DateAndTime.Day(TimeExe) & "/" & Month(TimeExe) & "/" & Year(TimeExe) & " " & TimeExe.ToString("HH:mm:ss")

        Console.WriteLine(TimeString & " - " & Valor)
        ' The line is appended in code page 1252, so characters outside that page are not
        ' preserved.
        My.Computer.FileSystem.WriteAllText(PathAppHome & "\remote_viewer_err.log", TimeString & " - " & Valor & vbNewLine, True, Encoding.GetEncoding(1252))
        Dim capturePath As String = PathAppHome & "\remote_viewer_err.log"
        Dim logFileSize As Long = FileLen(capturePath)
        Dim oneMegaBytes As Integer = 1000000

        ' The size is checked after the append, so the line just written is lost when the file
        ' crosses 20,000,000 bytes, and the next call starts a new file.
        If logFileSize > (20 * oneMegaBytes) Then
            My.Computer.FileSystem.DeleteFile(capturePath)
        End If

    End Sub

    ''' <summary>
    ''' Input is processed in 1024-character chunks, and within each chunk every character is XORed
    ''' with the key character at the same position modulo the key length. With a 3-character key,
    ''' text characters 1, 2, 3, 4 use key characters 1, 2, 3, 1. The key position restarts at the
    ''' beginning of each chunk. Empty input skips the loop and returns Cript, which was never
    ''' assigned.
    ''' </summary>
    Function EncryptData(strText)
        Dim strLogin
        Dim strChave As String
        Dim i1
        Dim i3
        Dim sChar
        Dim sComp(1024)
        Dim Key()
        Dim Cript
        'criar Array da senha
        strChave = "KEY_PLACEHOLDER"

        ' Key is filled from index 1, matching Mid's 1-based positions; element 0 is left unused.
        ReDim Key(Len(strChave))
        strLogin = strText

        'transformar em decimal
        For i1 = 1 To Len(strChave)
            Key(i1) = Asc(Mid(strChave, i1, 1))
        Next
        'criptografar
        Do While strLogin <> ""
            'achar pedaço de texto
            sChar = Mid(strLogin, 1, 1024)
            ' Clearing the array per chunk keeps a shorter final chunk from reusing characters
            ' left over from the previous chunk. Join treats the empty slots, including slot 0, as
            ' empty strings.
            ReDim sComp(1024)
            i3 = 0
            'para cada letra
            For i1 = 1 To Len(sChar)
                i3 = i3 + 1
                If i3 > Len(strChave) Then i3 = 1
                sComp(i1) = Chr(Asc(Mid(sChar, i1, 1)) Xor Key(i3))
            Next

            Cript = Cript & Join(sComp, "")

            strLogin = Mid(strLogin, 1025)
        Loop
        EncryptData = Cript
    End Function

    ''' <summary>
    ''' ASCII encoding turns non-ASCII characters into "?", so strings that differ only in those
    ''' characters produce the same hash.
    ''' </summary>
    Public Function GetHash(ByVal s As String) As String
        Dim Hash As MD5 = New MD5CryptoServiceProvider()
        Dim Encode As New System.Text.ASCIIEncoding
        Dim ByteSource() As Byte = Encode.GetBytes(s)
        Dim ByteHash() As Byte = Hash.ComputeHash(ByteSource)
        Return GetHexString(ByteHash)
    End Function

    ''' <summary>
    ''' Each byte is split into a high and a low nibble, and each nibble maps to 0-9 or A-F; byte
    ''' 171 gives n2 = 10 and n1 = 11, which produce "AB". A dash follows every second byte except
    ''' the last, so a 16-byte MD5 yields 8 groups of 4 characters joined by 7 dashes, 39 characters
    ''' in all.
    ''' </summary>
    Public Function GetHexString(ByVal bt() As Byte) As String
        Dim s As String = String.Empty
        For i As Integer = 0 To bt.Length - 1
            Dim b As Byte = bt(i)
            Dim n As Integer, n1 As Integer, n2 As Integer
            n = CInt(b)
            n1 = n And 15
            n2 = (n >> 4) And 15
            If n2 > 9 Then
                s += Chr((n2 - 10 + AscW("A"c))).ToString
            Else
                s += n2.ToString
            End If
            If n1 > 9 Then
                s += Chr((n1 - 10 + AscW("A"c))).ToString
            Else
                s += n1.ToString
            End If
            If (i + 1) <> bt.Length AndAlso (i + 1) Mod 2 = 0 Then s += "-"
        Next
        Return s
        'Le code ci-dessus simplifie beaucoup ce qui
        'doit être fait. On a maintenant quelques caractères
        'tout en majuscule et il y a par groupe de 2-2 un
        ' "-" qui sépare les chiffres du Hash. C'est intéressant
        'quand on doit copié un HashString et le coller dans
        '+ieurs endroits!
    End Function


    ''' <summary>
    ''' ASCII encoding replaces non-ASCII characters with "?" before encoding, so decoding does not
    ''' restore them.
    ''' </summary>
    Public Function EncodeString64(ByVal instr As String) As String
        Return Convert.ToBase64String(Encoding.ASCII.GetBytes(instr))
    End Function

    Public Function DecodeString64(ByVal encstr As String) As String
        Return Encoding.ASCII.GetString(Convert.FromBase64String(encstr))
    End Function


    ''' <summary>
    ''' Unlike GeraLog_err, this uses Application.StartupPath directly and works before
    ''' InicializeCore has run; it applies the same 20,000,000-byte delete rule.
    ''' </summary>
    Public Sub GeraLog(ByVal Valor As String)

        On Error Resume Next
        Dim TimeExe As DateTime
        Dim TimeString As String
        TimeExe = DateTime.Now
        TimeString = DateAndTime.Day(TimeExe) & "/" & Month(TimeExe) & "/" & Year(TimeExe) & " " & TimeExe.ToString("HH:mm:ss")

        Console.WriteLine(TimeString & " - " & Valor)
        My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\remote_viewer.log", TimeString & " - " & Valor & vbNewLine, True, Encoding.GetEncoding(1252))
        Dim capturePath As String = Application.StartupPath & "\remote_viewer.log"
        Dim logFileSize As Long = FileLen(capturePath)
        Dim oneMegaBytes As Integer = 1000000

        If logFileSize > (20 * oneMegaBytes) Then
            My.Computer.FileSystem.DeleteFile(capturePath)
        End If

    End Sub

    'Enumeradores segundo a Microsoft
    Public Const VER_PLATFORM_WIN32_NT As Integer = 2
    Public Const VER_PLATFORM_WIN32_WINDOWS As Integer = 1
    ''' <summary>
    ''' Zero is the default for the Atual_ and Last_ fields below until something assigns up or
    ''' Down.
    ''' </summary>
    Public Enum StatusKeyPress As Integer
        Zero = 0
        up = 1
        Down = 2
    End Enum

    Public Atual_Alt_State, Last_Alt_State As StatusKeyPress
    Public Atual_TAB_State, Last_TAB_State As StatusKeyPress
    Public Atual_WIN_State, Last_WIN_State As StatusKeyPress
    Public Atual_F4_State, Last_F4_State As StatusKeyPress

    ''' <summary>
    ''' These values match the Windows virtual-key codes, keyboard message identifiers and
    ''' keybd_event flags.
    ''' </summary>
    Public Const VK_SCROLL As Integer = &H91
    Public Const KEYEVENTF_EXTENDEDKEY As Integer = &H1
    Public Const KEYEVENTF_KEYUP As Integer = 2
    Public Const HC_ACTION As Integer = 0
    Public Const WM_KEYDOWN As Integer = &H100
    Public Const WM_KEYUP As Integer = &H101
    Public Const WM_SYSKEYDOWN As Integer = &H104
    Public Const WM_SYSKEYUP As Integer = &H105
    Public Const VK_TAB As Integer = &H9
    Public Const VK_F4 As Integer = &H73
    Public Const VK_CONTROL As Integer = &H11
    Public Const VK_ESCAPE As Integer = &H1B
    Public Const VK_STARTKEY As Integer = &H5B
    Public Const VK_MENU As Long = &H12
    Public Const VK_LMENU As Long = &HA4
    Public Const VK_RMENU As Long = &HA5

    ''' <summary>
    ''' Releases code 65473 and waits 100 ms so the release reaches the remote side before the next
    ''' key call.
    ''' </summary>
    Public Sub F4_Leave()
        On Error Resume Next
        Form_viewer.Viewx0.SendCustomKeyEx(65473, False)
        System.Threading.Thread.Sleep(100)


    End Sub

    Public Sub F4_Hold()
        On Error Resume Next
        Form_viewer.Viewx0.SendCustomKeyEx(65473, True)
        System.Threading.Thread.Sleep(100)
    End Sub

    Public Sub EnviaWinKeyOnly_hold()
        On Error Resume Next
        Form_viewer.Viewx0.SendCustomKeyEx(65515, True)
        System.Threading.Thread.Sleep(100)

    End Sub

    Public Sub EnviaWinKeyOnly_Leave()
        On Error Resume Next
        Form_viewer.Viewx0.SendCustomKeyEx(65515, False)
        System.Threading.Thread.Sleep(100)


    End Sub

    ''' <summary>
    ''' Presses 65515, then presses and releases the character code of Valor's first character, then
    ''' releases 65515, with 200 ms between steps. Only the first character of Valor is sent.
    ''' </summary>
    Public Sub EnviaWinKey(ByVal Valor As String)
        On Error Resume Next
        Dim Temp As Long
        Temp = 200
        Form_viewer.Viewx0.SendCustomKeyEx(65515, True)
        System.Threading.Thread.Sleep(Temp)
        Form_viewer.Viewx0.SendCustomKeyEx(Asc(Valor), True)
        System.Threading.Thread.Sleep(Temp)
        Form_viewer.Viewx0.SendCustomKeyEx(Asc(Valor), False)
        System.Threading.Thread.Sleep(Temp)
        Form_viewer.Viewx0.SendCustomKeyEx(65515, False)


    End Sub

    ''' <summary>
    ''' Has no On Error handler, so a failure reaches the caller. It presses and releases 65289 with
    ''' no pause while 65513 stays pressed until LeaveAlt runs.
    ''' </summary>
    Public Sub HoldAlt_tab()  'Hora de hold the tab
        Dim Temp As Long
        Temp = 200
        Form_viewer.Viewx0.SendCustomKeyEx(65513, True)
        System.Threading.Thread.Sleep(Temp)
        Form_viewer.Viewx0.SendCustomKeyEx(65289, True)
        Form_viewer.Viewx0.SendCustomKeyEx(65289, False)

    End Sub

    ''' <summary>
    ''' Also has no error handler; the key stays pressed until LeaveAlt sends the release.
    ''' </summary>
    Public Sub HoldAlt()
        Form_viewer.Viewx0.SendCustomKeyEx(65513, True)
        System.Threading.Thread.Sleep(100)

    End Sub


    ''' <summary>
    ''' Sends a full press and release of 65289 with a 200 ms gap, whereas Hold_TAB and Leave_TAB
    ''' split those two steps.
    ''' </summary>
    Public Sub SendTAB()
        On Error Resume Next
        Form_viewer.Viewx0.SendCustomKeyEx(65289, True)
        System.Threading.Thread.Sleep(200)
        Form_viewer.Viewx0.SendCustomKeyEx(65289, False)
    End Sub

    Public Sub LeaveAlt()   'Soltá o Alt de vez
        On Error Resume Next
        Form_viewer.Viewx0.SendCustomKeyEx(65513, False)
        System.Threading.Thread.Sleep(100)

    End Sub

    Public Sub Leave_TAB()  'Solta o TAB para sempre
        On Error Resume Next
        Form_viewer.Viewx0.SendCustomKeyEx(65289, False)
        System.Threading.Thread.Sleep(100)


    End Sub
    ''' <summary>
    ''' Hold_TAB and Leave_TAB send the same code 65289 with True and False respectively, so each
    ''' Hold_TAB call should later be paired with a Leave_TAB call.
    ''' </summary>
    Public Sub Hold_TAB()  'Hold the tab
        On Error Resume Next
        Form_viewer.Viewx0.SendCustomKeyEx(65289, True)
        System.Threading.Thread.Sleep(100)
    End Sub

End Module
