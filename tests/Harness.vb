Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Microsoft.Win32
Imports Xunit.Abstractions
Imports Xunit.Sdk

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("IB_Data_Feed.Tests.ByName", "IB_Data_Feed.Tests")>

Namespace IB_Data_Feed.Tests

    ''' <summary>
    ''' Runs the test collections in the order of their names: the programs started as processes
    ''' ("1 ...") before the feed started inside this process ("2 Feed"), which maps the same names.
    ''' </summary>
    Public Class ByName
        Implements ITestCollectionOrderer
        Public Function OrderTestCollections(collections As IEnumerable(Of ITestCollection)) As IEnumerable(Of ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
            Return collections.OrderBy(Function(c) c.DisplayName)
        End Function
    End Class

    ''' <summary>
    ''' Paths of the built programs and a free port for a TWS stand-in.
    ''' </summary>
    Friend Module Stage
        Friend ReadOnly Dir As String = Path.GetDirectoryName(GetType(Stage).Assembly.Location)

        Friend Function FreePort() As Integer
            Dim l As New TcpListener(IPAddress.Loopback, 0)
            l.Start()
            FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
            l.Stop()
        End Function

        ''' <summary>
        ''' Starts a built program of this folder under Mono, in its own kernel32 session.
        ''' </summary>
        Friend Function StartProgram(Exe As String, Args As String, Session As String) As Process
            Dim si As New ProcessStartInfo("mono", """" & Path.Combine(Dir, Exe) & """ " & Args) With {
                .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True,
                .WorkingDirectory = Dir}
            si.EnvironmentVariables("KERNEL32_SESSION") = Session
            si.EnvironmentVariables("MONO_IOMAP") = "all"
            Return Process.Start(si)
        End Function

        ''' <summary>
        ''' Waits until a started server listens on the port (a loaded machine may take seconds).
        ''' </summary>
        Friend Function Listening(Port As Integer) As Boolean
            Return WaitUntil(Function()
                                 Try
                                     Using c As New TcpClient("127.0.0.1", Port)
                                     End Using
                                     Return True
                                 Catch
                                     Return False
                                 End Try
                             End Function, 20)
        End Function

        Friend Sub SetIBRegistry(Name As String, Value As String)
            My.Computer.Registry.SetValue(AppCommon.RegPathApproot & "IB", Name, Value)
        End Sub

        ''' <summary>
        ''' Polls a condition until it holds or the time runs out.
        ''' </summary>
        Friend Function WaitUntil(Condition As Func(Of Boolean), Seconds As Double) As Boolean
            Dim sw As Stopwatch = Stopwatch.StartNew
            Do
                If Condition() Then Return True
                Thread.Sleep(200)
            Loop While sw.Elapsed.TotalSeconds < Seconds
            Return Condition()
        End Function
    End Module

    <CollectionDefinition("2 Feed")>
    Public Class FeedCollection
        Implements ICollectionFixture(Of Feed)
    End Class

    ''' <summary>
    ''' The program as its start joins it, inside this process: frmMain (whose constructor runs
    ''' ServerStart) on its own UI thread with a message loop, the TWS stand-in on the shipped market
    ''' file, and this class acting as the charting program on the shared memory.
    ''' </summary>
    Public Class Feed
        Implements IDisposable
        Friend Tws As Process
        Friend Port As Integer
        Friend Main As frmMain
        Private ReadOnly UiThread As Thread
        Private ReadOnly Alive As Timer
        ' The chart's request block in SMIBI, as Requests.vb reads it.
        Friend Const StockArea As Integer = 30
        Friend Const MaxStocks As Integer = 20
        Friend Const StockAreaLength As Integer = 6 * MaxStocks + 1
        Friend Const BarArea As Integer = StockArea + StockAreaLength
        Friend Const BarAreaLength As Integer = 7 * MaxStocks + 1
        Friend Const HawkArea As Integer = BarArea + BarAreaLength

        Public Sub New()
            Port = FreePort()
            Tws = StartProgram("TwsStandIn.exe", Port.ToString & " market.txt", "")
            Tws.BeginOutputReadLine()
            Assert.True(Listening(Port), "the TWS stand-in did not start")
            SetIBRegistry("Socket", Port.ToString)
            For Each w As String In {"OpenFastTrade", "OpenFastSimTrade", "OpenQuad", "OpenOList", "OpenOTabs", "OpenAccount", "OpenOrders", "OpenPositions", "OpenAudio", "OpenAsk"}
                SetIBRegistry(w, "False")
            Next
            Dim ready As New ManualResetEvent(False)
            UiThread = New Thread(Sub()
                                      Main = Form(Of frmMain)()
                                      Dim h As IntPtr = Main.Handle
                                      ready.Set()
                                      Application.Run(Main)
                                  End Sub)
            UiThread.SetApartmentState(ApartmentState.STA)
            UiThread.IsBackground = True
            UiThread.Start()
            ready.WaitOne()
            ' The chart: sizes, pointers and an alive byte that changes every second.
            Ui(Sub()
                   With AppSharedMemory.SMIBI
                       .WriteByte(MaxStocks, 2)
                       .WriteInt32(BarArea, 17)
                       .WriteInt32(HawkArea, 21)
                       .WriteByte(5, 3)
                   End With
               End Sub)
            Alive = New Timer(Sub() Ui(Sub() AppSharedMemory.SMIBI.WriteByte(CByte((AppSharedMemory.SMIBI.GetByte(1) + 1) Mod 256), 1)), Nothing, 0, 1000)
            Assert.True(WaitFor(Function() TWSConnected AndAlso MarketOpen, 60), "the feed did not connect to the TWS stand-in")
        End Sub

        ''' <summary>
        ''' Runs code on the program's UI thread, where its forms and timers live.
        ''' </summary>
        Friend Sub Ui(a As Action)
            Main.Invoke(a)
        End Sub
        Friend Function Ui(Of T)(f As Func(Of T)) As T
            Return CType(Main.Invoke(f), T)
        End Function
        ''' <summary>
        ''' The program's default instance of a form (My.Forms), the one its own code names: call inside Ui.
        ''' </summary>
        Friend Shared Function Form(Of T As Form)() As T
            Dim forms As Object = GetType(frmMain).Assembly.GetType("My.MyProject").GetProperty("Forms", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
            Return CType(forms.GetType.GetProperty(GetType(T).Name).GetValue(forms), T)
        End Function
        ''' <summary>Raises a control's event through its protected On... method, as a click or key would.</summary>
        Friend Shared Sub Raise(c As Control, Name As String, e As EventArgs)
            c.GetType.GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
        End Sub
        Friend Function WaitFor(Condition As Func(Of Boolean), Seconds As Double) As Boolean
            Return WaitUntil(Function() Ui(Condition), Seconds)
        End Function

        ''' <summary>
        ''' Sends a command byte as the chart does; the same command twice needs another value between.
        ''' </summary>
        Friend Sub Command(c As CommandCodes)
            If Ui(Function() AppSharedMemory.SMIBI.GetByte(13)) = c Then
                Ui(Sub() AppSharedMemory.SMIBI.WriteByte(0, 13))
                Thread.Sleep(1500)
            End If
            Ui(Sub() AppSharedMemory.SMIBI.WriteByte(c, 13))
            Thread.Sleep(1500)
        End Sub

        ''' <summary>
        ''' Writes a comma list into an area, its version byte at the end and in the 9..14 block.
        ''' </summary>
        Friend Sub WriteArea(Area As Integer, Length As Integer, Body As String, VersionOffset As Integer)
            Ui(Sub()
                   With AppSharedMemory.SMIBI
                       Dim v As Byte = CByte(.GetByte(VersionOffset) Mod 127 + 1)
                       .WriteString(Left(Body & Space(Length), Length - 1), Area)
                       .WriteByte(v, Area + Length - 1)
                       .WriteByte(v, VersionOffset)
                   End With
               End Sub)
        End Sub
        Friend Sub Stocks(ParamArray Codes As String())
            WriteArea(StockArea, StockAreaLength, String.Join(",", Codes), 9)
        End Sub
        Friend Sub CurrentStock(Code As String)
            Ui(Sub()
                   AppSharedMemory.SMIBI.WriteString(Left(Code & Space(5), 5), 25)
                   AppSharedMemory.SMIBI.WriteByte(CByte(AppSharedMemory.SMIBI.GetByte(11) Mod 254 + 1), 11)
               End Sub)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            On Error Resume Next
            Alive.Dispose()
            Tws.Kill()
            Registry.CurrentUser.OpenSubKey(AppCommon.HKCUSubRoot & "IB", True).DeleteValue("Socket")
        End Sub
    End Class
End Namespace
