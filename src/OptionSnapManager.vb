' Tracks live option quotes keyed by contract ID, and the windows that show them. Each window or
' panel registers as an owner of a contract through SetConIDItem, which keeps one shared
' OptionPrice per contract in Items. SendRequests later gives each unrequested OptionPrice a
' request ID, records it in ReqIDs and SnapReqIDs, and subscribes through AppCommon.IBTWS.
' UpdatePrice, UpdateSize, UpdateGreeks and UpdateTickVolume then route incoming ticks back to
' that price by request ID. The RemoveDormant, RemoveForm and Remove…All routines release owners;
' when a contract is left with none, they cancel its subscription and drop it under LockControl. A
' separate region hands out numbered window-position slots and keeps those positions and a few
' display settings in the current user's registry.
Option Explicit On

Imports Microsoft.VisualBasic.Strings
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Linq
Imports Microsoft.Win32

Namespace IB_Data_Feed
Friend Class OptionSnapManager
    'This class holds Items by ConID

    Friend Items As New Dictionary(Of Integer, OptionPrice)
    ''' <summary>
    ''' Request ID to contract ID, filled by AddReqID when SendRequests subscribes a contract.
    ''' </summary>
    Friend ReqIDs As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Request ID to OptionPrice. The tick handlers look prices up only here, so a contract gets no
    ''' updates until SendRequests has added it.
    ''' </summary>
    Friend SnapReqIDs As New Dictionary(Of Integer, OptionPrice)
    ''' <summary>
    ''' Request IDs start above this value and step by 7 in GetNextID, so the first are 711, 718,
    ''' 725; they are never reused.
    ''' </summary>
    Private _NextID As Integer = 704
    ''' <summary>
    ''' Shared by StartBuyConfirm and StartCloseConfirm to give each new order a distinct string
    ''' key, starting at "1".
    ''' </summary>
    Private _MyOrderCounter As Integer
    ''' <summary>
    ''' Contract ID to the IDs of the owners that want it. A contract stays subscribed while its
    ''' list is non-empty; an owner is never listed twice.
    ''' </summary>
    Friend ConIDList As New Dictionary(Of Integer, List(Of Integer))
    ''' <summary>
    ''' Held by SetConIDItem and by each removal routine while they change ConIDList, Items and the
    ''' request maps.
    ''' </summary>
    Private ReadOnly LockControl As New Object

#Region " Saved Snap Slot (Position) Administration"

    ''' <summary>
    ''' Slot numbers run from 1 to HighestSlot, and Slots(n) is True while slot n is handed out.
    ''' HighestSlot only grows, so freed slots are reused before a new one is opened. The B and C
    ''' sets below work the same way, each with its own array and registry value prefix.
    ''' </summary>
    Private HighestSlot As Integer
    Private ReadOnly Slots(100) As Boolean
    Private HighestSlotB As Integer
    Private ReadOnly SlotsB(100) As Boolean
    Private HighestSlotC As Integer
    Private ReadOnly SlotsC(100) As Boolean
    ''' <summary>
    ''' Read and written through My.Computer.Registry with the full hive path; the constructor
    ''' strips the hive prefix to create the key.
    ''' </summary>
    Const RegPath As String = "HKEY_CURRENT_USER\Software\ZalroRa\IBSnapSlots"

    ''' <summary>
    ''' Hands out the lowest free slot through NewSlotNumber and returns its saved position string.
    ''' It returns a default grid position when nothing is saved or vblnResetPosition is True.
    ''' </summary>
    Friend Function GetSlot(ByRef NewSlotNumber As Integer, ByVal vblnResetPosition As Boolean) As String

        On Error Resume Next

        Dim vstrValue, vstrName As String
        vstrValue = ""
        Dim i As Integer = 0
        Dim vblnFoundSlot As Boolean = False
        ' The first free slot at or below HighestSlot wins: with slots 1 to 3 opened and slot 2
        ' freed, slot 2 is returned.
        For i = 1 To HighestSlot
            If Not Slots(i) Then
                vblnFoundSlot = True
                NewSlotNumber = i
                Exit For
            End If
        Next i
        ' No gap was found, so a new slot is opened one past the highest.
        If Not vblnFoundSlot Then
            HighestSlot += 1
            NewSlotNumber = HighestSlot
        End If
        ' Slot numbers above 100 fall outside the array; the store raises, On Error Resume Next
        ' skips it, and such a slot is never marked taken.
        Slots(NewSlotNumber) = True
        If Not vblnResetPosition Then
            vstrName = "Location" & CStr(NewSlotNumber)
            ' A missing value yields the empty default, and a reset skips the lookup altogether;
            ' both fall through to the default position below.
            vstrValue = My.Computer.Registry.GetValue(RegPath, vstrName, "")
        End If
        If Len(vstrValue) = 0 Then
            ' The default steps 20 units across per slot, in rows of ten, and is taken from
            ' HighestSlot: with HighestSlot = 13, (12 Mod 10)*20 = 40 and Fix(12/10)*20 = 20,
            ' giving "40 20".
            vstrValue = ((((HighestSlot - 1) Mod 10) * 20)).ToString _
            & " " & (Fix((HighestSlot - 1) / 10) * 20).ToString
        End If
        Return vstrValue

    End Function

    ''' <summary>
    ''' Marks the slot free for the next GetSlot. HighestSlot is left as it is, and the saved
    ''' position stays in the registry for whoever takes the slot next.
    ''' </summary>
    Friend Sub FreeSlot(ByVal SlotNumber As Integer)

        On Error Resume Next

        Slots(SlotNumber) = False

    End Sub
    ''' <summary>
    ''' Saves the position string under Location plus the slot number, where the next GetSlot for
    ''' that number reads it.
    ''' </summary>
    Friend Sub SetSlot(ByVal SlotNumber As Integer, ByVal Value As String)

        On Error Resume Next

        Dim vstrName As String
        vstrName = "Location" & CStr(SlotNumber)
        My.Computer.Registry.SetValue(RegPath, vstrName, Value)

    End Sub
    ''' <summary>
    ''' Same as GetSlot for the second slot set, using SlotsB, HighestSlotB and LocationB values.
    ''' </summary>
    Friend Function GetSlotB(ByRef NewSlotNumber As Integer, ByVal vblnResetPosition As Boolean) As String

        On Error Resume Next

        Dim vstrValue, vstrName As String
        vstrValue = ""
        Dim i As Integer = 0
        Dim vblnFoundSlot As Boolean = False
        For i = 1 To HighestSlotB
            If Not SlotsB(i) Then
                vblnFoundSlot = True
                NewSlotNumber = i
                Exit For
            End If
        Next i
        If Not vblnFoundSlot Then
            HighestSlotB += 1
            NewSlotNumber = HighestSlotB
        End If
        SlotsB(NewSlotNumber) = True
        If Not vblnResetPosition Then
            vstrName = "LocationB" & CStr(NewSlotNumber)
            vstrValue = My.Computer.Registry.GetValue(RegPath, vstrName, "")
        End If
        If Len(vstrValue) = 0 Then
            ' Same default grid as the first set, derived from HighestSlotB.
            vstrValue = ((((HighestSlotB - 1) Mod 10) * 20)).ToString _
            & " " & (Fix((HighestSlotB - 1) / 10) * 20).ToString
        End If
        Return vstrValue


    End Function

    ''' <summary>
    ''' Frees a slot of the second set without lowering HighestSlotB.
    ''' </summary>
    Friend Sub FreeSlotB(ByVal SlotNumber As Integer)

        On Error Resume Next

        SlotsB(SlotNumber) = False

    End Sub
    ''' <summary>
    ''' Saves a position for the second set under LocationB plus the slot number.
    ''' </summary>
    Friend Sub SetSlotB(ByVal SlotNumber As Integer, ByVal Value As String)

        On Error Resume Next

        Dim vstrName As String
        vstrName = "LocationB" & CStr(SlotNumber)
        My.Computer.Registry.SetValue(RegPath, vstrName, Value)

    End Sub
    ''' <summary>
    ''' Same as GetSlot for the third slot set, using SlotsC, HighestSlotC and LocationC values.
    ''' </summary>
    Friend Function GetSlotC(ByRef NewSlotNumber As Integer, ByVal vblnResetPosition As Boolean) As String

        On Error Resume Next

        Dim vstrValue, vstrName As String
        vstrValue = ""
        Dim i As Integer = 0
        Dim vblnFoundSlot As Boolean = False
        For i = 1 To HighestSlotC
            If Not SlotsC(i) Then
                vblnFoundSlot = True
                NewSlotNumber = i
                Exit For
            End If
        Next i
        If Not vblnFoundSlot Then
            HighestSlotC += 1
            NewSlotNumber = HighestSlotC
        End If
        SlotsC(NewSlotNumber) = True
        If Not vblnResetPosition Then
            vstrName = "LocationC" & CStr(NewSlotNumber)
            vstrValue = My.Computer.Registry.GetValue(RegPath, vstrName, "")
        End If
        If Len(vstrValue) = 0 Then
            vstrValue = ((((HighestSlotC - 1) Mod 10) * 20)).ToString _
            & " " & (Fix((HighestSlotC - 1) / 10) * 20).ToString
        End If
        Return vstrValue


    End Function

    ''' <summary>
    ''' Frees a slot of the third set without lowering HighestSlotC.
    ''' </summary>
    Friend Sub FreeSlotC(ByVal SlotNumber As Integer)

        On Error Resume Next

        SlotsC(SlotNumber) = False

    End Sub
    ''' <summary>
    ''' Saves a position for the third set under LocationC plus the slot number.
    ''' </summary>
    Friend Sub SetSlotC(ByVal SlotNumber As Integer, ByVal Value As String)

        On Error Resume Next

        Dim vstrName As String

        vstrName = "LocationC" & CStr(SlotNumber)
        My.Computer.Registry.SetValue(RegPath, vstrName, Value)

    End Sub


    ''' <summary>
    ''' Loads the rollover, quad flash and bid/ask marker settings from the registry into AppCommon.
    ''' </summary>
    Friend Sub GetRolloverSettings()

        On Error Resume Next

        Dim vstrKey, vstrValue As String
        vstrKey = "Rollover"
        AppCommon.OptionRolloverDays = 0
        vstrValue = My.Computer.Registry.GetValue(RegPath, vstrKey, "")
        Integer.TryParse(vstrValue, AppCommon.OptionRolloverDays)
        ' Any non-zero stored number is folded to 1, so OptionRolloverDays ends as 0 or 1: "7"
        ' becomes 1, while "abc" or an absent value gives 0.
        If AppCommon.OptionRolloverDays <> 0 Then
            AppCommon.OptionRolloverDays = 1
        End If
        vstrKey = "QuadFlash"
        ' QuadFlash is on when no value is stored. Only an exact "Y" turns it on, so "y" or "N"
        ' leave it off.
        vstrValue = My.Computer.Registry.GetValue(RegPath, vstrKey, "Y")
        If vstrValue = "Y" Then
            AppCommon.OptionQuadFlash = True
        Else
            AppCommon.OptionQuadFlash = False
        End If

        vstrKey = "BAMarkers"
        ' Bid/ask markers are off when no value is stored; only "Y" enables them.
        vstrValue = My.Computer.Registry.GetValue(RegPath, vstrKey, "")
        If vstrValue = "Y" Then
            AppCommon.OptionBidAskMarkers = True
        Else
            AppCommon.OptionBidAskMarkers = False
        End If

    End Sub
    ''' <summary>
    ''' Writes the three settings back as strings: the rollover value as its number and the flags as
    ''' "Y" or "N", the forms GetRolloverSettings reads.
    ''' </summary>
    Friend Sub SetRolloverSettings()

        On Error Resume Next

        Dim vstrKey As String
        vstrKey = "Rollover"
        My.Computer.Registry.SetValue(RegPath, vstrKey, AppCommon.OptionRolloverDays.ToString)
        vstrKey = "QuadFlash"
        If AppCommon.OptionQuadFlash Then
            My.Computer.Registry.SetValue(RegPath, vstrKey, "Y")
        Else
            My.Computer.Registry.SetValue(RegPath, vstrKey, "N")
        End If

        vstrKey = "BAMarkers"
        If AppCommon.OptionBidAskMarkers Then
            My.Computer.Registry.SetValue(RegPath, vstrKey, "Y")
        Else
            My.Computer.Registry.SetValue(RegPath, vstrKey, "N")
        End If

    End Sub

    ''' <summary>
    ''' Tells the quad window, when it is visible, and every open OptionX, buy-confirm and
    ''' close-confirm form that the bid/ask marker setting changed.
    ''' </summary>
    Friend Sub ShowBAMarkersChanged()

        On Error Resume Next

        If AppCommon.OptionQuadVisible Then
            frmOptionQuad.BAMarkerChanged()
        End If

        For Each vfrmOptionX As Form In My.Application.OpenForms
            If TypeOf vfrmOptionX Is frmOptionX Then
                CType(vfrmOptionX, frmOptionX).BidAskMarkerChanged()
            End If
            If TypeOf vfrmOptionX Is frmBuyConfirm Then
                CType(vfrmOptionX, frmBuyConfirm).BAMarkerChanged()
            End If
            If TypeOf vfrmOptionX Is frmCloseConfirm Then
                CType(vfrmOptionX, frmCloseConfirm).BAMarkerChanged()
            End If
        Next


    End Sub

#End Region

    ''' <summary>
    ''' Registers OFID as an owner of contract ConID and returns the OptionPrice shared by all
    ''' owners of that contract, creating it on first use.
    ''' </summary>
    Friend Function SetConIDItem(ByVal OFID As Integer, ByVal ConID As Integer) As OptionPrice

        Dim ofidList As List(Of Integer)

        SyncLock LockControl
            If ConIDList.ContainsKey(ConID) Then
                ofidList = ConIDList(ConID)
                ' A repeat registration by the same owner changes nothing.
                If ofidList.Contains(OFID) Then
                    'nothing to do
                Else
                    ofidList.Add(OFID)
                End If
            Else
                ofidList = New List(Of Integer) From {
                    OFID
                }
                ConIDList.Add(ConID, ofidList)
                ' An Items entry that already exists is kept rather than replaced, so owners
                ' holding it keep seeing the same object.
                If Not Items.ContainsKey(ConID) Then
                    Items.Add(ConID, New OptionPrice With {.ConID = ConID})
                End If
            End If
        End SyncLock
        ' Callers keep this reference and write seed values into it, as StartOptionX does.
        Return Items(ConID)

    End Function

    ''' <summary>
    ''' Stamp form IDs begin after 6: the first AddSnapForm returns 7, each later call returns one
    ''' more, and no ID is reused.
    ''' </summary>
    Private _SnapFormMaxID As Integer = 6
    Friend Function AddSnapForm() As Integer

        On Error Resume Next

        _SnapFormMaxID += 1
        Return _SnapFormMaxID

    End Function
    ''' <summary>
    ''' Drops contracts held only by the fast sim trade owner that have not been painted for 12
    ''' seconds, cancelling their market data.
    ''' </summary>
    Friend Sub RemoveDormantFastSimTradeOptions()

        On Error Resume Next

        Dim RemoveMe As New List(Of Integer)

        '(4 vs 5 vs 6): FastTrade vs FastSimTrade vs Positions
        'first clean up snap collections

        Dim query = From x In ConIDList
                    Where (x.Value.Contains(FastSimOFID))


        ' The flag reports whether any contract lists this owner, and is set before anything is
        ' removed.
        AppCommon.FastSimTradeHasContracts = True
        If Not query.Count > 0 Then
            AppCommon.FastSimTradeHasContracts = False
        End If
        ' Every list here contains the owner, so Count < 2 means it is the only owner; contracts
        ' shared with other owners are left alone.
        For Each vkvp In query
            If vkvp.Value.Count = 0 Then
                RemoveMe.Add(vkvp.Key)
            ElseIf ConIDList(vkvp.Key).Count < 2 Then
                RemoveMe.Add(vkvp.Key)
            End If
        Next

        Dim vOPrice As OptionPrice
        ' The tick count is masked non-negative the same way as the stamps this class writes. A
        ' tick of 50000 gives a cutoff of 38000.
        Dim removeOld As Integer = (Environment.TickCount And Integer.MaxValue) - 12000

        ' Candidates are gathered first and removed afterwards, because removing from ConIDList
        ' while the query still enumerates it would throw.
        SyncLock LockControl
            For Each vConID As Integer In RemoveMe
                If Items.ContainsKey(vConID) Then
                    vOPrice = Items(vConID)
                    ' Recently painted contracts survive this pass and are checked again on the
                    ' next call.
                    If vOPrice.LastPainted < removeOld Then
                        ConIDList.Remove(vConID)
                        Items.Remove(vConID)
                        ' Only an active subscription is cancelled. DataActive is cleared with it,
                        ' so AppCommon.OptionDataActive drops once for each contract that was
                        ' receiving data.
                        If vOPrice.RequestActive Then
                            AppCommon.IBTWS.cancelMktData(vOPrice.ReqID)
                            vOPrice.RequestActive = False
                            If vOPrice.DataActive Then
                                vOPrice.DataActive = False
                                AppCommon.OptionDataActive -= 1
                            End If
                            ' SnapReqIDs keeps its entry on this path; only RemoveForm removes
                            ' entries from that map.
                            ReqIDs.Remove(vOPrice.ReqID)
                        End If
                    End If
                End If
            Next
        End SyncLock


    End Sub

    ''' <summary>
    ''' Same pass as RemoveDormantFastSimTradeOptions for the fast trade owner, with the same
    ''' 12-second painting window.
    ''' </summary>
    Friend Sub RemoveDormantFastTradeOptions()


        On Error Resume Next

        Dim RemoveMe As New List(Of Integer)

        '(4 vs 5 vs 6): FastTrade vs FastSimTrade vs Positions
        'first clean up snap collections

        Dim query = From x In ConIDList
                    Where (x.Value.Contains(FastOFID))


        AppCommon.FastTradeHasContracts = True
        If Not query.Count > 0 Then
            AppCommon.FastTradeHasContracts = False
        End If
        For Each vkvp In query
            If vkvp.Value.Count = 0 Then
                RemoveMe.Add(vkvp.Key)
            ElseIf ConIDList(vkvp.Key).Count < 2 Then
                RemoveMe.Add(vkvp.Key)
            End If
        Next

        Dim vOPrice As OptionPrice
        Dim removeOld As Integer = (Environment.TickCount And Integer.MaxValue) - 12000

        SyncLock LockControl
            For Each vConID As Integer In RemoveMe
                If Items.ContainsKey(vConID) Then
                    vOPrice = Items(vConID)
                    If vOPrice.LastPainted < removeOld Then
                        ConIDList.Remove(vConID)
                        Items.Remove(vConID)
                        If vOPrice.RequestActive Then
                            AppCommon.IBTWS.cancelMktData(vOPrice.ReqID)
                            vOPrice.RequestActive = False
                            If vOPrice.DataActive Then
                                vOPrice.DataActive = False
                                AppCommon.OptionDataActive -= 1
                            End If
                            ReqIDs.Remove(vOPrice.ReqID)
                        End If
                    End If
                End If
            Next
        End SyncLock

    End Sub
    ''' <summary>
    ''' Drops quad-only contracts not painted for 4.5 seconds, and refreshes the quad flag and
    ''' contract count.
    ''' </summary>
    Friend Sub RemoveDormantQuadItems()

        On Error Resume Next

        'make sure that we don't accidently remove newly added items before they have had their first tick
        If AppCommon.OptionWaitCount > 0 Then
            Exit Sub
        End If

        Dim removeOld As Integer = (Environment.TickCount And Integer.MaxValue) - 4500

        SyncLock LockControl
            ' The query is built and enumerated inside the lock. Removal still waits for the
            ' second loop, so ConIDList is not changed while it is being enumerated.
            Dim Quads = From x In ConIDList Where (x.Value.Contains(QuadOFID))
            Dim RemoveConIDList As New List(Of Integer)

            For Each vkvp In Quads
                If vkvp.Value.Count = 0 Then
                    RemoveConIDList.Add(vkvp.Key)
                ElseIf ConIDList(vkvp.Key).Count < 2 Then
                    RemoveConIDList.Add(vkvp.Key)
                End If
            Next

            ' QuadHasContracts starts from the window's visibility. It is forced True below when a
            ' lone quad contract is kept because it was painted recently.
            AppCommon.QuadHasContracts = AppCommon.OptionQuadVisible
            ' Counts every contract listing the quad owner, then subtracts one for each contract
            ' dropped: 10 listed and 3 dropped leaves 7.
            AppCommon.QuadContractCount = Quads.Count

            For Each vConID As Integer In RemoveConIDList
                If Items.ContainsKey(vConID) Then
                    Dim vOPrice As OptionPrice = Items(vConID)
                    If vOPrice.LastPainted < removeOld Then
                        ConIDList.Remove(vConID)
                        Items.Remove(vConID)
                        If vOPrice.RequestActive Then
                            AppCommon.IBTWS.cancelMktData(vOPrice.ReqID)
                            vOPrice.RequestActive = False
                            If vOPrice.DataActive Then
                                vOPrice.DataActive = False
                                AppCommon.OptionDataActive -= 1
                            End If
                            ReqIDs.Remove(vOPrice.ReqID)
                        End If
                        AppCommon.QuadContractCount -= 1
                    Else
                        AppCommon.QuadHasContracts = True
                    End If
                End If
            Next
        End SyncLock

    End Sub

    ''' <summary>
    ''' Same dormant pass for the tabs owner, with a 9.5-second painting window.
    ''' </summary>
    Friend Sub RemoveDormantOptionTab()

        On Error Resume Next

        'TabItem types = 3 (vs 1: QuadItem, 2 = Hawk)

        Dim RemoveMe As New List(Of Integer)


        'first clean up snap collections

        Dim query = From x In ConIDList
                    Where (x.Value.Contains(TabsOFID))


        AppCommon.OptionTabsHasContracts = True
        If Not query.Count > 0 Then
            AppCommon.OptionTabsHasContracts = False
        End If
        For Each vkvp In query
            If vkvp.Value.Count = 0 Then
                RemoveMe.Add(vkvp.Key)
            ElseIf ConIDList(vkvp.Key).Count < 2 Then
                RemoveMe.Add(vkvp.Key)
            End If
        Next

        Dim vOPrice As OptionPrice
        Dim removeOld As Integer = (Environment.TickCount And Integer.MaxValue) - 9500

        SyncLock LockControl
            For Each vConID As Integer In RemoveMe
                If Items.ContainsKey(vConID) Then
                    vOPrice = Items(vConID)
                    If vOPrice.LastPainted < removeOld Then
                        ConIDList.Remove(vConID)
                        Items.Remove(vConID)
                        If vOPrice.RequestActive Then
                            AppCommon.IBTWS.cancelMktData(vOPrice.ReqID)
                            vOPrice.RequestActive = False
                            If vOPrice.DataActive Then
                                vOPrice.DataActive = False
                                AppCommon.OptionDataActive -= 1
                            End If
                            ReqIDs.Remove(vOPrice.ReqID)
                        End If
                    End If
                End If
            Next
        End SyncLock

    End Sub

    ''' <summary>
    ''' Same dormant pass for the positions owner, with a 9.5-second painting window.
    ''' </summary>
    Friend Sub RemoveDormantPositions()

        On Error Resume Next

        Dim RemoveMe As New List(Of Integer)

        'first clean up snap collections

        Dim query = From x In ConIDList
                    Where (x.Value.Contains(PositionsOFID))

        AppCommon.PositionsHasContracts = True
        If Not query.Count > 0 Then
            AppCommon.PositionsHasContracts = False
        End If
        For Each vkvp In query
            If vkvp.Value.Count = 0 Then
                RemoveMe.Add(vkvp.Key)
            ElseIf ConIDList(vkvp.Key).Count < 2 Then
                RemoveMe.Add(vkvp.Key)
            End If
        Next

        Dim vOPrice As OptionPrice
        Dim removeOld As Integer = (Environment.TickCount And Integer.MaxValue) - 9500

        SyncLock LockControl
            For Each vConID As Integer In RemoveMe
                If Items.ContainsKey(vConID) Then
                    vOPrice = Items(vConID)
                    If vOPrice.LastPainted < removeOld Then
                        ConIDList.Remove(vConID)
                        Items.Remove(vConID)
                        If vOPrice.RequestActive Then
                            AppCommon.IBTWS.cancelMktData(vOPrice.ReqID)
                            vOPrice.RequestActive = False
                            If vOPrice.DataActive Then
                                vOPrice.DataActive = False
                                AppCommon.OptionDataActive -= 1
                            End If
                            ReqIDs.Remove(vOPrice.ReqID)
                        End If
                    End If
                End If
            Next
        End SyncLock

    End Sub

    ''' <summary>
    ''' Releases the positions owner from every contract at once, with no painting-time check, and
    ''' drops each contract left with no owner.
    ''' </summary>
    Friend Sub RemovePositionAllItems()

        On Error Resume Next

        Dim RemoveMe As New List(Of Integer)

        'first clean up snap collections
        SyncLock LockControl
            Dim query = From x In ConIDList
                        Where (x.Value.Contains(PositionsOFID))

            For Each vkvp In query
                ' Removing from an inner list is allowed during the enumeration, because the
                ' dictionary itself is not changed until the second loop.
                vkvp.Value.Remove(PositionsOFID)
                If vkvp.Value.Count = 0 Then
                    RemoveMe.Add(vkvp.Key)
                End If
            Next

            Dim vOPrice As OptionPrice

            For Each vConID As Integer In RemoveMe
                If Items.ContainsKey(vConID) Then
                    vOPrice = Items(vConID)
                    ConIDList.Remove(vConID)
                    Items.Remove(vConID)
                    If vOPrice.RequestActive Then
                        AppCommon.IBTWS.cancelMktData(vOPrice.ReqID)
                        vOPrice.RequestActive = False
                        If vOPrice.DataActive Then
                            vOPrice.DataActive = False
                            AppCommon.OptionDataActive -= 1
                        End If
                        ReqIDs.Remove(vOPrice.ReqID)
                    End If
                End If
            Next
        End SyncLock

        ' Cleared without condition, since no contract lists the positions owner after this pass.
        AppCommon.PositionsHasContracts = False

    End Sub

    ''' <summary>
    ''' Releases the Hawk owner: shared contracts lose the claim at once, and Hawk-only contracts
    ''' are dropped. With DoAll False, a call stops after cancelling four subscriptions.
    ''' </summary>
    Friend Sub RemoveHawkAllItems(ByVal DoAll As Boolean)

        On Error Resume Next

        Dim RemoveMe As New List(Of Integer)
        Dim vremoved As Integer

        'first clean up snap collections
        SyncLock LockControl
            Dim query = From x In ConIDList
                        Where (x.Value.Contains(HawkOFID))

            For Each vkvp In query
                ' Owner 2 is stripped from lists shared with other owners. Contracts held only by
                ' owner 2 keep that claim until they are dropped.
                If vkvp.Value.Count = 1 Then
                    RemoveMe.Add(vkvp.Key)
                Else
                    vkvp.Value.Remove(HawkOFID)
                End If
            Next
            Dim vOPrice As OptionPrice

            For Each vConID As Integer In RemoveMe
                If Items.ContainsKey(vConID) Then
                    vOPrice = Items(vConID)
                    ConIDList.Remove(vConID)
                    Items.Remove(vConID)
                    If vOPrice.RequestActive Then
                        AppCommon.IBTWS.cancelMktData(vOPrice.ReqID)
                        vOPrice.RequestActive = False
                        If vOPrice.DataActive Then
                            vOPrice.DataActive = False
                            AppCommon.OptionDataActive -= 1
                        End If
                        ReqIDs.Remove(vOPrice.ReqID)
                        ' Only contracts with an active subscription count toward the limit. Take
                        ' six Hawk-only active contracts with DoAll False: four are dropped,
                        ' vremoved is 4 and the flag stays set; the next call drops two and clears
                        ' it.
                        vremoved += 1
                        If Not DoAll Then
                            If vremoved = 4 Then
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
        End SyncLock

        ' A limited pass that removed fewer than four ran through every candidate, so no contract
        ' lists the Hawk owner any more; at exactly four the flag stays as it was.
        If DoAll Then
            AppCommon.HawkHasContracts = False
        ElseIf vremoved < 4 Then
            AppCommon.HawkHasContracts = False
        End If

    End Sub
    ''' <summary>
    ''' Asks each stock in AppCommon.HLM that reports extra Hawk contracts to unsubscribe them. This
    ''' works through TrackVolume, not through the maps here.
    ''' </summary>
    Friend Sub RemoveHawkExtraItems()

        On Error Resume Next

        Dim vStock As TrackVolume
        For i = 0 To AppCommon.HLM.Stocks.Count - 1
            vStock = AppCommon.HLM.Stocks.Values(i)
            If vStock.HasExtraHawk Then
                vStock.UnsubscribeExtra()
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Releases the Hawk owner from one contract and drops the contract if no owner remains.
    ''' </summary>
    Friend Sub RemoveOneHawkOption(ByVal ConID As Integer)

        On Error Resume Next
        SyncLock LockControl
            Dim query = From x In ConIDList _
                        Where (x.Value.Contains(HawkOFID))
            Dim vRemove As New List(Of Integer)
            Dim vOPrice As OptionPrice

            For Each kvp In query
                If ConID = kvp.Key Then
                    kvp.Value.Remove(HawkOFID)
                    If kvp.Value.Count = 0 Then
                        If Items.ContainsKey(ConID) Then
                            vOPrice = Items(ConID)
                            ConIDList.Remove(ConID)
                            Items.Remove(ConID)
                            If vOPrice.RequestActive Then
                                AppCommon.IBTWS.cancelMktData(vOPrice.ReqID)
                                vOPrice.RequestActive = False
                                If vOPrice.DataActive Then
                                    vOPrice.DataActive = False
                                    AppCommon.OptionDataActive -= 1
                                End If
                                ReqIDs.Remove(vOPrice.ReqID)
                            End If
                        End If
                    End If
                    ' Stops right after the matching entry, because the enumeration must not
                    ' continue once ConIDList may have changed.
                    Exit For
                End If
            Next

        End SyncLock

    End Sub
    ''' <summary>
    ''' Releases one owner from all its contracts, dropping and cancelling any contract left with no
    ''' owner. This is the only removal path that also clears SnapReqIDs, after which ticks for that
    ''' request ID are ignored.
    ''' </summary>
    Friend Sub RemoveForm(ByVal OFID As Integer)

        Try

            SyncLock LockControl

                Dim query = From x In ConIDList Where (x.Value.Contains(OFID))
                Dim RemoveConIDList As New List(Of Integer)

                For Each vkvp In query
                    vkvp.Value.Remove(OFID)
                    If vkvp.Value.Count = 0 Then
                        RemoveConIDList.Add(vkvp.Key)
                    End If
                Next

                Dim vOPrice As OptionPrice

                For Each vconID As Integer In RemoveConIDList
                    ' The owner list is dropped even when Items has no entry for the contract.
                    ConIDList.Remove(vconID)
                    If Items.ContainsKey(vconID) Then
                        vOPrice = Items(vconID)
                        Items.Remove(vconID)
                        If vOPrice.RequestActive Then
                            AppCommon.IBTWS.cancelMktData(vOPrice.ReqID)
                            vOPrice.RequestActive = False
                            If vOPrice.DataActive Then
                                vOPrice.DataActive = False
                                AppCommon.OptionDataActive -= 1
                            End If
                        End If
                        ReqIDs.Remove(vOPrice.ReqID)
                        SnapReqIDs.Remove(vOPrice.ReqID)
                    End If
                Next
            End SyncLock
        Catch
            'nothing to do
        End Try
    End Sub

    ''' <summary>
    ''' Returns the last stored bid, or 0 for a contract no owner holds.
    ''' </summary>
    Friend Function GetBid(ByVal ConID As Integer) As Single

        On Error Resume Next

        If Items.ContainsKey(ConID) Then
            Dim Pitem As OptionPrice = Items(ConID)
            Return Pitem.Bid
        Else
            Return 0.0
        End If

    End Function
    ''' <summary>
    ''' Midpoint of the stored bid and ask: bid 1.20 and ask 1.30 give 1.25. Returns 0 when the
    ''' contract is not tracked.
    ''' </summary>
    Friend Function GetMidPoint(ByVal ConID As Integer) As Single

        On Error Resume Next

        If Items.ContainsKey(ConID) Then
            Dim Pitem As OptionPrice = Items(ConID)
            Return (Pitem.Ask + Pitem.Bid) / 2.0
        Else
            Return 0.0
        End If

    End Function

    ''' <summary>
    ''' True while some owner holds the contract.
    ''' </summary>
    Friend Function Tracking(ByVal ConID As Integer) As Boolean

        On Error Resume Next

        Return Items.ContainsKey(ConID)

    End Function

    ''' <summary>
    ''' Applies option greeks for a subscribed request; unknown request IDs are ignored.
    ''' </summary>
    Friend Sub UpdateGreeks(ByVal ReqID As Integer, ByVal Delta As Double, ByVal ImpVol As Double)

        On Error Resume Next

        If SnapReqIDs.ContainsKey(ReqID) Then
            Dim vPrice As OptionPrice = SnapReqIDs(ReqID)
            ' Delta is accepted only between -0.99 and 0.99, and only while the stored delta is
            ' below 0.99. DeltaSimple is the rounded absolute delta in hundredths: -0.456 gives
            ' 46.
            If (Delta <= 0.99) Then
                If (vPrice.Delta < 0.99) Then
                    If (Delta >= -0.99) Then
                        vPrice.Delta = CSng(Delta)
                        vPrice.DeltaSimple = CInt(Math.Abs(Delta) * 100)
                    End If
                End If
            End If
            ' A zero or negative implied volatility does not overwrite the stored one.
            If ImpVol > 0.000001 Then
                vPrice.ImpVol = CSng(ImpVol)
            End If
            ' Stamped on every greek callback for a known request, even when both values were
            ' rejected.
            vPrice.LastGreekData = Environment.TickCount And Integer.MaxValue
        End If

    End Sub

    ''' <summary>
    ''' Applies one price tick by its type. Types not handled below still mark the contract's data
    ''' as arriving.
    ''' </summary>
    Friend Sub UpdatePrice(ByVal ReqID As Integer, ByVal PriceType As Integer, ByVal NewPrice As Double)
        Dim ValueChanged As Boolean

        On Error Resume Next

        If SnapReqIDs.ContainsKey(ReqID) Then
            Dim vPrice As OptionPrice = SnapReqIDs(ReqID)
            Select Case PriceType
                Case 1
                    ' Values of 0.005 or less are skipped, so empty or placeholder prices do not
                    ' clear a quote.
                    If NewPrice > 0.005F Then
                        vPrice.Bid = CSng(NewPrice)
                    End If
                Case 2
                    If NewPrice > 0.005F Then
                        vPrice.Ask = CSng(NewPrice)
                    End If
                Case 4
                    If NewPrice > 0.005F Then
                        vPrice.LastPrice = CSng(NewPrice)
                        ' A LowToday below 0.001 counts as unset and takes the trade price: with
                        ' LowToday 0 and a trade at 2.10, LowToday becomes 2.10. HighToday rises
                        ' whenever the trade exceeds it.
                        If vPrice.LastPrice < vPrice.LowToday Or vPrice.LowToday < 0.001F Then
                            vPrice.LowToday = vPrice.LastPrice
                            ValueChanged = True
                        End If
                        If vPrice.LastPrice > vPrice.HighToday Then
                            vPrice.HighToday = vPrice.LastPrice
                            ValueChanged = True
                        End If
                    End If
                ' Type 6 only raises HighToday, but ValueChanged is set even when the new value is
                ' lower.
                Case 6
                    If NewPrice > vPrice.HighToday Then
                        vPrice.HighToday = CSng(NewPrice)
                    End If
                    ValueChanged = True
                Case 7
                    If NewPrice > 0.005F Then
                        ' Type 7 only lowers an existing LowToday, so it cannot fill an unset
                        ' value of 0.
                        If vPrice.LowToday > CSng(NewPrice) Then
                            vPrice.LowToday = CSng(NewPrice)
                        End If
                    End If
                    ValueChanged = True
                ' Type 9 is handled exactly like type 4.
                Case 9
                    If NewPrice > 0.005F Then
                        vPrice.LastPrice = CSng(NewPrice)
                        If vPrice.LastPrice < vPrice.LowToday Or vPrice.LowToday < 0.001F Then
                            vPrice.LowToday = vPrice.LastPrice
                            ValueChanged = True
                        End If
                        If vPrice.LastPrice > vPrice.HighToday Then
                            vPrice.HighToday = vPrice.LastPrice
                            ValueChanged = True
                        End If
                    End If
                Case 24
                    vPrice.ImpVol = CSng(NewPrice)
                    ValueChanged = True
                Case 3
                    'ATP, not interested
                Case 5
                    'ATP, not interested
                Case 8
                    'volume, not interested
                Case 49
                    'shouldn't go to globals, not interested

            End Select
            ' The first tick after a request makes the contract count once in
            ' AppCommon.OptionDataActive; RequestMarketData and the removal routines take it back
            ' out.
            If Not vPrice.DataActive Then
                If vPrice.RequestActive Then
                    AppCommon.OptionDataActive += 1
                    vPrice.DataActive = True
                End If
            End If
            ' LastDataTick marks every tick, while LastGeneralData marks only ticks that changed a
            ' value above.
            vPrice.LastDataTick = Environment.TickCount And Integer.MaxValue
            If ValueChanged Then
                vPrice.LastGeneralData = vPrice.LastDataTick
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies one size tick by its type, for subscribed requests only.
    ''' </summary>
    Friend Sub UpdateSize(ByVal ReqID As Integer, ByVal SizeType As Integer, ByVal NewSize As Decimal)

        On Error Resume Next

        Dim ValueChanged As Boolean

        If SnapReqIDs.ContainsKey(ReqID) Then
            Dim vPrice As OptionPrice = SnapReqIDs(ReqID)
            Select Case SizeType
                Case 0
                    vPrice.BidSize = NewSize
                Case 3
                    vPrice.AskSize = NewSize
                Case 5
                    vPrice.LastSize = NewSize
                Case 8
                    ' Zero volume is ignored, so a reset tick does not wipe the day's volume.
                    If NewSize > 0 Then
                        vPrice.VolumeToday = NewSize
                        ValueChanged = True
                    End If
                Case 27     'Call OI
                    ' Types 27 and 28 feed the same OInt and only raise it: a stored 500 with a
                    ' tick of 450 keeps 500.
                    If NewSize > vPrice.OInt Then
                        vPrice.OInt = NewSize
                        ValueChanged = True
                    End If
                Case 28     'Put OI
                    If NewSize > vPrice.OInt Then
                        vPrice.OInt = NewSize
                        ValueChanged = True
                    End If
                Case 24     'impvol
                    ' Type 24 also arrives here and overwrites ImpVol without the positive check
                    ' that UpdateGreeks applies.
                    vPrice.ImpVol = CSng(NewSize)
                    ValueChanged = True
            End Select
            vPrice.LastDataTick = Environment.TickCount And Integer.MaxValue
            If ValueChanged Then
                vPrice.LastGeneralData = vPrice.LastDataTick
            End If
        End If

    End Sub
    ''' <summary>
    ''' Parses a semicolon-separated trade string, taking the price from the first field and the
    ''' time from the third.
    ''' </summary>
    Friend Sub UpdateTickVolume(ByVal ReqID As Integer, ByVal RTVolume As String)

        On Error Resume Next

        ' GetNextID never issues request IDs below 1, so these are rejected before parsing.
        If ReqID < 1 Then
            Exit Sub
        End If
        Dim vParse, vSplit() As String
        Dim vPrice As Single
        Dim vDateAndTime As DateTime
        Dim vInt As Integer
        Dim vLong As Long

        vSplit = RTVolume.Split(";".ToCharArray)

        vParse = vSplit(0)
        ' A field that does not parse ends the call with nothing changed.
        If Not Single.TryParse(vParse, vPrice) Then
            Exit Sub
        End If
        vParse = vSplit(2)
        If Not Long.TryParse(vParse, vLong) Then
            Exit Sub
        End If
        ' Integer division by 1000, then AppCommon.TimeToMarketTime, turns the third field into a
        ' DateTime. Seconds holds its time of day: 09:30:15 gives 34215.
        vInt = CInt(vLong \ 1000)
        vDateAndTime = AppCommon.TimeToMarketTime(vInt)

        ' The string is parsed before the lookup, so an unknown ID changes nothing. LastPrice is
        ' set here without the 0.005 floor or the day high and low updates that UpdatePrice
        ' applies.
        If SnapReqIDs.ContainsKey(ReqID) Then
            Dim vPrice2 As OptionPrice = SnapReqIDs(ReqID)
            If Not IsNothing(vPrice2) Then
                vPrice2.LastPrice = vPrice
                vPrice2.LastTradeTime = vDateAndTime
                vPrice2.Seconds = vDateAndTime.TimeOfDay.TotalSeconds
            End If

        End If

    End Sub

    ''' <summary>
    ''' Opens a quote window for one option, or brings forward the one already showing that option
    ''' code.
    ''' </summary>
    Friend Sub StartOptionX(ByVal OptCode As String, ByVal StockCode As String, ByVal vblnReset As Boolean)

        On Error Resume Next

        Dim vOPrice As OptionPrice
        Dim vOInfo As OptionInfo = Nothing
        Dim vOForm As frmOptionX
        'reactivate it if its just minimized.
        For Each vfrmOptionX As Form In My.Application.OpenForms
            If TypeOf vfrmOptionX Is frmOptionX Then
                ' Matching is by option code only, so there is at most one such window per option.
                vOForm = vfrmOptionX
                If vOForm.OptCode = OptCode Then
                    vOForm.FocusOnMe()
                    Exit Sub
                End If
            End If
        Next

        'if we dont have it open, start it as normal
        vOForm = New frmOptionX
        With vOForm
            .OptCode = OptCode
            .StockCode = StockCode

            ' Without a cached OptionInfo, the window opens with no OPrice and no owner entry, so
            ' it gets no market data from this class.
            If AppCommon.OLM.OptionLists.Contains(StockCode) Then
                Dim StockOLI As OptionList = AppCommon.OLM.OptionLists(StockCode)
                If StockOLI.Options.Contains(OptCode) Then
                    vOInfo = StockOLI.Options(OptCode)
                    .OptInfo = vOInfo
                End If
            End If

            'indicate that this is a stamp form so that it will be saved and restored in the cache file
            'and give it an id ( not that stamps have an id ),
            'so we can distinguish it from other data items of the same type
            Dim vstampID As Integer = AddSnapForm()
            .OptionFormID = vstampID

            If Not IsNothing(vOInfo) Then
                ' The window's new ID becomes its owner ID, so a later RemoveForm with that ID
                ' releases the contract.
                vOPrice = SetConIDItem(vstampID, vOInfo.ConId)
                .OPrice = vOPrice
                vOPrice.StockCode = StockCode
                vOPrice.OptCode = OptCode

                With vOPrice
                    .ImpVol = vOInfo.ImpVol
                    .Delta = vOInfo.Delta
                    ' Seed values come from the cached OptionInfo, so the window shows figures
                    ' before the first tick arrives.
                    .DeltaSimple = CInt(Math.Abs(.Delta * 100))
                    If vOInfo.VolumeToday > 0 Then
                        .VolumeToday = vOInfo.VolumeToday
                    End If
                    .LowToday = vOInfo.LowToday
                    .HighToday = vOInfo.HighToday
                    .OInt = vOInfo.OInt
                    ' LastGeneralData and LastGreekData are set to 1, a non-zero stamp, only when
                    ' the cached high or implied volatility holds a real value.
                    If vOInfo.HighToday > 0.005F Then
                        .LastGeneralData = 1
                    End If
                    If vOInfo.ImpVol > 0.001F Then
                        .LastGreekData = 1
                    End If
                    .IsCall = vOInfo.IsCall

                End With

            End If
            ' Counted before Display. A total of 1 across all three stamp kinds means this is the
            ' first open stamp, and the visible list windows are told.
            AppCommon.OptionXCount += 1
            .Display(vblnReset)

            If AppCommon.OptionXCount + AppCommon.BuyConfirmCount + AppCommon.CloseConfirmCount = 1 Then
                If AppCommon.FastTradeVisible Then
                    FastTrade.StampCountChanged()
                End If
                If AppCommon.OptionQuadVisible Then
                    frmOptionQuad.StampCountChanged()
                End If
                If AppCommon.OptionListVisible Then
                    frmOptionList.StampCountChanged()
                    frmOptionList.RequestRepaintSoon()
                End If
                If AppCommon.OptionTabsVisible Then
                    frmOptionTabs.StampCountChanged()
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Stores the given form's size in AppCommon as the standard stamp size before any form's
    ''' ResizeToStandard runs, then calls AppCommon.OptionXSizeSet.
    ''' </summary>
    Friend Sub ResizeAllOptionX(ByRef r As System.Windows.Forms.Form)

        On Error Resume Next

        AppCommon.OptionXHeight = r.Height
        AppCommon.OptionXWidth = r.Width

        For Each vfrmOptionX As Form In My.Application.OpenForms
            If TypeOf vfrmOptionX Is frmOptionX Then
                Dim vOForm As frmOptionX = vfrmOptionX
                vOForm.ResizeToStandard()
            End If
        Next

        AppCommon.OptionXSizeSet()

    End Sub

    ''' <summary>
    ''' Runs when an OptionX form closes: it releases the form's contracts, then lowers the count.
    ''' When no stamps of any kind remain, the visible list windows are told.
    ''' </summary>
    Friend Sub SnapClosing(ByVal OFID As Integer)

        On Error Resume Next

        RemoveForm(OFID)
        AppCommon.OptionXCount -= 1
        If AppCommon.OptionXCount + AppCommon.BuyConfirmCount + AppCommon.CloseConfirmCount = 0 Then
            If AppCommon.FastTradeVisible Then
                FastTrade.StampCountChanged()
            End If
            If AppCommon.OptionQuadVisible Then
                frmOptionQuad.StampCountChanged()
            End If
            If AppCommon.OptionListVisible Then
                frmOptionList.StampCountChanged()
            End If
            If AppCommon.OptionTabsVisible Then
                frmOptionTabs.StampCountChanged()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Restores and raises every OptionX form, and every visible buy-confirm and close-confirm
    ''' form, after calling AppCommon.SetAppFocus with IntPtr.Zero.
    ''' </summary>
    Friend Sub ShowAllStamps()

        On Error Resume Next

        AppCommon.SetAppFocus(IntPtr.Zero)
        For Each vfrmOptionX As Form In My.Application.OpenForms
            If TypeOf vfrmOptionX Is frmOptionX Then
                If vfrmOptionX.WindowState = FormWindowState.Minimized Then
                    vfrmOptionX.WindowState = FormWindowState.Normal
                End If
                vfrmOptionX.BringToFront()
            End If
            If TypeOf vfrmOptionX Is frmBuyConfirm Then
                If vfrmOptionX.Visible Then
                    If vfrmOptionX.WindowState = FormWindowState.Minimized Then
                        vfrmOptionX.WindowState = FormWindowState.Normal
                    End If
                    vfrmOptionX.BringToFront()
                End If
            End If
            If TypeOf vfrmOptionX Is frmCloseConfirm Then
                If vfrmOptionX.Visible Then
                    If vfrmOptionX.WindowState = FormWindowState.Minimized Then
                        vfrmOptionX.WindowState = FormWindowState.Normal
                    End If
                    vfrmOptionX.BringToFront()
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Opens a buy ticket for an option and account, or returns the one already open for the same
    ''' option code and account.
    ''' </summary>
    Friend Function StartBuyConfirm(ByVal OptCode As String, ByVal StockCode As String, _
    ByVal vblnReset As Boolean, ByVal vblnFillPrice As Boolean, ByVal vblnPreview As Boolean, _
    ByVal Account As String) As frmBuyConfirm

        On Error Resume Next

        Dim vOPrice As OptionPrice
        Dim vOInfo As OptionInfo = Nothing
        Dim vBuyConfirm As frmBuyConfirm
        ' Plus signs are stripped first, so the accounts "U1+" and "U1" reach the same ticket.
        Dim vBuyAccount As String = Account.Replace("+", "")
        'reactivate it if its just minimized.
        For Each vfrmOptionX As Form In My.Application.OpenForms
            If TypeOf vfrmOptionX Is frmBuyConfirm Then
                vBuyConfirm = vfrmOptionX
                If vBuyConfirm.OptCode = OptCode Then
                    If vBuyConfirm.Account = vBuyAccount Then
                        vBuyConfirm.FocusOnMe()
                        ' On reuse, vblnFillPrice refreshes the ticket's prices instead of opening
                        ' a new ticket.
                        If vblnFillPrice Then
                            vBuyConfirm.FillPrices(True, True, True)
                        End If
                        Return vBuyConfirm
                    End If
                End If
            End If
        Next

        'if we dont have it open, start it as normal
        vBuyConfirm = New frmBuyConfirm
        With vBuyConfirm
            .OptCode = OptCode
            .StockCode = StockCode
            .Account = vBuyAccount
            If AppCommon.OLM.OptionLists.Contains(StockCode) Then
                Dim StockOLI As OptionList = AppCommon.OLM.OptionLists(StockCode)
                If StockOLI.Options.Contains(OptCode) Then
                    vOInfo = StockOLI.Options(OptCode)
                    .OptInfo = vOInfo
                End If
            End If
            'indicate that this is a stamp form so that it will be saved and restored in the cache file
            'and give it an id ( not that stamps have an id ),
            'so we can distinguish it from other data items of the same type
            Dim vstampID As Integer = AddSnapForm()
            .OptionFormID = vstampID

            If Not IsNothing(vOInfo) Then
                vOPrice = SetConIDItem(vstampID, vOInfo.ConId)
                .OPrice = vOPrice
                vOPrice.StockCode = StockCode
                vOPrice.OptCode = OptCode

                With vOPrice
                    .ImpVol = vOInfo.ImpVol
                    .Delta = vOInfo.Delta
                    .DeltaSimple = CInt(Math.Abs(.Delta) * 100)
                    If vOInfo.VolumeToday > 0 Then
                        .VolumeToday = vOInfo.VolumeToday
                    End If
                    .LowToday = vOInfo.LowToday
                    .HighToday = vOInfo.HighToday
                    .OInt = vOInfo.OInt
                    If vOInfo.HighToday > 0.005F Then
                        .LastGeneralData = 1
                    End If
                    If vOInfo.ImpVol > 0.001F Then
                        .LastGreekData = 1
                    End If
                    .IsCall = vOInfo.IsCall
                End With

                ' The order starts from the shared OptionPrice. Its key comes from
                ' _MyOrderCounter, which close tickets share, so a buy ticket followed by a close
                ' ticket get keys "1" and "2".
                .MyOrder = New OrderInfo With {.OPrice = vOPrice}
                .MyOrder.CopyFromOPrice()
                .MyOrder.OptInfo = vOInfo
                _MyOrderCounter += 1
                .MyOrder.Key = CStr(_MyOrderCounter)

            End If
            AppCommon.BuyConfirmCount += 1

            ' Each new ticket gets its own new IBApi order and contract objects before Display.
            .IBOrder = New IBApi.Order
            .IBContract = New IBApi.Contract
            .Account = vBuyAccount
            .OrderMode = frmBuyConfirm.BuyModes.Buy
            .StartAsTopMost = AppCommon.OMS.TopMostBuy
            .Display(vblnReset, vblnFillPrice, vblnPreview)
            ' A preview ticket also takes focus after it is displayed.
            If vblnPreview Then
                .FocusOnMe()
            End If

            ' A total of 1 across the three stamp counts means this ticket is the first open
            ' stamp.
            If AppCommon.OptionXCount + AppCommon.BuyConfirmCount + AppCommon.CloseConfirmCount = 1 Then
                If AppCommon.FastTradeVisible Then
                    FastTrade.StampCountChanged()
                End If
                If AppCommon.OptionQuadVisible Then
                    frmOptionQuad.StampCountChanged()
                End If
                If AppCommon.OptionListVisible Then
                    frmOptionList.StampCountChanged()
                End If
                If AppCommon.OptionTabsVisible Then
                    frmOptionTabs.StampCountChanged()
                End If
            End If
            Return vBuyConfirm
        End With

    End Function
    ''' <summary>
    ''' Opens a close ticket in Dump or Close mode, or reuses one already open for the same option
    ''' code and account, whatever that ticket's mode.
    ''' </summary>
    Friend Function StartCloseConfirm(ByVal OptCode As String, ByVal StockCode As String, _
    ByVal vblnReset As Boolean, ByVal vblnFillPrice As Boolean, ByVal vblnPreview As Boolean, _
    ByVal vblnDump As Boolean, ByVal Account As String) As frmCloseConfirm

        On Error Resume Next

        Dim vOPrice As OptionPrice
        Dim vOInfo As OptionInfo = Nothing
        Dim vCloseConfirm As frmCloseConfirm
        Dim vCloseAccount As String = Account.Replace("+", "")
        'reactivate it if its just minimized.
        For Each vfrmOptionX As Form In My.Application.OpenForms
            If TypeOf vfrmOptionX Is frmCloseConfirm Then
                vCloseConfirm = vfrmOptionX
                If vCloseConfirm.OptCode = OptCode Then
                    If vCloseConfirm.Account = vCloseAccount Then
                        vCloseConfirm.FocusOnMe()
                        If vblnFillPrice Then
                            vCloseConfirm.FillPrices(True, True, True)
                        End If
                        Return vCloseConfirm
                    End If
                End If
            End If
        Next

        'if we dont have it open, start it as normal
        vCloseConfirm = New frmCloseConfirm
        With vCloseConfirm
            .OptCode = OptCode
            .StockCode = StockCode
            .Account = vCloseAccount
            If AppCommon.OLM.OptionLists.Contains(StockCode) Then
                Dim StockOLI As OptionList = AppCommon.OLM.OptionLists(StockCode)
                If StockOLI.Options.Contains(OptCode) Then
                    vOInfo = StockOLI.Options(OptCode)
                    .OptInfo = vOInfo
                End If
            End If
            'indicate that this is a stamp form so that it will be saved and restored in the cache file
            'and give it an id ( not that stamps have an id ),
            'so we can distinguish it from other data items of the same type
            Dim vstampID As Integer = AddSnapForm()
            .OptionFormID = vstampID

            If Not IsNothing(vOInfo) Then
                vOPrice = SetConIDItem(vstampID, vOInfo.ConId)
                .OPrice = vOPrice
                vOPrice.StockCode = StockCode
                vOPrice.OptCode = OptCode

                With vOPrice
                    .ImpVol = vOInfo.ImpVol
                    .Delta = vOInfo.Delta
                    .DeltaSimple = CInt(Math.Abs(.Delta) * 100)
                    If vOInfo.VolumeToday > 0 Then
                        .VolumeToday = vOInfo.VolumeToday
                    End If
                    .LowToday = vOInfo.LowToday
                    .HighToday = vOInfo.HighToday
                    .OInt = vOInfo.OInt
                    If vOInfo.HighToday > 0.005F Then
                        .LastGeneralData = 1
                    End If
                    If vOInfo.ImpVol > 0.001F Then
                        .LastGreekData = 1
                    End If
                    .IsCall = vOInfo.IsCall
                End With


                ' Same order setup as a buy ticket, with its key drawn from the shared counter.
                .MyOrder = New OrderInfo With {.OPrice = vOPrice}
                .MyOrder.CopyFromOPrice()
                .MyOrder.OptInfo = vOInfo
                _MyOrderCounter += 1
                .MyOrder.Key = CStr(_MyOrderCounter)

            End If
            AppCommon.CloseConfirmCount += 1

            .IBOrder = New IBApi.Order
            .IBContract = New IBApi.Contract
            .Account = vCloseAccount
            ' vblnDump picks both the order mode and which top-most setting applies.
            If vblnDump Then
                .OrderMode = frmCloseConfirm.BuyModes.Dump
                .StartAsTopMost = AppCommon.OMS.TopMostDump
            Else
                .OrderMode = frmCloseConfirm.BuyModes.Close
                .StartAsTopMost = AppCommon.OMS.TopMostClose
            End If
            .Display(vblnReset, vblnFillPrice, vblnPreview)
            If vblnPreview Then
                .FocusOnMe()
            End If

            If AppCommon.OptionXCount + AppCommon.BuyConfirmCount + AppCommon.CloseConfirmCount = 1 Then
                If AppCommon.FastTradeVisible Then
                    FastTrade.StampCountChanged()
                End If
                If AppCommon.OptionQuadVisible Then
                    frmOptionQuad.StampCountChanged()
                End If
                If AppCommon.OptionListVisible Then
                    frmOptionList.StampCountChanged()
                End If
                If AppCommon.OptionTabsVisible Then
                    frmOptionTabs.StampCountChanged()
                End If
            End If
            Return vCloseConfirm
        End With

    End Function

    ''' <summary>
    ''' Runs when a buy ticket closes: it releases the ticket's contracts by owner ID, then lowers
    ''' the buy count. At zero stamps overall, the visible list windows are told.
    ''' </summary>
    Friend Sub ClosingBuyForm(ByVal OFID As Integer)

        On Error Resume Next

        RemoveForm(OFID)
        AppCommon.BuyConfirmCount -= 1
        If AppCommon.OptionXCount + AppCommon.BuyConfirmCount + AppCommon.CloseConfirmCount = 0 Then
            If AppCommon.FastTradeVisible Then
                FastTrade.StampCountChanged()
            End If
            If AppCommon.OptionQuadVisible Then
                frmOptionQuad.StampCountChanged()
            End If
            If AppCommon.OptionTabsVisible Then
                frmOptionTabs.StampCountChanged()
            End If
            If AppCommon.OptionListVisible Then
                frmOptionList.StampCountChanged()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same as ClosingBuyForm, for close tickets and their count.
    ''' </summary>
    Friend Sub ClosingSellForm(ByVal OFID As Integer)

        On Error Resume Next

        RemoveForm(OFID)
        AppCommon.CloseConfirmCount -= 1
        If AppCommon.OptionXCount + AppCommon.BuyConfirmCount + AppCommon.CloseConfirmCount = 0 Then
            If AppCommon.FastTradeVisible Then
                FastTrade.StampCountChanged()
            End If
            If AppCommon.OptionQuadVisible Then
                frmOptionQuad.StampCountChanged()
            End If
            If AppCommon.OptionListVisible Then
                frmOptionList.StampCountChanged()
            End If
            If AppCommon.OptionTabsVisible Then
                frmOptionTabs.StampCountChanged()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the next request ID, seven above the previous one.
    ''' </summary>
    Private Function GetNextID() As Integer

        _NextID += 7
        Return _NextID

    End Function
    ''' <summary>
    ''' Maps a request ID to its contract. IDs below 1 are ignored, and a repeated ID raises on Add,
    ''' which On Error Resume Next skips.
    ''' </summary>
    Private Sub AddReqID(ByVal ReqID As Integer, ByVal ConID As Integer)

        On Error Resume Next

        If ReqID < 1 Then
            Exit Sub
        End If
        ReqIDs.Add(ReqID, ConID)

    End Sub

    ''' <summary>
    ''' Sets CloseUp on every OptionX form for the given stock code, then hides it; an empty code
    ''' does nothing.
    ''' </summary>
    Friend Sub RemoveStock(ByVal Code As String)

        On Error Resume Next

        Dim vOForm As frmOptionX

        If Len(Code) > 0 Then
            'User is wanting to close all option X's for this stock as well as the stock stamp
            For Each vfrmOptionX As Form In My.Application.OpenForms
                If TypeOf vfrmOptionX Is frmOptionX Then
                    vOForm = vfrmOptionX
                    If vOForm.StockCode = Code Then
                        vOForm.CloseUp = True
                        vOForm.Hide()
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Subscribes every tracked contract that has no request ID yet. While OptionWaitCount is
    ''' positive, each call only decrements it, so a count of 2 delays requests by two calls.
    ''' </summary>
    Friend Sub SendRequests()

        If AppCommon.OptionWaitCount > 0 Then
            AppCommon.OptionWaitCount -= 1
            Exit Sub
        End If

        For Each vOption As OptionPrice In Items.Values
            ' Only prices still without a request ID are handled here, so repeated calls do not
            ' subscribe a contract twice.
            If vOption.ReqID < 1 Then
                vOption.ReqID = GetNextID()
                AddReqID(vOption.ReqID, vOption.ConID)
                ' Registered in SnapReqIDs before the request is sent, because the tick handlers
                ' find a price only through that map.
                SnapReqIDs.Add(vOption.ReqID, vOption)
                RequestMarketData(vOption) 'we want ordinary messages sent to accountmanageer
            End If
        Next vOption

    End Sub
    ''' <summary>
    ''' Sends one market data subscription for a price that has a request ID and no active request.
    ''' </summary>
    Private Sub RequestMarketData(ByRef OPrice As OptionPrice)

        Dim contract As IBApi.Contract
        On Error Resume Next

        If OPrice.ReqID < 1 Then
            Exit Sub
        End If

        If OPrice.RequestActive Then
            Exit Sub
        End If

        ' The contract is identified by its ConID, with the local symbol, USD, SMART routing and
        ' ISLAND primary exchange filled in.
        contract = New IBApi.Contract() With {
            .LocalSymbol = (OPrice.OptCode),
            .SecType = "OPT",
            .ConId = OPrice.ConID,
            .Currency = "USD",
            .Exchange = "SMART",
            .PrimaryExch = "ISLAND"}

        ' open interest and volume to settle
        AppCommon.GenericTicksOptions = "100,106,165,221,233"

        ' RequestActive is set before the call, so a repeated call returns early.
        OPrice.LastRequestTime = Now()
        OPrice.RequestActive = True

        ' Clears an earlier DataActive so the global count drops now and rises again on the first
        ' tick of this request.
        If OPrice.DataActive Then
            OPrice.DataActive = False
            AppCommon.OptionDataActive -= 1
        End If
        ' Both snapshot flags are False, so the subscription stays open until a removal routine
        ' cancels it.
        AppCommon.IBTWS.reqMktData(OPrice.ReqID, contract, AppCommon.GenericTicksOptions, False, False, Nothing)

    End Sub


    ''' <summary>
    ''' Creates the registry key if it is missing, so later reads find it. CreateSubKey works
    ''' relative to CurrentUser, which is why the hive prefix is cut off.
    ''' </summary>
    Public Sub New()
        On Error Resume Next
        My.Computer.Registry.CurrentUser.CreateSubKey(RegPath.Substring("HKEY_CURRENT_USER\".Length)).Close()
    End Sub

End Class
End Namespace
