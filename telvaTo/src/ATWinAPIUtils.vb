' Wraps user32 and imm32 calls. It finds a top-level window by exact title or by title prefix and
' brings it to the front, checks the foreground window's child controls for a text, opens or
' closes a window's IME, and sends mouse input. The enumerations pass lambdas that capture the
' result and return False to stop at the first hit. Test runs each operation against this
' program's own main window and throws on the first mismatch.
Imports System.Runtime.InteropServices

''' <summary>
''' ウインドウ操作(アクティブ化、コントロール検索、IME、マウス入力)を Windows API で行う。
''' </summary>
Public Class ATWinAPIUtils

    ''' <summary>
    ''' Callback for EnumWindows and EnumChildWindows; returning False stops the enumeration.
    ''' </summary>
    Private Delegate Function EnumWindowsProc(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean

    ''' <summary>
    ''' Passing Nothing as the class name matches any window class, so only the title is compared.
    ''' </summary>
    Private Declare Unicode Function FindWindow Lib "user32" Alias "FindWindowW" (<MarshalAs(UnmanagedType.LPWStr)> ByVal lpClassName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpWindowName As String) As IntPtr
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Private Declare Function GetForegroundWindow Lib "user32" () As IntPtr
    Private Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As EnumWindowsProc, ByVal lParam As IntPtr) As Boolean
    Private Declare Function EnumChildWindows Lib "user32" (ByVal hWndParent As IntPtr, ByVal lpEnumFunc As EnumWindowsProc, ByVal lParam As IntPtr) As Boolean
    Private Declare Unicode Function GetWindowText Lib "user32" Alias "GetWindowTextW" (ByVal hWnd As IntPtr, ByVal lpString As System.Text.StringBuilder, ByVal nMaxCount As Integer) As Integer
    Private Declare Function IsWindowVisible Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Private Declare Function SendInput Lib "user32" (ByVal nInputs As Integer, ByVal pInputs() As INPUT, ByVal cbSize As Integer) As Integer
    Private Declare Function ImmGetContext Lib "imm32" (ByVal hWnd As IntPtr) As IntPtr
    Private Declare Function ImmSetOpenStatus Lib "imm32" (ByVal hIMC As IntPtr, ByVal fOpen As Boolean) As Boolean
    Private Declare Function ImmGetOpenStatus Lib "imm32" (ByVal hIMC As IntPtr) As Boolean
    Private Declare Function ImmReleaseContext Lib "imm32" (ByVal hWnd As IntPtr, ByVal hIMC As IntPtr) As Boolean

    Private Const INPUT_MOUSE As Integer = 0

    ''' <summary>
    ''' Sequential layout keeps the Win32 MOUSEINPUT field order, because SendInput reads these
    ''' structures as raw memory.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure MOUSEINPUT
        Dim dx As Integer
        Dim dy As Integer
        Dim mouseData As Integer
        Dim dwFlags As Integer
        Dim time As Integer
        Dim dwExtraInfo As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Private Structure INPUT
        ''' <summary>
        ''' INPUT_MOUSE tells SendInput to read the mi member.
        ''' </summary>
        Dim type As Integer
        Dim mi As MOUSEINPUT
    End Structure

    ''' <summary>タイトルが一致するウインドウを前面にする。見つからなければFalse。</summary>
    Public Shared Function SetActiveWindow(title As String) As Boolean
        ' FindWindow needs the whole title and returns zero when no top-level window has it.
        Dim hWnd As IntPtr = FindWindow(Nothing, title)
        If hWnd = IntPtr.Zero Then
            Return False
        End If
        ' The result comes from SetForegroundWindow, which can be False even when the window
        ' exists.
        Return SetForegroundWindow(hWnd)
    End Function

    ''' <summary>タイトルが partialTitle で始まる最初の可視ウインドウを前面にし、そのタイトルを返す。</summary>
    Public Shared Function SetActiveWindowSearch(partialTitle As String) As String
        Dim found As IntPtr = IntPtr.Zero
        Dim foundTitle As String = Nothing
        EnumWindows(Function(hWnd As IntPtr, lParam As IntPtr) As Boolean
                        Dim title As String = GetText(hWnd)
                        ' Hidden windows are skipped. Example: 'Note' matches a visible window
                        ' titled 'Notes - a.txt', and that full title is returned.
                        If IsWindowVisible(hWnd) AndAlso title.StartsWith(partialTitle) Then
                            found = hWnd
                            foundTitle = title
                            Return False
                        End If
                        Return True
                    End Function, IntPtr.Zero)
        ' Nothing is returned both when no window matches and when bringing the match forward
        ' fails.
        If found = IntPtr.Zero OrElse Not SetForegroundWindow(found) Then
            Return Nothing
        End If
        Return foundTitle
    End Function

    ''' <summary>前面のウインドウに text を表示するコントロールがあるか。</summary>
    Public Function IsFound(text As String) As Boolean
        Dim found As Boolean = False
        EnumChildWindows(GetForegroundWindow(), Function(hWnd As IntPtr, lParam As IntPtr) As Boolean
                                                    ' found is overwritten for each child, so it ends
                                                    ' True only when a match stopped the enumeration;
                                                    ' with no children it stays False.
                                                    found = text.Equals(GetText(hWnd))
                                                    Return Not found
                                                End Function, IntPtr.Zero)
        Return found
    End Function

    ''' <summary>ウインドウのIMEをオン・オフする。</summary>
    Public Shared Sub Switch(windowTitle As String, isOn As Boolean)
        Dim hWnd As IntPtr = FindWindow(Nothing, windowTitle)
        ' The input context is released after use, as ImmGetContext requires.
        Dim hIMC As IntPtr = ImmGetContext(hWnd)
        ImmSetOpenStatus(hIMC, isOn)
        ImmReleaseContext(hWnd, hIMC)
    End Sub

    ''' <summary>マウスイベントを順に送る。</summary>
    Friend Shared Sub SendMouseInput(events() As ATCmdRunner.MOEVENTS)
        ' One INPUT per event. time and dwExtraInfo stay zero, and a single SendInput call inserts
        ' all the events in order.
        Dim inputs(events.Length - 1) As INPUT
        For i As Integer = 0 To events.Length - 1
            inputs(i).type = INPUT_MOUSE
            inputs(i).mi.dx = events(i).mx
            inputs(i).mi.dy = events(i).my
            inputs(i).mi.dwFlags = events(i).mFlags
        Next
        ' cbSize must be the marshalled size of one INPUT.
        SendInput(inputs.Length, inputs, Marshal.SizeOf(GetType(INPUT)))
    End Sub

    Private Shared Function GetText(hWnd As IntPtr) As String
        ' GetWindowText copies at most 511 characters plus the terminator, so longer titles are
        ' cut.
        Dim sb As New System.Text.StringBuilder(512)
        GetWindowText(hWnd, sb, sb.Capacity)
        Return sb.ToString()
    End Function

    ''' <summary>自プロセスのメインウインドウを相手にした自己テスト。誤りがあれば例外。</summary>
    Public Shared Sub Test()
        Dim title As String = ATForm.Text
        If Not SetActiveWindow(title) Then
            Throw New Exception("SetActiveWindow:" & title)
        End If
        If SetActiveWindow(title & "$存在しない$") Then
            Throw New Exception("SetActiveWindow(存在しない)")
        End If
        ' Dropping the last character checks that a prefix finds the window and returns the full
        ' title.
        If Not title.Equals(SetActiveWindowSearch(title.Substring(0, title.Length - 1))) Then
            Throw New Exception("SetActiveWindowSearch:" & title)
        End If
        If Not IsNothing(SetActiveWindowSearch("$存在しない$")) Then
            Throw New Exception("SetActiveWindowSearch(存在しない)")
        End If
        ' IsFound searches only the foreground window, so this step relies on the earlier calls
        ' having brought the main window to the front.
        If Not New ATWinAPIUtils().IsFound(ATForm.CheckBoxAutoRetry.Text) Then
            Throw New Exception("IsFound:" & ATForm.CheckBoxAutoRetry.Text)
        End If
        ' Both IME states are set and then read back with ImmGetOpenStatus.
        For Each isOn As Boolean In {True, False}
            Switch(title, isOn)
            Dim hWnd As IntPtr = FindWindow(Nothing, title)
            Dim hIMC As IntPtr = ImmGetContext(hWnd)
            Dim status As Boolean = ImmGetOpenStatus(hIMC)
            ImmReleaseContext(hWnd, hIMC)
            If status <> isOn Then
                Throw New Exception("Switch:" & isOn)
            End If
        Next
    End Sub
End Class
