Imports System.IO
Imports System.Threading
Imports Microsoft.Win32

Namespace IB_Data_Feed.Tests
    <CollectionDefinition("1 Program")>
    Public Class ProgramCollection
    End Class

    ''' <summary>
    ''' The built program, the TWS stand-in and the chart stand-in as processes, as a user starts them,
    ''' in a kernel32 session of their own. The chart's "status" line is read back word by word.
    ''' </summary>
    Friend Class ProgramRun
        Implements IDisposable
        Friend Feed, Chart, Tws As Process
        Friend ReadOnly Port As Integer = FreePort()
        Friend TwsStarted As Date
        Private ReadOnly Session As String = "p" & Guid.NewGuid.ToString("N").Substring(0, 12)

        Friend Sub New(Args As String, WithTws As Boolean, ParamArray OpenWindows As String())
            SetIBRegistry("Socket", Port.ToString)
            For Each w As String In {"OpenFastTrade", "OpenFastSimTrade", "OpenQuad", "OpenOList", "OpenOTabs", "OpenAccount", "OpenOrders", "OpenPositions", "OpenAudio", "OpenAsk"}
                SetIBRegistry(w, CStr(OpenWindows.Contains(w)))
            Next
            ' Mono writes registry changes to disk about 3 s later; the program must read them now.
            Registry.CurrentUser.OpenSubKey(AppCommon.HKCUSubRoot & "IB").Flush()
            If WithTws Then StartTws()
            ' Under Mono a start now and then fails to open the display right after the single-instance
            ' check and ends at once: such a start is made again, as a user would.
            For i As Integer = 1 To 3
                Feed = StartProgram("IB_Data_Feed.exe", Args, Session)
                Feed.BeginOutputReadLine()
                If Not Feed.WaitForExit(5000) Then Exit For
            Next
            Chart = StartProgram("ChartStandIn.exe", "", Session)
        End Sub
        Friend Sub StartTws()
            Tws = StartProgram("TwsStandIn.exe", Port.ToString & " market.txt", "")
            Tws.BeginOutputReadLine()
            Assert.True(Listening(Port), "the TWS stand-in did not start")
            TwsStarted = Now
        End Sub

        ''' <summary>The chart stand-in's status line as name -> value ("status", "connected", "second", ...).</summary>
        Friend Function Status() As Dictionary(Of String, String)
            Chart.StandardInput.WriteLine("status")
            Dim line As String
            Do
                line = Chart.StandardOutput.ReadLine()
            Loop Until line Is Nothing OrElse line.StartsWith("SMIBO")
            Dim w As String() = line.Replace(";", "").Split(" "c)
            Dim d As New Dictionary(Of String, String)
            For i As Integer = 0 To w.Length - 2
                d(w(i)) = w(i + 1)
            Next
            Return d
        End Function
        Friend Function WaitStatus(Condition As Func(Of Dictionary(Of String, String), Boolean), Seconds As Double) As Boolean
            Return WaitUntil(Function() Condition(Status()), Seconds)
        End Function
        Friend Sub Command(Name As String)
            Chart.StandardInput.WriteLine("cmd " & Name)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            On Error Resume Next
            ' Ended as a user would, so the shared memory of the session goes away with its holders.
            If Not Feed.HasExited Then Command("EndApp")
            Chart.StandardInput.WriteLine("quit")
            Feed.WaitForExit(15000)
            Chart.WaitForExit(5000)
            For Each p As Process In {Feed, Chart, Tws}
                If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
            Next
        End Sub
    End Class

    <Collection("1 Program")>
    Public Class ProgramTests

        ''' <summary>The feed starts before TWS, connects, takes TWS's clock, and reconnects after TWS was gone.</summary>
        <Fact>
        Public Sub StartConnectsTakesTheTwsClockAndReconnects()
            Using r As New ProgramRun("", False)
                Assert.True(r.WaitStatus(Function(s) s("start") = "4" AndAlso s("status") = "2", 30), "no start status")
                r.StartTws()
                Assert.True(r.WaitStatus(Function(s) s("status") = "3" AndAlso s("connected") <> "0" AndAlso s("open") <> "0", 60), "not connected")
                ' The market file's clock starts at 10:15:00 New York time.
                Assert.InRange(CInt(r.Status()("second")), 36900, 36902 + (Now - r.TwsStarted).TotalSeconds)
                r.Tws.Kill()
                Assert.True(r.WaitStatus(Function(s) s("status") = "0" AndAlso s("connected") = "0", 15), "disconnect not shown")
                r.StartTws()
                Assert.True(r.WaitStatus(Function(s) s("status") = "3" AndAlso s("connected") <> "0", 75), "not reconnected")
            End Using
        End Sub

        ''' <summary>EndApp saves the open windows (the restored Bid Ask, the Audio Log opened now), writes the day's log; the connect cleared old logs.</summary>
        <Fact>
        Public Sub EndAppSavesRestoredWindowsAndWritesTheLog()
            Dim dir As String = Path.Combine(Path.GetTempPath, "feedlogs" & Guid.NewGuid.ToString("N")) & "/"
            Directory.CreateDirectory(dir)
            File.WriteAllText(dir & "old.log", "")
            File.SetLastWriteTime(dir & "old.log", Now.AddDays(-3))
            File.WriteAllText(dir & "new.log", "")
            Dim lf As String = AppCommon.RegPathApproot & "DayTrade\HLAlerts"
            Registry.SetValue(lf, "LF", dir)
            Registry.CurrentUser.OpenSubKey(AppCommon.HKCUSubRoot & "DayTrade\HLAlerts").Flush()
            Try
                Using r As New ProgramRun("", True, "OpenAsk")
                    Assert.True(r.WaitStatus(Function(s) s("status") = "3", 45), "not connected")
                    r.Command("ShowFocusAudioLog")
                    r.Command("EndApp")
                    Assert.True(r.Feed.WaitForExit(15000), "EndApp did not end the program")
                End Using
            Finally
                Registry.CurrentUser.OpenSubKey(AppCommon.HKCUSubRoot & "DayTrade\HLAlerts", True).DeleteValue("LF")
            End Try
            Assert.False(File.Exists(dir & "old.log"))
            Assert.True(File.Exists(dir & "new.log"))
            Dim log As String = File.ReadAllText(Directory.GetFiles(dir, "tg*IBdata.log").Single)
            Assert.Contains("Starting", log)
            Assert.Contains("Shutting down", log)
            Assert.Equal("True", ProgramRegistry("OpenAsk"))
            Assert.Equal("True", ProgramRegistry("OpenAudio"))
            Assert.Equal("False", ProgramRegistry("OpenQuad"))
            Directory.Delete(dir, True)
        End Sub

        ''' <summary>The feed beats every 5 s and ends itself about 20 s after the chart stops.</summary>
        <Fact>
        Public Sub FeedEndsItselfWhenTheChartStops()
            Using r As New ProgramRun("", False)
                Assert.True(r.WaitStatus(Function(s) s("tick100") <> "0", 15), "no heartbeat")
                Dim t As Long = CLng(r.Status()("tick100"))
                Assert.True(r.WaitStatus(Function(s) CLng(s("tick100")) > t, 10), "heartbeat stopped")
                Dim sw As Stopwatch = Stopwatch.StartNew
                r.Chart.StandardInput.WriteLine("quit")
                Assert.True(r.Feed.WaitForExit(40000), "the feed did not end")
                Assert.InRange(sw.Elapsed.TotalSeconds, 15, 40)
            End Using
        End Sub

        ''' <summary>With -test- the Test button shows; pressing it runs the market clock each second from the open.</summary>
        <Fact>
        Public Sub TestButtonRunsTheMarketClock()
            Using r As New ProgramRun("-test-", True)
                Assert.True(r.WaitStatus(Function(s) s("status") = "3" AndAlso s("open") <> "0", 45), "not connected")
                ' The designer puts the button beyond the window's right edge: widen the window, then click it.
                Dim x As Process = Process.Start(New ProcessStartInfo("xdotool", "search --sync --name ""^IB Data Feed for TG$"" windowsize %1 600 120 sleep 1 mousemove --window %1 525 72 click 1") With {.UseShellExecute = False})
                Assert.True(x.WaitForExit(15000) AndAlso x.ExitCode = 0, "no window to click")
                Thread.Sleep(1500)
                Dim a As Integer = CInt(r.Status()("second"))
                Thread.Sleep(3000)
                Dim b As Dictionary(Of String, String) = r.Status()
                Assert.InRange(CInt(b("second")) - a, 2, 4)
                Assert.NotEqual("0", b("open"))
            End Using
        End Sub

        ''' <summary>
        ''' A registry value as the program left it: Mono caches the registry per application domain,
        ''' so a new domain reads the file the program wrote.
        ''' </summary>
        Private Shared Function ProgramRegistry(Name As String) As String
            Dim d As AppDomain = AppDomain.CreateDomain("registry", Nothing, New AppDomainSetup With {.ApplicationBase = Dir})
            d.SetData("name", Name)
            d.DoCallBack(AddressOf ReadIB)
            ProgramRegistry = CStr(d.GetData("value"))
            AppDomain.Unload(d)
        End Function
        Private Shared Sub ReadIB()
            AppDomain.CurrentDomain.SetData("value", Registry.GetValue(AppCommon.RegPathApproot & "IB", CStr(AppDomain.CurrentDomain.GetData("name")), ""))
        End Sub
    End Class
End Namespace

Namespace IB_Data_Feed.Tests
    <Collection("2 Feed")>
    Public Class MainWindowTests
        Private ReadOnly F As Feed
        Public Sub New(f As Feed)
            Me.F = f
        End Sub

        ''' <summary>The chart's ShowWindows brings back the hidden status window with its times, and the feed summary.</summary>
        <Fact>
        Public Sub ShowWindowsShowsTheStatusWindow()
            F.Ui(Sub() F.Main.Hide())
            F.Command(CommandCodes.ShowWindows)
            Assert.True(F.WaitFor(Function() F.Main.Visible AndAlso ShowDataVisible, 10), "windows not shown")
            Assert.StartsWith("Times ", F.Ui(Function() F.Main.lblTime.Text))
            F.Ui(Sub() Application.OpenForms.OfType(Of frmShowData).Single.Close())
        End Sub
    End Class
End Namespace
