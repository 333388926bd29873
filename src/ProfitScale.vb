' Draws a vertical column of clickable labels that works as a profit scale, with each label one
' step apart and the highest value at the top. The middle label shows the current gain on a green,
' red or blue bar. CreateLabels must run first to build and size the labels, SetLabelPriceRange
' then sets the step and resets the scale, and MoveColorBar recentres the scale on each new gain.
' SetSellPrice marks the label nearest the sell profit with a raised border and moves picCheckbox
' beside it, and ClearSellPrice removes that mark. scaleArray mirrors the labels' numeric values,
' and msngLastGain lets later calls redraw at the same place.
Namespace IB_Data_Feed
Public Class ProfitScale

  Private mintLabels As Integer
  Private mintMiddleLabel As Integer
  Private labelArray() As Label
  ''' <summary>
  ''' Numeric value of each label, with index 0 at the top; MoveColorBar searches it to place the
  ''' sell marker.
  ''' </summary>
  Private scaleArray() As Single
  Private msngScaleStep As Single
  ''' <summary>
  ''' Last gain after snapping to the step, so that ResizeLabels and SetSellPrice can redraw without
  ''' a new value.
  ''' </summary>
  Private msngLastGain As Single
  Private mintPicOffset As Integer
  Private mblnSellSet As Boolean
  Private msngSellPrice As Single
  ''' <summary>
  ''' Sell price minus buy cost, which is the gain at which the sell marker sits on the scale.
  ''' </summary>
  Private msngSellOffsetPrice As Single
  ''' <summary>
  ''' Index of the label that carries the sell marker, or -1 after a reset so that the next
  ''' MoveColorBar applies the marker again.
  ''' </summary>
  Private mintSellLabel As Integer
  Private mfntLabels As Font


  ''' <summary>
  ''' Raised with the clicked label's text converted to a number.
  ''' </summary>
  Public Event ClickLabel(ByVal PriceOffset As Single)

  ''' <summary>
  ''' Chooses how MoveColorBar snaps the gain to the step: rounding to the nearest step when set,
  ''' truncation toward zero otherwise.
  ''' </summary>
  Public SPXMode As Boolean


  Public Sub MoveColorBar(ByVal vsngGain As Single)

    On Error Resume Next

    Dim intC As Integer
    Dim intBackgroundColor As Integer


    labelArray(mintMiddleLabel).Text = FormatNumber(vsngGain, 2)
    Select Case vsngGain
      Case 0.0
        labelArray(mintMiddleLabel).BackColor = Color.Blue
      Case Is > 0.0
        Dim intTemp As Integer
        Dim clrGreen As Color = Color.Green
        'Compute velocity and assign a color to it
        intTemp = CInt(255 * vsngGain / msngScaleStep) + 90
        If intTemp > 255 Then
          intTemp = 255
        ElseIf intTemp < 50 Then
          intTemp = 50
        End If
        labelArray(mintMiddleLabel).BackColor = Color.FromArgb(intTemp \ 2, intTemp, intTemp \ 2)
      Case Else
        'Compute velocity and assign a color to it
        intBackgroundColor = CInt(Math.Abs(255 * vsngGain) / msngScaleStep) + 90
        If intBackgroundColor > 255 Then
          intBackgroundColor = 255
        ElseIf intBackgroundColor < 50 Then
          intBackgroundColor = 50
        End If
        labelArray(mintMiddleLabel).BackColor = Color.FromArgb(intBackgroundColor, intBackgroundColor \ 2, intBackgroundColor \ 2)

    End Select


    If SPXMode Then
      ' With step 0.05 and gain 0.08, rounding gives 0.10 here while the Mod branch gives 0.05;
      ' the middle label's text keeps the unsnapped gain.
      vsngGain = CSng(Math.Round(vsngGain / msngScaleStep, 0)) * msngScaleStep
    Else
      vsngGain = vsngGain - (vsngGain Mod msngScaleStep)
    End If
    scaleArray(mintMiddleLabel) = vsngGain
    msngLastGain = vsngGain
    ' The top label starts middle steps above the snapped gain, so gain 0.10 with step 0.05 and
    ' middle 5 gives 0.35. The first loop ends with sngPrice back at the gain, so the second loop
    ' subtracts before writing and skips the middle value.
    Dim sngPrice As Single = CSng(Math.Round(vsngGain + (msngScaleStep * mintMiddleLabel), 2))
    For intC = 0 To mintMiddleLabel - 1
      labelArray(intC).Text = FormatNumber(sngPrice, 2)
      scaleArray(intC) = sngPrice
      sngPrice -= msngScaleStep
    Next
    For intC = mintMiddleLabel + 1 To mintLabels - 1
      sngPrice -= msngScaleStep
      labelArray(intC).Text = FormatNumber(sngPrice, 2)
      scaleArray(intC) = sngPrice
    Next

    'Move pic to where the sell price label is
    If mblnSellSet Then
      Dim sngSpreadGain As Single
      Dim intLabelIndex As Integer
      ' Picks the first label from the top that lies within one step of the sell offset; if no
      ' label matches, the index stays 0.
      For intC = 0 To mintLabels - 1
        sngSpreadGain = scaleArray(intC) - msngSellOffsetPrice
        If Math.Abs(sngSpreadGain) < msngScaleStep Then
          intLabelIndex = intC
          Exit For
        End If
      Next
      ' Restyles only when the marker moves, and resets the old label's border and alignment
      ' first.
      If mintSellLabel <> intLabelIndex Then
        labelArray(mintSellLabel).BorderStyle = BorderStyle.None
        labelArray(mintSellLabel).TextAlign = ContentAlignment.MiddleCenter
        mintSellLabel = intLabelIndex
        labelArray(intLabelIndex).BorderStyle = BorderStyle.Fixed3D
        labelArray(intLabelIndex).TextAlign = ContentAlignment.MiddleLeft
      End If
      picCheckbox.Top = labelArray(mintSellLabel).Top - 5

      ' The marked label shows the exact sell offset in place of its scale value.
      labelArray(mintSellLabel).Text = FormatNumber(msngSellOffsetPrice, 2)
    End If


  End Sub


  Public Sub CreateLabels(ByVal vintNumberOfLabels As Integer)

    On Error Resume Next

    ' The labels are built only once; later calls are ignored whatever count they pass.
    If mintLabels > 0 Then
      Exit Sub
    End If
    Dim intC As Integer
    mintLabels = vintNumberOfLabels
    ' The middle index rounds down: 11 labels give 5, and 10 labels give 4.
    mintMiddleLabel = (vintNumberOfLabels - 1) \ 2
    ReDim labelArray(mintLabels - 1)
    ReDim scaleArray(mintLabels - 1)
    For intC = 0 To vintNumberOfLabels - 1
      labelArray(intC) = New Label
      labelArray(intC).Text = " " & intC + 1
      labelArray(intC).Location = New Point(0, 30 * intC)
      labelArray(intC).TextAlign = ContentAlignment.MiddleCenter
      labelArray(intC).BackColor = Color.Transparent
      labelArray(intC).AutoSize = False
      labelArray(intC).ForeColor = Color.Black
      AddHandler labelArray(intC).Click, AddressOf Me.Label_Click
      Me.Controls.Add(labelArray(intC))
    Next

    picCheckbox.Visible = False

    ResizeLabels()

  End Sub


  Public Sub SetLabelPriceRange(ByVal vsngStep As Single,
                                ByVal vintDigits As Integer)

    On Error Resume Next

    Dim intC As Integer

    msngScaleStep = vsngStep
    mblnSellSet = False
    msngLastGain = 0
    ' Values fall by one step per label from step*middle at the top, so step 0.05 with 11 labels
    ' runs from 0.25 down to -0.25 with zero in the middle.
    Dim sngPrice As Single = msngScaleStep * mintMiddleLabel
    For intC = 0 To mintLabels - 1
      scaleArray(intC) = sngPrice - (intC * msngScaleStep)
      labelArray(intC).Text = FormatNumber(scaleArray(intC), vintDigits)
      labelArray(intC).BorderStyle = BorderStyle.None
      labelArray(intC).TextAlign = ContentAlignment.MiddleCenter
    Next

    picCheckbox.Visible = False

  End Sub

  Public Sub ClearSellPrice()

    Dim intC As Integer
    mintSellLabel = -1
    mblnSellSet = False
    picCheckbox.Visible = False
    For intC = 0 To mintLabels - 1
      labelArray(intC).BorderStyle = BorderStyle.None
      labelArray(intC).TextAlign = ContentAlignment.MiddleCenter
    Next

  End Sub
  Public Sub SetSellPrice(ByVal vsngPrice As Single, ByVal vdblBuyCost As Double)

    Dim intC As Integer
    picCheckbox.BringToFront()
    mblnSellSet = True
    msngSellPrice = vsngPrice
    ' The offset is the gain this sell price yields over the buy cost, in the same units as the
    ' scale values.
    msngSellOffsetPrice = vsngPrice - CSng(vdblBuyCost)
    For intC = 0 To mintLabels - 1
      labelArray(intC).BorderStyle = BorderStyle.None
      labelArray(intC).TextAlign = ContentAlignment.MiddleCenter
    Next
    ' Makes MoveColorBar treat the marker as moved, so that it restyles the matching label.
    mintSellLabel = -1
    MoveColorBar(msngLastGain)
    picCheckbox.Visible = True

  End Sub


  Private Sub Label_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    On Error Resume Next

    Dim lblX As Label

    lblX = CType(sender, Label)

    mblnSellSet = True
    ' The text is converted to Single, so a marked sell label reports the sell offset.
    RaiseEvent ClickLabel(CSng(lblX.Text))

  End Sub


  Public Sub ResizeLabels()

    On Error Resume Next

    Dim intC As Integer
    Dim intWidth As Integer
    Dim intHeight As Integer
    Dim fntSized As Font
    Dim sizeSized As Size
    intWidth = Me.ClientSize.Width
    ' Each label gets an equal share of the height: 330 pixels over 11 labels gives 30.
    intHeight = Me.ClientSize.Height \ mintLabels
    ' The font is sized so that the sample value "8.88" fits inside one label.
    fntSized = CalculateFontSize("8.88", New Size(intWidth, intHeight))
    sizeSized = New Size(intWidth, intHeight)
    For intC = 0 To mintLabels - 1
      labelArray(intC).Location = New Point(0, intHeight * intC)
      labelArray(intC).Size = sizeSized
      labelArray(intC).Font = fntSized
    Next
    ' The old font is disposed only after every label has switched to the new one.
    If mfntLabels IsNot Nothing AndAlso mfntLabels IsNot fntSized Then mfntLabels.Dispose()
    mfntLabels = fntSized
    mintPicOffset = (Me.ClientSize.Height - intHeight) \ 2
    ' Rebuilds the scale at the last gain, so the sell marker follows the new label positions.
    MoveColorBar(msngLastGain)

    picCheckbox.Left = Me.Width - picCheckbox.Width

  End Sub


  Private Function CalculateFontSize(ByVal strText As String, ByVal sizeAvailable As Size) As Font

    On Error Resume Next

    ' Starts at 16 points and shrinks one point at a time until the text fits or the size reaches
    ' 1, so if 16 and 15 overflow, 14 is returned. The caller owns the returned font.
    Dim sngSize As Single = 16.0F
    Do
      Dim fntTest As New Font("Calibri", sngSize)
      Dim sizeActual As Size = TextRenderer.MeasureText(strText, fntTest)
      fntTest.Dispose()
      If sizeActual.Height > sizeAvailable.Height OrElse _
       sizeActual.Width > sizeAvailable.Width Then
        sngSize -= 1
      Else
        Exit Do
      End If
    Loop While sngSize > 1.0F

    Return New Font("Calibri", sngSize)

  End Function



End Class
End Namespace
