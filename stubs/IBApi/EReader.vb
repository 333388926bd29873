' Stands in for the IBApi client library: the reader thread. Each line from the TWS stand-in names an
' EWrapper callback and carries its arguments (LineProtocol.vb); the callback runs on this thread.
Imports System.IO
Imports System.Threading

Namespace IBApi

    Public Class EReader
        Private ReadOnly client As EClient
        Private ReadOnly input As StreamReader
        Private ReadOnly wrapper As EWrapper

        Friend Sub New(client As EClient, input As StreamReader, wrapper As EWrapper)
            Me.client = client
            Me.input = input
            Me.wrapper = wrapper
        End Sub

        Friend Sub Start()
            Dim t As New Thread(AddressOf Run) With {.IsBackground = True, .Name = "EReader"}
            t.Start()
        End Sub

        ''' <summary>
        ''' Reading and dispatching share this one thread in this stub, so every callback runs on
        ''' the reader thread; in the library, the EReader thread only queues messages and the
        ''' callbacks run in processMsgs on whichever thread calls it.
        ''' </summary>
        Private Sub Run()
            Try
                Do
                    Dim line = input.ReadLine()
                    If line Is Nothing Then Exit Do
                    Try
                        Dispatch(New LineFields(line))
                    Catch ex As Exception
                        wrapper.error(ex)
                    End Try
                Loop
            Catch
                ' The socket was closed, by eDisconnect or by the server.
            End Try
            client.ReaderEnded(Me)
        End Sub

        Private Sub Dispatch(f As LineFields)
            Select Case f.Verb
                Case "error"
                    wrapper.error(f.Int(), f.Int(), f.Str(), f.Str())
                Case "nextValidId"
                    wrapper.nextValidId(f.Int())
                Case "managedAccounts"
                    wrapper.managedAccounts(f.Str())
                Case "currentTime"
                    wrapper.currentTime(f.Lng())
                Case "tickPrice"
                    ' The tick attributes are always a new, empty TickAttrib here, while the
                    ' library sets flags such as CanAutoExecute from the message.
                    wrapper.tickPrice(f.Int(), f.Int(), f.Dbl(), New TickAttrib)
                Case "tickSize"
                    wrapper.tickSize(f.Int(), f.Int(), f.Dec())
                Case "tickString"
                    wrapper.tickString(f.Int(), f.Int(), f.Str())
                Case "tickGeneric"
                    wrapper.tickGeneric(f.Int(), f.Int(), f.Dbl())
                Case "tickOptionComputation"
                    wrapper.tickOptionComputation(f.Int(), f.Int(), f.Int(), f.Dbl(), f.Dbl(), f.Dbl(), f.Dbl(), f.Dbl(), f.Dbl(), f.Dbl(), f.Dbl())
                Case "historicalData"
                    Dim id = f.Int()
                    wrapper.historicalData(id, New Bar With {.Time = f.Str(), .Open = f.Dbl(), .High = f.Dbl(), .Low = f.Dbl(), .Close = f.Dbl(), .Volume = f.Dec()})
                Case "historicalDataEnd"
                    wrapper.historicalDataEnd(f.Int(), f.Str(), f.Str())
                Case "realtimeBar"
                    wrapper.realtimeBar(f.Int(), f.Lng(), f.Dbl(), f.Dbl(), f.Dbl(), f.Dbl(), f.Dec(), f.Dec(), f.Int())
                Case "contractDetails"
                    Dim id = f.Int()
                    wrapper.contractDetails(id, New ContractDetails With {.Contract = f.Contract()})
                Case "contractDetailsEnd"
                    wrapper.contractDetailsEnd(f.Int())
                Case "securityDefinitionOptionParameter"
                    wrapper.securityDefinitionOptionParameter(f.Int(), f.Str(), f.Int(), f.Str(), f.Str(), f.StrSet(), f.DblSet())
                Case "securityDefinitionOptionParameterEnd"
                    wrapper.securityDefinitionOptionParameterEnd(f.Int())
                Case "openOrder"
                    wrapper.openOrder(f.Int(), f.Contract(), f.Order(), New OrderState With {.Status = f.Str()})
                Case "openOrderEnd"
                    wrapper.openOrderEnd()
                Case "orderStatus"
                    wrapper.orderStatus(f.Int(), f.Str(), f.Dec(), f.Dec(), f.Dbl(), f.Int(), f.Int(), f.Dbl(), f.Int(), f.Str(), f.Dbl())
                Case "position"
                    wrapper.position(f.Str(), f.Contract(), f.Dec(), f.Dbl())
                Case "positionEnd"
                    wrapper.positionEnd()
                Case "updateAccountValue"
                    wrapper.updateAccountValue(f.Str(), f.Str(), f.Str(), f.Str())
                Case "updatePortfolio"
                    wrapper.updatePortfolio(f.Contract(), f.Dec(), f.Dbl(), f.Dbl(), f.Dbl(), f.Dbl(), f.Dbl(), f.Str())
                Case "updateAccountTime"
                    wrapper.updateAccountTime(f.Str())
                Case "accountDownloadEnd"
                    wrapper.accountDownloadEnd(f.Str())
                Case "accountSummary"
                    wrapper.accountSummary(f.Int(), f.Str(), f.Str(), f.Str(), f.Str())
                Case "accountSummaryEnd"
                    wrapper.accountSummaryEnd(f.Int())
                Case Else
                    wrapper.error("Unknown message from the server: " & f.Verb)
            End Select
        End Sub

    End Class

End Namespace
