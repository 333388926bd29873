' Keeps the active stock and hawk code lists in step with each new list, routes contract-detail
' replies and API errors by request ID, and writes status and error records into shared memory.
' UpdateStockCodes and UpdateHawkStocks compare the new array with the one they stored last time.
' They call Add on the AppCommon managers for new codes and Remove for dropped ones, then keep the
' new array for the next comparison. StockCodeManager sends requests whose IDs leave remainder 5
' when divided by 7, and hands remainder 6 to AppCommon.OLM. SupplyManager writes its values at
' fixed byte offsets of its SharedMem.
Option Strict On
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Linq

Namespace IB_Data_Feed
Module IBManager
    Friend ActiveStockCount As Integer
    ''' <summary>
    ''' Starts as one empty string, which the Len checks skip, so on the first update every real
    ''' code counts as added.
    ''' </summary>
    Private ActiveStocksList() As String = {""}
    Friend ActiveHawkList() As String = {""}
    Friend ActiveHawkCount As Integer = 0
    ''' <summary>
    ''' Errors on any call are skipped, so one failing code does not stop the loop; the renewed
    ''' codes are gathered into one status message.
    ''' </summary>
    Friend Sub RestartAllStocks()
        On Error Resume Next
        Dim s As String = ""
        If AppCommon.IBBugLog.Ready Then AppCommon.IBBugLog.AddTimed("Restart All Stocks")
        For Each stCode As String In ActiveStocksList
            If Len(stCode) > 0 Then
                AppCommon.HM.RenewRequest(stCode)
                AppCommon.BM.RenewRequest(stCode)
                AppCommon.TM.RenewRequest(stCode)
                s &= stCode & " "
            End If
        Next
        If AppCommon.SilentMode = False Then frmMain.SetStatus2("Restarted " & s)
        If AppCommon.StockDebugVisible Then frmStockDebug.SetStatus2("Restarted " & s)
    End Sub
    ''' <summary>
    ''' The connection is checked before the error handler, so a call while disconnected leaves
    ''' ActiveHawkList as it was and the next connected call compares against the old list.
    ''' </summary>
    Friend Sub UpdateHawkStocks(NewCodes() As String)
        If AppCommon.TWSConnected = False Then Exit Sub
        On Error Resume Next
        Dim AddedCodes As IEnumerable(Of String), RemovedCodes As IEnumerable(Of String)
        If AppCommon.ShuttingDown = False Then
            ' Except is a set difference that also drops duplicates, so a code repeated in
            ' NewCodes is added once; during shutdown nothing is added, but removals still run.
            AddedCodes = NewCodes.Except(ActiveHawkList)
            For Each vstrCode As String In AddedCodes
                If Len(vstrCode) > 0 Then
                    AppCommon.HLM.Add(vstrCode)
                End If
            Next
        End If

        RemovedCodes = ActiveHawkList.Except(NewCodes)
        For Each vstrCode As String In RemovedCodes
            If Len(vstrCode) > 0 Then AppCommon.HLM.Remove(vstrCode)
        Next
        ActiveHawkList = NewCodes
    End Sub

    Friend Sub UpdateOption(vstrCode As String)
        On Error Resume Next
        ' Only a code that already has an option list gets its request restarted; other codes are
        ' ignored.
        If AppCommon.OLM.OptionLists.Contains(vstrCode) Then
            Dim oL As OptionList = CType(AppCommon.OLM.OptionLists.Item(vstrCode), OptionList)
            oL.RestartRequest()
        End If
    End Sub

    Friend Sub UpdateStockCodes(NewCodes() As String)
        If AppCommon.TWSConnected = False Then Exit Sub
        On Error Resume Next
        Dim AddedCodes As IEnumerable(Of String), RemovedCodes As IEnumerable(Of String)
        If AppCommon.ShuttingDown = False Then
            AddedCodes = NewCodes.Except(ActiveStocksList)
            For Each vstrCode As String In AddedCodes
                If Len(vstrCode) > 0 Then
                    AppCommon.HM.Add(vstrCode)
                    AppCommon.BM.Add(vstrCode)
                    AppCommon.TM.Add(vstrCode)
                    AppCommon.OLM.Add(vstrCode)
                    AppCommon.TG.Add(vstrCode)
                End If
            Next
        End If

        RemovedCodes = ActiveStocksList.Except(NewCodes)
        For Each vstrCode As String In RemovedCodes
            If Len(vstrCode) > 0 Then
                If AppCommon.ShowDataVisible Then
                    ' Slots are looked up here, before the Remove calls below drop the code; a
                    ' slot of 0 skips the clear.
                    Dim inrt As Integer = AppCommon.HM.SlotForCode(vstrCode)
                    If inrt > 0 Then frmShowData.ClearHist(inrt)
                    inrt = AppCommon.BM.SlotForCode(vstrCode)
                    If inrt > 0 Then frmShowData.ClearRTB(inrt)
                    inrt = AppCommon.TM.SlotForCode(vstrCode)
                    If inrt > 0 Then frmShowData.ClearTick(inrt)
                End If

                AppCommon.HM.Remove(vstrCode)
                AppCommon.BM.Remove(vstrCode) : AppCommon.R2.Remove(vstrCode)
                AppCommon.TM.Remove(vstrCode)
                AppCommon.OLM.Remove(vstrCode)
                AppCommon.OSM.RemoveStock(vstrCode)
                AppCommon.TG.Remove(vstrCode)
            End If
        Next
        ActiveStocksList = NewCodes
        ' Counts every element of the stored array, empty strings included.
        ActiveStockCount = ActiveStocksList.Count
    End Sub
End Module
Public Class StockCodeManager
    '  IB API has it's own request management process - Not afraid to add a few functions

    Friend Sub RequestAllStockInfo()
        On Error Resume Next
        Dim mstk As Stock
        For Each mstk In AppCommon.HM.Stocks
            With mstk
                ' Only stocks with neither a contract ID nor a pending request ID are asked for,
                ' so repeated calls do not resend.
                If .StockConID <= 0 Then
                    If .StockReqID <= 0 Then
                        ' IDs step by 7 from 705, giving 712, 719 and so on; each leaves remainder
                        ' 5, the case GotContractDetails and ErrorFromAPI match.
                        mintLastStockReqID += 7 : .RequestStockCon(mintLastStockReqID)
                    End If
                End If
            End With
        Next
    End Sub

    Friend StockReqIDs As Dictionary(Of Integer, Stock) = New Dictionary(Of Integer, Stock)

    Private mintLastStockReqID As Integer = 705

    Friend Sub GotContractDetails(ReqID As Integer, c As IBApi.Contract)
        On Error Resume Next
        ' A negative ID gives a negative remainder under Mod and matches no case; any remainder
        ' other than 5 or 6 is ignored.
        Select Case ReqID Mod 7
            Case 5
                If StockReqIDs.ContainsKey(ReqID) Then
                    Dim mStock As Stock = StockReqIDs(ReqID)
                    mStock.StockConID = c.ConId
                    ' The entry is removed before the strike request, so a repeated reply with the
                    ' same ID is ignored.
                    StockReqIDs.Remove(ReqID)
                    mStock.RequestOptListStrikes()
                End If
            Case 6
                AppCommon.OLM.GotOptionContractDetails(ReqID, c)
        End Select
    End Sub

    Friend Sub ErrorFromAPI(e As ErrMsgEventArgs)
        On Error Resume Next
        Dim rID As Integer = e.id
        Select Case rID Mod 7
            Case 5
                AppCommon.WriteBackErrorMessage(rID, e.errorCode, e.errorMsg)
            Case 6
                AppCommon.OLM.RemoveOptionContractRequest(rID)
        End Select
    End Sub
End Class
''' <summary>
''' Layout: byte 0 start status, byte 1 current status, bytes 2 to 5 tick, byte 6 error version, 7
''' to 10 error ID, 11 to 14 error code, 15 onward a 100-character message.
''' </summary>
Public Class SupplyManager
    ' There is really no class needed to be called out for this job
    ' It is just quicker to put everything here, and manipulate it from other modules 
    Friend sm As SharedMem
    Private ErrorVersion As Byte
    Private Const ErrorVersionLocation As Integer = 6
    Private Const ErrorIDLocation As Integer = 7
    Private Const ErrorCodeLocation As Integer = 11
    Private Const ErrorMessageLocation As Integer = 15
    Private Function GetTick100() As Integer
        ' And Integer.MaxValue clears the sign bit so the value stays non-negative; dividing
        ' milliseconds by 10 gives hundredths of a second, e.g. 123450 ms becomes 12345.
        GetTick100 = CInt((System.Environment.TickCount And Integer.MaxValue) / 10)
    End Function
    Friend Sub SetInitialSupplyValues()
        On Error Resume Next
        sm.WriteByte(CByte(AppCommon.IBServerStatusCodes.Starting), 0)
    End Sub

    Friend Sub SetStatus(NewStatus As AppCommon.IBServerStatusCodes)
        sm.WriteByte(CByte(NewStatus), 1)
    End Sub
    Friend Sub SetTick100()
        sm.WriteInt32(GetTick100(), 2)
    End Sub
    Friend Sub ReportError(ID As Integer, Ecode As Integer, Message As String)
        ' The version cycles from 1 to 254: at 254 it resets to 0 and the increment makes it 1, so
        ' each report changes the byte.
        If ErrorVersion > 253 Then ErrorVersion = 0
        ErrorVersion += CByte(1)
        sm.WriteByte(ErrorVersion, ErrorVersionLocation)
        If ID < 0 Then
            sm.WriteInt32(0, ErrorIDLocation)
        Else
            sm.WriteInt32(ID, ErrorIDLocation)
        End If
        If Ecode < 0 Then
            sm.WriteInt32(0, ErrorCodeLocation)
        Else
            sm.WriteInt32(Ecode, ErrorCodeLocation)
        End If
        ' Appending 100 spaces and taking the first 100 characters makes the message exactly 100
        ' long, cutting off longer text.
        sm.WriteString(Mid$(Message & Space(100), 1, 100), ErrorMessageLocation)
    End Sub
End Class
End Namespace
