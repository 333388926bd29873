' Builds price bars from single ticks for each registered code. Add creates or resets an RTBF for
' a code, keys it in TickFBars and hands it to rTM.SetTick2RTB; Remove unregisters it. Each
' WriteTicksToRTB call closes the current bar of every active code through SaveRTB. SaveRTB passes
' the bar to BM.UpdateRealTimeBars and opens the next bar at the last close.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Threading.Thread

Namespace IB_Data_Feed

  Friend Class RTBFakeManager

    Friend TickFBars As Collection

    Friend HasRTBs As Boolean

    Friend rTM As StockTickManager

    Friend Sub Add(ByVal vstrCode As String)
      On Error Resume Next
      Dim objTickFBar As RTBF
      If Not (TickFBars.Contains(vstrCode)) Then
        objTickFBar = New RTBF
        objTickFBar.Code = vstrCode
        objTickFBar.CurrentRTB.Code = vstrCode
        TickFBars.Add(objTickFBar, vstrCode)
      Else
        objTickFBar = DirectCast(TickFBars(vstrCode), RTBF)
        ' A code that is already present keeps its object but starts a fresh bar, and an Open of 0
        ' marks that bar as empty.
        objTickFBar.CurrentRTB = New OneRTB With {.Open = 0, .Code = vstrCode}
      End If

      With objTickFBar
        .Tick2RTBActive = True
        .LastVolume = 0
        .StartVolume = 0
      End With
      rTM.SetTick2RTB(vstrCode, True, objTickFBar)
      HasRTBs = True
    End Sub


    Friend Sub Remove(ByVal vstrCode As String)
      On Error Resume Next
      Dim objTickFBar As RTBF

      If TickFBars.Contains(vstrCode) Then
        objTickFBar = DirectCast(TickFBars(vstrCode), RTBF)
        objTickFBar.Tick2RTBActive = False
        TickFBars.Remove(vstrCode)
      End If

      rTM.SetTick2RTB(vstrCode, False, Nothing)
      HasRTBs = (TickFBars.Count > 0)
    End Sub

    Friend Sub WriteTicksToRTB()
      On Error Resume Next
      Dim objFBar As RTBF

      For Each objFBar In TickFBars
        If objFBar.Tick2RTBActive Then objFBar.SaveRTB()
      Next objFBar
    End Sub

    Public Sub New()

      MyBase.New()
      TickFBars = New Collection

    End Sub


  End Class 'RTBFM

  Friend Class RTBF

    Friend Code As String
    Friend StartVolume As Int64
    Friend LastVolume As Int64
    Friend CurrentRTB As New OneRTB

    Friend Tick2RTBActive As Boolean

    Friend Sub UpdateFromTick(ByVal Price As Single, _
                              ByVal TotalVolumeToday As Int64)
      On Error Resume Next

      Dim objOneRTB As OneRTB
      ' The volume is recorded even for ticks whose price is ignored.
      LastVolume = TotalVolumeToday
      'Update price
      If Price < 0.01! Then Exit Sub
      objOneRTB = CurrentRTB
      With objOneRTB
        ' An Open below 0.01 means no tick has arrived yet, so the first price seeds all four
        ' values.
        If .Open < 0.01! Then 'new
          .Open = Price
          .High = Price
          .Low = Price
          .Close = Price
        Else
          .Close = Price
          If .Low > Price Then
            .Low = Price
          End If
          If .High < Price Then
            .High = Price
          End If
        End If
      End With

    End Sub

    Friend Sub SaveRTB()

      On Error Resume Next

      Dim objOneRTB As OneRTB

      objOneRTB = CurrentRTB

      With objOneRTB

        If .Open < 0.01! Then
          'Nothing to save
          Exit Sub
        End If

        ' Volume is the change in cumulative daily volume since the last save, times 100, so going
        ' from 1000 to 1250 gives 25000. The first save after Add only sets the baseline and
        ' writes 0.
        If StartVolume > 0 Then
          .Volume = CInt(LastVolume - StartVolume) * 100
        Else
          .Volume = 0
        End If

      End With

      StartVolume = LastVolume

      BM.UpdateRealTimeBars(Code, CurrentRTB)

      ' The next bar opens flat at the close, so later saves emit a bar even when no new ticks
      ' arrive.
      With CurrentRTB
        .Open = .Close
        .High = .Close
        .Low = .Close
      End With

    End Sub

    Public Sub New()

      MyBase.New()

      CurrentRTB.Open = 0

    End Sub

  End Class


End Namespace
