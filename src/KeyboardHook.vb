Imports System.Runtime.InteropServices

''' <summary>
''' Global low-level keyboard hook: raises KeyDown and KeyUp for each key, with left and right Alt,
''' Ctrl and Windows keys told apart. Where there is no user32 (Mono), the program's own key
''' messages raise the same events.
''' </summary>
Public Class KeyboardHook
    Implements IMessageFilter, IDisposable

    Public Event KeyDown(ByVal Key As Keys)
    Public Event KeyUp(ByVal Key As Keys)

    Private Const WH_KEYBOARD_LL As Integer = 13

    Private Structure KBDLLHOOKSTRUCT
        Public vkCode As Integer
        Public scanCode As Integer
        Public flags As Integer
        Public time As Integer
        Public dwExtraInfo As IntPtr
    End Structure

    Private Delegate Function LowLevelKeyboardProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByRef lParam As KBDLLHOOKSTRUCT) As IntPtr

    <DllImport("user32")>
    Private Shared Function SetWindowsHookEx(ByVal idHook As Integer, ByVal lpfn As LowLevelKeyboardProc, ByVal hMod As IntPtr, ByVal dwThreadId As Integer) As IntPtr
    End Function

    <DllImport("user32")>
    Private Shared Function UnhookWindowsHookEx(ByVal hhk As IntPtr) As Boolean
    End Function

    <DllImport("user32")>
    Private Shared Function CallNextHookEx(ByVal hhk As IntPtr, ByVal nCode As Integer, ByVal wParam As IntPtr, ByRef lParam As KBDLLHOOKSTRUCT) As IntPtr
    End Function

    <DllImport("kernel32")>
    Private Shared Function GetModuleHandle(ByVal lpModuleName As String) As IntPtr
    End Function

    Private HookProc As LowLevelKeyboardProc
    Private HookID As IntPtr = IntPtr.Zero

    Public Sub New()
        Try
            HookProc = AddressOf HookCallback
            HookID = SetWindowsHookEx(WH_KEYBOARD_LL, HookProc, GetModuleHandle(Nothing), 0)
        Catch ex As Exception
            Application.AddMessageFilter(Me)
        End Try
    End Sub

    Private Function HookCallback(ByVal nCode As Integer, ByVal wParam As IntPtr, ByRef lParam As KBDLLHOOKSTRUCT) As IntPtr
        If nCode = HC_ACTION Then
            RaiseKey(wParam.ToInt32, CType(lParam.vkCode, Keys))
        End If
        Return CallNextHookEx(HookID, nCode, wParam, lParam)
    End Function

    ''' <summary>
    ''' Key messages name Alt and Ctrl without their side, and the Windows keys not at all. Under X,
    ''' bits 16 to 23 of lParam hold the X keycode: 105 and 108 are the right Ctrl and Alt, 133 and
    ''' 134 the left and right Windows keys.
    ''' </summary>
    Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Dim Key As Keys = CType(m.WParam.ToInt32 And &HFFFF, Keys)
        Dim KeyCode As Long = (m.LParam.ToInt64 >> 16) And &HFF
        If Key = Keys.Menu Then Key = If(KeyCode = 108, Keys.RMenu, Keys.LMenu)
        If Key = Keys.ControlKey Then Key = If(KeyCode = 105, Keys.RControlKey, Keys.LControlKey)
        If KeyCode = 133 Then Key = Keys.LWin
        If KeyCode = 134 Then Key = Keys.RWin
        RaiseKey(m.Msg, Key)
        Return False
    End Function

    Private Sub RaiseKey(ByVal Msg As Integer, ByVal Key As Keys)
        If Msg = WM_KEYDOWN Or Msg = WM_SYSKEYDOWN Then
            RaiseEvent KeyDown(Key)
        ElseIf Msg = WM_KEYUP Or Msg = WM_SYSKEYUP Then
            RaiseEvent KeyUp(Key)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If HookID <> IntPtr.Zero Then
            UnhookWindowsHookEx(HookID)
            HookID = IntPtr.Zero
        Else
            Application.RemoveMessageFilter(Me)
        End If
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overrides Sub Finalize()
        Dispose()
        MyBase.Finalize()
    End Sub
End Class
