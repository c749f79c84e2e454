' Stand-in for the device framework's Microsoft.WindowsCE.Forms, which is not to be had off the
' device. InputPanel stands for the on-screen keyboard: it keeps whether the keyboard is shown.
Public Class InputPanel
    Implements IDisposable

    Private mEnabled As Boolean

    ''' <summary>
    ''' True while the on-screen keyboard is shown. Setting it shows or hides the keyboard.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            Return mEnabled
        End Get
        Set(ByVal Value As Boolean)
            mEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Releases the keyboard, which is hidden from then on.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mEnabled = False
    End Sub
End Class
