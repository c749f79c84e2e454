''' <summary>
''' Wraps Windows user32 and kernel32 calls so that callers get plain values and do not have to
''' handle exceptions. Window lookups by title or by class feed SetForegroundWindow or PostMessage,
''' the power queries read single fields of a status structure, and the beep and tick-count calls
''' pass straight through. Each wrapper around a native call catches any exception and returns False
''' or 0, so a failure looks the same as a negative result. No state is kept between calls.
''' </summary>
Public Class dzHW
Implements IDisposable


    Private Declare Function dzMessageBeep Lib "user32.dll" Alias "MessageBeep" (ByVal wType As Integer) As Integer

    Private Declare Function dzGetTickCount Lib "kernel32.dll" Alias "GetTickCount" () As Integer


    ''' <summary>
    ''' Device type, buffering method and access inputs of the kind CTL_CODE below combines.
    ''' </summary>
    Private Const FILE_DEVICE_HAL As Integer = &H101
    Private Const METHOD_BUFFERED As Integer = 0
    Private Const FILE_ANY_ACCESS As Integer = 0


    ''' <summary>
    ''' Follows the SYSTEM_POWER_STATUS field order: AC line status, battery flag, battery life
    ''' percent and a system flag byte, then remaining and full battery life in seconds. A VB
    ''' Structure is laid out in sequence, which lets the API fill each field in place.
    ''' </summary>
    Protected Friend Structure SPS
        Public b1, b2, b3, b4 As Byte
        Public i1, i2 As Integer
    End Structure

    ''' <summary>
    ''' ByRef passes the structure's address, so the API writes into the caller's local variable.
    ''' </summary>
    Private Declare Function _
            GetSystemPowerStatus Lib "kernel32.dll" _
        (ByRef ps As SPS) As Boolean

    Private Const MB_ICONASTERISK As Integer = &H40

    Private Const MB_ICONEXCLAMATION As Integer = &H30
    Private Const MB_ICONHAND As Integer = &H10
    Private Const MB_ICONQUESTION As Integer = &H20
    Private Const MB_OK As Integer = &H0

    Private Sub SendKeys(ByVal keys As String)

    End Sub

    ' The strings go as plain pointers (a null one where Nothing is passed), the form that Mono
    ' can also marshal.
    Private Declare Function FindWindow Lib "USER32.DLL" Alias "FindWindowA" _
        (<MarshalAs(UnmanagedType.LPStr)> ByVal lpClassName As String, _
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpWindowName As String) As IntPtr
    Private Declare Function PostMessage Lib "USER32.DLL" Alias "PostMessageA" _
        (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, _
        ByVal lParam As Integer) As Boolean
    Private Declare Function _
        SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Integer
    ''' <summary>
    ''' Passing Nothing as the class makes FindWindow match on the exact title alone. A zero handle
    ''' means no top-level window matched, so the method returns False before trying
    ''' SetForegroundWindow.
    ''' </summary>
    Public Function BringWindowToFront(ByVal WindowName As String) As Boolean
        Try
            Dim hWnd As IntPtr
            hWnd = FindWindow(Nothing, WindowName)
            If hWnd.Equals(IntPtr.Zero) Then Return False
            Return (SetForegroundWindow(hWnd) <> 0)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as BringWindowToFront, but it matches on the window class name and accepts any
    ''' title.
    ''' </summary>
    Public Function BringWindowToFrontC(ByVal ClassName As String) As Boolean
        Try
            Dim hWnd As IntPtr
            hWnd = FindWindow(ClassName, Nothing)
            If hWnd.Equals(IntPtr.Zero) Then Return False
            Return (SetForegroundWindow(hWnd) <> 0)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' PostMessage queues the message and returns without waiting for the target window to handle
    ''' it, so True only means the message was posted.
    ''' </summary>
    Public Function PostMessageToWindow(ByVal WindowName As String, ByVal wMsg As Integer, _
            ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
        Try
            Dim hWnd As IntPtr
            hWnd = FindWindow(Nothing, WindowName)
            If hWnd.Equals(IntPtr.Zero) Then Return False
            Return PostMessage(hWnd, wMsg, wParam, lParam)
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function PostMessageToWindowC(ByVal ClassName As String, ByVal wMsg As Integer, _
            ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
        Try
            Dim hWnd As IntPtr
            hWnd = FindWindow(ClassName, Nothing)
            If hWnd.Equals(IntPtr.Zero) Then Return False
            Return PostMessage(hWnd, wMsg, wParam, lParam)
        Catch ex As Exception
            Return False
        End Try
    End Function


    Private Function PostMessageToControl(ByVal ctl As Control, ByVal wMsg As Integer, _
            ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
        Try
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Property InputPanel() As Boolean

        Get
            InputPanel = False
        End Get
        Set(ByVal e As Boolean)
        End Set
    End Property


    ''' <summary>
    ''' Packs an I/O control code with device type from bit 16, access at bit 14, function at bit 2
    ''' and method at bit 0. With DeviceType &amp;H101, Func 1, Method 0 and Access 0, the result is
    ''' &amp;H1010000 Or &amp;H4, which is &amp;H1010004.
    ''' </summary>
    Private Function CTL_CODE(ByVal DeviceType As Integer, _
   ByVal Func As Integer, ByVal Method As Integer, _
   ByVal Access As Integer) As Integer
        CTL_CODE = ((DeviceType << 16) Or (Access << 14) Or (Func <<  _
           2) Or Method)
    End Function


    Public Function SoftReset() As Integer
        Return 0
    End Function

    Public Function GetACLineStatus() As Integer
        Try
            Dim ps As SPS
            GetSystemPowerStatus(ps)
            ' b1 is the AC line status: 0 offline, 1 online, 255 unknown. A thrown exception also
            ' gives 0.
            Return ps.b1
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Function GetBatteryLifePercent() As Integer
        Try
            Dim ps As SPS
            GetSystemPowerStatus(ps)
            ' b3 is the battery life percent from 0 to 100, or 255 when it is unknown.
            Return ps.b3
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' wType takes MB_ flags such as MB_ICONASTERISK. The native result is nonzero on success.
    ''' </summary>
    Public Function MessageBeep(ByVal wType As Integer) As Integer
        Try
            Return dzMessageBeep(wType)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function GetTickCount() As Integer
        Try
            ' Returns milliseconds since system start. As a signed Integer the value turns
            ' negative after about 24.8 days, so compare differences rather than raw values. If
            ' the call throws, the function returns its default of 0.
            GetTickCount = dzGetTickCount()
        Catch ex As Exception
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose

    End Sub


End Class
