' Holds the shared state and wiring for a process that drives an IBApi EClient and exchanges data
' with AppSharedMemory blocks. ReadWSGIBRegistry must set MaxStockCodes before InitCommonObjects
' builds the managers, links them to one another and to their shared-memory offsets, and loads the
' color palette. ConnectToIBAccount then connects, reads the rest of the registry, reopens the
' windows saved by EndApp and starts HaveAccountAndUT once. MainOneSecondEvent runs every second:
' it retries the connection every 30 seconds, advances the market clock between TimeUpdateMarket
' calls, throttles position requests, drains whatever the Requests object reports and drives the
' option and subscription managers. Keystrokes, speech text and stock-code changes go out as small
' slots in SMHP, each with a rolling counter that changes on every write.
Imports IBApi
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows.Forms
Namespace IB_Data_Feed
Friend Module AppCommon
    Friend Const DefaultPrimaryExchange As String = "ISLAND"
    Friend Const DefaultExchange As String = "SMART"
    Friend Const DefaultCurrency As String = "USD"
    Public Const HKCURegKeyBase As String = "HKEY_CURRENT_USER\"
    Public Const HKCUSubRoot As String = "Software\ZalroRa\"
    Public Const RegPathApproot As String = HKCURegKeyBase & HKCUSubRoot
    ''' <summary>
    ''' Stock codes are written to shared memory as exactly five characters, space-padded by
    ''' SendStockCodeChange and SendStockCodeMini, with their change counter byte placed right after
    ''' them at HMLStockCode + 5 and HMLMiniCode + 5.
    ''' </summary>
    Friend Const MaxStockCodeLength As Integer = 5
    Friend Const HBarRequestLength As Integer = 7
    Friend Const NoListenerMilliseconds As Integer = 20000
    Friend Const WM_MenuChar As Int32 = &H120
    Friend Const MinColWidth As Integer = 5
    Friend Const StatusBarHeight As Integer = 20
    Friend Const GridTextRedGB As Integer = 32
    Friend Const CByte0 As Byte = 0
    Friend Const CByte1 As Byte = 1
    ''' <summary>
    ''' 253 is the same ceiling that the change counters in SendStockCodeChange, SendStockCodeMini
    ''' and SendSpeech test before they wrap.
    ''' </summary>
    Friend Const CByte253 As Byte = 253
    Friend Const WSGFAProfile As String = "MIRINOR"
    Friend Const FAMarker As String = "+"

    Friend AutoMode As Boolean
    ''' <summary>
    ''' When TestMode is set, MainOneSecondEvent skips the reconnect and position logic and instead
    ''' runs a simulated clock that counts up from MarketOpenTime with the market forced open.
    ''' </summary>
    Friend TestMode As Boolean
    Friend TestAvailable As Boolean
    Friend DebugMode As Boolean
    Friend SilentMode As Boolean
    Friend DevMode As Boolean

    ''' <summary>
    ''' Starts as the local clock, is replaced by MarketTime on each TimeUpdateMarket call, and is
    ''' advanced by one second on each MainOneSecondEvent between those calls.
    ''' </summary>
    Friend MarketNow As DateTime = Now
    ''' <summary>
    ''' InitCommonObjects shifts this base by mintHoursDifference, so TimeUpdateMarket can subtract
    ''' it from a market-time date and still get a whole day count after truncation.
    ''' </summary>
    Friend JDateOffset As Date = #12/30/1899#
    ''' <summary>
    ''' Stays True until MinutesSinceStart reaches 2; while it is True, SetFocusFromRemote skips
    ''' SetAppFocus, WriteBackErrorMessage drops errors with negative IDs, and MinuteEvent does not
    ''' prune dormant option items.
    ''' </summary>
    Friend FirstMinute As Boolean = True
    ''' <summary>
    ''' MainOneSecondEvent counts this down once per second and sets HawkEagleReady when it reaches
    ''' zero, so Hawk list processing waits about 30 seconds after start.
    ''' </summary>
    Friend FirstSecondsCountdown As Integer = 30

    Friend ShowDataVisible As Boolean
    Friend OptionQuadVisible As Boolean
    Friend OptionListVisible As Boolean
    Friend OptionTabsVisible As Boolean
    Friend OptionDebugVisible As Boolean
    Friend OrdersDebugVisible As Boolean
    Friend PositionsVisible As Boolean
    Friend AccountsVisible As Boolean
    Friend OpenOrdersVisible As Boolean
    Friend BidAskVisible As Boolean
    Friend EagleVisible As Boolean
    Friend HawkVisible As Boolean
    Friend HawkEagleReady As Boolean
    Friend FastTradeVisible As Boolean
    Friend FastTradeConID As Integer
    Friend FastSimTradeVisible As Boolean
    Friend FastSimTradeConID As Integer
    Friend HermesVisible As Boolean
    Friend Const HermesUpDownContracts As Integer = 3
    Friend Const HermesMaxVolTrack As Integer = 12

    Friend StockDebugVisible As Boolean
    Friend BuySellSettingsVisible As Boolean
    Friend BuySellSettingsSPXVisible As Boolean
    Friend ErrorListVisible As Boolean
    Friend ATStatusVisible As Boolean
    Friend AudioLogVisible As Boolean
    Friend LogFolder As String

    Friend AccountSubscribed As Boolean
    Friend AccountDataReady As Boolean
    Friend AccountAlias As String
    Friend LastCashAvailable As Double
    Friend LastCashCurrency As String

    Friend MemberID As String

    Friend CurrentStockCode As String = "SPY"
    Friend ATLight As AutoTrader
    Friend ATMerge As AutoTrader
    Friend ATJefferson As AutoTrader

    ''' <summary>
    ''' The speech slot counter; SendSpeech keeps it in the range 1 to 254 so each new message
    ''' changes the byte at 980003.
    ''' </summary>
    Private mbytSpeechIndex As Byte
    ''' <summary>
    ''' Four fixed indices, 0 to 3, shared by the code that groups option contracts.
    ''' </summary>
    Friend Const COTM As Integer = 0
    Friend Const CITM As Integer = 1
    Friend Const PITM As Integer = 2
    Friend Const POTM As Integer = 3

    ''' <summary>
    ''' Set by GatherIBError and cleared by ProcessIBError once IBErrors is empty.
    ''' </summary>
    Friend HaveIBError As Boolean
    ''' <summary>
    ''' A first-in, first-out queue of IBError items: Add appends, and ProcessIBError always reads
    ''' and removes item 1, the oldest.
    ''' </summary>
    Friend IBErrors As Collection


    '********************GUI OPTIONS
    Friend OptionQuadFlash As Boolean
    Friend OptionBidAskMarkers As Boolean
    Friend OptionRolloverDays As Integer

    ''' <summary>
    ''' Source identifiers for option requests; APIDataType.Option and
    ''' OptionSourceFlags.FromFastSimTrade reuse these values, so the enum members and the constants
    ''' must keep the same numbers.
    ''' </summary>
    Friend Const QuadOFID As Integer = 1
    Friend Const HawkOFID As Integer = 2
    Friend Const TabsOFID As Integer = 3
    Friend Const FastOFID As Integer = 4
    Friend Const FastSimOFID As Integer = 5
    Friend Const PositionsOFID As Integer = 6
    Friend Enum APIDataType
        [Option] = HawkOFID
    End Enum
    Friend Enum OptionSourceFlags
        FromFastSimTrade = FastSimOFID
    End Enum
    Friend Const vbEsc As Char = ChrW(27)
#Region "Option Contract Requests"
    ''' <summary>
    ''' MainOneSecondEvent and MinuteEvent read these flags before calling the OSM pruning routines,
    ''' so pruning work is skipped for sources that hold no contracts.
    ''' </summary>
    Friend QuadHasContracts As Boolean
    Friend QuadContractCount As Integer
    Friend HawkHasContracts As Boolean
    Friend OptionTabsHasContracts As Boolean
    Friend PositionsHasContracts As Boolean
    Friend FastTradeHasContracts As Boolean
    Friend FastSimTradeHasContracts As Boolean
#End Region

    ''' <summary>
    ''' SendSpeech truncates text to this length before writing it.
    ''' </summary>
    Friend Const SpeechMaxLength As Integer = 250
    Friend Const FreshTradeTime As Integer = 20 * 60
    Friend Const TradeGettingOld As Integer = 8 * 60
    Friend Const OldTrade As Integer = 1

    Friend Const NoSkullOInt As Integer = 500
    Friend Const NoSkullVolume As Integer = 100
    Friend Const MinimumCountForQuadRequest As Integer = 20

    Friend MaxOptionDataActive As Integer
    Friend OptionDataActive As Integer
    Friend OptionXCount As Integer
    Friend BuyConfirmCount As Integer
    Friend CloseConfirmCount As Integer

    ''' <summary>
    ''' The products are computed as Double and converted to Integer constants, giving 4500 and
    ''' 9500.
    ''' </summary>
    Friend Const QuadLapseMilliseconds As Integer = (4.5 * 1000)
    Friend Const OptTabLapseMilliseconds As Integer = (9.5 * 1000)
    Friend Const FastTradeLapseMilliseconds As Integer = 12 * 1000

    Friend MinutesSinceStart As Integer
    '****************************************************** make a settable option for user
    Friend OptionWaitCount As Integer = 45
    ''' <summary>
    ''' These starting sizes are kept when the registry holds no value; OptionXSizeGet falls back to
    ''' 200 and 120 only when a stored value does not parse.
    ''' </summary>
    Friend OptionXHeight As Integer = 280
    Friend OptionXWidth As Integer = 143
    Friend MaxOptions As Integer = 60
    Friend MaxVolTrack As Integer = 3
    ''' <summary>
    ''' TimeUpdateMarket recomputes this on each minute event as 1.5 times MarketMinutes while the
    ''' market is open, and sets it to 0 otherwise.
    ''' </summary>
    Friend SkullLowVolume As Integer = 0
    ''' <summary>
    ''' InitCommonObjects fills both tick lists as comma-separated strings.
    ''' </summary>
    Friend GenericTicksStocks As String
    Friend GenericTicksOptions As String
#Region "Configurable Sizes"
    Friend BackFillCount As Integer
    ''' <summary>
    ''' ReadWSGIBRegistry sets this to 80, and InitCommonObjects derives StockMapSize and the HM
    ''' memory layout from it, so the registry read must come first or every offset collapses onto
    ''' memSCodes.
    ''' </summary>
    Friend MaxStockCodes As Integer
    ''' <summary>
    ''' Five bytes per stock code, matching MaxStockCodeLength.
    ''' </summary>
    Friend StockMapSize As Integer
    Friend MaxTicks As Integer
    Friend Const MaxTicksDefault As Integer = 500
#End Region
    ''' <summary>
    ''' The Unix epoch in UTC, set by TimeZoneOffsetInit; TimeToMarketTime and TimeUTCToMarketTime
    ''' add server seconds to it.
    ''' </summary>
    Friend epoch As DateTime

    ''' <summary>
    ''' Hours from UTC to market time, either -4 or -5, chosen once by TimeZoneOffsetInit from the
    ''' daylight-saving state at startup.
    ''' </summary>
    Dim mintHoursDifference As Integer
    Friend TimeZoneValid As Boolean
    Friend MarketTime As DateTime
    Friend MarketTimeUTC As DateTime
    Friend LastMarketTime As DateTime
    Friend MarketSeconds As Integer
    Friend MarketMinutes As Integer
    ''' <summary>
    ''' Seconds left before MainOneSecondEvent retries the connection and asks for the server time;
    ''' InitCommonObjects starts it at 2, a resync resets it to 30, and TimeUpdateMarket sets it to
    ''' the seconds left in the current minute.
    ''' </summary>
    Dim mintResyncCounter As Integer


    ''' <summary>
    ''' Set by the first TimeUpdateMarket call, which then sets MarketOpenSet so the session times
    ''' stay fixed for the rest of the run.
    ''' </summary>
    Friend MarketOpenTime As DateTime
    Friend MarketOpen As Boolean
    Friend MarketCloseTime As DateTime
    Friend MarketCloseTimeUTC As DateTime
    Friend MarketOpenSet As Boolean
    ''' <summary>
    ''' Set by TimeUpdateMarket when the open state flips, and cleared by MarketStateHasChanged.
    ''' </summary>
    Friend MarketStateChange As Boolean
    Friend PreMarketClearHistoryTest As Boolean
    Friend AfterMarket As Boolean
    Friend BeforeMarket As Boolean

    Friend Const HostIPAddressDefault As String = ""
    Friend Const HostSocketDefault As Integer = 7496

    Friend Const HostClientIDDefault As Integer = 0

    ''' <summary>
    ''' ReadWSGIBRegistry overwrites these; when HostLocal ends up True it forces the address back
    ''' to the empty default and the client ID to 0.
    ''' </summary>
    Friend HostIPAddress As String = HostIPAddressDefault
    Friend HostSocket As Integer = HostSocketDefault
    Friend HostClientID As Integer = 0
    Friend HostLocal As Boolean = True
    Friend AccessAccount As Boolean = False

    ''' <summary>
    ''' MainOneSecondEvent relies on the numeric order: it reconnects only while the status is below
    ''' IBActive, so Starting, which is 4, does not trigger a reconnect.
    ''' </summary>
    Friend Enum IBServerStatusCodes
        IBInactive = 0
        IBWrongVersion = 1
        IBConnected = 2
        IBActive = 3
        Starting = 4
    End Enum
    ''' <summary>
    ''' Position refresh state used by MainOneSecondEvent: NeedMoreUpdate plus its countdown delays
    ''' a refresh, and NeedUpdate fires reqPositions at most once every three market seconds while
    ''' the market is open.
    ''' </summary>
    Friend PositionsNeedUpdate As Boolean
    Friend PositionsNeedMoreUpdate As Boolean
    Friend PositionsMoreCountDown As Integer
    Friend LastPositionUpdateRequest As Integer
    Friend PositionsRequested As Boolean
    Friend LastPositionFilled As Integer
    Friend IBTWS As EClient
#Region "Managers"
    ''' <summary>
    ''' Each manager is created once by InitCommonObjects, which also wires the rTM, rBM and rHM
    ''' links between them; EndApp sets those links to Nothing during shutdown.
    ''' </summary>
    Friend RM As Requests
    Friend SM As SupplyManager
    Friend HM As StockHistoryManager
    Friend BM As StockBarManager
    Friend R2 As RTBFakeManager
    Friend TM As StockTickManager
    Friend HLM As HawkListManager

    Friend SCM As StockCodeManager
    Friend Const MaxOptionListMonths As Integer = 7
    Friend OLM As OptionListManager
    Friend OSM As OptionSnapManager
    Friend IBPM As PositionManager
    Friend IBAM As AccountManager
    Friend IBOM As OrderManager
    Friend OMS As OrderSettings
    Friend TG As TrackGems
#End Region
    ''' <summary>
    ''' Byte offsets into the SMHP block that this module writes directly; the stock-code, mini-code
    ''' and keyboard areas each follow their base offset as described in the sender routines.
    ''' </summary>
    Private Const HMLIBConnected As Integer = 3 'IB
    Private Const HMLMarketDate As Integer = 4 'IB
    Private Const HMLMarketSecond As Integer = 8 'IB
    Private Const HMLMarketIsOpen As Integer = 12 'IB
    Friend Const HMLTickCycles As Integer = 18 'IB
    Friend Const HMLTickCount As Integer = 19 'IB
    Friend Const HMLTickBase As Integer = 20
    Friend Const HMLStockCode As Integer = 1132 'IB
    ''' <summary>
    ''' Rolling change counter written right after the stock code, kept between 1 and 253.
    ''' </summary>
    Friend LastStockChangeCount As Byte = 0
    Friend Const HMLMiniCode As Integer = 1140 'IB
    Friend LastMiniChangeCount As Byte = 0
    ''' <summary>
    ''' Each keystroke slot holds three bytes: a 16-bit key code followed by one modifier byte.
    ''' </summary>
    Friend Const HMLKeyLength As Integer = 3
    Friend Const HMLKeyboardIndex As Integer = 1148 'IB
    Friend LastKeystrokeIndex As Byte = 0
    ''' <summary>
    ''' The keyboard ring uses slots 0 through 16, so 17 slots of three bytes each, starting at
    ''' HMLKeyboardIndex + 1.
    ''' </summary>
    Friend MaxKeyStrokeIndex As Byte = 16
    Friend LogOrdersOnChart As Boolean
    Friend OOC As OrdersOnCharts
    Friend IBBugLog As LogFile
    Friend DarkMode As Boolean
    Friend Running As Boolean
    Friend Const HMLRTBCycles As Integer = 1200
    Friend Const HMLRTBCount As Integer = 1201
    Friend Const HMLRTBBase As Integer = 1202

    Friend IBStatus As IBServerStatusCodes

    Friend ShuttingDown As Boolean

    Friend FirstSecondsDone As Boolean
    Friend TWSConnected As Boolean
    Friend LastKeyALTZ As Boolean
    Friend HawkEaglePossible As Boolean
    Friend HawkEnabled As Boolean

    Friend MyForeColor As System.Drawing.Color
    Friend MyBackColor As System.Drawing.Color
    Friend MyWarningBackColor As System.Drawing.Color
    Friend PriceColor As System.Drawing.Color
    Friend GridTextGreen As System.Drawing.Color
    Friend GridTextRed As System.Drawing.Color
    Friend GridBackGreen As System.Drawing.Color
    Friend GridBackRed As System.Drawing.Color
    Friend TimeGettingOldBack As System.Drawing.Color
    Friend TimeOLDBack As System.Drawing.Color
    Friend DarkBackColor As System.Drawing.Color = Drawing.Color.FromArgb(43, 60, 89)
    ''' <summary>
    ''' DarkModeColors copies one of these two colors into MyWarningBackColor depending on DarkMode.
    ''' </summary>
    Private ReadOnly WarningDarkBackColor As System.Drawing.Color = Drawing.Color.DarkOrange
    Private ReadOnly WarningBackColor As System.Drawing.Color = Drawing.Color.Yellow

    Friend BuyBackGreen As System.Drawing.Color = Drawing.Color.FromArgb(192, 255, 192)
    Friend BuyBackRed As System.Drawing.Color = Drawing.Color.FromArgb(255, 192, 192)
    Friend BlackRed As System.Drawing.Color = Drawing.Color.FromArgb(48, 0, 0)
    Friend BlackGreen As System.Drawing.Color = Drawing.Color.FromArgb(0, 48, 0)
    Friend SlightGreen As System.Drawing.Color = Drawing.Color.FromArgb(240, 255, 240)
    Friend SlightRed As System.Drawing.Color = Drawing.Color.FromArgb(255, 240, 240)
    Friend OTMCallColor As System.Drawing.Color = Drawing.Color.FromArgb(248, 255, 232)
    Friend OTMPutColor As System.Drawing.Color = Drawing.Color.FromArgb(255, 248, 232)
    Friend OTMDarkCallColor As System.Drawing.Color = Drawing.Color.FromArgb(7, 0, 23)

    Friend OTMDarkPutColor As System.Drawing.Color = Drawing.Color.FromArgb(0, 7, 23)
    Friend ErrorColor As System.Drawing.Color = System.Drawing.Color.LightPink

    ''' <summary>
    ''' Connects and, only when the returned client reports a server version above zero, completes
    ''' the account setup. Errors are passed over by On Error Resume Next, so a failed connect
    ''' simply leaves IBStatus unchanged, and MainOneSecondEvent will call this again within 30
    ''' seconds.
    ''' </summary>
    Friend Sub ConnectToIBAccount()
        On Error Resume Next
        Dim RKey As String
        ' IBTWS is read from MainForm after ConnectTWS returns, so it always refers to the client
        ' that MainForm used for this connect.
        MainForm.ConnectTWS(AppCommon.HostIPAddress, AppCommon.HostSocket, AppCommon.HostClientID)
        IBTWS = MainForm.m_api
        If IBTWS.ServerVersion > 0 Then
            RKey = AppCommon.HKCURegKeyBase & "Software\ZalroRa\IB"
            ' Reads MemberID and LogFolder, clears old logs and opens the bug log; LogFolder must
            ' be loaded here before HaveAccountAndUT builds the chart-marker file path from it.
            AppCommon.ReadWSGIBRegistryPartial()

            ' Comparison binds tighter than Or, so this reads as (HostClientID = 0) Or DevMode:
            ' the account buttons, account subscription and order keystrokes are enabled only for
            ' client ID 0 or in dev mode.
            AccessAccount = HostClientID = 0 Or DevMode

            AppCommon.IBStatus = AppCommon.IBServerStatusCodes.IBActive
            SM.SetStatus(AppCommon.IBServerStatusCodes.IBActive)
            IBTWS.reqCurrentTime()

            With MainForm
                .cmdReqAccountSummary.Visible = AccessAccount
                .cmdReqAccts.Visible = AccessAccount
                .cmdReqAllOpenOrders.Visible = AccessAccount
                .rTM = TM
                .rBM = BM
                .rHM = HM
            End With

            ' The window flags are read back as the strings "True" or "False" that EndApp writes
            ' with CStr, so any other stored value leaves that window closed.
            If My.Computer.Registry.GetValue(RKey, "OpenFastTrade", "") = "True" Then
                If FastTradeVisible = False Then
                    With FastTrade
                        .Display(False)
                        .rTM = TM
                        .rBM = BM
                    End With
                End If
            End If
            ' FastSimTrade is reopened only when FastTrade is not visible; because the FastTrade
            ' block runs first, FastTrade wins when both flags were saved as True, which keeps the
            ' two windows from being open at the same time.
            If My.Computer.Registry.GetValue(RKey, "OpenFastSimTrade", "") = "True" Then
                If FastSimTradeVisible = False Then
                    If FastTradeVisible = False Then

                        With FastSimTrade
                            .Display(False)
                            .rTM = TM
                            .rBM = BM
                        End With
                    End If
                End If
            End If
            If My.Computer.Registry.GetValue(RKey, "OpenQuad", "") = "True" Then
                If OptionQuadVisible = False Then
                    With frmOptionQuad
                        .Display(False)
                        .rTM = TM
                        .rBM = BM
                    End With
                End If
            End If
            If My.Computer.Registry.GetValue(RKey, "OpenOList", "") = "True" Then
                If OptionListVisible = False Then
                    With frmOptionList
                        .Display(False)
                        .rTM = TM
                        .rBM = BM
                    End With
                End If
            End If
            If My.Computer.Registry.GetValue(RKey, "OpenOTabs", "") = "True" Then
                If OptionTabsVisible = False Then
                    With frmOptionTabs
                        .Display(False)
                        .rTM = TM
                        .rBM = BM
                    End With
                End If
            End If
            If My.Computer.Registry.GetValue(RKey, "OpenAccount", "") = "True" Then
                If AccountsVisible = False Then frmAccount.Display(False)
            End If
            If My.Computer.Registry.GetValue(RKey, "OpenOrders", "") = "True" Then
                If OpenOrdersVisible = False Then frmOpenOrders.Display(False)
            End If
            If My.Computer.Registry.GetValue(RKey, "OpenPositions", "") = "True" Then
                If PositionsVisible = False Then frmPositions.Display(False, True)
            End If
            If My.Computer.Registry.GetValue(RKey, "OpenAudio", "") = "True" Then
                If AudioLogVisible = False Then frmAudioLog.Display(False)
            End If
            If My.Computer.Registry.GetValue(RKey, "OpenAsk", "") = "True" Then
                If BidAskVisible = False Then frmAsk.Display(False)
            End If
            ' A zero from RM.GetUT sends control back to RM.CheckRequestStatus; any other value
            ' finishes startup through HaveAccountAndUT, which StartupHasSizes can also call
            ' later.
            If RM.GetUT = 0 Then
                RM.CheckRequestStatus()
            Else
                If Running = False Then
                    HaveAccountAndUT()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A second path into HaveAccountAndUT, taken only once the connection is IBActive; the Running
    ''' flag makes whichever caller arrives first the only one that runs it.
    ''' </summary>
    Friend Sub StartupHasSizes()
        On Error Resume Next
        If AppCommon.IBStatus = AppCommon.IBServerStatusCodes.IBActive Then
            If Running = False Then
                HaveAccountAndUT()
            End If
        End If
    End Sub
    ''' <summary>
    ''' One-time startup after connection: it sets Running before doing any work, so repeated calls
    ''' from ConnectToIBAccount or StartupHasSizes return immediately.
    ''' </summary>
    Private Sub HaveAccountAndUT()
        On Error Resume Next
        If Running Then Exit Sub
        Running = True

        If IBBugLog.Ready Then IBBugLog.AddTimed("IB Account Ready")

        ' The account subscription starts only when AccessAccount was granted in
        ' ConnectToIBAccount.
        If AccessAccount Then IBAM.StartSubscription()
        OOC = New OrdersOnCharts
        ' The chart marker file is named per day, as tsyyMMddChart.dat in LogFolder. LogFolder
        ' must already be read, which ReadWSGIBRegistryPartial does during connect.
        OOC.FilePath = AppCommon.LogFolder & "ts" & Format(Now, "yyMMdd") & "Chart.dat"
        IBBugLog.AddTimed(OOC.FilePath & " has chart markers'")
    End Sub
    ''' <summary>
    ''' Shuts the application down once; ShuttingDown guards against re-entry and also stops the
    ''' connected work in MainOneSecondEvent.
    ''' </summary>
    Friend Sub EndApp()
        On Error Resume Next
        Dim RKey As String
        Dim NoStocks() As String
        If Not ShuttingDown Then
            ShuttingDown = True
            ' Window visibility is saved only when the session reached IBActive, so a run that
            ' never connected leaves the previous run's saved layout as it was.
            If AppCommon.IBStatus = AppCommon.IBServerStatusCodes.IBActive Then
                RKey = "HKEY_CURRENT_USER\Software\ZalroRa\IB"
                My.Computer.Registry.SetValue(RKey, "OpenFastTrade", CStr(FastTradeVisible))
                My.Computer.Registry.SetValue(RKey, "OpenFastSimTrade", CStr(FastSimTradeVisible))
                My.Computer.Registry.SetValue(RKey, "OpenQuad", CStr(OptionQuadVisible))
                My.Computer.Registry.SetValue(RKey, "OpenOList", CStr(OptionListVisible))
                My.Computer.Registry.SetValue(RKey, "OpenOTabs", CStr(OptionTabsVisible))
                My.Computer.Registry.SetValue(RKey, "OpenOrders", CStr(OpenOrdersVisible))
                My.Computer.Registry.SetValue(RKey, "OpenPositions", CStr(PositionsVisible))
                My.Computer.Registry.SetValue(RKey, "OpenAudio", CStr(AudioLogVisible))
                My.Computer.Registry.SetValue(RKey, "OpenAsk", CStr(BidAskVisible))
                My.Computer.Registry.SetValue(RKey, "OpenAccount", CStr(AccountsVisible))
            End If

            ' An array holding a single empty string is passed to clear the stock code list.
            NoStocks = {""}
            IBManager.UpdateStockCodes(NoStocks)


            AppSharedMemory.ServerEnd()

            ' The rTM, rBM and rHM links are set to Nothing on MainForm, RM, BM and R2 to break
            ' the references set up by InitCommonObjects.
            With MainForm
                .rTM = Nothing
                .rBM = Nothing
                .rHM = Nothing
                .Close()
            End With

            With RM
                .rTM = Nothing
                .rBM = Nothing
                .rHM = Nothing
            End With
            With BM
                .rTM = Nothing 'to break link
                .rHM = Nothing
            End With
            R2.rTM = Nothing
            IBTWS = Nothing
            Dim myReg As RegistryKey = Registry.CurrentUser
            Dim strPath As String = "HKEY_CURRENT_USER\Software\ZalroRa"
            Dim myKey As RegistryKey
            myKey = myReg.OpenSubKey(strPath)
            If Not myKey Is Nothing Then
                myKey.Close()
                myReg.DeleteSubKeyTree(strPath)
            End If
            If IBBugLog.Ready Then
                IBBugLog.AddTimed("Shutting down")
                IBBugLog.Flush()
            End If
            ' The day's chart marker file is deleted only when order logging on charts was
            ' enabled.
            If LogOrdersOnChart Then
                OOC.Delete()
            End If
            Application.Exit()
        End If

    End Sub

    ''' <summary>
    ''' Speaks and logs the text only while the audio log window is open; otherwise the message is
    ''' dropped.
    ''' </summary>
    Friend Sub AudioMessage(ByVal vstrMessage As String)
        On Error Resume Next

        If AudioLogVisible Then
            SendSpeech(vstrMessage)
            frmAudioLog.AddMessage(vstrMessage)
        End If
    End Sub


    ''' <summary>
    ''' Like AudioMessage, but the message box from frmMBox is shown in every case, for the given
    ''' number of seconds.
    ''' </summary>
    Friend Sub AudioMessageAndBox(ByVal vstrTitle As String, ByVal vstrMessage As String, ByVal vintSeconds As Integer)
        On Error Resume Next
        If AudioLogVisible Then
            SendSpeech(vstrMessage)
            frmAudioLog.AddMessage(vstrMessage)
        End If
        frmMBox.Display(vstrTitle, vstrMessage, vintSeconds)
    End Sub

    ''' <summary>
    ''' Walks every open form, treats each as IAppEventsInterface and sends it feDarkMode; errors
    ''' from any form are passed over by On Error Resume Next. DarkModeColors must run first so the
    ''' forms read the new palette.
    ''' </summary>
    Friend Sub BroadcastEventDarkMode()
        On Error Resume Next
        Dim xF As IAppEventsInterface
        Dim myEnum As System.Collections.IEnumerator
        myEnum = Application.OpenForms.GetEnumerator
        While myEnum.MoveNext
            xF = myEnum.Current
            xF.AppFormEvent(FormEventTypes.feDarkMode)
        End While
    End Sub

    ''' <summary>
    ''' Fills the shared color fields used by the forms; the result depends only on DarkMode, so
    ''' callers set DarkMode first and then broadcast the change.
    ''' </summary>
    Private Sub DarkModeColors()
        On Error Resume Next
        If DarkMode Then
            MyForeColor = Drawing.Color.White
            MyBackColor = DarkBackColor
            MyWarningBackColor = WarningDarkBackColor
            PriceColor = Drawing.Color.LightBlue
            GridTextGreen = Drawing.Color.FromArgb(&H80, &HFF, &H80)
            GridTextRed = Drawing.Color.FromArgb(&HFF, &H80, &H80)
            GridBackGreen = Drawing.Color.FromArgb(0, &H80, 0)
            GridBackRed = Drawing.Color.FromArgb(&H80, 0, 0)
            TimeGettingOldBack = Drawing.Color.DarkGray
            TimeOLDBack = Drawing.Color.DarkCyan
        Else
            MyForeColor = SystemColors.ControlText
            MyBackColor = SystemColors.Control
            MyWarningBackColor = WarningBackColor
            PriceColor = Drawing.Color.Blue
            GridTextGreen = Drawing.Color.FromArgb(40, 168, 40)
            ' Light-mode red text is (255, 32, 32).
            GridTextRed = Drawing.Color.FromArgb(255, GridTextRedGB, GridTextRedGB)
            GridBackGreen = Drawing.Color.FromArgb(192, 255, 192)
            GridBackRed = Drawing.Color.FromArgb(255, 192, 192)
            TimeGettingOldBack = Drawing.Color.GhostWhite
            TimeOLDBack = Drawing.Color.LightCyan
        End If
    End Sub
    ''' <summary>
    ''' Deletes *.log files in LogFolder whose last write is more than two days before now; nothing
    ''' happens when LogFolder is empty, and errors on single files are passed over so the loop goes
    ''' on.
    ''' </summary>
    Friend Sub ClearOldLogs()
        On Error Resume Next
        Dim dtOld As DateTime, strlist As String()
        Dim intIndex As Integer

        dtOld = DateAdd(DateInterval.Day, -2, Now)
        If Len(LogFolder) = 0 Then Exit Sub
        strlist = Directory.GetFiles(LogFolder, "*.log")
        If strlist Is Nothing Then Exit Sub
        For intIndex = 0 To strlist.Length - 1
            If File.GetLastWriteTime(strlist(intIndex)) < dtOld Then File.Delete(strlist(intIndex))
        Next intIndex
    End Sub
    ''' <summary>
    ''' Builds a date from a yyyyMMdd string by adding offsets to the default Date value
    ''' (DateTime.MinValue). Month 3 adds 2 months to January and day 15 adds 14 days to the 1st. If
    ''' any of the three parts fails to parse, the nested checks skip every addition and
    ''' DateTime.MinValue is returned.
    ''' </summary>
    Friend Function ExpiryStringToDate(ByVal Expiry As String) As Date
        On Error Resume Next
        Dim lngYear As Integer
        Dim lngMonth As Integer
        Dim lngDay As Integer
        Dim RD As Date

        If Integer.TryParse(Mid(Expiry, 1, 4), lngYear) Then
            If Integer.TryParse(Mid(Expiry, 5, 2), lngMonth) Then
                If Integer.TryParse(Mid(Expiry, 7, 2), lngDay) Then
                    ' Starting from year 1, adding lngYear - 1 lands on January 1 of the parsed
                    ' year.
                    RD = RD.AddYears(lngYear - 1)
                    If lngMonth > 1 Then
                        RD = RD.AddMonths(lngMonth - 1)
                    End If
                    If lngDay > 1 Then
                        RD = RD.AddDays(lngDay - 1)
                    End If
                End If
            End If
        End If
        Return RD
    End Function
    ''' <summary>
    ''' Builds all shared objects and must run once before any other routine here; it relies on
    ''' ReadWSGIBRegistry having already set MaxStockCodes.
    ''' </summary>
    Friend Sub InitCommonObjects()
        On Error Resume Next
        ' The first reconnect check in MainOneSecondEvent happens after two ticks rather than
        ' after the full 30 seconds.
        mintResyncCounter = 2

        ' MainForm is shown and hidden right away so it is loaded before its m_api is read on the
        ' next line.
        MainForm.Show()
        MainForm.Hide()

        IBTWS = MainForm.m_api
        IBBugLog = New LogFile
        IBBugLog.UseBuffer = True

        ' Sets epoch and mintHoursDifference; this must happen before JDateOffset is shifted and
        ' before any TimeUpdateMarket call.
        TimeZoneValid = TimeZoneOffsetInit()
        ' With -5, the base moves back five hours, so a midnight market date minus the base gives
        ' N whole days plus five hours, which Fix in TimeUpdateMarket truncates back to N.
        JDateOffset = JDateOffset.AddHours(mintHoursDifference)
        GenericTicksStocks = "233"
        GenericTicksOptions = "100,101,104,106,165,221,232,236,258,293,294,295,318,411,460,619"

        RM = New Requests()

        RM.sm = AppSharedMemory.SMIBI
        RM.smFast = AppSharedMemory.SMAT
        RM.CheckRequestStatus()
        SM = New SupplyManager

        SM.sm = AppSharedMemory.SMIBO
        SM.SetInitialSupplyValues()
        SM.SetStatus(IBServerStatusCodes.IBConnected)

        ' With MaxStockCodes = 80 this gives 400 bytes for the code map.
        StockMapSize = 5 * MaxStockCodes
        Dim aStock As New Stock

        aStock.Code = "     "


        HM = New StockHistoryManager
        HM.sm = AppSharedMemory.SMHP

        HM.memBackFillCount = 4399
        HM.memSCVersion = 4400
        HM.memSCodes = 4401

        SCM = New StockCodeManager

        ' The HM areas are laid out one after another from memSCodes. With 80 codes: summary
        ' cycles at 4401 + 400 = 4801, change-block cycles at 4801 + 81 = 4882, and bars at 4882 +
        ' 80 * 390 = 36082. The 390 matches the 60 * 6.5 session length used in TimeUpdateMarket.
        HM.memSummaryCycles = HM.memSCodes + StockMapSize
        HM.memChangeBlockCycles = HM.memSummaryCycles + (MaxStockCodes + 1)
        HM.memBarsBase = HM.memChangeBlockCycles + (MaxStockCodes * 390)

        HLM = New HawkListManager

        BM = New StockBarManager

        ' HM, BM, TM and TG share the SMHP block at different bases, so those bases and the HML
        ' constants must not overlap.
        BM.sm = AppSharedMemory.SMHP
        BM.memBase = HMLRTBBase
        R2 = New RTBFakeManager()
        TM = New StockTickManager
        TM.sm = AppSharedMemory.SMHP
        TM.memBase = HMLTickBase
        ' These cross links let the managers reach one another; EndApp sets them back to Nothing.
        R2.rTM = TM
        RM.rTM = TM
        RM.rBM = BM
        RM.rHM = HM
        BM.rTM = TM
        BM.rHM = HM

        OLM = New OptionListManager
        OSM = New OptionSnapManager
        IBOM = New OrderManager
        OMS = New OrderSettings
        IBPM = New PositionManager
        IBAM = New AccountManager
        TG = New TrackGems
        TG.sm = AppSharedMemory.SMHP

        ' Loads the option window size from the registry before the option managers are used.
        OptionXSizeGet()
        OSM.GetRolloverSettings()
        ATLight = New AutoTrader()
        ATLight.ATName = "Light"
        ATMerge = New AutoTrader
        ATMerge.ATName = "Merge"
        ATJefferson = New AutoTrader
        ATJefferson.ATName = "Jefferson"
        IBErrors = New Collection

        Dim strName As String

        strName = "DarkMode"

        ' "0" or an empty value means light mode and "1" means dark mode; any other stored value
        ' leaves DarkMode at its default of False. DarkModeColors then builds the palette from the
        ' result.
        Select Case CStr(My.Computer.Registry.GetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot _
                                                  & "DayTrade\DTMain", strName, ""))
            Case "0", ""
                DarkMode = False
            Case "1"
                DarkMode = True
        End Select
        DarkModeColors()
        MoveSubkeyTree()
    End Sub
    Private Sub MoveSubkeyTree()
        On Error Resume Next
        Dim sourceKeyPath As String = "HKEY_CURRENT_USER\Software\ZalroRa"
        Dim destinationKeyPath As String = "Software\ZalroRa\IBBuySellSettings"

        Dim myReg As RegistryKey = Registry.CurrentUser
        Dim myKey As RegistryKey
        myKey = myReg.OpenSubKey(sourceKeyPath)
        If myKey Is Nothing Then Exit Sub
        myKey.Close()
        Dim sourceKey As RegistryKey = myReg.OpenSubKey("HKEY_CURRENT_USER\Software\ZalroRa\IBBuySellSettings", True)
        If sourceKey IsNot Nothing Then
            Dim destinationKey As RegistryKey = myReg.CreateSubKey(destinationKeyPath)
            CopyRegKey(sourceKey, destinationKey)
            sourceKey.Close()
            destinationKey.Close()
            myReg.DeleteSubKeyTree(sourceKeyPath)
        End If
        myReg.DeleteSubKeyTree(sourceKeyPath)
    End Sub

    ''' <summary>
    ''' Recursively copies every value, keeping its registry value kind, then every subkey, from
    ''' sourceKey to destinationKey. Each opened subkey is closed after its own copy finishes.
    ''' </summary>
    Private Sub CopyRegKey(ByVal sourceKey As RegistryKey, ByVal destinationKey As RegistryKey)
        On Error Resume Next
        Dim valueNames() As String = sourceKey.GetValueNames()

        For Each valueName As String In valueNames
            Dim valueData As Object = sourceKey.GetValue(valueName)
            Dim valueKind As RegistryValueKind = sourceKey.GetValueKind(valueName)
            destinationKey.SetValue(valueName, valueData, valueKind)
        Next

        Dim subKeyNames() As String = sourceKey.GetSubKeyNames()

        For Each subKeyName As String In subKeyNames
            Dim sourceSubKey As RegistryKey = sourceKey.OpenSubKey(subKeyName)
            Dim destinationSubKey As RegistryKey = destinationKey.CreateSubKey(subKeyName)
            CopyRegKey(sourceSubKey, destinationSubKey)
            sourceSubKey.Close()
            destinationSubKey.Close()
        Next
    End Sub
    ''' <summary>
    ''' Snaps open forms onto a shared grid. It loads saved positions from SMHP: a count byte at
    ''' 980255, then 16-byte records from 980256 of top, left, height and width as Int32. Each
    ''' normal-state form moves its left and top to any listed value within 7 pixels, or adds its
    ''' own value to the list. Sizable forms do the same for width and height.
    ''' </summary>
    Friend Sub AlignAllWindows()
        On Error Resume Next
        Dim Lefts(130) As Integer
        Dim Tops(130) As Integer
        Dim Widths(130) As Integer
        Dim Heights(130) As Integer
        Dim intLLast As Integer = AppSharedMemory.SMHP.GetByte(980255)
        Dim intTLast As Integer
        Dim intWLast As Integer
        Dim intHLast As Integer
        Dim intX As Integer
        Dim intY As Integer
        Dim intWidth As Integer
        Dim intHeight As Integer
        Dim flgMatch As Boolean
        Dim vintPointer As Integer = 980256
        Dim intIndex As Integer

        For intIndex = 1 To intLLast
            ' AlignNumberFix turns stored values above 500000 into negatives, so the top and left
            ' values can be below zero.
            Tops(intIndex) = AlignNumberFix(AppSharedMemory.SMHP.GetInt32(vintPointer))
            vintPointer += 4
            Lefts(intIndex) = AlignNumberFix(AppSharedMemory.SMHP.GetInt32(vintPointer))
            vintPointer += 4
            Heights(intIndex) = AppSharedMemory.SMHP.GetInt32(vintPointer)
            vintPointer += 4
            Widths(intIndex) = AppSharedMemory.SMHP.GetInt32(vintPointer)
            vintPointer += 4
        Next

        For Each F As Form In My.Application.OpenForms
            intX = F.Left
            intY = F.Top

            If F.WindowState = FormWindowState.Normal Then
                ' The arrays hold indices 1 through 130; once any list passes that count, the
                ' whole form loop stops and the remaining forms are left where they are.
                If intLLast > 130 Then Exit For
                If intLLast = 0 Then
                    intLLast += 1
                    Lefts(intLLast) = intX
                Else
                    flgMatch = False
                    For intIndex = 1 To intLLast
                        ' Example: with 100 listed, a form at 105 differs by 5 and moves to 100,
                        ' while a form at 108 differs by 8, fails the test and adds 108 as a new
                        ' entry.
                        If Math.Abs(Lefts(intIndex) - intX) < 8 Then
                            If Math.Abs(Lefts(intIndex) - intX) > 0 Then F.Left = Lefts(intIndex)
                            flgMatch = True
                            Exit For
                        End If
                    Next intIndex
                    If Not flgMatch Then
                        intLLast += 1
                        Lefts(intLLast) = intX
                    End If
                End If

                If intTLast > 130 Then Exit For
                If intTLast = 0 Then
                    intTLast += 1
                    Tops(intTLast) = intY
                Else
                    flgMatch = False
                    For intIndex = 1 To intTLast
                        If Math.Abs(Tops(intIndex) - intY) < 8 Then
                            If Math.Abs(Tops(intIndex) - intY) > 0 Then F.Top = Tops(intIndex)
                            flgMatch = True
                            Exit For
                        End If
                    Next intIndex
                    If Not flgMatch Then
                        intTLast += 1
                        Tops(intTLast) = intY
                    End If
                End If
            End If
            ' Width and height snapping applies to every sizable form whatever its window state,
            ' while position snapping applies only to forms in the normal state.
            If F.FormBorderStyle = FormBorderStyle.Sizable Then
                If intWLast > 130 Then Exit For
                intWidth = F.Width
                If intWLast = 0 Then
                    intWLast += 1
                    Widths(intWLast) = intWidth
                Else
                    flgMatch = False
                    For intIndex = 1 To intWLast
                        If Math.Abs(Widths(intIndex) - intWidth) < 8 Then
                            If Math.Abs(Widths(intIndex) - intWidth) > 0 Then F.Width = Widths(intIndex)
                            flgMatch = True
                            Exit For
                        End If
                    Next intIndex
                    If Not flgMatch Then
                        intWLast += 1
                        Widths(intWLast) = intWidth
                    End If
                End If

                If intHLast > 130 Then Exit For
                intHeight = F.Height
                If intHLast = 0 Then
                    intHLast += 1
                    Heights(intHLast) = intHeight
                Else
                    flgMatch = False
                    For intIndex = 1 To intHLast
                        If Math.Abs(Heights(intIndex) - intHeight) < 8 Then
                            If Math.Abs(Heights(intIndex) - intHeight) > 0 Then F.Height = Heights(intIndex)
                            flgMatch = True
                            Exit For
                        End If
                    Next intIndex
                    If Not flgMatch Then
                        intHLast += 1
                        Heights(intHLast) = intHeight
                    End If
                End If

            End If
        Next F
    End Sub

    ''' <summary>
    ''' Decodes stored coordinates: values up to 500000 pass through as they are, and larger ones
    ''' become 500000 minus the value, so 500010 comes back as -10.
    ''' </summary>
    Private Function AlignNumberFix(ByVal vintPos As Integer) As Integer
        On Error Resume Next
        If vintPos > 500000 Then
            Return (500000 - vintPos)
        Else
            Return vintPos
        End If
    End Function
    ''' <summary>
    ''' The KeyStrokeAudio routines speak only when AccessAccount is set; without it the keystroke
    ''' does nothing.
    ''' </summary>
    Friend Sub KeyStrokeAudioPending()
        On Error Resume Next
        If AccessAccount Then
            IBOM.SpeakPending()
        End If
    End Sub
    Friend Sub KeyStrokeAudioPositions()
        On Error Resume Next
        If AccessAccount Then IBPM.SpeakPositions()
    End Sub
    Friend Sub KeyStrokeAudioProfits()
        On Error Resume Next
        If AccessAccount Then
            IBPM.SpeakProfits()
        End If
    End Sub
    ''' <summary>
    ''' When the quad window is closed, a spoken hint is sent instead of the statistics.
    ''' </summary>
    Friend Sub KeyStrokeAudioQuadGems()
        On Error Resume Next
        If AccessAccount Then
            If OptionQuadVisible Then
                frmOptionQuad.SpeakGems()
            Else
                SendSpeech("Quad Is Not running. Press F 10 key.")
            End If
        End If
    End Sub
    Friend Sub KeyStrokeAudioQuadStats()
        On Error Resume Next
        If AccessAccount Then
            If OptionQuadVisible Then
                frmOptionQuad.SendStatsAudio()
            Else
                SendSpeech("Quad Is Not running. Press F 10 key.")
            End If
        End If
    End Sub
    ''' <summary>
    ''' The order keystrokes do nothing in SPX mode or without account access. When keystrokes are
    ''' disabled in OMS, they open and highlight the settings window and announce why, instead of
    ''' placing the order.
    ''' </summary>
    Friend Sub KeyStrokeBuyCall()
        On Error Resume Next
        If RM.SPXMode Then Exit Sub
        If AccessAccount Then
            If OMS.KeystrokeEnabled Then
                IBOM.BuyDefaultCall()
            Else
                frmBuySellSettings.Display(False)
                frmBuySellSettings.HighlightConfirm()
                AudioMessageAndBox("Buy Call", "Need to enable those Keystrokes", 4)
            End If
        End If
    End Sub
    Friend Sub KeyStrokeBuyPUT()
        On Error Resume Next
        If RM.SPXMode Then Exit Sub
        If AccessAccount Then
            If OMS.KeystrokeEnabled Then
                IBOM.BuyDefaultPut()
            Else
                frmBuySellSettings.Display(False)
                frmBuySellSettings.HighlightConfirm()
                AudioMessageAndBox("Buy Put", "Need to enable those Keystrokes", 4)
            End If
        End If
    End Sub
    Friend Sub KeyStrokeCancelAllPendingOrders()
        On Error Resume Next
        If RM.SPXMode Then Exit Sub
        If AccessAccount Then
            If OMS.KeystrokeEnabled Then
                IBOM.CancelAllPending()
            Else
                frmBuySellSettings.Display(False)
                frmBuySellSettings.HighlightConfirm()
                AudioMessageAndBox("Cancel Orders", "Need to enable those Keystrokes", 4)
            End If
        End If
    End Sub
    Friend Sub KeyStrokeExitAllPositionsAtBid()
        On Error Resume Next
        If RM.SPXMode Then Exit Sub
        If AccessAccount Then
            If OMS.KeystrokeEnabled Then
                IBPM.ExitAllAtBid()
            Else
                frmBuySellSettings.Display(False)
                frmBuySellSettings.HighlightConfirm()
                AudioMessageAndBox("Exit Positions", "Need to enable those Keystrokes", 4)
            End If
        End If
    End Sub
    Friend Sub KeyStrokeExitAllPositionsAtRules()
        On Error Resume Next
        If RM.SPXMode Then Exit Sub
        If AccessAccount Then
            If OMS.KeystrokeEnabled Then
                IBPM.ExitAllAtRule()
            Else
                frmBuySellSettings.Display(False)
                frmBuySellSettings.HighlightConfirm()
                AudioMessageAndBox("Exit Positions", "Need to enable those Keystrokes", 4)
            End If
        End If
    End Sub
    ''' <summary>
    ''' A timer is added only when the positions window is open.
    ''' </summary>
    Friend Sub LaunchTimer(StockCode As String)
        On Error Resume Next
        If PositionsVisible Then frmPositions.AddTimer(StockCode)
    End Sub
    ''' <summary>
    ''' Clears MarketStateChange and, when the market has just opened, asks for the managed accounts
    ''' if account access was granted.
    ''' </summary>
    Friend Sub MarketStateHasChanged()
        On Error Resume Next
        MarketStateChange = False
        If MarketOpen Then
            If AccessAccount Then
                IBTWS.reqManagedAccts()
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty registry value keeps the current size; a value that fails to parse is replaced by
    ''' 200 or 120. TryParse writes 0 on failure, so the fallback assignment is needed to avoid a
    ''' zero size.
    ''' </summary>
    Friend Sub OptionXSizeGet()
        On Error Resume Next
        Dim strName As String
        Dim strData As String

        strName = "OptionXHeight"
        strData = My.Computer.Registry.GetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "IB", strName, "")

        If Len(strData) > 0 Then
            If Not Integer.TryParse(strData, OptionXHeight) Then
                OptionXHeight = 200
            End If
        End If

        strName = "OptionXWidth"
        strData = My.Computer.Registry.GetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "IB", strName, "")

        If Len(strData) > 0 Then

            If Not Integer.TryParse(strData, OptionXWidth) Then
                OptionXWidth = 120
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores both sizes as decimal strings so that OptionXSizeGet can parse them back.
    ''' </summary>
    Friend Sub OptionXSizeSet()
        On Error Resume Next
        Dim strName As String


        strName = "OptionXHeight"
        My.Computer.Registry.SetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "IB", strName, OptionXHeight.ToString)


        strName = "OptionXWidth"
        My.Computer.Registry.SetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "IB", strName, OptionXWidth.ToString)

    End Sub

    ''' <summary>
    ''' Queues the error for ProcessIBError, logs it and calls StartFastTimer; ProcessIBError calls
    ''' StopFastTimer once the queue is empty, so the two run as a pair.
    ''' </summary>
    Friend Sub GatherIBError(ByVal ID As Integer, ByVal Ecode As Integer, ByVal Message As String)
        On Error Resume Next
        Dim ie As IBError

        HaveIBError = True
        ie = New IBError
        ie = New IBError With {.ID = ID, .ErrCode = Ecode, .Message = Message}
        IBErrors.Add(ie)
        If IBBugLog.Ready Then
            IBBugLog.AddTimed("Error " & Ecode & " " & Message & " ID:" & ID)
        End If
        StartFastTimer()
    End Sub

    ''' <summary>
    ''' Takes one error per call, the oldest, and shows it in frmIBErrors unless its code is 321,
    ''' which is removed without being shown. This routine has no On Error handler, so a failure
    ''' inside frmIBErrors.AddError reaches the caller.
    ''' </summary>
    Friend Sub ProcessIBError()
        Dim ie As IBError

        If IBErrors.Count > 0 Then

            ie = IBErrors(1)
            Select Case ie.ErrCode
                Case 321
                Case Else
                    frmIBErrors.AddError(ie)
            End Select
            IBErrors.Remove(1)
            If IBErrors.Count = 0 Then
                HaveIBError = False
            End If
        Else
            HaveIBError = False
        End If
        ' The fast timer is stopped only when nothing is left to process.
        If HaveIBError = False Then StopFastTimer()
    End Sub
#Region "IB REgistry"
    ''' <summary>
    ''' Reads the connection and size settings from the IB key. MaxStockCodes is fixed at 80.
    ''' TickLimit is written back as 500 when it is missing or does not parse, so the registry
    ''' always ends up holding a number. The other settings fall back to their defaults without
    ''' being written.
    ''' </summary>
    Friend Sub ReadWSGIBRegistry()
        On Error Resume Next
        Dim strName As String
        Dim strData As String

        MaxStockCodes = 80
        strName = "TickLimit"
        strData = My.Computer.Registry.GetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "IB", strName, "")
        If Len(strData) = 0 Then
            My.Computer.Registry.SetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "IB", strName, AppCommon.MaxTicksDefault.ToString)
            MaxTicks = AppCommon.MaxTicksDefault
        Else
            If Not Integer.TryParse(strData, MaxTicks) Then

                My.Computer.Registry.SetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "IB", strName, AppCommon.MaxTicksDefault.ToString)
                MaxTicks = AppCommon.MaxTicksDefault
            End If
        End If

        strName = "ReadMemorySize"
        strData = My.Computer.Registry.GetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "IB", strName, "")
        If Len(strData) = 0 Then
            AppSharedMemory.IBReadShareMemorySize = 12136UI
        Else
            If Not UInteger.TryParse(strData, AppSharedMemory.IBReadShareMemorySize) Then
                AppSharedMemory.IBReadShareMemorySize = 12136UI
            End If
        End If

        strName = "IPAddress"
        strData = My.Computer.Registry.GetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "IB", strName, "")
        If Len(strData) = 0 Then
            HostIPAddress = AppCommon.HostIPAddressDefault
        Else
            HostIPAddress = strData
        End If
        strName = "Socket"
        strData = My.Computer.Registry.GetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "IB", strName, "")
        If Len(strData) = 0 Then
            HostSocket = AppCommon.HostSocketDefault
        Else
            If Not Integer.TryParse(strData, HostSocket) Then
                HostSocket = AppCommon.HostSocketDefault
            End If
        End If
        strName = "ClientID"
        strData = My.Computer.Registry.GetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "IB", strName, "")
        If Len(strData) = 0 Then
            HostClientID = AppCommon.HostClientIDDefault
        Else
            If Not Integer.TryParse(strData, HostClientID) Then
                HostClientID = AppCommon.HostClientIDDefault
            End If
        End If

        ' Local is True when missing, non-numeric or above zero, and False only for zero or a
        ' negative number.
        strName = "Local"
        strData = My.Computer.Registry.GetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "IB", strName, "")
        If Len(strData) = 0 Then
            HostLocal = True
        Else
            Dim intLocal As Integer

            If Integer.TryParse(strData, intLocal) Then
                If intLocal > 0 Then
                    HostLocal = True
                Else
                    HostLocal = False
                End If
            Else
                HostLocal = True
            End If
        End If
        ' Local mode always uses the empty default address and client ID 0, so ConnectToIBAccount
        ' then grants AccessAccount.
        If HostLocal Then
            HostIPAddress = AppCommon.HostIPAddressDefault
            HostClientID = AppCommon.HostClientIDDefault
        End If
    End Sub
    ''' <summary>
    ''' Loads MemberID and LogFolder, clears old logs and then starts the bug log, but only the
    ''' first time, while IBBugLog is not yet Ready.
    ''' </summary>
    Friend Sub ReadWSGIBRegistryPartial()
        On Error Resume Next
        Dim name As String

        name = "EFM"
        MemberID = My.Computer.Registry.GetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "IB", name, "")
        name = "LF"
        LogFolder = My.Computer.Registry.GetValue(AppCommon.HKCURegKeyBase & AppCommon.HKCUSubRoot & "DayTrade\HLAlerts", name, "")
        ClearOldLogs()
        If Not IBBugLog.Ready Then
            IBBugLog.AutoFilePath()
            ' Replace changes every ".log" in the path, so a path ending in x.log becomes
            ' xdata.log.
            IBBugLog.FilePath = Replace(IBBugLog.FilePath, ".log", "data.log")
            IBBugLog.AddTimed("Starting")
            IBBugLog.Add("mintHoursDifference " & mintHoursDifference.ToString)
            ' TimeZoneValid comes from TimeZoneOffsetInit, which ran before the log had a path, so
            ' the fallback case is recorded here.
            If Not TimeZoneValid Then IBBugLog.Add("Timezone NOT found for offset")
        End If

    End Sub
#End Region
    ''' <summary>
    ''' Restores minimized forms to normal and moves every normal-state form to the screen origin;
    ''' maximized forms are left as they are.
    ''' </summary>
    Friend Sub ResetAllWindows()
        On Error Resume Next
        Dim myEnum As System.Collections.IEnumerator
        Dim F As Form
        myEnum = My.Application.OpenForms.GetEnumerator

        While myEnum.MoveNext
            F = myEnum.Current
            If F.WindowState = FormWindowState.Minimized Then
                F.WindowState = FormWindowState.Normal
            End If
            If F.WindowState = FormWindowState.Normal Then
                F.Left = 0
                F.Top = 0
            End If
        End While

    End Sub
    ''' <summary>
    ''' The once-per-second driver. Outside TestMode it counts mintResyncCounter down, and on expiry
    ''' it reconnects if needed and asks for the server time; between resyncs it advances
    ''' MarketSeconds itself. It then handles position refreshes, the shared clock, the Requests
    ''' object, and finally the connected-only manager work.
    ''' </summary>
    Friend Sub MainOneSecondEvent()
        On Error Resume Next
        Dim rq As Requests
        If Not TestMode Then
            mintResyncCounter -= 1
            If mintResyncCounter < 1 Then

                ' Reconnects only for the statuses below IBActive, every 30 seconds, until the
                ' connection is active.
                If AppCommon.IBStatus < AppCommon.IBServerStatusCodes.IBActive Then
                    AppCommon.ConnectToIBAccount()
                End If
                mintResyncCounter = 30
                If AppCommon.TWSConnected Then
                    AppCommon.IBTWS.reqCurrentTime()
                End If
                ' On each resync during market hours, a deferred position refresh is queued and
                ' its countdown grows by one.
                If MarketOpen Then
                    PositionsNeedMoreUpdate = True
                    PositionsMoreCountDown += 1
                End If
            ElseIf MarketOpen Then
                MarketSeconds += 1
            End If

            If PositionsNeedUpdate Then
                If PositionsVisible Then frmPositions.UpdatePendCancel()
                ' And binds tighter than Or, so a request goes out whenever the market is closed,
                ' or while it is open once more than two market seconds have passed. Example: with
                ' the last request at 100, second 102 waits and second 103 sends.
                If MarketOpen And MarketSeconds - LastPositionUpdateRequest > 2 Or MarketOpen = False Then
                    PositionsRequested = True
                    IBTWS.reqPositions()
                    LastPositionUpdateRequest = MarketSeconds
                    PositionsNeedUpdate = False
                End If
            ElseIf PositionsNeedMoreUpdate Then
                If PositionsVisible Then frmPositions.UpdatePendCancel()

                ' The deferred refresh turns into a real request once the countdown reaches zero.
                If PositionsMoreCountDown > 0 Then
                    PositionsMoreCountDown -= 1
                Else
                    PositionsNeedUpdate = True
                    PositionsNeedMoreUpdate = False

                End If
            End If

        Else
            ' TestMode simulates the session: it counts seconds up from MarketOpenTime and keeps
            ' the market open.
            MarketSeconds += 1
            MarketTime = MarketOpenTime.AddSeconds(MarketSeconds)
            MarketOpen = True
            AfterMarket = False
            BeforeMarket = False
        End If
        WriteMarketTime()
        MarketNow = MarketNow.AddSeconds(1)
        If FirstSecondsCountdown > 0 Then
            FirstSecondsCountdown -= 1
            If FirstSecondsCountdown = 0 Then
                HawkEagleReady = True
            End If
        End If

        ' Gem values and the request count byte at 982358 are refreshed on odd market seconds
        ' only; when Hawk is disabled but contracts remain, the Hawk items are removed and cleared
        ' first.
        If MarketSeconds Mod 2 = 1 Then

            If HawkEnabled Then
                TG.WriteGemValues()
            ElseIf HawkHasContracts Then
                OSM.RemoveHawkAllItems(False)
                TG.ClearAll()
                TG.WriteGemValues()
            End If
            AppSharedMemory.SMHP.WriteByte(OSM.ReqIDs.Count + IBManager.ActiveStockCount, 982358)
        End If

        rq = RM

        ' Each flag is checked and cleared on its own, so several kinds of request can be handled
        ' in the same second.
        If rq.CheckRequestStatus Then
            If rq.HasNewRequestStocks Then
                Dim strret As String
                strret = rq.GetCodes()
                ' "-" and "" leave the stock list as it is, but the flag is still cleared below.
                If strret = "-" Then
                ElseIf strret = "" Then
                Else
                    IBManager.UpdateStockCodes(rq.StockCodesList)
                End If
                rq.HasNewRequestStocks = False
            End If
            If rq.HasNewRequestRTBars Then
                rq.GetHistBarRequests()
                rq.HasNewRequestRTBars = False
            End If
            If rq.HasNewHawkList Then
                Dim strret As String
                strret = rq.GetCodesHawk()
                ' A "-" result leaves HasNewHawkList set, so the Hawk list is read again on the
                ' next tick; an empty or single-space result clears the Hawk stocks and disables
                ' Hawk.
                If strret = "-" Then
                Else
                    If strret = "" Or strret = " " Then
                        IBManager.UpdateHawkStocks({""})
                        HawkEnabled = False

                        rq.HasNewHawkList = False
                    Else
                        IBManager.UpdateHawkStocks(rq.HawkCodesList)
                        HawkEnabled = True

                        rq.HasNewHawkList = False

                    End If
                End If
            End If
            If rq.HasNewCurrentStock Then
                rq.GetCurrentStock()
                If Not SilentMode Then
                    frmMain.SetStatus("Code=" & CurrentStockCode)
                End If
                rq.HasNewCurrentStock = False
            End If
            If rq.HasNewCommand Then
                ' Commands with an empty Case are accepted and dropped; HasNewCommand is cleared
                ' after every command so each one runs once.
                Select Case rq.CommandRequest
                    Case CommandCodes.EndApp
                        EndApp()
                    Case CommandCodes.ShowData
                        frmShowData.Display()
                    Case CommandCodes.IBRestart
                        IBManager.RestartAllStocks()
                    Case CommandCodes.ShowWindows
                        frmMain.Display()
                        frmShowData.Display()
                    Case CommandCodes.AlignWindows
                        AlignAllWindows()
                    Case CommandCodes.RestoreWindows
                        ResetAllWindows()
                    Case CommandCodes.SavePositions
                    Case CommandCodes.DebugSnap
                        frmDebugSnap.Display(False)
                    Case CommandCodes.StopSpeech
                    Case CommandCodes.DarkMode
                        DarkMode = True
                        DarkModeColors()
                        BroadcastEventDarkMode()
                    Case CommandCodes.LightMode
                        DarkMode = False
                        DarkModeColors()
                        BroadcastEventDarkMode()

                    Case CommandCodes.ShowPositions
                    Case CommandCodes.TrackGems
                    Case CommandCodes.ShowAccount
                    Case CommandCodes.MyPositions
                    Case CommandCodes.OptionBuyer
                    Case CommandCodes.LogOrders
                    Case CommandCodes.LogStocks
                    Case CommandCodes.LogTrades
                    Case CommandCodes.LogStamps
                    Case CommandCodes.LogBuyPrice
                    Case CommandCodes.ShowFocusAccount
                        SetFocusAccount()
                    Case CommandCodes.ShowFocusAccountReset
                        SetFocusAccount(True)
                    Case CommandCodes.ShowFocusPositions
                        SetFocusPositions()
                    Case CommandCodes.ShowFocusPositionsReset
                        SetFocusPositions(True)
                    Case CommandCodes.ShowFocusOpenOrders
                        SetFocusOpenOrders()
                    Case CommandCodes.ShowFocusOpenOrdersReset
                        SetFocusOpenOrders(True)
                    Case CommandCodes.ShowFocusOptionList
                        SetFocusOptionList()
                    Case CommandCodes.ShowFocusOptionListReset
                        SetFocusOptionList(True)
                    Case CommandCodes.ShowFocusOptionQuad
                        SetFocusOptionQuad()
                    Case CommandCodes.ShowFocusOptionQuadReset
                        SetFocusOptionQuad(True)
                    Case CommandCodes.ShowFocusSnap
                    Case CommandCodes.ShowFocusOptionStamps
                        SetFocusOptionStamps()
                    Case CommandCodes.ShowFocusOptionStampsReset
                        SetFocusOptionStamps(True)

                    Case CommandCodes.ShowFocusFastTrade
                        SetFocusFastTrade()
                    Case CommandCodes.ShowFocusFastTradeReset
                        SetFocusFastTrade(True)
                    Case CommandCodes.ShowFocusAudioLog
                        SetFocusAudioLog()
                    Case CommandCodes.ShowFocusAudioLogReset
                        SetFocusAudioLog(True)
                    Case CommandCodes.ShowFocusBidAsk
                        SetFocusBidAsk()
                    Case CommandCodes.ShowFocusBidAskReset
                        SetFocusBidAsk(True)
                    Case CommandCodes.ShowOrderDefaults
                        SetFocusOrderDefaults()
                    Case CommandCodes.ShowFocusOptionTabs
                        SetFocusOptionTabs()
                    Case CommandCodes.ShowFocusOptionTabsReset
                        SetFocusOptionTabs(True)
                    Case CommandCodes.ShowFocusFastSimTrade
                        SetFocusFastSimTrade()
                    Case CommandCodes.ShowFocusFastSimTradeReset
                        SetFocusFastSimTrade(True)
                    Case CommandCodes.ShowFocusFastAny
                        If FastSimTradeVisible Then
                            SetFocusFastSimTrade()
                        Else
                            SetFocusFastTrade()
                        End If
                    Case CommandCodes.ShowFocusFastAnyReset
                        If FastSimTradeVisible Then
                            SetFocusFastSimTrade(True)
                        Else
                            SetFocusFastTrade(True)
                        End If

                    Case CommandCodes.ShowFocusAlert
                    Case CommandCodes.ShowFocusMonitor
                        SetFocusMonitor()
                    Case CommandCodes.ShowFocusMonitorReset
                        SetFocusMonitor(True)
                    Case CommandCodes.ShowFocusIBErrors
                        SetFocusIBErrors()
                    Case CommandCodes.ShowFocusIBErrorsReset
                        SetFocusIBErrors(True)
                    Case CommandCodes.ShowFocusTrade20
                    Case CommandCodes.ShowFocusTrade60
                    Case CommandCodes.ShowFocusTrade100
                    Case CommandCodes.ShowFocusTrade200
                    Case CommandCodes.ShowFocusTrade500
                    Case CommandCodes.KeyStrokeAudioPending
                        KeyStrokeAudioPending()
                    Case CommandCodes.KeyStrokeAudioPositions
                        KeyStrokeAudioPositions()
                    Case CommandCodes.KeyStrokeAudioProfits
                        KeyStrokeAudioProfits()
                    Case CommandCodes.KeyStrokeAudioQuadStats
                        KeyStrokeAudioQuadStats()
                    Case CommandCodes.KeyStrokeAudioQuadGems
                        KeyStrokeAudioQuadGems()
                    Case CommandCodes.KeyStrokeBuyCall
                        KeyStrokeBuyCall()
                    Case CommandCodes.KeyStrokeBuyPUT
                        KeyStrokeBuyPUT()
                    Case CommandCodes.KeyStrokeCancelAllPendingOrders
                        KeyStrokeCancelAllPendingOrders()
                    Case CommandCodes.KeyStrokeExitAllPositionsAtBid
                        KeyStrokeExitAllPositionsAtBid()
                    Case CommandCodes.KeyStrokeExitAllPositionsAtRules
                        KeyStrokeExitAllPositionsAtRules()


                    Case CommandCodes.ATCloseStatus
                        frmATStatus.Close()
                    Case CommandCodes.ATShowStatus
                        frmATStatus.Display()

                    Case CommandCodes.ReloadStockHist
                    Case CommandCodes.ReloadLimitOrders
                    Case CommandCodes.ReloadGemStocks

                End Select
                rq.HasNewCommand = False
            End If
        End If
        If TWSConnected And Not ShuttingDown Then
            ' Queued history is processed only after MarketOpenSet, that is, after the first
            ' TimeUpdateMarket call has fixed the session times.
            If HM.HQueue.Count > 0 Then
                If MarketOpenSet Then
                    HM.ProcessQueue()
                End If
                If Not SilentMode Then
                    Dim strcodes As String = ""
                    For Each myCode As String In HM.HQueue
                        strcodes &= myCode & " "
                    Next
                    If Not SilentMode Then
                        frmMain.SetStatus("Hist Needed: " & strcodes)
                    End If
                    If StockDebugVisible Then
                        frmStockDebug.SetStatus("Hist Needed: " & strcodes)
                    End If
                End If
            Else
                If Not SilentMode Then
                    frmMain.SetStatus("Hist Complete")
                End If
                If StockDebugVisible Then
                    frmStockDebug.SetStatus("Hist Complete")
                End If
            End If
            OSM.SendRequests()
            If IBOM.HavePending Then IBOM.ProcessPending()
            If IBOM.OrderWaiting Then IBOM.ProcessOrderWaiting()

            If MarketOpen Then
                If HawkEagleReady Then
                    If HawkEnabled Then
                        HLM.OneSecondEvent()
                    End If
                End If
            End If
            BM.MonitorRTBsubscriptions()
            TM.MonitorTickSubscription()
            If OptionTabsHasContracts Then
                ' Dormant option tabs are pruned every ten market seconds, at seconds 2, 12, 22
                ' and so on.
                If MarketSeconds Mod 10 = 2 Then
                    OSM.RemoveDormantOptionTab()
                End If
            End If
            If FastTradeHasContracts Then
                If FastTradeVisible Then OSM.RemoveDormantFastTradeOptions()
            End If
            If FastSimTradeHasContracts Then
                If FastSimTradeVisible Then OSM.RemoveDormantFastSimTradeOptions()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Publishes the current stock code to other readers of SMHP. The call is skipped while RM
    ''' still has HasNewCurrentStock set, and blank input is ignored. The text is padded and cut to
    ''' five characters, so "QQQ" is written as "QQQ" plus two spaces. The counter byte then changes
    ''' so readers can see there is a new code.
    ''' </summary>
    Friend Sub SendStockCodeChange(ByVal vstrCode As String)
        On Error Resume Next
        Dim strCode As String

        If RM.HasNewCurrentStock Then Exit Sub
        strCode = Trim(vstrCode) & "     "
        If strCode = "     " Then Exit Sub
        AppSharedMemory.SMHP.WriteString(Left(strCode, 5), HMLStockCode)
        LastStockChangeCount += 1
        ' The counter runs 1 to 253 and wraps from 253 back to 1, so it is never 0 after the first
        ' change.
        If LastStockChangeCount > 253 Then LastStockChangeCount = 1
        AppSharedMemory.SMHP.WriteByte(LastStockChangeCount, HMLStockCode + MaxStockCodeLength)
    End Sub
    ''' <summary>
    ''' Same layout as SendStockCodeChange at HMLMiniCode with its own counter, but without the
    ''' HasNewCurrentStock check.
    ''' </summary>
    Friend Sub SendStockCodeMini(ByVal vstrCode As String)
        On Error Resume Next
        Dim strCode As String

        strCode = Trim(vstrCode) & "     "
        If strCode = "     " Then Exit Sub
        AppSharedMemory.SMHP.WriteString(Left(strCode, 5), HMLMiniCode)
        LastMiniChangeCount += 1
        If LastMiniChangeCount > 253 Then LastMiniChangeCount = 1
        AppSharedMemory.SMHP.WriteByte(LastMiniChangeCount, HMLMiniCode + MaxStockCodeLength)

    End Sub

    ''' <summary>
    ''' Writes one speech message to SMHP: the rolling index at 980003, the length at 980004 and the
    ''' text from 980005. Empty text is dropped before the index changes.
    ''' </summary>
    Friend Sub SendSpeech(ByVal vstrText As String)
        On Error Resume Next
        Dim lngLen As Byte
        ' The text is capped at 250 characters so its length always fits the Byte written at 980004.
        vstrText = Left(vstrText, SpeechMaxLength)
        lngLen = Len(vstrText)
        If lngLen = 0 Then Exit Sub
        ' Resetting to 0 before the increment keeps the index between 1 and 254.
        If mbytSpeechIndex > 253 Then
            mbytSpeechIndex = 0
        End If

        mbytSpeechIndex += 1

        AppSharedMemory.SMHP.WriteByte(mbytSpeechIndex, 980003)
        AppSharedMemory.SMHP.WriteByte(lngLen, 980004)

        AppSharedMemory.SMHP.WriteString(vstrText, 980005)
    End Sub

    ''' <summary>
    ''' Decides whether a key is forwarded through SendKeyStroke and returns True if it was. With a
    ''' modifier held, every key is forwarded except Shift with Oemplus, which opens the order
    ''' settings window. Without modifiers, only the arrow, function and paging keys are forwarded,
    ''' and Add opens the settings window. Alt+Z is never forwarded and sets LastKeyALTZ.
    ''' </summary>
    Friend Function ProcessKeystroke(ByVal KeyAscii As Int16, ByVal Shift As Boolean, ByVal Control As Boolean _
                                     , ByVal Alt As Boolean, ByRef F As Form) As Boolean
        On Error Resume Next
        Dim NeedsToPass As Boolean

        If Control Or Alt Or Shift Then
            Select Case KeyAscii
                Case Keys.Oemplus
                    If Shift Then
                        If RM.SPXMode Then
                            frmBuySellSPX.Display(False)
                        Else
                            frmBuySellSettings.Display(False)
                        End If
                        Return False

                    Else
                        NeedsToPass = True
                    End If
                Case Else
                    NeedsToPass = True
            End Select
        End If
        If NeedsToPass = False Then
            Select Case KeyAscii
                Case Keys.Up
                    NeedsToPass = True
                Case Keys.Down
                    NeedsToPass = True
                Case Keys.F1 To Keys.F12
                    NeedsToPass = True
                Case Keys.End, Keys.Home, Keys.PageUp, Keys.PageDown
                    NeedsToPass = True

                Case Keys.Add
                    If RM.SPXMode Then
                        frmBuySellSPX.Display(False)
                    Else
                        frmBuySellSettings.Display(False)
                    End If
                    Return False
                Case Else
                    NeedsToPass = False
            End Select
        End If
        If Alt And KeyAscii = Keys.Z Then

            NeedsToPass = False
            LastKeyALTZ = True
        Else
            LastKeyALTZ = False
        End If
        If NeedsToPass Then
            Dim intShift As Int16
            ' Modifier bits: Shift = 1, Control = 2, Alt = 4, so Ctrl+Alt gives 6 and all three
            ' give 7.
            intShift = Convert.ToInt16(Shift) + 2 * Convert.ToInt16(Control) + 4 * Convert.ToInt16(Alt)
            SendKeyStroke(KeyAscii, intShift, F)
        End If


        Return NeedsToPass
    End Function
    ''' <summary>
    ''' Writes the sending form's name, padded to 20 characters, at 981856, then the key and
    ''' modifiers into the next ring slot. The slot index is written last at HMLKeyboardIndex, so a
    ''' reader sees the new index only after the slot holds its data.
    ''' </summary>
    Friend Sub SendKeyStroke(ByVal KeyAscii As Int16, ByVal Shift As Int16, ByRef F As Form)
        On Error Resume Next
        Dim strCode As String
        Dim IntPos As Integer

        strCode = F.Name & Space(20)
        AppSharedMemory.SMHP.WriteString(Left(strCode, 20), 981856)
        IntPos = HMLKeyboardIndex + 1
        ' Indices 1 to 16 place slots at HMLKeyboardIndex + 1 + index * 3, from 1152 up to 1197.
        ' After index 16 the next key goes to slot 0 at 1149 with index 0.
        If LastKeystrokeIndex < MaxKeyStrokeIndex Then
            LastKeystrokeIndex += 1
            IntPos += LastKeystrokeIndex * HMLKeyLength
        Else
            LastKeystrokeIndex = 0

        End If
        AppSharedMemory.SMHP.WriteInt16(KeyAscii, IntPos)
        ' Only the low five modifier bits are kept.
        AppSharedMemory.SMHP.WriteByte(Shift And 31, IntPos + 2)
        AppSharedMemory.SMHP.WriteByte(LastKeystrokeIndex, HMLKeyboardIndex)
        ' Key code 76 with all three modifiers (7) also aligns this process's windows.
        If KeyAscii = 76 Then
            If Shift = 7 Then
                AlignAllWindows()
            End If
        End If

    End Sub

    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As IntPtr
    Friend TellWinProcIgnore As IntPtr = &H200C8I

    ''' <summary>
    ''' Activates this process by its ID and then, when a handle is given, brings that window to the
    ''' foreground.
    ''' </summary>
    Friend Sub SetAppFocus(ByVal ptrHandle As IntPtr)
        On Error Resume Next
        Dim lProcID As Integer
        lProcID = Process.GetCurrentProcess.Id
        If lProcID > 0 Then
            AppActivate(lProcID)
            If Not ptrHandle = System.IntPtr.Zero Then
                SetForegroundWindow(ptrHandle)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Brings a form to the front. Turning TopMost off and on again puts it back on top of the
    ''' z-order, and its original TopMost value is restored at the end. During the first minute,
    ''' SetAppFocus is skipped.
    ''' </summary>
    Friend Sub SetFocusFromRemote(ByVal hWnd As IntPtr, frm As Form)
        On Error Resume Next
        Dim blnWasTopMost As Boolean
        blnWasTopMost = frm.TopMost

        frm.TopMost = False
        frm.TopMost = True
        SetForegroundWindow(hWnd)
        AppActivate(frm.Text)
        frm.BringToFront()
        If Not FirstMinute Then
            SetAppFocus(frm.Handle)
        End If
        frm.Activate()
        If Not blnWasTopMost Then
            frm.TopMost = False
        End If
    End Sub
    ''' <summary>
    ''' The SetFocus routines display the form, resetting its position when ResetWindow is set, and
    ''' then focus it. The account, positions, open-orders and order-default windows need
    ''' AccessAccount.
    ''' </summary>
    Friend Sub SetFocusAccount(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next
        If AccessAccount Then
            frmAccount.Display(ResetWindow)
            SetFocusFromRemote(frmAccount.Handle, frmAccount)
        End If
    End Sub
    Friend Sub SetFocusAudioLog(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next


        frmAudioLog.Display(ResetWindow)
        SetFocusFromRemote(frmAudioLog.Handle, frmAudioLog)
    End Sub

    Friend Sub SetFocusBidAsk(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next

        frmAsk.Display(ResetWindow)
        SetFocusFromRemote(frmAsk.Handle, frmAsk)
    End Sub

    ''' <summary>
    ''' FastTrade and FastSimTrade are kept apart: if FastTrade is open, it is asked to show the
    ''' other instead. Failures are logged to frmIBErrors with ID -9 instead of being passed over.
    ''' </summary>
    Friend Sub SetFocusFastSimTrade(Optional ByVal ResetWindow As Boolean = False)
        Dim F As FastSimTrade
        Try
            If FastTradeVisible Then
                FastTrade.ShowOther()
            Else

                F = FastSimTrade
                F.Display(ResetWindow)
                F.rTM = TM
                F.rBM = BM
                SetFocusFromRemote(FastSimTrade.Handle, FastSimTrade)
            End If
        Catch ex As Exception
            frmIBErrors.AddDebug(-9, "Load", ex.Message)
            If ex.InnerException IsNot Nothing Then
                frmIBErrors.AddDebug(-9, "Load", ex.InnerException.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of SetFocusFastSimTrade: if FastSimTrade is open, it handles the request through
    ''' ShowOther.
    ''' </summary>
    Friend Sub SetFocusFastTrade(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next

        If FastSimTradeVisible Then
            FastSimTrade.ShowOther()
        Else
            With FastTrade
                .Display(ResetWindow)
                .rTM = TM
                .rBM = BM
            End With
            SetFocusFromRemote(FastTrade.Handle, FastTrade)
        End If
    End Sub
    Friend Sub SetFocusIBErrors(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next

        frmIBErrors.Display(ResetWindow)
        SetFocusFromRemote(frmIBErrors.Handle, frmIBErrors)
    End Sub

    Friend Sub SetFocusMonitor(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next

        frmStockDebug.Display(ResetWindow)
        SetFocusFromRemote(frmStockDebug.Handle, frmStockDebug)
    End Sub

    Friend Sub SetFocusOrderDefaults(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next
        If AccessAccount Then
            If RM.SPXMode Then
                frmBuySellSPX.Display(ResetWindow)
                SetFocusFromRemote(frmBuySellSPX.Handle, frmBuySellSPX)
            Else
                frmBuySellSettings.Display(ResetWindow)
                SetFocusFromRemote(frmBuySellSettings.Handle, frmBuySellSettings)
            End If

        End If
    End Sub

    Friend Sub SetFocusOptionList(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next
        With frmOptionList
            .Display(ResetWindow)
            .rTM = TM
            .rBM = BM
        End With
        SetFocusFromRemote(frmOptionList.Handle, frmOptionList)
    End Sub
    Friend Sub SetFocusOptionTabs(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next
        With frmOptionTabs
            .Display(ResetWindow)
            .rTM = TM
            .rBM = BM
        End With
        SetFocusFromRemote(frmOptionTabs.Handle, frmOptionTabs)
    End Sub
    Friend Sub SetFocusOptionQuad(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next
        With frmOptionQuad
            .Display(ResetWindow)
            .rTM = TM
            .rBM = BM
        End With
        SetFocusFromRemote(frmOptionQuad.Handle, frmOptionQuad)
    End Sub
    ''' <summary>
    ''' Focuses open orders and positions only if they are already visible, then calls
    ''' OSM.ShowAllStamps in every case.
    ''' </summary>
    Friend Sub SetFocusOptionStamps(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next
        If OpenOrdersVisible Then
            SetFocusOpenOrders(ResetWindow)
        End If
        If PositionsVisible Then
            SetFocusPositions(ResetWindow)
        End If
        OSM.ShowAllStamps()
    End Sub
    Friend Sub SetFocusOpenOrders(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next
        If AccessAccount Then
            frmOpenOrders.Display(ResetWindow)
            SetFocusFromRemote(frmOpenOrders.Handle, frmOpenOrders)
        End If
    End Sub
    Friend Sub SetFocusPositions(Optional ByVal ResetWindow As Boolean = False)
        On Error Resume Next
        If AccessAccount Then
            frmPositions.Display(ResetWindow, False)
            SetFocusFromRemote(frmPositions.Handle, frmPositions)
        End If
    End Sub
#Region "Date Time"
    ''' <summary>
    ''' Takes server time as seconds since the Unix epoch and updates the market clock and session
    ''' state. On the first call it fixes the session: open at 570 minutes, which is 09:30 market
    ''' time, and close at 389 minutes 58 seconds later, which is 15:59:58. It also publishes the
    ''' day count. Later calls reuse those times because MarketOpenSet stays True.
    ''' </summary>
    Friend Sub TimeUpdateMarket(Seconds As Int64)
        On Error Resume Next
        MarketTime = TimeToMarketTime(Seconds)
        MarketTimeUTC = TimeUTCToMarketTime(Seconds)
        MarketNow = MarketTime
        If MarketOpenSet = False Then
            MarketOpenTime = MarketTime.Date.AddMinutes(570)
            MarketCloseTime = MarketOpenTime.AddMinutes((60 * 6.5) - 1)
            MarketCloseTime = MarketCloseTime.AddSeconds(58)
            MarketCloseTimeUTC = MarketCloseTime.AddHours(-mintHoursDifference)
            Dim JD As Integer
            Dim JDouble As Double
            ' Uses the shifted JDateOffset from InitCommonObjects; Fix removes the leftover hours,
            ' leaving a whole day count.
            JDouble = (MarketTime.Date - JDateOffset).TotalDays

            JD = CInt(Fix(JDouble))
            AppSharedMemory.SMHP.WriteInt32(JD, HMLMarketDate)
            MarketOpenSet = True
        End If

        If MarketTime >= MarketOpenTime Then
            If MarketTime < MarketCloseTime Then

                ' Seconds since the open replace the count that MainOneSecondEvent advanced
                ' locally.
                MarketSeconds = (MarketTime - MarketOpenTime).TotalSeconds
                If Not MarketOpen Then
                    MarketStateChange = True
                    frmMain.tmrAction.Enabled = True
                End If

                ' Saturday and Sunday inside session hours count as closed, but AfterMarket and
                ' BeforeMarket are still cleared.
                Select Case MarketNow.DayOfWeek
                    Case DayOfWeek.Saturday, DayOfWeek.Sunday
                        MarketOpen = False
                    Case Else
                        MarketOpen = True
                End Select
                AfterMarket = False
                BeforeMarket = False
                WriteMarketTime()
            Else
                MarketSeconds = 0
                If MarketOpen Then
                    MarketStateChange = True
                    frmMain.tmrAction.Enabled = True
                End If
                MarketOpen = False
                AfterMarket = True
                BeforeMarket = False
            End If
        Else
            MarketSeconds = 0
            MarketOpen = False
            AfterMarket = False
            BeforeMarket = True
        End If

        'schedule one minute events

        mintResyncCounter = 60 - MarketTime.Second
        ' The next resync is set for the next minute boundary; example: a server time at second 10
        ' gives 50. Minute events run only when the server second is below 29, which is the case
        ' for the resync that MainOneSecondEvent sends at that boundary.
        If mintResyncCounter > 31 Then

            ' one minute events
            If MarketOpen Then
                MarketMinutes = CInt(Fix(MarketSeconds / 60))
                ' The Double product is converted to Integer with banker's rounding: 10 minutes
                ' gives 15, and 3 minutes gives 4.5, which rounds to 4.
                SkullLowVolume = MarketMinutes * 1.5
            Else
                SkullLowVolume = 0

            End If
            MinutesSinceStart += 1
            FirstMinute = MinutesSinceStart < 2
            frmMain.tmrMinuteCallBack.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Per-minute work: flushes the chart markers, keeps the account cash subscription going and
    ''' prepares the order manager when account access exists. Dormant quad items and extra Hawk
    ''' items are pruned only after the first minute.
    ''' </summary>
    Friend Sub MinuteEvent()
        On Error Resume Next

        If LogOrdersOnChart Then
            OOC.Flush()
        End If
        If StockDebugVisible Then
            frmStockDebug.SetStatusOptions("Times " & FormatDateTime(Now, DateFormat.ShortTime) _
                                            & " " & FormatDateTime(MarketNow, DateFormat.ShortTime))
        End If

        If AccessAccount = True Then
            If AccountSubscribed = True Then
                IBAM.RequestCash()
            Else
                IBAM.StartSubscription()
            End If

            If IBOM.Ready = False Then IBOM.FirstThings()

        End If

        If FirstMinute = False Then
            If QuadHasContracts And Not OptionQuadVisible Then
                OSM.RemoveDormantQuadItems()
            End If
            If HawkHasContracts Then
                If HawkEnabled Then
                    OSM.RemoveHawkExtraItems()
                End If
            End If
        End If
        If Not SilentMode Then
            frmMain.UpdateTime()
        End If
    End Sub

    Friend Sub UpdateConnectionStatus()
        On Error Resume Next
        If Not IsNothing(AppSharedMemory.SMHP) Then
            AppSharedMemory.SMHP.WriteByte(TWSConnected, HMLIBConnected)
        End If
    End Sub

    ''' <summary>
    ''' Passes an error to both SM.ReportError and GatherIBError, unless it is filtered. Negative
    ''' IDs are dropped during the first minute. Code 200 is dropped for IDs above 700 whose
    ''' remainder by 7 is 3, so ID 703 is dropped while ID 10 is reported.
    ''' </summary>
    Friend Sub WriteBackErrorMessage(ByVal ID As Integer, ByVal Ecode As Integer, ByVal Message As String)
        On Error Resume Next
        If Not IsNothing(AppSharedMemory.SMIBO) Then
            If Not IsNothing(SM) Then
                If ID < 0 And FirstMinute Then Exit Sub
                If Ecode = 200 Then
                    If ID Mod 7 = 3 Then
                        If ID > 700 Then Exit Sub
                    End If
                End If
                SM.ReportError(ID, Ecode, Message)
                GatherIBError(ID, Ecode, Message)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets epoch and the Eastern offset, -4 when daylight saving is in effect now and -5
    ''' otherwise, and returns whether the Eastern zone was found. The offset is computed once, so
    ''' it keeps the value from startup for the whole run.
    ''' </summary>
    Friend Function TimeZoneOffsetInit() As Boolean
        Dim currentZone As TimeZone
        Dim zoneID As String
        epoch = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        zoneID = "Eastern Standard Time"
        ' Mono on Linux knows the zone only by its IANA name.
        If Environment.OSVersion.Platform = PlatformID.Unix Then zoneID = "America/New_York"
        Try
            If TimeZoneInfo.FindSystemTimeZoneById(zoneID).IsDaylightSavingTime(Now()) Then
                mintHoursDifference = -4
            Else
                mintHoursDifference = -5
            End If
            If Len(IBBugLog.FilePath) > 0 Then
                IBBugLog.Add("mintHoursDifference " & mintHoursDifference.ToString)
            End If
            Return True
        Catch ex As Exception
            ' When the Eastern zone cannot be found, the local machine's daylight flag is used
            ' with the same -4/-5 values and False is returned. ReadWSGIBRegistryPartial logs that
            ' case.
            currentZone = TimeZone.CurrentTimeZone

            If currentZone.IsDaylightSavingTime(Now()) Then
                mintHoursDifference = -4
            Else
                mintHoursDifference = -5
            End If
            If IBBugLog.Ready Then
                IBBugLog.Add("mintHoursDifference " & mintHoursDifference.ToString)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds the server seconds to the UTC epoch and shifts by mintHoursDifference; example: 14:30
    ''' UTC with -4 gives 10:30.
    ''' </summary>
    Friend Function TimeToMarketTime(ByVal Seconds As Int64) As DateTime
        On Error Resume Next

        Dim RD As DateTime
        Dim RDH As DateTime

        RD = epoch.AddSeconds(Seconds)
        RDH = RD.AddHours(mintHoursDifference)

        Return RDH
    End Function

    ''' <summary>
    ''' The same conversion without the market offset, giving UTC.
    ''' </summary>
    Friend Function TimeUTCToMarketTime(ByVal Seconds As Int64) As DateTime
        On Error Resume Next

        Dim RD As DateTime
        RD = epoch.AddSeconds(Seconds)

        Return RD
    End Function

    ''' <summary>
    ''' Publishes the time of day in seconds at HMLMarketSecond, so 10:00:00 is written as 36000,
    ''' and the open flag at HMLMarketIsOpen. The write is skipped when MarketTime has not changed
    ''' since the last one.
    ''' </summary>
    Friend Sub WriteMarketTime()
        On Error Resume Next
        If MarketTime = LastMarketTime Then Exit Sub
        AppSharedMemory.SMHP.WriteInt32(CInt(MarketTime.TimeOfDay.TotalSeconds), HMLMarketSecond)
        AppSharedMemory.SMHP.WriteByte(MarketOpen, HMLMarketIsOpen)
        LastMarketTime = MarketTime
    End Sub

#End Region
#Region "IB Classes"
    ''' <summary>
    ''' Holds one queued error for the IBErrors queue and frmIBErrors: the request ID, the error
    ''' code and the message text.
    ''' </summary>
    Friend Class IBError
        Private _ID As Integer
        Private _ErrCode As Integer
        Private _Message As String
        Property ID() As Integer
            Get
                Return _ID
            End Get
            Set(value As Integer)
                _ID = value
            End Set
        End Property
        Property ErrCode() As Integer
            Get
                Return _ErrCode
            End Get
            Set(value As Integer)
                _ErrCode = value
            End Set
        End Property
        Property Message() As String
            Get
                Return _Message
            End Get
            Set(value As String)
                _Message = value
            End Set
        End Property
    End Class

#End Region
    ''' <summary>
    ''' Stored as Byte, with members numbered from 0 in the order declared.
    ''' </summary>
    Friend Enum GemStates As Byte
        Unknown
        None
        Ruby
        DoubleRuby
        Emerald
        DoubleEmerald
        GBuy
        GSell
        GCover
        GRShort
    End Enum
End Module
End Namespace
