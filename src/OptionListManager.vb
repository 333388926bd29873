' Keeps one option list per stock code and fills each list in two stages of IB API requests:
' reqSecDefOptParams fetches its strikes and expirations, then reqContractDetails resolves each
' option contract's ConId. Two dictionaries map request IDs back to their list or contract. A
' list's OptListReqID goes from 0 (never asked) to a positive pending ID, then to the negated ID
' once its parameters arrive. UpdateOptionLists then builds blocks once the stock has a price, and
' requests contracts for lists that are ready.
Option Explicit On
Imports System.Collections.Generic
Imports System.Linq
Imports IBApi

Namespace IB_Data_Feed
Friend Class OptionListManager


	Friend OptionLists As New Collection
	Friend ListInfoReqIDs As New Dictionary(Of Integer, OptionList)
	''' <summary>
	''' Both ID sequences step by 7, from 703 and 706, so they never collide (703 mod 7 is 3 and 706
	''' mod 7 is 6). List IDs run 710, 717 and so on, and contract IDs run 713, 720 and so on.
	''' </summary>
	Private _NextID As Integer = 703

	Friend OptionReqIDs As New Dictionary(Of Integer, Contract)
	Private _NextOptReqID As Integer = 706

	Private Const MaxOptionPerTimer As Integer = 30

	Friend Sub UpdateOptionLists()

		On Error Resume Next
		Dim OptionsRequested As Integer
		Dim NewList As OptionList
		Dim ListStock As Stock

		For Each NewList In OptionLists
			If NewList.NeedsBlocksBuilt Then
				ListStock = HM.Stocks.Item(NewList.StockCode)
				If Not IsNothing(ListStock) Then
					' A price of 0.01 or less is treated as no price yet, so the blocks wait for a
					' real quote.
					If ListStock.LastPrice > 0.01F Then
						NewList.StockBasePrice = ListStock.LastPrice
						NewList.BuildLists()
					End If
				End If

			ElseIf NewList.OptListReqID < 0 Then
				'Find value that requests initial lists
				For i As Integer = 0 To NewList.MaxBlocks - 1
					' RequestOptions returns how many contracts it asked for, and the total is
					' kept across all lists. The check runs after adding, so a call can pass 30
					' before it exits and leaves the rest for the next call.
					OptionsRequested += NewList.RequestOptions()
					If OptionsRequested >= MaxOptionPerTimer Then
						Exit Sub
					End If
				Next
			End If
		Next

	End Sub

	Friend Sub RequestOptionList(ByVal vstrCode As String, ByVal StockConID As Integer)
		On Error Resume Next

		Dim NewList As OptionList

		If OptionLists.Contains(vstrCode) Then
			NewList = OptionLists(vstrCode)
			' Only a list never asked before gets a request, so repeated calls send nothing new.
			If NewList.OptListReqID = 0 Then
				NewList.OptListReqID = GetNextID()
				ListInfoReqIDs.Add(NewList.OptListReqID, NewList)
				' SPX is requested as an index (IND) and every other code as a stock (STK).
				If vstrCode = "SPX" Then
					IBTWS.reqSecDefOptParams(NewList.OptListReqID, "SPX", "", "IND", StockConID)
				Else
					IBTWS.reqSecDefOptParams(NewList.OptListReqID, vstrCode, "", "STK", StockConID)
				End If
			End If
		End If


	End Sub

	Friend Sub RequestOptionContracts(ByVal BlockReq As Collection)
		On Error Resume Next

		Dim Contract As Contract

		For Each Contract In BlockReq
			_NextOptReqID += 7
			OptionReqIDs.Add(_NextOptReqID, Contract)
			IBTWS.reqContractDetails(_NextOptReqID, Contract)
		Next

	End Sub

	Friend Sub GotOptList(ByVal ReqID As Integer, ByVal e As SecurityDefinitionOptionParameterEventArgs)

		If ListInfoReqIDs.ContainsKey(ReqID) Then
			Dim List As OptionList = ListInfoReqIDs.Item(ReqID)
			Dim Code As String = List.StockCode
			' Parameters arrive once per exchange. Only the SMART row is used for stocks and only
			' the CBOE row for SPX, and any other row is ignored.
			If e.exchange = "SMART" And Not Code = "SPX" Then
				List.GotStrikes(e.strikes)
				List.GotExpiry(e.expirations)
				' The negated ID plus NeedsBlocksBuilt hands the list to UpdateOptionLists.
				' Removing the ID also ignores any later rows for this request.
				List.OptListReqID = -ReqID
				ListInfoReqIDs.Remove(ReqID)
                List.NeedsBlocksBuilt = True
            ElseIf e.exchange = "CBOE" And Code = "SPX" Then
				List.GotStrikes(e.strikes)
				List.GotExpiry(e.expirations)
                List.OptListReqID = -ReqID
                ListInfoReqIDs.Remove(ReqID)
                List.NeedsBlocksBuilt = True
            End If
		End If
	End Sub

	Friend Sub GotOptionContractDetails(ByVal ReqID As Integer, ByVal c As Contract)
		On Error Resume Next

		If OptionReqIDs.ContainsKey(ReqID) Then
			' Only a SMART reply fills in the ConId. Any other reply leaves the request pending.
			If c.Exchange = "SMART" Then
				Dim FinalContract As Contract = OptionReqIDs.Item(ReqID)
				FinalContract.ConId = c.ConId
				OptionReqIDs.Remove(ReqID)
                ' List keys use dots where the symbol has spaces, so "BRK B" matches the list
                ' "BRK.B".
                Dim Code As String = Replace(FinalContract.Symbol, " ", ".")
				If OptionLists.Contains(Code) Then
					Dim List As OptionList = OptionLists.Item(Code)
					List.GotContractDetails(ReqID, c)
				End If
			End If
		End If
	End Sub

	Friend Sub RemoveOptionContractRequest(ByVal ReqID As Integer)
		If OptionReqIDs.ContainsKey(ReqID) Then
			Dim OptionContract As Contract = OptionReqIDs.Item(ReqID)
			OptionReqIDs.Remove(ReqID)
		End If
	End Sub

	Friend Function GetSmallList(ByVal Code As String, ByVal vsngPrice As Single, ByVal vintUpDown As Integer) As OptionList
		On Error Resume Next

		Dim OneList As OptionList
		Dim StockList As OptionList
		Dim NewList As New OptionList

		StockList = OptionLists.Item(Code)
		NewList.BuildSmallCollections(StockList, vsngPrice, vintUpDown)

		' A built list with no calls comes back as Nothing.
		If NewList.Calls.Count > 0 Then
			OneList = NewList
		End If

		Return OneList

	End Function


	Friend Function FindNearestOption(ByRef list As SortedList(Of Single, OptionInfo), ByVal vsngPrice As Single) As OptionInfo
		On Error Resume Next

		' An empty list gives Nothing, and an exact strike match is returned directly.
		If list.Count > 0 Then
			Dim keys As List(Of Single) = list.Keys.ToList
			Dim pos As Integer = keys.BinarySearch(vsngPrice)

			Dim bestMatchKey As Single
			Dim bestMatchValue As OptionInfo

			If pos < 0 Then
				' With no exact key, Not pos is the insertion index, so the next higher strike is
				' picked, or the highest strike when none is higher. For keys 100 and 105 and a
				' price of 102, BinarySearch returns -2 and Not gives 1, which picks 105.
				bestMatchKey = list.Keys.Item(Math.Min(Not pos, list.Count - 1))
				bestMatchValue = list.Values.Item(Math.Min(Not pos, list.Count - 1))
			Else
				bestMatchKey = list.Keys.Item(pos)
				bestMatchValue = list.Values.Item(pos)
			End If

			Return bestMatchValue
		Else
			Return Nothing
		End If

	End Function

	Private Function GetNextID() As Integer

		_NextID += 7
		Return _NextID

	End Function

	Friend Sub Add(ByVal StockCode As String)
		On Error Resume Next

		' In SPXMode every code except SPX is rejected.
		If RM.SPXMode Then
			If Not StockCode = "SPX" Then
				Exit Sub
			End If
		End If

		Dim NewList As New OptionList
		NewList.StockCode = StockCode

		' A duplicate code keeps its existing list.
		If Not OptionLists.Contains(StockCode) Then
			OptionLists.Add(NewList, StockCode)
		End If

	End Sub

	Friend Sub Remove(ByVal StockCode As String)
		On Error Resume Next

		If Len(StockCode) > 0 Then

			If OptionLists.Contains(StockCode) Then
				Dim List As OptionList
				List = OptionLists.Item(StockCode)
				OptionLists.Remove(StockCode)

				' Keys are gathered first and removed afterwards, because the dictionary cannot
				' change while it is being enumerated. Dropping them means later contract details
				' for this code are discarded.
				Dim DeleteKeys As New List(Of Integer)

				For Each un In OptionReqIDs
					If un.Value.Symbol = StockCode Then
						DeleteKeys.Add(un.Key)
                    End If
                Next

				For Each OneKey In DeleteKeys
					OptionReqIDs.Remove(OneKey)
				Next

			End If

		End If

	End Sub


End Class
End Namespace
