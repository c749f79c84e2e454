' Wraps Windows CE system calls from coredll.dll in instance methods, so callers never touch
' P/Invoke themselves. The window helpers find a top-level window by title or by class with
' FindWindow, then bring it to the front or post a message to it. The power helpers fill an SPS
' record and return one byte from it. SoftReset builds a HAL control code with CTL_CODE and passes
' it to KernelIoControl. The only resource the instance owns is the InputPanel created with it,
' which the InputPanel property drives and Dispose releases.
Imports Microsoft.WindowsCE.Forms
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class dzHW
    Implements IDisposable

#Region " Variables "

    ''' <summary>
    ''' Created with the instance and released only in Dispose, so using the InputPanel property
    ''' after Dispose touches a disposed object.
    ''' </summary>
    Private mInputPanel As New InputPanel
    Private mSipDefined As Boolean
#End Region

#Region " Execute External Objects "

    Private Shared Function ShellWait(ByVal app As String, ByVal args As String) As Integer

    End Function

    Private Sub SendKeys(ByVal keys As String)

    End Sub
#End Region

#Region " Win32 API "
    ''' <summary>
    ''' SoftReset calls this with null buffers and zero sizes, so no data goes in or out through
    ''' them.
    ''' </summary>
    <DllImport("Coredll.dll")> _
   Private Shared Function KernelIoControl( _
      ByVal dwIoControlCode As Integer, _
      ByVal lpInBuf As IntPtr, _
      ByVal nInBufSize As Integer, _
      ByVal lpOutBuf As IntPtr, _
      ByVal nOutBufSize As Integer, _
      ByRef lpBytesReturned As Integer) _
      As Integer
    End Function

    Private Declare Function dzMessageBeep Lib "coredll.dll" Alias "MessageBeep" ( _
        ByVal wType As Integer) _
        As Integer

    Private Declare Function dzGetTickCount Lib "coredll.dll" Alias "GetTickCount" () _
        As Integer

    Private Declare Function GetSystemPowerStatus Lib "coredll.dll" Alias "GetSystemPowerStatusEx" ( _
        ByRef ps As SPS, _
        ByVal fUpdate As Boolean) _
        As Boolean

    ' The strings go as plain pointers (a null one where Nothing is passed), the form that Mono
    ' can also marshal.
    Private Declare Function FindWindow Lib "coredll.dll" ( _
        <MarshalAs(UnmanagedType.LPTStr)> ByVal lpClassName As String, _
        <MarshalAs(UnmanagedType.LPTStr)> ByVal lpWindowName As String) _
        As IntPtr

    Private Declare Function SetForegroundWindow Lib "coredll.dll" ( _
        ByVal hWnd As IntPtr) _
        As Boolean

    Private Declare Function PostMessage Lib "coredll.dll" ( _
        ByVal hWnd As IntPtr, _
        ByVal wMsg As Integer, _
        ByVal wParam As Integer, _
        ByVal lParam As Integer) _
        As Boolean

    ''' <summary>
    ''' These three are the inputs CTL_CODE needs to build the reboot control code used by
    ''' SoftReset.
    ''' </summary>
    Private Const FILE_DEVICE_HAL As Integer = &H101
    Private Const METHOD_BUFFERED As Integer = 0
    Private Const FILE_ANY_ACCESS As Integer = 0

    ''' <summary>
    ''' Standard MessageBeep sound types; they are private, so callers of MessageBeep pass the raw
    ''' values themselves.
    ''' </summary>
    Private Const MB_ICONASTERISK As Integer = &H40
    Private Const MB_ICONEXCLAMATION As Integer = &H30
    Private Const MB_ICONHAND As Integer = &H10
    Private Const MB_ICONQUESTION As Integer = &H20
    Private Const MB_OK As Integer = &H0

#End Region

#Region " Structures "
    ''' <summary>
    ''' Fields are declared in the order GetSystemPowerStatusEx writes them, the whole record with
    ''' the backup battery's fields last, and the methods below depend on that order. Do not
    ''' reorder or insert fields.
    ''' </summary>
    Protected Friend Structure SPS
        ''' <summary>
        ''' b1 is the byte GetACLineStatus returns.
        ''' </summary>
        Public b1 As Byte
        Public b2 As Byte
        ''' <summary>
        ''' b3 is the byte GetBatteryLifePercent returns; being a Byte, the Integer result lies in 0
        ''' to 255.
        ''' </summary>
        Public b3 As Byte
        Public b4 As Byte
        Public i1 As Integer
        Public i2 As Integer
        Public b5 As Byte
        Public b6 As Byte
        Public b7 As Byte
        Public b8 As Byte
        Public i3 As Integer
        Public i4 As Integer
    End Structure
#End Region

#Region " Execute External Objects "
    ''' <summary>
    ''' FindWindow is given the title with no class filter. A zero handle means no such window and
    ''' returns False. Any exception, such as the native library or entry point being absent on the
    ''' running platform, also becomes False, so callers only ever see a Boolean.
    ''' </summary>
    Public Function BringWindowToFront(ByVal WindowName As String) As Boolean
        Try
            Dim fwh As IntPtr
            fwh = FindWindow(Nothing, WindowName)
            If fwh.Equals(IntPtr.Zero) Then
                Return False
            End If
            Return SetForegroundWindow(fwh)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works like BringWindowToFront but matches on window class instead of title, which suits
    ''' windows whose caption changes.
    ''' </summary>
    Public Function BringWindowToFrontC(ByVal ClassName As String) As Boolean
        Try
            Dim fwh As IntPtr
            fwh = FindWindow(ClassName, Nothing)
            If fwh.Equals(IntPtr.Zero) Then
                Return False
            End If
            Return SetForegroundWindow(fwh)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' PostMessage queues the message and returns without waiting, so True means the message was
    ''' queued, not that the target handled it.
    ''' </summary>
    Public Function PostMessageToWindow(ByVal WindowName As String, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
        Try
            Dim fwh As IntPtr
            fwh = FindWindow(Nothing, WindowName)
            If fwh.Equals(IntPtr.Zero) Then
                Return False
            End If
            Return PostMessage(fwh, wMsg, wParam, lParam)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Class-name form of PostMessageToWindow, returning False in the same cases: no window found
    ''' or an exception.
    ''' </summary>
    Public Function PostMessageToWindowC(ByVal ClassName As String, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
        Try
            Dim fwh As IntPtr
            fwh = FindWindow(ClassName, Nothing)
            If fwh.Equals(IntPtr.Zero) Then
                Return False
            End If
            Return PostMessage(fwh, wMsg, wParam, lParam)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function PostMessageToControl(ByVal ctl As Control, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean

        Try

            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region " Properties "
    ''' <summary>
    ''' Wraps InputPanel.Enabled, which shows or hides the soft input panel. The getter reads the
    ''' panel's live state, so it also reflects changes made elsewhere.
    ''' </summary>
    Public Property InputPanel() As Boolean
        Get
            Return mInputPanel.Enabled
        End Get
        Set(ByVal Value As Boolean)
            mInputPanel.Enabled = Value
            mSipDefined = True
        End Set
    End Property
#End Region

#Region " WinAPI functions "

    ''' <summary>
    ''' Packs the fields the way the Windows CTL_CODE macro does: device type from bit 16 up, access
    ''' at bit 14, function at bit 2 and method in the low two bits.
    ''' </summary>
    Private Function CTL_CODE(ByVal DeviceType As Integer, _
                              ByVal [Func] As Integer, _
                              ByVal Method As Integer, _
                              ByVal Access As Integer) As Integer
        Return DeviceType << 16 Or _
               Access << 14 Or _
               [Func] << 2 Or _
               Method
    End Function

    Public Function SoftReset() As Integer
        Dim bytesReturned As Integer = 0

        ' Traced: &H101 << 16 gives &H1010000, 15 << 2 gives &H3C, and the zero method and access
        ' add nothing, so the code is &H101003C.
        Dim IOCTL_HAL_REBOOT As Integer = CTL_CODE(FILE_DEVICE_HAL, _
               15, METHOD_BUFFERED, FILE_ANY_ACCESS)

        Return KernelIoControl(IOCTL_HAL_REBOOT, IntPtr.Zero, 0, _
                                IntPtr.Zero, 0, bytesReturned)
    End Function

    ''' <summary>
    ''' On an exception this returns 0, the same value the native MessageBeep returns when it fails.
    ''' </summary>
    Public Function MessageBeep(ByVal wType As Integer) As Integer
        Try
            Return dzMessageBeep(wType)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' If the native call throws, the empty Catch lets the function end and return the Integer
    ''' default of 0.
    ''' </summary>
    Public Function GetTickCount() As Integer
        Try
            Return dzGetTickCount()
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Passing True for fUpdate asks for fresh values instead of cached ones. A 0 returned after an
    ''' exception looks the same to callers as a real zero byte.
    ''' </summary>
    Public Function GetACLineStatus() As Integer
        Dim ps As New SPS
        Try
            GetSystemPowerStatus(ps, True)
            Return ps.b1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Makes its own native query, so calling this right after GetACLineStatus may read a different
    ''' snapshot.
    ''' </summary>
    Public Function GetBatteryLifePercent() As Integer
        Dim ps As New SPS
        Try
            GetSystemPowerStatus(ps, True)
            Return ps.b3
        Catch ex As Exception
            Return 0
        End Try
    End Function


#End Region

#Region " IDisposable "
    ''' <summary>
    ''' Releases the InputPanel, the only disposable object the class creates.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        mInputPanel.Dispose()
    End Sub
#End Region

End Class
