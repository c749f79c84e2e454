Imports System.IO
Imports System.Threading
Imports Xunit

''' <summary>
''' The tests that both dzHW libraries share, run on the dzHW that NewHardware makes, against windows
''' that the test opens under Xvfb (xmessage) and a power-supply folder that the test writes.
''' </summary>
Public MustInherit Class SharedHardwareTests
    Implements IDisposable

    ''' <summary>
    ''' WM_USER (&amp;H400) is the first Windows message number left free for programs. The tests
    ''' post it so that no system meaning is attached to the message.
    ''' </summary>
    Private Const WM_USER As Integer = &H400
    ''' <summary>
    ''' Holds each xmessage process that OpenWindow starts. Dispose kills them all, so no test
    ''' window stays open after its test.
    ''' </summary>
    Private ReadOnly windows As New List(Of Process)
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own folder, and the GUID
    ''' name keeps those folders apart.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    ''' <summary>
    ''' Declared as Object, so every call on hw is late bound. The member is looked up by name at
    ''' run time on whichever type NewHardware returns.
    ''' </summary>
    Protected ReadOnly hw As Object

    Protected Sub New()
        ' This runs in the base constructor, before the derived class's constructor body. An
        ' override of NewHardware must not rely on fields that the derived class sets.
        hw = NewHardware()
        Directory.CreateDirectory(folder)
    End Sub

    Protected MustOverride Function NewHardware() As Object

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In windows
            ' Kill is called on every process, including any whose window never showed.
            p.Kill()
        Next
        ' The recursive delete also removes subfolders that tests create, such as AC and BAT0.
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>A file of the test's own, in a folder that the test removes at its end.</summary>
    Protected Function TestFile(ByVal name As String) As String
        ' Name may hold a subpath such as "AC/type", which Path.Combine keeps below the folder.
        Return Path.Combine(folder, name)
    End Function

    ''' <summary>Opens a window with that title and class (WM_CLASS name) and waits until it shows.</summary>
    Private Function OpenWindow(ByVal windowClass As String) As String
        ' Adding the test assembly's name keeps the title from matching other windows on the
        ' display. The message text is the class name itself.
        Dim title As String = windowClass & " " & GetType(SharedHardwareTests).Assembly.GetName().Name
        windows.Add(Process.Start("xmessage", String.Format("-name {0} -title ""{1}"" {0}", windowClass, title)))
        ' Polls at most 100 times, 50 ms apart (about 5 s). Found windows make xwininfo's output
        ' start with a newline and "xwininfo". After a timeout the title is still returned, and
        ' the caller's asserts fail.
        For i As Integer = 1 To 100
            If Run("xwininfo", "-name """ & title & """").StartsWith(vbLf & "xwininfo") Then Exit For
            Thread.Sleep(50)
        Next
        Return title
    End Function

    ''' <summary>The titles of the top-level windows, topmost first.</summary>
    Private Function Stacking() As List(Of String)
        Dim titles As New List(Of String)
        ' Takes the text between the first pair of quotes on each line as the window name. Lines
        ' without a quote are skipped.
        For Each line As String In Run("xwininfo", "-root -children").Split(CChar(vbLf))
            If line.Contains("""") Then titles.Add(line.Split(""""c)(1))
        Next
        Return titles
    End Function

    ''' <summary>
    ''' Starts a program without the shell and returns only its standard output. Standard error is
    ''' redirected, so error text stays out of the test output.
    ''' </summary>
    Private Shared Function Run(ByVal program As String, ByVal args As String) As String
        Dim info As New ProcessStartInfo(program, args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Using p As Process = Process.Start(info)
            ' Output is read to the end before WaitForExit, so a full output pipe cannot block the
            ' child.
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    <Fact>
    Public Sub BringWindowToFrontRaisesTheWindowWithThatTitle()
        Dim lower As String = OpenWindow("dzhwtitlelow")
        Dim upper As String = OpenWindow("dzhwtitleup")
        ' Each Stacking call runs xwininfo again. Opened later, upper should start above lower.
        Assert.True(Stacking().IndexOf(upper) < Stacking().IndexOf(lower))
        Assert.True(hw.BringWindowToFront(lower))
        Assert.True(Stacking().IndexOf(lower) < Stacking().IndexOf(upper))
        ' A title that matches no window gives False rather than an exception.
        Assert.False(hw.BringWindowToFront("no such window"))
    End Sub

    <Fact>
    Public Sub BringWindowToFrontCRaisesTheWindowOfThatClass()
        Dim lower As String = OpenWindow("dzhwclasslow")
        Dim upper As String = OpenWindow("dzhwclassup")
        Assert.True(hw.BringWindowToFrontC("dzhwclasslow"))
        Assert.True(Stacking().IndexOf(lower) < Stacking().IndexOf(upper))
        Assert.False(hw.BringWindowToFrontC("nosuchclass"))
    End Sub

    <Fact>
    Public Sub PostMessageQueuesToAWindowByTitleOrClass()
        Dim title As String = OpenWindow("dzhwpost")
        ' Both lookups, by title and by class, must find the same xmessage window.
        Assert.True(hw.PostMessageToWindow(title, WM_USER, 1, 2))
        Assert.True(hw.PostMessageToWindowC("dzhwpost", WM_USER, 1, 2))
        Assert.False(hw.PostMessageToWindow("no such window", WM_USER, 1, 2))
        Assert.False(hw.PostMessageToWindowC("nosuchclass", WM_USER, 1, 2))
    End Sub

    <Fact>
    Public Sub MessageBeepRingsTheBell()
        ' Any nonzero result counts as a ring.
        Assert.NotEqual(0, CInt(hw.MessageBeep(&H40)))
    End Sub

    <Fact>
    Public Sub GetTickCountCountsMillisecondsSinceTheSystemStarted()
        Dim first As Integer = hw.GetTickCount()
        Dim uptime As Double = Double.Parse(File.ReadAllText("/proc/uptime").Split(" "c)(0), Globalization.CultureInfo.InvariantCulture)
        ' Uptime is in seconds and is wrapped at 2^32 ms. Example: 12345.67 s gives 12345670 ms,
        ' so first must lie between 12344670 and 12346670.
        Assert.InRange(first - CInt(CLng(uptime * 1000) Mod &H100000000L), -1000, 1000)
        Thread.Sleep(200)
        ' After 200 ms of sleep the counter must have advanced 200 to 2000 ms.
        Assert.InRange(CInt(hw.GetTickCount()) - first, 200, 2000)
    End Sub

    ''' <summary>AC line and battery percent come from the folder; 255 where it says nothing.</summary>
    <Fact>
    Public Sub PowerStatusComesFromThePowerSupplyFolder()
        ' A process-wide setting. The folder is still empty here, so both values read 255.
        Environment.SetEnvironmentVariable("DZHW_POWER_SUPPLY", folder)
        Assert.Equal(255, CInt(hw.GetACLineStatus()))
        Assert.Equal(255, CInt(hw.GetBatteryLifePercent()))
        Directory.CreateDirectory(TestFile("AC"))
        ' The files end in a newline, so the library must ignore it when it reads "Mains" or "1".
        File.WriteAllText(TestFile("AC/type"), "Mains" & vbLf)
        File.WriteAllText(TestFile("AC/online"), "1" & vbLf)
        Directory.CreateDirectory(TestFile("BAT0"))
        File.WriteAllText(TestFile("BAT0/type"), "Battery" & vbLf)
        File.WriteAllText(TestFile("BAT0/capacity"), "42" & vbLf)
        Assert.Equal(1, CInt(hw.GetACLineStatus()))
        Assert.Equal(42, CInt(hw.GetBatteryLifePercent()))
        ' Same object, new file contents: the status is read again on each call.
        File.WriteAllText(TestFile("AC/online"), "0" & vbLf)
        Assert.Equal(0, CInt(hw.GetACLineStatus()))
    End Sub
End Class
