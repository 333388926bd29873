' Shows bid, ask, mid, last and VWAP prices for one stock code, and colours each price by how far
' it moved since the previous refresh. ChangedStock looks up the code in TM.Items, stores baseline
' values and resets the markers. FixAsk, FixBid and FixLast update one label each and re-enable
' tmrFastUpdate. Its Tick disables the timer and runs FixBAMarkers, which recolours the labels
' against the baselines and places a pin or arrow marker by where Last sits between ask and bid.
' Display does the one-time layout, and the window location is restored from the registry and
' saved on close.
Namespace IB_Data_Feed
Partial Friend Class frmAsk
    Implements IAppEventsInterface

    ''' <summary>
    ''' The "HKEY_CURRENT_USER\" prefix is stripped by length before CreateSubKey at closing, so the
    ''' path must keep starting with it.
    ''' </summary>
    Private Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBAskBid"
    Private Const WindowTitle As String = "Bid Ask "

    ''' <summary>
    ''' Replaced on every ChangedStock; each Fix method exits early while it is Nothing.
    ''' </summary>
    Private t As OneTick

    Private mstrCode As String
    ''' <summary>
    ''' The baselines FixBAMarkers compares against. Each is overwritten right after its comparison,
    ''' so a colour reflects only the move since the previous refresh.
    ''' </summary>
    Private msngLastBid As Single
    Private msngLastAsk As Single
    Private msngLastMid As Single
    Private msngLastPrice As Single
    ''' <summary>
    ''' Set only in ChangedStock, so the colour thresholds based on it stay fixed until the stock
    ''' changes again.
    ''' </summary>
    Private msngLastSpread As Single

    ''' <summary>
    ''' Holds -1 for the falling picture, 0 for the pin and 1 for the rising picture. -2 matches
    ''' none of them, which forces the next FixBAMarkers to set all three visibilities.
    ''' </summary>
    Private mintLastPosition As Integer

    ''' <summary>
    ''' mintTopRange and msngSpacing are taken from the ask and bid label tops, so the pin can be
    ''' placed along the span between those two rows.
    ''' </summary>
    Private mintTopRange As Integer
    Private msngSpacing As Single
    Private mintLabelOffset As Integer

    Friend Sub Display(ByVal ResetWindow As Boolean)
        On Error Resume Next

        ' BidAskVisible guards setup that runs only when the form is first shown. It is cleared
        ' again at closing.
        If BidAskVisible = False Then

            BidAskVisible = True

            Call MoveIntoPlace()

            Me.Show()

            Call MoveIntoPlace()

            Call FixDarkMode()
            ' Both arrow pictures share one Left, just left of the ask label.
            picFalling.Left = lAskPrice.Left - picFalling.Width
            picRising.Left = picFalling.Left

            ' A quarter of the ask label height plus the pin height, added to the pin's Top. For
            ' example, heights 20 and 12 give 8.
            mintLabelOffset = (lAskPrice.Height + picPin.Height) / 4

            lblVWAP.ForeColor = Color.Gray
            lVWAP.ForeColor = lblVWAP.ForeColor

            Call ChangedStock()
        End If

        ' Recomputed on every call, outside the first-show block.
        mintTopRange = lAskPrice.Top
        msngSpacing = lAskPrice.Top - lBidPrice.Top

        Call Me.BringToFront()

        If FirstMinute = False Then Call SetAppFocus(Me.Handle)

        Call Me.SetTopLevel(False)
        Call Me.SetTopLevel(True)

        Call Me.Activate()

        ' Applied last, so a reset overrides the location restored by MoveIntoPlace.
        If ResetWindow = True Then
            Call ResetFormPosition()
        End If

    End Sub

    Friend Sub ChangedStock()
        On Error Resume Next

        mstrCode = CurrentStockCode

        ' An empty current code falls back to a fixed default code.
        If mstrCode = "" Then
            mstrCode = "SPY"
        End If

        Me.Text = WindowTitle & mstrCode

        ' If no tick exists for the code, the stored values and price labels are cleared.
        t = Nothing
        t = TM.Items(mstrCode)

        If IsNothing(t) = False Then

            msngLastBid = t.Bid
            ' A price of 0.005 or less counts as missing and blanks the label. The stored baseline
            ' still takes the raw value.
            If t.Bid > 0.005 Then
                lBidPrice.Text = FormatNumber(msngLastBid, 2)
            Else
                lBidPrice.Text = ""
            End If
            lBidPrice.ForeColor = MyForeColor

            msngLastAsk = t.Ask
            If t.Ask > 0.005 Then
                lAskPrice.Text = FormatNumber(msngLastAsk, 2)
            Else
                lAskPrice.Text = ""
            End If
            lAskPrice.ForeColor = MyForeColor

            ' With bid 10.00 and ask 10.10 the spread is 0.10, so FixBAMarkers treats a move above
            ' 0.05 as a strong move.
            msngLastSpread = t.Ask - t.Bid

            msngLastMid = (t.Bid + t.Ask) * 0.5
            If t.Bid > 0.005 And t.Ask > 0.005 Then
                lMidPrice.Text = FormatNumber(msngLastMid, 2)
            Else
                lMidPrice.Text = ""
            End If
            lMidPrice.ForeColor = MyForeColor

            If t.VWAP > 0.005 Then
                lVWAP.Text = FormatNumber(t.VWAP, 2)
            Else
                lVWAP.Text = ""
            End If

            msngLastPrice = t.LastPrice

        Else
            msngLastBid = 0
            msngLastAsk = 0
            msngLastMid = 0
            msngLastSpread = 0
            msngLastPrice = 0
            lBidPrice.Text = ""
            lAskPrice.Text = ""
            lMidPrice.Text = ""
            lVWAP.Text = ""
        End If

        ' Unlike the other prices, Last is printed even when it is zero or missing.
        lLastPrice.Text = FormatNumber(msngLastPrice, 2)
        lLastPrice.ForeColor = MyForeColor

        mintLastPosition = -2

        picPin.Visible = False
        picFalling.Visible = False
        picRising.Visible = False

        ' Starts a one-shot refresh, so the markers and colours are laid out against the new
        ' baselines.
        tmrFastUpdate.Enabled = True

    End Sub

    Friend Sub ChangedOptionSummary(ByVal vstrStockCode As String)
        On Error Resume Next

        ' Summaries for any other code are ignored.
        If vstrStockCode <> mstrCode Then Exit Sub

        Call Me.ChangedStock()

    End Sub

    Private Sub FixDarkMode()
        On Error Resume Next

        Me.ForeColor = MyForeColor
        Me.BackColor = MyBackColor
        lblAsk.ForeColor = Me.ForeColor
        lblMid.ForeColor = Me.ForeColor
        lblBid.ForeColor = Me.ForeColor
        lblLast.ForeColor = Me.ForeColor
    End Sub

    ''' <summary>
    ''' Updates only the text. The colour is set later by FixBAMarkers, on the timer tick.
    ''' </summary>
    Friend Sub FixAsk()
        On Error Resume Next

        If IsNothing(t) Then Exit Sub

        If t.Ask > 0.005 Then
            lAskPrice.Text = FormatNumber(t.Ask, 2)
        Else
            lAskPrice.Text = ""
        End If

        tmrFastUpdate.Enabled = True

    End Sub

    Friend Sub FixBid()
        On Error Resume Next

        If IsNothing(t) Then Exit Sub

        If t.Bid > 0.005 Then
            lBidPrice.Text = FormatNumber(t.Bid, 2)
        Else
            lBidPrice.Text = ""
        End If

        tmrFastUpdate.Enabled = True

    End Sub

    Friend Sub FixLast()
        On Error Resume Next

        If IsNothing(t) Then Exit Sub

        lLastPrice.Text = FormatNumber(t.LastPrice, 2)

        tmrFastUpdate.Enabled = True

    End Sub

    ''' <summary>
    ''' Compares each current price with its stored baseline, colours the label, and then stores the
    ''' current price as the new baseline.
    ''' </summary>
    Private Sub FixBAMarkers()
        On Error Resume Next

        Dim sngTemp As Single
        If IsNothing(t) Then Exit Sub

        ' Here both sides must be present. ChangedStock applies the same test.
        If t.Bid > 0.005 And t.Ask > 0.005 Then
            lMidPrice.Text = FormatNumber((t.Bid + t.Ask) * 0.5, 2)
        Else
            lMidPrice.Text = ""
        End If

        If t.VWAP > 0.005 Then
            lVWAP.Text = FormatNumber(t.VWAP, 2)
        Else
            lVWAP.Text = ""
        End If

        ' The first matching case wins. With a spread of 0.10: a rise of 0.06 is above 0.05 and
        ' the spread is above 0.02, giving YellowGreen; a rise of 0.03 gives GridTextGreen; a move
        ' of 0.005 gives MyForeColor. Falls mirror this with Pink and GridTextRed.
        Select Case t.Ask - msngLastAsk
            Case Is > (msngLastSpread * 0.5)
                If msngLastSpread > 0.02 Then
                    lAskPrice.ForeColor = System.Drawing.Color.YellowGreen
                Else
                    lAskPrice.ForeColor = GridTextGreen
                End If
            Case Is >= 0.01
                lAskPrice.ForeColor = GridTextGreen
            Case Is <= (-msngLastSpread * 0.5)
                If msngLastSpread > 0.02 Then
                    lAskPrice.ForeColor = System.Drawing.Color.Pink
                Else
                    lAskPrice.ForeColor = GridTextRed
                End If
            Case Is <= -0.01
                lAskPrice.ForeColor = GridTextRed
            Case Else
                lAskPrice.ForeColor = MyForeColor
        End Select
        msngLastAsk = t.Ask

        Select Case t.Bid - msngLastBid
            Case Is > (msngLastSpread * 0.5)
                If msngLastSpread > 0.02 Then
                    lBidPrice.ForeColor = System.Drawing.Color.YellowGreen
                Else
                    lBidPrice.ForeColor = GridTextGreen
                End If
            Case Is >= 0.01
                lBidPrice.ForeColor = GridTextGreen
            Case Is <= (-msngLastSpread * 0.5)
                If msngLastSpread > 0.02 Then
                    lBidPrice.ForeColor = System.Drawing.Color.Pink
                Else
                    lBidPrice.ForeColor = GridTextRed
                End If
            Case Is <= -0.01
                lBidPrice.ForeColor = GridTextRed
            Case Else
                lBidPrice.ForeColor = MyForeColor
        End Select
        msngLastBid = t.Bid

        Select Case ((t.Bid + t.Ask) * 0.5) - msngLastMid
            Case Is > (msngLastSpread * 0.5)
                If msngLastSpread > 0.02 Then
                    lMidPrice.ForeColor = System.Drawing.Color.YellowGreen
                Else
                    lMidPrice.ForeColor = GridTextGreen
                End If
            Case Is >= 0.01
                lMidPrice.ForeColor = GridTextGreen
            Case Is <= (-msngLastSpread * 0.5)
                If msngLastSpread > 0.02 Then
                    lMidPrice.ForeColor = System.Drawing.Color.Pink
                Else
                    lMidPrice.ForeColor = GridTextRed
                End If
            Case Is <= -0.01
                lMidPrice.ForeColor = GridTextRed
            Case Else
                lMidPrice.ForeColor = MyForeColor
        End Select
        msngLastMid = (t.Bid + t.Ask) * 0.5

        Select Case t.LastPrice - msngLastPrice
            Case Is > (msngLastSpread * 0.5)
                If msngLastSpread > 0.02 Then
                    lLastPrice.ForeColor = System.Drawing.Color.YellowGreen
                Else
                    lLastPrice.ForeColor = GridTextGreen
                End If
            Case Is >= 0.01
                lLastPrice.ForeColor = GridTextGreen
            Case Is <= (-msngLastSpread * 0.5)
                If msngLastSpread > 0.02 Then
                    lLastPrice.ForeColor = System.Drawing.Color.Pink
                Else
                    lLastPrice.ForeColor = GridTextRed
                End If
            Case Is <= -0.01
                lLastPrice.ForeColor = GridTextRed
            Case Else
                lLastPrice.ForeColor = MyForeColor
        End Select
        msngLastPrice = t.LastPrice

        ' The fraction is (Ask - Last) / (Ask - Bid). With bid 10.00, ask 10.10 and last 10.02 it
        ' is 0.08 / 0.10 = 0.8.
        sngTemp = t.Ask - t.Bid

        ' When the spread is zero or negative, the fraction keeps that spread value. Zero then
        ' selects the pin, and a negative value selects the falling picture.
        If sngTemp > 0 Then
            sngTemp = (t.Ask - t.LastPrice) / sngTemp
        End If

        ' Because msngSpacing is the ask top minus the bid top, a fraction of 0 puts the pin at
        ' the ask row and 1 puts it at the bid row.
        picPin.Top = mintTopRange - (msngSpacing * sngTemp) + mintLabelOffset

        ' Below 0 means Last is above the ask and above 1 means Last is below the bid. Visibility
        ' is changed only when the position differs from the stored one.
        Select Case sngTemp
            Case Is < 0
                If mintLastPosition <> -1 Then
                    picPin.Visible = False
                    picFalling.Visible = True
                    picRising.Visible = False
                    mintLastPosition = -1
                End If
            Case Is > 1
                If mintLastPosition <> 1 Then
                    picPin.Visible = False
                    picFalling.Visible = False
                    ' A missing Last price gives a fraction above 1, so the rising marker stays
                    ' hidden. Position 1 is not recorded then, so the marker is shown once a Last
                    ' price arrives.
                    If t.LastPrice > 0.005 Then
                        picRising.Visible = True
                        mintLastPosition = 1
                    Else
                        mintLastPosition = -2
                    End If
                End If
            Case Else
                If mintLastPosition <> 0 Then
                    picPin.Visible = True
                    picFalling.Visible = False
                    picRising.Visible = False
                    mintLastPosition = 0
                End If
        End Select

    End Sub

    ''' <summary>
    ''' An empty stored string, which is also what a failed read leaves, puts the form at the
    ''' top-left corner.
    ''' </summary>
    Private Sub MoveIntoPlace()
        On Error Resume Next

        Const KeyName As String = "Location"

        Dim strTemp As String
        strTemp = My.Computer.Registry.GetValue(RegPath, KeyName, "")
        If Len(strTemp) > 0 Then
            Call FormDimensionsFromString(Me, strTemp)
        Else
            Me.Left = 0
            Me.Top = 0
        End If

    End Sub

    Private Sub ResetFormPosition()
        On Error Resume Next

        Me.Left = 0
        Me.Top = 0
    End Sub

    Private Sub ResizeControls()
        On Error Resume Next

    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next

        Select Case m.Msg

            ' WM_MenuChar is answered with TellWinProcIgnore instead of being passed on. Every
            ' other message goes to the base handler.
            Case WM_MenuChar
                m.Result = TellWinProcIgnore

            Case Else
                MyBase.WndProc(m)
        End Select

    End Sub

    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        ' Cleared so that the next Display repeats the one-time setup.
        BidAskVisible = False

        tmrFastUpdate.Enabled = False

        ' Opens or creates the key and closes the returned handle at once, before SetValue writes
        ' the location.
        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()
        Dim strTemp As String
        strTemp = FormDimensionsToString(Me, False, True)
        My.Computer.Registry.SetValue(RegPath, "Location", strTemp)
    End Sub

    Private Sub frm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        On Error Resume Next

        e.Handled = ProcessKeystroke(e.KeyCode, e.Shift, e.Control, e.Alt, Me)

        ' The position is reset only when ProcessKeystroke left the key unhandled and LastKeyALTZ
        ' is set.
        If e.Handled = False Then
            If LastKeyALTZ = True Then
                Call ResetFormPosition()
            End If
        End If

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        On Error Resume Next

        Call ResizeControls()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrFastUpdate.Tick
        On Error Resume Next

        ' Disabled first so each enable gives one run. Several Fix calls before a tick therefore
        ' collapse into a single FixBAMarkers.
        tmrFastUpdate.Enabled = False
        FixBAMarkers()

    End Sub

    Public Sub AppFormEvent(eType As FormEventTypes) Implements IAppEventsInterface.AppFormEvent

        ' Only the dark-mode event is acted on; every other event type is ignored.
        Select Case eType
            Case FormEventTypes.feDarkMode
                FixDarkMode()

        End Select

    End Sub

End Class
End Namespace
