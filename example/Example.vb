' Does the host's part for the two dzHW libraries: makes each library's dzHW, calls every public
' member and prints what it returns, then disposes it.
' Arguments: the title and the class of a window to look for.
Module Example
    Private Const WM_USER As Integer = &H400
    Private Const MB_OK As Integer = &H0

    Sub Main(ByVal args() As String)
        Dim title As String = If(args.Length > 0, args(0), "")
        Dim windowClass As String = If(args.Length > 1, args(1), "")
        Report("002_dzHW (Windows CE)", New dzHW.dzHW, title, windowClass)
        Report("003_dzHWdesktop (desktop Windows)", New dzHWdesktop.dzHW, title, windowClass)
    End Sub

    ' The two libraries share their members but no type, so hw is called late bound.
    Private Sub Report(ByVal part As String, ByVal hw As Object, ByVal title As String, ByVal windowClass As String)
        Console.WriteLine(part)
        Console.WriteLine("  BringWindowToFront(""{0}""): {1}", title, hw.BringWindowToFront(title))
        Console.WriteLine("  BringWindowToFrontC(""{0}""): {1}", windowClass, hw.BringWindowToFrontC(windowClass))
        Console.WriteLine("  PostMessageToWindow(""{0}"", WM_USER, 1, 2): {1}", title, hw.PostMessageToWindow(title, WM_USER, 1, 2))
        Console.WriteLine("  PostMessageToWindowC(""{0}"", WM_USER, 1, 2): {1}", windowClass, hw.PostMessageToWindowC(windowClass, WM_USER, 1, 2))
        hw.InputPanel = True
        Console.WriteLine("  InputPanel after setting True: {0}", hw.InputPanel)
        hw.InputPanel = False
        Console.WriteLine("  InputPanel after setting False: {0}", hw.InputPanel)
        Console.WriteLine("  SoftReset: {0}", hw.SoftReset())
        Console.WriteLine("  MessageBeep(MB_OK): {0}", hw.MessageBeep(MB_OK))
        Console.WriteLine("  GetTickCount: {0}", hw.GetTickCount())
        Console.WriteLine("  GetACLineStatus: {0}", hw.GetACLineStatus())
        Console.WriteLine("  GetBatteryLifePercent: {0}", hw.GetBatteryLifePercent())
        hw.Dispose()
    End Sub
End Module
