Imports System.IO
Imports Xunit

''' <summary>003_dzHWdesktop's dzHW: the shared tests, and what reads fixed values by design.</summary>
Public Class dzHWdesktopTests
    Inherits SharedHardwareTests

    Protected Overrides Function NewHardware() As Object
        ' Called from the base constructor, so each test gets a fresh 003_dzHWdesktop object.
        Return New Global.dzHWdesktop.dzHW
    End Function

    <Fact>
    Public Sub InputPanelReadsFalseByDesign()
        ' The set is accepted without error but does not change what is read.
        hw.InputPanel = True
        Assert.False(hw.InputPanel)
    End Sub

    <Fact>
    Public Sub SoftResetReturnsZeroAndAsksNothingByDesign()
        Environment.SetEnvironmentVariable("DZHW_HAL_LOG", TestFile("hal.log"))
        Assert.Equal(0, CInt(hw.SoftReset()))
        ' With the log path set, the file must still not exist after SoftReset.
        Assert.False(File.Exists(TestFile("hal.log")))
    End Sub
End Class
