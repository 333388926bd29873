' Shows one option's quote in a row of labels and pictures, and raises events when the user clicks
' the code, the buy, sell or dump pictures, or a price group. Each property setter stores its
' value, formats the matching label, and switches warning styling (warning back colour, italic
' font) when the value crosses a threshold; the setters also raise SkullTestNeeded, and SkullTest
' turns the saved warning flags into a skull tooltip through ShowSkull. Set bid and ask before
' Spread: they set mblnFixSpread so that Spread recomputes. The first real Spread set runs Start,
' which measures the label geometry that FixBidAskMarkers uses to place the last-price markers.
' Set LastTime before LastPrice, because LastPrice shows blank while the time label is empty.
Option Strict Off
Option Explicit On

Namespace IB_Data_Feed
Public Class OptionControl

    Public Event ClickBuy(ByVal OptionCode As String)
    Public Event ClickSell(ByVal OptionCode As String)
    Public Event ClickDump(ByVal OptionCode As String)
    Public Event ClickedCode(ByVal OptCode As String)

    Public Event ClickCodeShift(ByVal OptCode As String)

    ''' <summary>
    ''' Each price-group event passes True for a right-button click and False for any other button.
    ''' </summary>
    Public Event ClickAsk(ByVal Right As Boolean)
    Public Event ClickBid(ByVal Right As Boolean)
    Public Event ClickSpread(ByVal Right As Boolean)
    Public Event ClickLast(ByVal Right As Boolean)
    Public Event ClickHigh(ByVal Right As Boolean)
    Public Event ClickLow(ByVal Right As Boolean)

#Region "Declarations"
    Private mCode As String = ""
    Private mIsCall As Boolean
    Private mLastPrice As Single = 0
    Private mLastTime As Date
    Private mLastImpVol As Single
    ''' <summary>
    ''' mLastImpBad and mLastImpHigh hold the last threshold results, so the implied volatility
    ''' colours and font change only when a threshold is crossed.
    ''' </summary>
    Private mLastImpBad As Boolean
    Private mLastImpHigh As Boolean
    Private mBidPrice As Single = 0
    Private mBidSize As Decimal = 0
    Private mAskPrice As Single = 0
    Private mAskSize As Decimal = 0
    ''' <summary>
    ''' Set by the bid and ask setters so that the next Spread set recomputes the percent even when
    ''' the spread value itself is unchanged.
    ''' </summary>
    Private mblnFixSpread As Boolean = False
    Private mOInt As Decimal = 0
    Private mSpread As Single = 0
    Private mSpreadPercent As Single
    Private mLastForSpread As Single
    ''' <summary>
    ''' mblnBadSpread and mblnBadVolume are warning flags that SkullTest and DarkModeChange read.
    ''' The setters also check them so the italic font is created only on a change of state.
    ''' </summary>
    Private mblnBadSpread As Boolean = False
    Private mVolume As Decimal = 0
    Private mblnBadVolume As Boolean = False
    ''' <summary>
    ''' Holds the last reason passed to ShowSkull, so SkullTest can skip setting an identical
    ''' tooltip.
    ''' </summary>
    Private mstrOldReason As String

    'WHY Public: If there's a skull visible, the manager needs to set true, then false during CheckSkulls.
    Friend SkullTestNeeded As Boolean = False
    'Public because the manager just copies my ShowSkull code.
    Friend SkullVisible As Boolean = False

    ''' <summary>
    ''' Wanted visibility of the buy and sell pictures; a click hides a picture for a moment, and
    ''' tmrVisible restores it from these flags.
    ''' </summary>
    Private mblnBuyOk As Boolean = False
    Private mblnSellOk As Boolean = False
    ''' <summary>
    ''' Marker state for FixBidAskMarkers: -2 all hidden, -1 falling, 0 pin, 1 rising. Pictures are
    ''' touched only when this value changes.
    ''' </summary>
    Private mintLastPosition As Integer
    ''' <summary>
    ''' Top of the ask price label, captured by Start; zero means Start has not run yet.
    ''' </summary>
    Private mintTopRange As Integer
    Private msngSpacing As Single 'also accounts for top of windows
    Private mintLabelOffset As Integer
    Private ReadOnly msngLastSpread As Single
    Private mblnHadMarkers As Boolean

#End Region

#Region "Public Interface"
    Friend Property ImpliedVolatility() As Single
        Set(ByVal value As Single)
            Dim blnBad As Boolean
            Dim blnHigh As Boolean

            ' Nothing is done when the value is unchanged, so repeated quotes cost no repaint.
            If mLastImpVol <> value Then      'same as last time
                ' The value is a fraction. For example, 0.35 sets only blnHigh (italic text and
                ' warning image, shown as "35%"), while 0.45 sets both, which also adds the
                ' warning colours.
                If value >= 0.4 Then blnBad = True 'above 40% implied is pricey
                If value >= 0.3 Then blnHigh = True

                If blnBad <> mLastImpBad Then   'different from last bad result
                    mLastImpBad = blnBad
                    If blnBad Then
                        lImpVol.ForeColor = AppCommon.MyBackColor
                        lImpVol.BackColor = AppCommon.MyWarningBackColor
                    Else
                        lImpVol.ForeColor = Me.lblImpVol.ForeColor
                        lImpVol.BackColor = Color.Transparent
                    End If
                End If '=================================================================

                If blnHigh <> mLastImpHigh Then  'ditto for warning
                    mLastImpHigh = blnHigh
                    If blnHigh Then
                        lImpVol.Font = New System.Drawing.Font( _
                        lblLast.Font, FontStyle.Italic)
                        imgImpVolWarning.Visible = True
                    Else
                        lImpVol.Font = lblLast.Font
                        imgImpVolWarning.Visible = False
                    End If
                End If '=================================================================

                ' Zero or a negative value blanks the text, but the styling chosen above remains.
                If value > 0 Then
                    lImpVol.Text = FormatNumber(value * 100, 0, False, False, False) & "%"
                Else
                    lImpVol.Text = ""
                End If
                mLastImpVol = value
            End If
        End Set
        Get
            ImpliedVolatility = mLastImpVol
        End Get
    End Property
    Friend Property LastPrice() As Single
        Set(ByVal value As Single)
            mLastPrice = value
            ' With no trade time the price is hidden; the value is still stored so
            ' FixBidAskMarkers can use it later.
            If lLastTime.Text = "" Then
                lLastPrice.Text = ""
            Else : lLastPrice.Text = "$" & FormatNumber(value, 2, True, False, False)
            End If
        End Set
        Get
            LastPrice = mLastPrice
        End Get
    End Property
    Friend Property LastTime() As Date
        Set(ByVal Value As Date)
            mLastTime = Value
            ' A Date compared with Nothing is its default value, which is used here as "no trade
            ' yet". Clearing the time also clears the price and, if markers were shown, makes
            ' FixBidAskMarkers hide them because the time label is now empty.
            If mLastTime.Equals(Nothing) Then
                lLastTime.Text = ""
                lLastPrice.Text = ""
                If mblnHadMarkers Then FixBidAskMarkers()
            Else
                lLastTime.Text = FormatDateTime(mLastTime, DateFormat.ShortTime)
            End If
        End Set
        Get
            LastTime = mLastTime
        End Get
    End Property
    Friend Property OInt() As Decimal
        Set(ByVal Value As Decimal)
            If Value <> mOInt Then
                SkullTestNeeded = True
                mOInt = Value
                ' 500 or more shows normally; zero shows blank; anything else (1 to 499, or
                ' negative) gets warning colours and italics.
                Select Case mOInt
                    Case Is >= 500
                        OpenInterest.BackColor = Color.Transparent
                        OpenInterest.ForeColor = AppCommon.MyForeColor
                        OpenInterest.Font = lblLast.Font
                        OpenInterest.Text = FormatNumber(mOInt, 0, False, False, False)
                    Case Is = 0
                        OpenInterest.BackColor = Color.Transparent
                        OpenInterest.ForeColor = AppCommon.MyForeColor
                        OpenInterest.Text = ""
                    Case Else
                        OpenInterest.BackColor = AppCommon.MyWarningBackColor
                        OpenInterest.ForeColor = AppCommon.MyBackColor
                        If Not OpenInterest.Font.Italic Then
                            OpenInterest.Font = New System.Drawing.Font(lblLast.Font, FontStyle.Italic)
                        End If
                        OpenInterest.Text = FormatNumber(mOInt, 0, False, False, False)
                End Select
            End If
        End Set
        Get
            OInt = mOInt
        End Get
    End Property
    Friend Property OptCode() As String
        Set(ByVal Value As String)
            mCode = Value
        End Set
        Get
            OptCode = mCode
        End Get
    End Property

    Friend Property IsCall() As Boolean
        Set(ByVal value As Boolean)
            mIsCall = value
        End Set
        Get
            IsCall = mIsCall
        End Get
    End Property

    Friend Property AskPrice() As Single
        Set(ByVal Value As Single)
            If mAskPrice <> Value Then
                mAskPrice = Value
                lAskPrice.Text = "$" & FormatNumber(mAskPrice, 2, True, False, False)
                ' The midpoint used for the spread percent has changed, so the next Spread set
                ' must redraw even if the spread is equal.
                mblnFixSpread = True
            End If
        End Set
        Get
            AskPrice = mAskPrice
        End Get
    End Property
    Public Property AskSize() As Decimal
        'WHY Public: reading for checking
        Set(ByVal Value As Decimal)
            If mAskSize <> Value Then
                mAskSize = Value
                lAskSize.Text = FormatNumber(mAskSize, 0, False, False, False)
            End If
        End Set
        Get
            AskSize = mAskSize
        End Get
    End Property

    Friend Property BidPrice() As Single
        Set(ByVal Value As Single)
            If mBidPrice <> Value Then
                mBidPrice = Value
                lBidPrice.Text = "$" & FormatNumber(mBidPrice, 2, True, False, False)
                mblnFixSpread = True
            End If
        End Set
        Get
            BidPrice = mBidPrice
        End Get
    End Property
    Friend Property BidSize() As Decimal
        Set(ByVal Value As Decimal)
            If mBidSize <> Value Then
                mBidSize = Value
                lBidSize.Text = FormatNumber(mBidSize, 0, False, False, False)
            End If
        End Set
        Get
            BidSize = mBidSize
        End Get
    End Property
    Friend Property Spread() As Single
        Set(ByVal Value As Single)
            ' The Or also lets a bid or ask change force a redraw of an unchanged spread.
            If Value <> mSpread Or mblnFixSpread Then
                ' Start runs lazily here on first use, once the labels have their final layout.
                If mintTopRange = 0 Then Start()
                SkullTestNeeded = True
                mSpread = Value
                ' The midpoint of bid and ask is the base for the percent and the threshold below.
                mLastForSpread = (mBidPrice + mAskPrice) / 2

                mblnFixSpread = False
                ' With no usable quotes (midpoint 0.005 or less) the text and flags stay as they
                ' were, which also avoids dividing by zero.
                If mLastForSpread > 0.005 Then
                    mSpreadPercent = mSpread / mLastForSpread
                    PriceSpread.Text = "$" & FormatNumber(mSpread, 2, True, False, False) & _
                        "   " & FormatNumber(mSpreadPercent * 100, 0, False, False, False) & "%"
                    ' A spread is acceptable if it is at most a tenth of the midpoint or under
                    ' three cents. For example, bid 2.00 and ask 2.10 give a midpoint of 2.05, and
                    ' 0.10 is within 0.205, so it is fine. Bid 1.00 and ask 1.20 give a midpoint
                    ' of 1.10 and a spread of 0.20, which is above 0.11, so it shows "$0.20   18%"
                    ' in warning style.
                    If mSpread <= mLastForSpread / 10 Or mSpread < 0.03! Then
                        If SkullVisible Then SkullTestNeeded = True
                        If mblnBadSpread Then PriceSpread.Font = lblLast.Font
                        mblnBadSpread = False
                        PriceSpread.BackColor = Color.Transparent
                        PriceSpread.ForeColor = AppCommon.MyForeColor
                    Else
                        If Not SkullVisible Then SkullTestNeeded = True
                        If Not mblnBadSpread Then
                            PriceSpread.Font = New System.Drawing.Font(lblLast.Font, FontStyle.Italic)
                        End If
                        mblnBadSpread = True
                        PriceSpread.BackColor = AppCommon.MyWarningBackColor
                        PriceSpread.ForeColor = AppCommon.MyBackColor
                    End If
                End If
            End If
        End Set
        Get
            Spread = mSpread
        End Get
    End Property

    Friend Property VolumeToday() As Decimal
        Set(ByVal Value As Decimal)
            Dim blnIsBad As Boolean = False

            If Value <> mVolume Then
                SkullTestNeeded = True
                mVolume = Value
                ' Volume of 100 or more is bad only while AppCommon.MarketOpen holds and
                ' AppCommon.SkullLowVolume is above it. Zero is never bad. Any other value (1 to
                ' 99, or negative) is always bad.
                Select Case mVolume
                    Case Is >= 100
                        If AppCommon.MarketOpen Then
                            If AppCommon.SkullLowVolume > mVolume Then
                                blnIsBad = True
                            End If
                        End If
                    Case Is = 0
                        Volume.BackColor = Color.Transparent
                    Case Else : blnIsBad = True
                End Select
                If blnIsBad Then
                    Volume.BackColor = AppCommon.MyWarningBackColor
                    Volume.ForeColor = AppCommon.MyBackColor
                    If Not mblnBadVolume Then
                        Volume.Font = New System.Drawing.Font(lblLast.Font, FontStyle.Italic)
                    End If
                    Volume.Text = FormatNumber(mVolume, 0, False, False, False)
                    mblnBadVolume = True
                Else
                    Volume.BackColor = Color.Transparent
                    Volume.ForeColor = AppCommon.MyForeColor
                    If mblnBadVolume Then Volume.Font = lblLast.Font
                    ' Zero volume that is not bad leaves the text as it was; Clear is what blanks
                    ' it.
                    If mVolume > 0 Then
                        Volume.Text = FormatNumber(mVolume, 0, False, False, False)
                    End If
                    mblnBadVolume = False
                End If
            End If
        End Set
        Get
            VolumeToday = mVolume
        End Get
    End Property
#End Region

#Region "Public Subs"

    Friend Sub Clear()
        ' On Error Resume Next lets Clear continue past any failing control assignment.
        On Error Resume Next
        SkullVisible = False
        SkullTestNeeded = False
        picSkull.Visible = False
        lLastPrice.Text = ""
        lLastTime.Text = ""
        lAskPrice.Text = ""
        mAskPrice = 0
        lAskSize.Text = ""
        mAskSize = 0
        lBidPrice.Text = ""
        mBidPrice = 0
        lBidSize.Text = ""
        mBidSize = 0
        mSpread = 0
        mLastForSpread = 0
        PriceSpread.Text = ""
        ' The value -1 makes the next VolumeToday set, even with zero, differ from the stored
        ' value, so the label is repainted.
        mVolume = -1
        Volume.Text = ""
        ' mblnBadSpread, mblnBadVolume, the buy and sell flags and the marker state are not reset
        ' here, so SkullTest still sees the old spread and volume flags until the setters update
        ' them.
        mOInt = 0
        OpenInterest.Text = ""
        HighPrice.Text = ""
        LowPrice.Text = ""
        lDelta.Text = ""
        mLastImpVol = 0
        mLastImpBad = False
        mLastImpHigh = False
        lImpVol.ForeColor = Me.lblImpVol.ForeColor
        lImpVol.BackColor = Color.Transparent
        lImpVol.Font = lblLast.Font
        lImpVol.Text = ""
        imgImpVolWarning.Visible = False
    End Sub

    ''' <summary>
    ''' Reapplies the theme colours. Values that are in warning state keep AppCommon.MyBackColor as
    ''' their foreground, so the text stays readable on the warning background.
    ''' </summary>
    Friend Sub DarkModeChange()
        On Error Resume Next
        Me.ForeColor = AppCommon.MyForeColor
        Me.BackColor = AppCommon.MyBackColor
        'This label is a special case. The .Net foreground gets inherited
        'by the subsiduary labels so they match.
        '(Opposite of the background which doen't transfer.)
        lImpVol.ForeColor = Me.ForeColor
        lblAsk.ForeColor = Me.ForeColor
        lblBid.ForeColor = Me.ForeColor
        lblCode.ForeColor = Me.ForeColor
        lblDelta.ForeColor = Me.ForeColor
        lblHigh.ForeColor = Me.ForeColor
        lblImpVol.ForeColor = Me.ForeColor
        lblLast.ForeColor = Me.ForeColor
        lblLow.ForeColor = Me.ForeColor
        lblOInt.ForeColor = Me.ForeColor
        lblSpread.ForeColor = Me.ForeColor
        lblVolume.ForeColor = Me.ForeColor
        lLastPrice.ForeColor = Me.ForeColor
        lLastTime.ForeColor = Me.ForeColor
        lAskPrice.ForeColor = Me.ForeColor
        lAskSize.ForeColor = Me.ForeColor
        lBidPrice.ForeColor = Me.ForeColor
        lBidSize.ForeColor = Me.ForeColor
        If mblnBadSpread Then PriceSpread.ForeColor = AppCommon.MyBackColor Else PriceSpread.ForeColor = Me.ForeColor
        If mblnBadVolume Then Volume.ForeColor = AppCommon.MyBackColor Else Volume.ForeColor = Me.ForeColor
        ' This repeats the OInt setter's rule: a nonzero value below 500 has warning colours.
        If mOInt <> 0 And mOInt < 500 Then OpenInterest.ForeColor = AppCommon.MyBackColor Else OpenInterest.ForeColor = Me.ForeColor
        HighPrice.ForeColor = Me.ForeColor
        LowPrice.ForeColor = Me.ForeColor
        lDelta.ForeColor = Me.ForeColor
        If mLastImpBad Then lImpVol.ForeColor = AppCommon.MyBackColor Else lImpVol.ForeColor = Me.ForeColor
    End Sub

    ''' <summary>
    ''' Places a marker beside the bid and ask labels that shows where the last trade sits between
    ''' them. It relies on Start having captured the geometry, and it checks lLastTime, so it must
    ''' run after LastTime.
    ''' </summary>
    Friend Sub FixBidAskMarkers()
        On Error Resume Next
        ' Markers are hidden when there is no trade time or when AppCommon.OptionBidAskMarkers is
        ' off.
        If lLastTime.Text = "" Or Not AppCommon.OptionBidAskMarkers Then
            mblnHadMarkers = False
            If mintLastPosition > -2 Then
                picPin.Visible = False
                picFalling.Visible = False
                picRising.Visible = False
                mintLastPosition = -2
            End If
            Exit Sub
        End If
        ' Both sides must be above a cent, with the ask more than half a cent above the bid. This
        ' avoids dividing by zero or by a crossed market.
        If mAskPrice > 0.01 And mBidPrice > 0.01 And _
        mAskPrice > mBidPrice + 0.005 Then
            ' Ratio is 0 when the last price is at the ask and 1 when it is at the bid. For
            ' example, bid 1.00, ask 1.20 and last 1.05 give 0.15 / 0.20 = 0.75.
            Dim Ratio As Single = (mAskPrice - mLastPrice) / _
                (mAskPrice - mBidPrice)
            ' msngSpacing is ask.Top minus bid.Top, so a ratio of 0 puts the pin on the ask row
            ' and a ratio of 1 puts it on the bid row.
            picPin.Top = mintTopRange - msngSpacing * Ratio + mintLabelOffset
            Select Case Ratio
                ' A last price above the ask gives a negative ratio and shows the falling picture
                ' beside the ask.
                Case Is < 0
                    If mintLastPosition <> -1 Then
                        picPin.Visible = False
                        picFalling.Visible = True
                        picRising.Visible = False
                        mintLastPosition = -1
                    End If
                ' A last price below the bid gives a ratio above 1. A zero last price (ask /
                ' spread, also above 1) lands here too, and the check on mLastPrice keeps the
                ' rising picture hidden in that case.
                Case Is > 1
                    If mintLastPosition <> 1 Then
                        picPin.Visible = False
                        picFalling.Visible = False
                        If mLastPrice > 0.01 Then
                            picRising.Visible = True
                        End If
                        mintLastPosition = 1
                    End If
                Case Else
                    If mintLastPosition <> 0 Then
                        picPin.Visible = True
                        picFalling.Visible = False
                        picRising.Visible = False
                        mintLastPosition = 0
                    End If
            End Select
            mblnHadMarkers = True
        Else
            mblnHadMarkers = False
            If mintLastPosition > -2 Then
                picPin.Visible = False
                picFalling.Visible = False
                picRising.Visible = False
                mintLastPosition = -2
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets up an alternate layout: a bold, boxed strike label with its own tooltip, and the sell
    ''' and dump pictures placed right after buy with 2-pixel gaps.
    ''' </summary>
    Friend Sub QuadMode()
        On Error Resume Next
        TTip.SetToolTip(lblCode, "Strike Price. Click here to open this option in a separate window.")
        lblCode.Text = ""
        lblCode.Font = New System.Drawing.Font(lblCode.Font, FontStyle.Bold)
        lblCode.BorderStyle = BorderStyle.FixedSingle
        picSell.Image = imgList.Images(2)
        picDump.Image = imgList.Images(3)
        picSell.Left = picBuy.Left + picBuy.Width + 2
        picDump.Left = picSell.Left + picSell.Width + 2
    End Sub

    Friend Sub SetBuyButton(ByVal bEnable As Boolean)
        On Error Resume Next
        ' Acts only on a change. The call or put image (index 0 or 1) is therefore chosen when the
        ' button is enabled, and a later IsCall change does not swap it until the button is
        ' disabled and enabled again.
        If mblnBuyOk <> bEnable Then
            If bEnable Then
                If mIsCall Then
                    picBuy.Image = imgList.Images(0)
                Else
                    picBuy.Image = imgList.Images(1)
                End If
                picBuy.Visible = True
            Else
                picBuy.Visible = False
            End If
            mblnBuyOk = bEnable
        End If
    End Sub

    Friend Sub SetSellButtons(ByVal bEnable As Boolean)
        On Error Resume Next
        If mblnSellOk <> bEnable Then
            If bEnable Then
                picSell.Image = imgList.Images(2)
                picDump.Image = imgList.Images(3)
                picSell.Visible = True
                picDump.Visible = True
            Else
                picSell.Visible = False
                picDump.Visible = False
            End If
            mblnSellOk = bEnable
        End If
    End Sub

    ''' <summary>
    ''' A non-empty message shows the skull with that text as its tooltip, and an empty one hides
    ''' it. The message is kept in mstrOldReason in both cases.
    ''' </summary>
    Friend Sub ShowSkull(ByVal vstrMessage As String)
        If Len(vstrMessage) > 0 Then
            TTip.SetToolTip(picSkull, vstrMessage)
            SkullVisible = True
            picSkull.Visible = True
        Else
            SkullVisible = False
            picSkull.Visible = False
        End If
        mstrOldReason = vstrMessage
    End Sub
    ''' <summary>
    ''' Combines the four warning flags into one reason string. Open interest is tested directly,
    ''' not through a flag: a value of 1 to 499 counts. For example, low open interest with a high
    ''' spread gives "Low Open Interest, High Spread". Implied volatility counts only at the 40%
    ''' level (mLastImpBad), not at 30%.
    ''' </summary>
    Friend Sub SkullTest()
        On Error Resume Next
        Dim blnBad As Boolean
        Dim strSkullReason As String = ""

        ' Cleared first, so the flag stays false until a setter raises it again.
        SkullTestNeeded = False
        If mOInt > 0 And mOInt < 500 Then
            strSkullReason = "Low Open Interest"
            blnBad = True
        End If
        If mblnBadVolume Then
            If Len(strSkullReason) > 0 Then
                strSkullReason = strSkullReason & ", Volume"
            Else
                strSkullReason = "Low Volume"
            End If
            blnBad = True
        End If
        If mblnBadSpread Then
            If Len(strSkullReason) > 0 Then
                strSkullReason = strSkullReason & ", High Spread"
            Else
                strSkullReason = "High Spread"
            End If
            blnBad = True
        End If
        If mLastImpBad Then
            If Len(strSkullReason) > 0 Then
                strSkullReason = strSkullReason & ", High Implied Volatility"
            Else
                strSkullReason = "High Implied Volatility"
            End If
            blnBad = True
        End If

        ' The skull is shown or hidden when its state flips. If it stays visible, ShowSkull is
        ' called only when the reason text has changed.
        If blnBad <> SkullVisible Then
            ShowSkull(strSkullReason)
        ElseIf blnBad Then
            If mstrOldReason <> strSkullReason Then
                ShowSkull(strSkullReason)
            End If
        End If
    End Sub
#End Region

#Region "Private Subs"
    Private Sub Start()
        On Error Resume Next
        ' The label offset is a quarter of the combined heights of the ask label and the pin, used
        ' to centre the pin on a price row.
        mintLabelOffset = (lAskPrice.Height + picPin.Height) / 4
        mintTopRange = lAskPrice.Top
        msngSpacing = lAskPrice.Top - lBidPrice.Top
        picFalling.Left = lAskPrice.Left - picFalling.Width
        picRising.Left = picFalling.Left
        picFalling.Top = lAskPrice.Top
        ' The falling picture sits level with the top of the ask label, and the rising picture is
        ' bottom-aligned with the bid label.
        picRising.Top = lBidPrice.Top + lBidPrice.Height - picRising.Height

        ' This matches the all-hidden state set just below, so FixBidAskMarkers treats the markers
        ' as hidden.
        mintLastPosition = -2
        picPin.Left = lAskPrice.Left - picPin.Width
        picPin.Visible = False
        picFalling.Visible = False
        picRising.Visible = False
        ' Start ends by applying the theme colours to every label.
        DarkModeChange()
    End Sub

#End Region

#Region "Event Handlers"
    Private Sub lblCode_MouseUp(ByVal sender As Object, _
                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCode.MouseUp
        On Error Resume Next
        ' A click without Ctrl raises ClickCodeShift and a Ctrl-click raises ClickedCode; both
        ' pass the option code.
        If Not My.Computer.Keyboard.CtrlKeyDown Then
            RaiseEvent ClickCodeShift(mCode)
        Else
            RaiseEvent ClickedCode(mCode)
        End If
    End Sub

    Private Sub picBuy_MouseDown(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBuy.MouseDown
        ' The picture is hidden before the event is raised, which blocks a second click.
        ' tmrVisible shows it again later only if it is still enabled.
        picBuy.Visible = False
        RaiseEvent ClickBuy(mCode)
        tmrVisible.Enabled = True
    End Sub

    Private Sub picSell_MouseDown(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSell.MouseDown
        picSell.Visible = False
        picDump.Visible = False
        RaiseEvent ClickSell(mCode)
        tmrVisible.Enabled = True
    End Sub

    Private Sub picDump_MouseDown(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDump.MouseDown
        picDump.Visible = False
        picSell.Visible = False
        RaiseEvent ClickDump(mCode)
        tmrVisible.Enabled = True
    End Sub

    ''' <summary>
    ''' The caption label and both value labels of a group share one handler, so a click anywhere in
    ''' the group raises the same event.
    ''' </summary>
    Private Sub lBidPrice_MouseClick(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblBid.MouseClick, lBidPrice.MouseClick, lBidSize.MouseClick
        RaiseEvent ClickBid(e.Button = Windows.Forms.MouseButtons.Right)
    End Sub

    Private Sub lAskPrice_MouseClick(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblAsk.MouseClick, lAskPrice.MouseClick, lAskSize.MouseClick
        RaiseEvent ClickAsk(e.Button = Windows.Forms.MouseButtons.Right)
    End Sub

    Private Sub lblSpread_MouseClick(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblSpread.MouseClick, PriceSpread.MouseClick
        RaiseEvent ClickSpread(e.Button = Windows.Forms.MouseButtons.Right)
    End Sub

    Private Sub lblLast_MouseClick(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles lLastTime.MouseClick, lblLast.MouseClick, lLastPrice.MouseClick
        'OK, Did a bunch of tests. Mouse delay in clicking seems to be avg 190ms (from hesitate, tension breaks)
        'Mouse up-down events are usually < 70ms.
        RaiseEvent ClickLast(e.Button = Windows.Forms.MouseButtons.Right)
    End Sub

    Private Sub HighPrice_MouseClick(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblHigh.MouseClick, HighPrice.MouseClick
        RaiseEvent ClickHigh(e.Button = Windows.Forms.MouseButtons.Right)
    End Sub

    Private Sub lblLow_MouseClick(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblLow.MouseClick, LowPrice.MouseClick
        RaiseEvent ClickLow(e.Button = Windows.Forms.MouseButtons.Right)
    End Sub

    ''' <summary>
    ''' The timer works as a one-shot: it restores whichever trade pictures are still enabled, then
    ''' turns itself off.
    ''' </summary>
    Private Sub tmrVisible_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrVisible.Tick
        On Error Resume Next
        If mblnBuyOk Then picBuy.Visible = True
        If mblnSellOk Then
            picSell.Visible = True
            picDump.Visible = True
        End If
        tmrVisible.Enabled = False
    End Sub
#End Region

End Class
End Namespace
