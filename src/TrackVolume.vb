' Follows the traded volume of a set of option slots for one code and turns it into day and
' since-baseline states. SetOption fills a slot and takes its baseline volume from the Options
' dictionary, which maps contract ids to baselines and outlives ClearAll, so a contract that is
' set again keeps its first baseline. UpdateTotals sums the call and put volumes, compares slots 0
' to 3 as two ratio pairs to choose DayState and RecentState, and then UpdateGems passes DayState
' on to TG. AssessStock refreshes the stored baselines and the leaning; UnsubscribeAll and
' UnsubscribeExtra release contracts through OSM.
Namespace IB_Data_Feed
Friend Class TrackVolume
    Friend Code As String
    Friend BlockNumber As Integer = -1
    Friend ExpiryDate As System.DateTime
    Friend RolloverDays As Integer

    ''' <summary>
    ''' Contract id mapped to its baseline volume; entries stay after ClearAll and are dropped only
    ''' by UnsubscribeAll or UnsubscribeExtra.
    ''' </summary>
    Friend Options As New System.Collections.Generic.Dictionary(Of Integer, Decimal)
    ''' <summary>
    ''' VB upper bounds are inclusive, so each per-slot array has MaxVolTrack + 1 elements, indexed
    ''' 0 to MaxVolTrack.
    ''' </summary>
    Friend OPrices(MaxVolTrack) As OptionPrice
    Private ReadOnly ConID(MaxVolTrack) As Integer
    Private ReadOnly OActive(MaxVolTrack) As Boolean
    Private ReadOnly OStartVol(MaxVolTrack) As Decimal
    Private ReadOnly IsCall(MaxVolTrack) As Boolean
    Friend HasZeros As Boolean
    Friend StrikeAbove As Single
    Friend StrikeBelow As Single
    Friend LastStockPrice As Single
    Friend HasExtraHawk As Boolean

    Friend LastTime As Date

    Friend DayState As GemStates
    Friend RecentState As GemStates
    Friend StrongRatio As Boolean
    Friend TestCount As Integer
    ''' <summary>
    ''' Stays 0 until the first update in which all ratio inputs are usable, and then records the
    ''' value of TestCount at that update.
    ''' </summary>
    Friend ReadyCount As Integer
    Friend RetryCountdown As Integer = 99
    Friend Updated As Boolean

    Private mintGoodCount As Integer
    Friend VLevel As String
    Friend DayCalls As Decimal
    Friend DayPuts As Decimal
    Friend HotCalls As Decimal
    Friend HotPuts As Decimal

    Friend CPRatio1 As Single
    Friend CPRatio2 As Single
    Friend CPRatio3 As Single
    Friend CPRatio4 As Single

    Friend DayLeaning As GemStates
    Friend LastLeaning As GemStates
    Friend LastActiveCount As Integer

    Friend Function ActiveCount() As Integer
        Dim iao As Integer
        For i As Integer = 0 To MaxVolTrack
            If OActive(i) Then iao += 1
        Next
        Return iao
    End Function

    Friend Sub AssessStock()
        On Error Resume Next
        HasZeros = False
        For i As Integer = 0 To MaxVolTrack
            ' Slots with no contract reset their baseline and, like inactive or zero-volume slots,
            ' mark the stock as having gaps.
            If ConID(i) > 0 Then
                If OActive(i) Then
                    If Options.ContainsKey(ConID(i)) Then
                        ' Stores the current volume as the contract's baseline, so a later
                        ' SetOption for the same id starts counting from here.
                        Options.Item(ConID(i)) = OPrices(i).VolumeToday
                    Else
                        Options.Add(ConID(i), OPrices(i).VolumeToday)
                    End If
                    If OPrices(i).VolumeToday < 1 Then HasZeros = True
                Else
                    HasZeros = True
                End If
            Else
                OStartVol(i) = 0
                HasZeros = True
            End If
        Next

        LastLeaning = GemStates.Unknown

        ' The leaning copies RecentState only when more than one call and more than one put have
        ' traded since the baselines; otherwise it stays Unknown.
        If HotCalls > 1 Then
            If HotPuts > 1 Then
                LastLeaning = RecentState
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empties every slot but keeps the Options baselines.
    ''' </summary>
    Friend Sub ClearAll()
        On Error Resume Next
        For i As Integer = 0 To MaxVolTrack
            OActive(i) = False
            OPrices(i) = Nothing
            OStartVol(i) = 0
            IsCall(i) = False
            ConID(i) = 0
        Next
        HasZeros = True
    End Sub

    Friend Function IsBetweenStrikes() As Boolean
        On Error Resume Next
        ' A StrikeAbove below 1 is treated as unset and counts as between. Otherwise the price
        ' must be at most StrikeAbove + 0.01 and above StrikeBelow - 0.01: with strikes 100 and
        ' 105, a price of 105.005 is between, while 99.99 is not.
        If StrikeAbove < 1 Then Return True
        If LastStockPrice > StrikeAbove + 0.01F Then Return False
        If LastStockPrice > StrikeBelow - 0.01F Then Return True
        Return False
    End Function

    Friend Sub SetOption(ByRef op As OptionPrice, ByRef OptIsCall As Boolean, ByVal i As Integer)
        On Error Resume Next
        OPrices(i) = op
        OActive(i) = True
        IsCall(i) = OptIsCall
        ConID(i) = op.ConID
        ' A contract seen before reuses its stored baseline; a new one takes its current volume as
        ' the baseline.
        If Options.ContainsKey(ConID(i)) Then
            OStartVol(i) = Options.Item(ConID(i))
        Else
            Options.Add(ConID(i), op.VolumeToday)
            OStartVol(i) = op.VolumeToday
        End If
    End Sub

    Friend Sub UnsubscribeAll()
        On Error Resume Next
        Dim i As Integer
        Dim w As Integer
        For i = Options.Count - 1 To 0 Step -1
            w = Options.Keys(i)
            If w > 0 Then UnsubscribeOption(w)
        Next

        ' Replacing the dictionary also discards every stored baseline; OPrices and IsCall are
        ' left as they are.
        Options = New System.Collections.Generic.Dictionary(Of Integer, Decimal)
        For i = 0 To MaxVolTrack
            ConID(i) = 0
            OActive(i) = False
            OStartVol(i) = 0
        Next
    End Sub

    Friend Sub UnsubscribeExtra()
        On Error Resume Next
        Dim i As Integer
        Dim w As Integer
        Dim t As Boolean
        Dim c As New Collection

        ' Ids with no matching active slot are gathered first and removed in a second loop, so the
        ' dictionary is not changed while its keys are still being read by position.
        For i = Options.Count - 1 To 0 Step -1
            w = Options.Keys(i)
            t = False
            For x As Integer = 0 To MaxVolTrack
                If OActive(x) Then
                    If ConID(x) = w Then
                        t = True
                        Exit For
                    End If
                End If
            Next
            If Not t Then c.Add(w)
        Next
        For Each w In c
            UnsubscribeOption(w)
            Options.Remove(w)
        Next
    End Sub

    Private Sub UnsubscribeOption(ByVal ConID As Integer)
        On Error Resume Next
        If ConID > 0 Then
            OSM.RemoveOneHawkOption(ConID)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only on the first call in which all of slots 0 to 3 are usable and slots 2 and
    ''' 3 have volume; every other call returns False.
    ''' </summary>
    Friend Function UpdateTotals() As Boolean
        On Error Resume Next
        Dim i As Integer
        Dim DayCallCount As Decimal = 0
        Dim DayPutCount As Decimal = 0
        Dim HotCallCount As Decimal = 0
        Dim HotPutCount As Decimal = 0
        mintGoodCount = 0
        TestCount += 1
        Dim TotalComparedCalls As Decimal
        Dim TotalComparedPuts As Decimal
        Dim Noobs As Boolean

        HasZeros = False
        For i = 0 To MaxVolTrack
            If OActive(i) Then
                ' A slot whose baseline is still zero adopts its first nonzero volume as the
                ' baseline, but only if its id is in Options.
                If OStartVol(i) = 0 Then
                    If OPrices(i).VolumeToday > 0 Then
                        If Options.ContainsKey(ConID(i)) Then
                            OStartVol(i) = OPrices(i).VolumeToday
                            Options.Item(ConID(i)) = OStartVol(i)
                        End If
                    End If
                End If
                ' A volume below its baseline is left out of the totals and out of the good count.
                If OPrices(i).VolumeToday >= OStartVol(i) Then
                    If IsCall(i) Then
                        HotCallCount += (OPrices(i).VolumeToday - OStartVol(i))
                        DayCallCount += OPrices(i).VolumeToday
                    Else
                        HotPutCount += (OPrices(i).VolumeToday - OStartVol(i))
                        DayPutCount += OPrices(i).VolumeToday
                    End If
                    mintGoodCount += 1
                End If
                If OPrices(i).VolumeToday < 1 Then HasZeros = True
            Else
                ' Any inactive slot ends the update early: totals, states and LastTime stay as
                ' they were, and UpdateGems is not called.
                UpdateTotals = False
                Updated = True
                HasZeros = True
                Exit Function
            End If
        Next

        TotalComparedCalls = OStartVol(0) + OStartVol(2)
        TotalComparedPuts = OStartVol(1) + OStartVol(3)

        ' A zero baseline sum on either side skips the ratio block, but the totals below are still
        ' stored.
        If TotalComparedCalls = 0 Or TotalComparedPuts = 0 Then
            Noobs = True
        End If

        StrongRatio = False
        If mintGoodCount = 4 Then
            If Noobs = False Then
                ' Guards the divisions below; without volume in slots 2 and 3, DayState becomes
                ' Unknown.
                If OPrices(2).VolumeToday > 0 And OPrices(3).VolumeToday > 0 Then
                    If ReadyCount = 0 Then
                        ReadyCount = TestCount
                        UpdateTotals = True
                    End If
                    CPRatio1 = CSng(OPrices(0).VolumeToday / OPrices(2).VolumeToday)
                    CPRatio2 = CSng(OPrices(1).VolumeToday / OPrices(3).VolumeToday)
                    ' Both ratios must agree: 500/40 = 12.5 and 300/25 = 12 give DoubleEmerald,
                    ' while 500/100 = 5 with 12 gives only Emerald; two ratios at or below 0.5
                    ' give Ruby, and at or below 0.1 DoubleRuby.
                    If CPRatio1 >= 2 And CPRatio2 >= 2 Then
                        If CPRatio1 >= 10 And CPRatio2 >= 10 Then
                            DayState = GemStates.DoubleEmerald
                            StrongRatio = True
                        Else
                            DayState = GemStates.Emerald
                        End If
                    ElseIf CPRatio1 <= 0.5 And CPRatio2 <= 0.5 Then
                        If CPRatio1 <= 0.1 And CPRatio2 <= 0.1 Then
                            DayState = GemStates.DoubleRuby
                            StrongRatio = True
                        Else
                            DayState = GemStates.Ruby
                        End If
                    Else
                        DayState = GemStates.None
                    End If
                Else
                    DayState = GemStates.Unknown
                End If

                If EagleVisible = True Or HawkVisible = True Then
                    ' These ratios use only volume traded since the baselines, so both divisors
                    ' must be positive, or RecentState is Unknown.
                    If OPrices(2).VolumeToday - OStartVol(2) > 0 And OPrices(3).VolumeToday - OStartVol(3) > 0 Then
                        CPRatio3 = CSng((OPrices(0).VolumeToday - OStartVol(0)) / (OPrices(2).VolumeToday - OStartVol(2)))
                        CPRatio4 = CSng((OPrices(1).VolumeToday - OStartVol(1)) / (OPrices(3).VolumeToday - OStartVol(3)))
                        If CPRatio3 >= 10 And CPRatio4 >= 10 Then
                            RecentState = GemStates.DoubleEmerald
                        ElseIf CPRatio3 <= 0.1 And CPRatio4 <= 0.1 Then
                            RecentState = GemStates.DoubleRuby
                        Else
                            RecentState = GemStates.None
                        End If

                        ' Looser than the state test: one ratio at 10 or more is enough, while the
                        ' low side still needs both ratios at 0.1 or below.
                        If CPRatio3 >= 10 Or CPRatio4 >= 10 Or (CPRatio3 <= 0.1 And CPRatio4 <= 0.1) Then
                            StrongRatio = True
                        End If
                    Else
                        RecentState = GemStates.Unknown
                    End If
                End If
            End If

            DayCalls = DayCallCount
            DayPuts = DayPutCount
            HotCalls = HotCallCount
            HotPuts = HotPutCount

            If DayCalls + DayPuts > 0 Then
                ' The level is the digit count of the total volume: 1234 calls plus 567 puts make
                ' 1801, so "Level 4".
                VLevel = "Level " & Len(CStr(DayCalls + DayPuts))
            Else
                VLevel = "checking"
            End If
            LastTime = MarketNow
        End If

        UpdateGems()

        Updated = True
        Return UpdateTotals
    End Function

    Friend Sub UpdateGems()
        On Error Resume Next
        ' With four good slots, DayState keeps the value UpdateTotals chose; otherwise it is
        ' forced to None before being sent to TG.
        If mintGoodCount = 4 Then

        Else
            DayState = GemStates.None
        End If
        TG.UpdateStatus(Code, DayState)
    End Sub

End Class
End Namespace
