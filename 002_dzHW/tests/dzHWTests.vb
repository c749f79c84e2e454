Imports System.IO
Imports Xunit

''' <summary>002_dzHW's dzHW: the shared tests, and the input panel and soft reset of the device.</summary>
Public Class dzHWTests
    Inherits SharedHardwareTests

    ''' <summary>
    ''' Called from the base constructor, so each test gets a fresh 002_dzHW object.
    ''' </summary>
    Protected Overrides Function NewHardware() As Object
        Return New Global.dzHW.dzHW
    End Function

    <Fact>
    Public Sub InputPanelShowsAndHidesTheKeyboard()
        hw.InputPanel = True
        Assert.True(hw.InputPanel)
        hw.InputPanel = False
        Assert.False(hw.InputPanel)
    End Sub

    <Fact>
    Public Sub SoftResetAsksTheHalToReboot()
        ' The log file lies in the test's folder and does not exist before the call. The code it
        ' must contain is checked as literal text.
        Environment.SetEnvironmentVariable("DZHW_HAL_LOG", TestFile("hal.log"))
        Assert.NotEqual(0, CInt(hw.SoftReset()))
        Assert.Contains("0x0101003C", File.ReadAllText(TestFile("hal.log")))
    End Sub

    <Fact>
    Public Sub DisposeReleasesTheInputPanel()
        hw.InputPanel = True
        ' hw is still used after Dispose, and InputPanel must then read False.
        hw.Dispose()
        Assert.False(hw.InputPanel)
    End Sub
End Class
