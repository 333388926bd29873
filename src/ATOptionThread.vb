' Builds per-minute option statistics and a rolling price-change feed from the options listed by
' whichever of FastTrade or FastSimTrade is visible, with FastTrade checked first. Each option is
' looked up in AppCommon.OSM.Items by ConId. Start creates the shared memory map and the stats log
' file, and both other methods use them. AddNumbers publishes summed call and put price drops to
' shared memory on each call. LogNumbers appends one tab-separated line of volumes, counts and
' average implied volatility per market minute.
Imports System.IO

Namespace IB_Data_Feed
Public Class ATOptionThread

    Const TimeIncrement As Double = 1000
    Const IBATOptoutShareName As String = "IBTOptionStats"
    Const IBATOptoutMemorySize As UInt32 = 4096

    Dim SMATOpt As SharedMem
    ''' <summary>
    ''' Sequence counter that AddNumbers cycles through 1 to 253 and stores in byte 0 of the map. It
    ''' also picks the 8-byte history slot for each sample.
    ''' </summary>
    Dim mbytIncrement As Byte = 0   'IncrementCounter(0-255)

    ''' <summary>
    ''' Rounded sums from the latest AddNumbers pass that reached the publish step.
    ''' </summary>
    Friend LastPriceSumCall As Single
    Friend LastPriceSumPut As Single
    ''' <summary>
    ''' These counts are reset at the start of every AddNumbers pass while KeepRunning is set.
    ''' Outside market hours they therefore read 0.
    ''' </summary>
    Friend PriceCallCount As Integer
    Friend PricePutCount As Integer
    ''' <summary>
    ''' Setting this to False makes AddNumbers do nothing.
    ''' </summary>
    Friend KeepRunning As Boolean = True
    Private StatsLog As LogFile
    ''' <summary>
    ''' The MarketMinutes value that was last logged. LogNumbers uses it to keep each minute to a
    ''' single line.
    ''' </summary>
    Private mintLastMarketMinute As Integer

    Friend Sub Start()
        ' Any failure here is skipped silently, which can leave SMATOpt or StatsLog as Nothing for
        ' the other methods.
        On Error Resume Next

        SMATOpt = New SharedMem
        SMATOpt.CreateMap(IBATOptoutShareName, IBATOptoutMemorySize)
        ' Keep this literal equal to IBATOptoutMemorySize if the map size changes.
        SMATOpt.ClearMemory(4096)

        StatsLog = New LogFile
        ' The yyMMdd stamp is taken once, at Start. A run that crosses midnight keeps writing to
        ' the file named for the starting day.
        StatsLog.FilePath = AppCommon.LogFolder + "Stats" + Format(Now, "yyMMdd") + ".tdat"

    End Sub

    Friend Sub LogNumbers()
        On Error Resume Next

        Dim OI As OptionInfo  'LastSubscribedCalls
        Dim OO As OptionPrice

        ' Nothing is logged unless MarketMinutes has risen past the last logged value. For
        ' example, after minute 42 is logged, calls during minute 42 exit here, and a count that
        ' restarts lower stays silent until it passes 42.
        If mintLastMarketMinute >= AppCommon.MarketMinutes Then Exit Sub
        mintLastMarketMinute = AppCommon.MarketMinutes

        ' The minute is already marked as logged, so if neither window is visible, that minute is
        ' skipped for good.
        If AppCommon.FastTradeVisible Then
            Dim CallCount As Integer
            Dim PutCount As Integer
            Dim CallIV As Single
            Dim PutIV As Single
            Dim CallVolumeSum As Decimal
            Dim PutVolumeSum As Decimal

            With FastTrade
                For Each OI In .LastSubscribedCalls
                    ' An option with no entry in OSM.Items adds nothing to either the volume or
                    ' the IV figures.
                    If AppCommon.OSM.Items.ContainsKey(OI.ConId) Then
                        OO = AppCommon.OSM.Items(OI.ConId)
                        Dim DS As Integer = OO.DeltaSimple
                        ' Only deltas from 15 to 85 inclusive feed the IV average. Volume, below,
                        ' counts every option that was found. Example: deltas 10, 30 and 50 with
                        ' IVs 20, 24 and 28 give CallCount 2 and an average of 26.
                        Select Case DS
                            Case 15 To 85
                                CallIV += OO.ImpVol
                                CallCount += 1
                        End Select
                        CallVolumeSum += OO.VolumeToday
                    End If
                Next

                For Each OI In .LastSubscribedPuts
                    If AppCommon.OSM.Items.ContainsKey(OI.ConId) Then
                        OO = AppCommon.OSM.Items(OI.ConId)
                        Dim DS As Integer = OO.DeltaSimple
                        Select Case DS
                            Case 15 To 85
                                PutIV += OO.ImpVol
                                PutCount += 1
                        End Select
                        PutVolumeSum += OO.VolumeToday
                    End If
                Next

                ' This guard avoids dividing by zero. With no qualifying options the IV is logged
                ' as 0.
                If CallCount > 0 Then
                    CallIV = CallIV / CallCount
                End If

                If PutCount > 0 Then
                    PutIV = PutIV / PutCount
                End If

                ' Column order is minute, call volume, put volume, call count, call IV, put count,
                ' put IV. Both IVs are formatted with no decimals.
                StatsLog.Add(CStr(AppCommon.MarketMinutes) _
                             + vbTab + CStr(CallVolumeSum) _
                             + vbTab + CStr(PutVolumeSum) _
                             + vbTab + CStr(CallCount) _
                             + vbTab + FormatNumber(CallIV, 0) _
                             + vbTab + CStr(PutCount) _
                             + vbTab + FormatNumber(PutIV, 0))

            End With

        ElseIf AppCommon.FastSimTradeVisible Then
            Dim CallCount As Integer
            Dim PutCount As Integer
            Dim CallIV As Single
            Dim PutIV As Single
            Dim CallVolumeSum As Decimal
            Dim PutVolumeSum As Decimal

            ' Same computation as the FastTrade branch, applied to FastSimTrade's lists.
            With FastSimTrade
                For Each OI In .LastSubscribedCalls
                    If AppCommon.OSM.Items.ContainsKey(OI.ConId) Then
                        OO = AppCommon.OSM.Items(OI.ConId)
                        Dim DS As Integer = OO.DeltaSimple
                        Select Case DS
                            Case 15 To 85
                                CallIV += OO.ImpVol
                                CallCount += 1
                        End Select
                        CallVolumeSum += OO.VolumeToday
                    End If
                Next

                For Each OI In .LastSubscribedPuts
                    If AppCommon.OSM.Items.ContainsKey(OI.ConId) Then
                        OO = AppCommon.OSM.Items(OI.ConId)
                        Dim DS As Integer = OO.DeltaSimple
                        Select Case DS
                            Case 15 To 85
                                PutIV += OO.ImpVol
                                PutCount += 1
                        End Select
                        PutVolumeSum += OO.VolumeToday
                    End If
                Next

                If CallCount > 0 Then
                    CallIV = CallIV / CallCount
                End If

                If PutCount > 0 Then
                    PutIV = PutIV / PutCount
                End If

                StatsLog.Add(CStr(AppCommon.MarketMinutes) _
                             + vbTab + CStr(CallVolumeSum) _
                             + vbTab + CStr(PutVolumeSum) _
                             + vbTab + CStr(CallCount) _
                             + vbTab + FormatNumber(CallIV, 0) _
                             + vbTab + CStr(PutCount) _
                             + vbTab + FormatNumber(PutIV, 0))
            End With

        End If

    End Sub

    Friend Sub AddNumbers()

        Dim OI As OptionInfo  'LastSubscribedCalls
        Dim OO As OptionPrice  'LastSubscribedCalls
        Dim TodTime As Date
        Dim PriceSumCall As Single
        Dim PriceSumPut As Single

        ' Errors go to frmIBErrors.AddDebug and are swallowed. A failure partway through leaves
        ' some PreviousPrice values updated while nothing is published for that pass.
        Try
            If KeepRunning Then
                TodTime = Date.Now
                PriceCallCount = 0
                PricePutCount = 0

                If AppCommon.MarketOpen Then

                    If AppCommon.FastTradeVisible Then
                        With FastTrade
                            For Each OI In .LastSubscribedCalls
                                If AppCommon.OSM.Items.ContainsKey(OI.ConId) Then
                                    OO = AppCommon.OSM.Items(OI.ConId)

                                    ' The bounds are strict here, unlike LogNumbers. An option
                                    ' outside the band has its baseline reset to 0, so when it
                                    ' re-enters, its first pass only records a price.
                                    If OO.DeltaSimple > 15 And OO.DeltaSimple < 50 Then
                                        ' A PreviousPrice above 0.1 serves as the sign that a
                                        ' baseline exists, so options priced at or below 0.1 never
                                        ' contribute. Example: a previous price of 2.50 and a last
                                        ' price of 2.30 adds 0.20. A positive sum therefore means
                                        ' prices fell since the last call.
                                        If OO.PreviousPrice > 0.1F Then
                                            PriceSumCall += OO.PreviousPrice - OO.LastPrice
                                        End If
                                        OO.PreviousPrice = OO.LastPrice
                                        ' The count includes baseline-only passes that added
                                        ' nothing to the sum.
                                        PriceCallCount += 1

                                    Else
                                        OO.PreviousPrice = 0
                                    End If
                                End If
                            Next

                            For Each OI In .LastSubscribedPuts
                                If AppCommon.OSM.Items.ContainsKey(OI.ConId) Then
                                    OO = AppCommon.OSM.Items(OI.ConId)
                                    If OO.DeltaSimple > 15 And OO.DeltaSimple < 50 Then
                                        If OO.PreviousPrice > 0.1F Then
                                            PriceSumPut += OO.PreviousPrice - OO.LastPrice
                                        End If
                                        OO.PreviousPrice = OO.LastPrice
                                        PricePutCount += 1
                                    Else
                                        OO.PreviousPrice = 0
                                    End If
                                End If
                            Next

                            PriceSumCall = Math.Round(PriceSumCall, 2)
                            PriceSumPut = Math.Round(PriceSumPut, 2)

                            ' After the first pass the counter is never 0, so history slots
                            ' (offsets 9 to 2025, each 8 bytes) never overlap the latest-value
                            ' bytes 1 to 8. Example: counter 7 writes to offset 57.
                            mbytIncrement += 1
                            If mbytIncrement > 253 Then
                                mbytIncrement = 1
                            End If

                            ' BinaryWriter writes each Single as 4 little-endian bytes, so the
                            ' buffer holds 8 bytes: the call sum, then the put sum.
                            Using ms = New MemoryStream
                                Using bw = New BinaryWriter(ms)
                                    bw.Write(PriceSumCall)
                                    bw.Write(PriceSumPut)
                                End Using
                                ' Both copies of the data are written before the counter in byte
                                ' 0. A reader that sees a new counter therefore finds the data
                                ' already in place.
                                SMATOpt.WriteBytes(ms.ToArray, 1)
                                SMATOpt.WriteBytes(ms.ToArray, mbytIncrement * 8 + 1)
                                SMATOpt.WriteByte(mbytIncrement, 0)
                            End Using
                            LastPriceSumCall = PriceSumCall
                            LastPriceSumPut = PriceSumPut

                        End With

                    ElseIf AppCommon.FastSimTradeVisible Then
                        ' Same steps as the FastTrade branch, using FastSimTrade's lists and the
                        ' same counter and shared map.
                        With FastSimTrade
                            For Each OI In .LastSubscribedCalls
                                If AppCommon.OSM.Items.ContainsKey(OI.ConId) Then
                                    OO = AppCommon.OSM.Items(OI.ConId)

                                    If OO.DeltaSimple > 15 And OO.DeltaSimple < 50 Then
                                        If OO.PreviousPrice > 0.1F Then
                                            PriceSumCall += OO.PreviousPrice - OO.LastPrice
                                        End If
                                        OO.PreviousPrice = OO.LastPrice
                                        PriceCallCount += 1

                                    Else
                                        OO.PreviousPrice = 0
                                    End If
                                End If
                            Next

                            For Each OI In .LastSubscribedPuts
                                If AppCommon.OSM.Items.ContainsKey(OI.ConId) Then
                                    OO = AppCommon.OSM.Items(OI.ConId)
                                    If OO.DeltaSimple > 15 And OO.DeltaSimple < 50 Then
                                        If OO.PreviousPrice > 0.1F Then
                                            PriceSumPut += OO.PreviousPrice - OO.LastPrice
                                        End If
                                        OO.PreviousPrice = OO.LastPrice
                                        PricePutCount += 1
                                    Else
                                        OO.PreviousPrice = 0
                                    End If
                                End If
                            Next

                            PriceSumCall = Math.Round(PriceSumCall, 2)
                            PriceSumPut = Math.Round(PriceSumPut, 2)

                            mbytIncrement += 1
                            If mbytIncrement > 253 Then
                                mbytIncrement = 1
                            End If

                            Using ms = New MemoryStream
                                Using bw = New BinaryWriter(ms)
                                    bw.Write(PriceSumCall)
                                    bw.Write(PriceSumPut)
                                End Using
                                SMATOpt.WriteBytes(ms.ToArray, 1)
                                SMATOpt.WriteBytes(ms.ToArray, mbytIncrement * 8 + 1)
                                SMATOpt.WriteByte(mbytIncrement, 0)
                            End Using
                            LastPriceSumCall = PriceSumCall
                            LastPriceSumPut = PriceSumPut

                        End With

                    End If

                End If
            End If

        Catch ex As Exception
            frmIBErrors.AddDebug(-99, "Track", ex.Message)
        End Try

    End Sub

End Class

End Namespace
