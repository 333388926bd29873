' Keeps a sorted set of stock codes, each with a TrackVolume, and picks four option contracts per
' stock to stream: the call and the put nearest the last stock price, and the next lower strike
' after each. A one-second tick walks the list round-robin and subscribes at most one stock per
' tick until the list is marked done. Every fifth tick while the market is open, each stock is
' reassessed and resubscribed when IsBetweenStrikes is False or too few slots are active.
' Subscribe fills shared fields (current stock, calls, puts, sorted lists, last price) that
' FindStrikePrices and SubscribeOption then read, so one stock is processed at a time in that
' order.
Namespace IB_Data_Feed

#Region " TrackVolume "

	''' <summary>
	'''   TrackVolume List
	'''     -Stores the Option closes to the last price
	'''     -One TrakVolume object per option object
	'''     -One timer per TrakVolume
	'''     -Option has Options | Subscribe
	'''     -Control and Buttons/Timers/Flashes
	'''   HawkList
	'''     -Stores Stocks and Lastprice Changes of Stock
	'''     -Determine and Set Options For TrackVolumes
	'''     -One timer For this list
	'''     -Note: TrackVolumes can be filled manually as well
	''' </summary>
	Friend Class HawkListManager
		Friend Stocks As SortedList(Of String, TrackVolume) ' String = Stock Code / Of Track Volume

		''' <summary>
		''' Bumped on every add or remove.
		''' </summary>
		Friend ListVersion As Integer = 0

		Private Const MaxHawkRetry As Integer = 20
		Private OneSecondCounter As Integer = 0
		Private CleanupCountdown As Integer = 0
		''' <summary>
		''' Round-robin cursor into Stocks, 1-based once running; the first tick raises it from -1
		''' to 0, which is skipped, so checking starts at 1.
		''' </summary>
		Private LastIndexChecked As Integer = -1
		''' <summary>
		''' False whenever stocks were added or a resubscribe is wanted; OneSecondEvent runs its
		''' search only while this is False.
		''' </summary>
		Private AllHaveOptions As Boolean = False

		Private ActiveStock As String
		Private CurrentTrackVolume As TrackVolume
		Private Calls As Collection
		Private Puts As Collection
		Private SortedCalls As SortedList(Of Single, OptionInfo)
		Private SortedPuts As SortedList(Of Single, OptionInfo)

		''' <summary>
		''' Contract id currently subscribed per slot (0-1 calls, 2-3 puts), compared before
		''' subscribing so an unchanged contract is not requested again.
		''' </summary>
		Private ReadOnly _ConIDs(MaxVolTrack) As Integer
		Private msngLastPrice As Single

		Public Sub New()
			Stocks = New SortedList(Of String, TrackVolume)
		End Sub

#Region " Header Events "

		Friend Sub Add(ByVal Code As String)
			On Error Resume Next
			Dim nStock As New TrackVolume With {.Code = Code}
			AddStock(nStock, True)
		End Sub

		Private Sub AddStock(ByRef rStock As TrackVolume, Optional ByVal vblnWrite As Boolean = False)
			On Error Resume Next
			' A code already in the list is ignored, so ListVersion and ActiveHawkCount are not
			' counted twice.
			If Stocks.ContainsKey(rStock.Code) Then Exit Sub
			Stocks.Add(rStock.Code, rStock)
			' Allows up to 20 price-based lookups before OneSecondEvent stops retrying this stock.
			rStock.RetryCountdown = MaxHawkRetry
			ListVersion += 1 : AllHaveOptions = False
			IBManager.ActiveHawkCount += 1
		End Sub

		Friend Sub Remove(ByVal Code As String)
			On Error Resume Next

			' An empty code is ignored.
			If Len(Code) > 0 Then
				Dim nStock As TrackVolume = Stocks.Item(Code)
				If IsNothing(nStock) = False Then
					RemoveStock(nStock, True)
				End If
			End If
		End Sub

		Private Sub RemoveStock(ByRef rStock As TrackVolume, Optional ByVal vblnWrite As Boolean = False)
			On Error Resume Next
			Stocks.Remove(rStock.Code)
			ListVersion += 1
			IBManager.ActiveHawkCount -= 1
			rStock.UnsubscribeAll()
		End Sub

		Friend Sub SubscribeAll()
			On Error Resume Next
			' Only clears the flag; the next ticks of OneSecondEvent then subscribe stocks again
			' one per tick.
			AllHaveOptions = False
		End Sub

		Friend Sub UnsubscribeAll()
			On Error Resume Next

			Dim i As Integer : Dim iC As Integer = Stocks.Count
			Dim vStock As TrackVolume

			For i = 1 To iC
				vStock = Stocks.Values(i - 1)
				vStock.ClearAll()
			Next
			' Zeroed so the next FindStrikePrices sees every slot as changed and subscribes all
			' four again.
			Array.Clear(_ConIDs, 0, _ConIDs.Length)
			OSM.RemoveHawkAllItems(True)
		End Sub
#End Region

#Region " Events "
		Friend Sub OneSecondEvent()
			On Error Resume Next
			Dim i As Integer
			Dim vStock As TrackVolume
			Dim cptC As Integer

			OneSecondCounter += 1 : CleanupCountdown -= 1
			cptC = Stocks.Count
			If AllHaveOptions = False Then
				For i = 1 To cptC
					LastIndexChecked += 1
					' Wraps the cursor, e.g. with 3 stocks a cursor of 3 becomes 4 and is reset to
					' 1.
					If LastIndexChecked > cptC Then LastIndexChecked = 1
					If LastIndexChecked >= 1 Then
						vStock = Stocks.Values(LastIndexChecked - 1)
						If IsNothing(vStock) = False Then
							If vStock.ActiveCount < MaxVolTrack Then
								If vStock.RetryCountdown > 0 Then
									Subscribe(vStock)
									' Stops after the first stock that still has free slots and
									' retries left.
									Exit For
								End If
							End If
						End If
					End If
				Next
				' Set even after one Subscribe; PeriodicCleanup or SubscribeAll clear it again.
				AllHaveOptions = True
			End If
			' The counter reaches 5 on every fifth call, so cleanup runs every five seconds while
			' the market is open.
			If OneSecondCounter > 4 Then
				If AppCommon.MarketOpen = True Then
					PeriodicCleanup()
				End If

				OneSecondCounter = 0
			End If
			If CleanupCountdown < 1 Then CleanupCountdown = 10
		End Sub

		Private Sub PeriodicCleanup()
			On Error Resume Next

			Dim vStock As TrackVolume : Dim cpt As Integer : Dim cptC As Integer = Stocks.Count
			Dim sng As Single

			For cpt = 1 To cptC
				vStock = Stocks.Values(cpt - 1)
				If vStock IsNot Nothing Then
					vStock.UpdateTotals()
					vStock.AssessStock()
					' A price at or below 0.01 counts as none and leaves the stock untouched.
					sng = LastPriceChanged(vStock.Code)
					If sng > 0.01 Then
						vStock.LastStockPrice = sng
						If IsNothing(vStock) = False Then
							If vStock.IsBetweenStrikes = False Then   'Lowest call still closer than the highest put - no hawk trade
								vStock.RetryCountdown = MaxHawkRetry
								' -99 makes the rollover check in Subscribe fail, forcing a fresh
								' block lookup.
								vStock.RolloverDays = -99
								Subscribe(vStock)
								If vStock.Options.Count > MaxVolTrack + 1 Then vStock.HasExtraHawk = True

							ElseIf vStock.LastActiveCount < 4 Then   'Market CHanged? Or was market closed at start?
								vStock.RolloverDays = -99
								Subscribe(vStock)
								' Lets the round-robin in OneSecondEvent keep filling stocks that
								' are still short of slots.
								AllHaveOptions = False
							End If
						End If
					End If
				End If
			Next
		End Sub


		Private Sub Subscribe(ByRef tv As TrackVolume)
			On Error Resume Next
			' These fields are read by FindStrikePrices and SubscribeOption; the price is reset so
			' a stale one from the previous stock is never used.
			CurrentTrackVolume = tv : ActiveStock = tv.Code : msngLastPrice = 0 'Always get last price for All TV slots!
			If tv.BlockNumber >= 0 Then
				' The same block and rollover are already in place, so nothing is to be done.
				' Otherwise BlockNumber -1 forces a new lookup. A block picked before its
				' contracts came in has no options yet and is looked up again.
				If OptionRolloverDays = tv.RolloverDays And tv.ActiveCount > 0 Then Exit Sub
				tv.BlockNumber = -1
			End If
			Dim vOptionList As OptionList : Dim intBlockNumber As Integer = -1
			If OLM.OptionLists.Contains(ActiveStock) Then
				vOptionList = OLM.OptionLists.Item(ActiveStock)
				' A complete list is always searched; an incomplete one only when the wanted
				' rollover is shorter than its highest expiry already loaded.
				If vOptionList.Completed = True Then
					intBlockNumber = vOptionList.DetermineBlockNumber(OptionRolloverDays)
				ElseIf OptionRolloverDays < vOptionList.HighestExpiryDays Then
					intBlockNumber = vOptionList.DetermineBlockNumber(OptionRolloverDays)
				End If

				If intBlockNumber >= 0 Then
					tv.ExpiryDate = vOptionList.ExpiryBlocks(intBlockNumber)
					Calls = vOptionList.Calls(intBlockNumber)
					Puts = vOptionList.Puts(intBlockNumber)
					SortedCalls = vOptionList.GetSortedCalls(intBlockNumber)
					SortedPuts = vOptionList.GetSortedPuts(intBlockNumber)
					tv.BlockNumber = intBlockNumber
					tv.RolloverDays = OptionRolloverDays
				End If

				Dim snglPrice As Single = LastPriceChanged(ActiveStock)
				If snglPrice > 0.01 Then
					' Each lookup with a price uses up one retry from RetryCountdown.
					msngLastPrice = snglPrice : tv.RetryCountdown -= 1
					FindStrikePrices()
				End If
			End If
		End Sub

		Private Sub FindStrikePrices()
			On Error Resume Next

			If CurrentTrackVolume.BlockNumber < 0 Then Exit Sub
			' Fewer than four contracts in the block means no full pair of calls and puts can be
			' set.
			If Calls.Count + Puts.Count < 4 Then Exit Sub 'Did NOT successfully Request option codes
			If msngLastPrice < 0.01 Then Exit Sub

			Dim vOption As OptionInfo = OLM.FindNearestOption(SortedCalls, msngLastPrice)
			If IsNothing(vOption) = False Then
				CurrentTrackVolume.LastStockPrice = msngLastPrice
				CurrentTrackVolume.StrikeAbove = vOption.Strike
				Dim vIndex As Integer = SortedCalls.IndexOfKey(vOption.Strike)
				' The strike below is the previous key in ascending order, e.g. if the nearest
				' call is 100 in calls 95, 100, 105, index 1 gives 95 at index 0.
				Dim vOptionLow As OptionInfo = SortedCalls.Values(vIndex - 1)
				CurrentTrackVolume.StrikeBelow = vOptionLow.Strike

				If _ConIDs(0) <> vOption.ConId Then 'see if Stock is already Subscribed
					SubscribeOption(vOption, 0)
					HawkHasContracts = True
				End If
				If _ConIDs(1) <> vOptionLow.ConId Then
					If vOptionLow IsNot Nothing Then
						SubscribeOption(vOptionLow, 1)
						HawkHasContracts = True
					End If
				End If

				vOption = OLM.FindNearestOption(SortedPuts, msngLastPrice)
				If IsNothing(vOption) = False Then
					vIndex = SortedPuts.IndexOfKey(vOption.Strike)
					vOptionLow = Nothing
					vOptionLow = SortedPuts.Values(vIndex - 1)
					If _ConIDs(2) <> vOption.ConId Then 'see if Stock is already Subscribed
						SubscribeOption(vOption, 2)
						HawkHasContracts = True
					End If
					If _ConIDs(3) <> vOptionLow.ConId Then
						If vOptionLow IsNot Nothing Then
							SubscribeOption(vOptionLow, 3)
							HawkHasContracts = True
						End If
					End If
				End If

			End If
		End Sub

#End Region

#Region " Utility "

		Private Sub SubscribeOption(ByRef o As OptionInfo, i As Integer)
			On Error Resume Next
			' The slot id is recorded first, so the comparison in FindStrikePrices matches on the
			' next pass.
			_ConIDs(i) = o.ConId
			Dim z As OptionPrice = OSM.SetConIDItem(APIDataType.Option, o.ConId)
			With z
				.StockCode = ActiveStock : .OptCode = o.OptCode : .ImpVol = o.ImpVol : .Delta = o.Delta
				' Volume is only copied when positive; otherwise the value on the returned item is
				' left as it is.
				If o.VolumeToday > 0 Then .VolumeToday = o.VolumeToday
				.LowToday = o.LowToday : .HighToday = o.HighToday : .OInt = o.OInt
				' Marks the general and greek data as present when the snapshot already holds a
				' high or an implied volatility.
				If o.HighToday > 0.005 Then .LastGeneralData = 1
				If o.ImpVol > 0.001 Then .LastGreekData = 1
				.IsCall = o.IsCall
			End With
			CurrentTrackVolume.SetOption(z, o.IsCall, i)
		End Sub

		Private Function LastPriceChanged(ByVal ActiveStock As String) As Single
			On Error Resume Next
			' Falls back to the real-time bar price when no tick price above 0.01 is known.
			Dim sng As Single = TM.LastTickPrice(ActiveStock)
			If sng < 0.01 Then
				sng = AppCommon.BM.LastRTBPrice(ActiveStock)
			End If
			Return sng
		End Function

#End Region

	End Class

#End Region

End Namespace
