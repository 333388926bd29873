' Keeps one status per stock code in a list sorted by code and publishes all of them as a single
' fixed-width text block in shared memory. Add, Remove, UpdateStatus and ClearAll change the
' entries; WriteGemValues then concatenates each entry's Format output and writes it only when it
' differs from the last write. The sm field must be set before WriteGemValues runs, and a version
' byte written after the text tells readers that new text is present.
Namespace IB_Data_Feed
Friend Class TrackGems
    Private ReadOnly Stocks As System.Collections.Generic.SortedList(Of String, GemStatus)
    Private LastVersion As Byte
    Private LastMessage As String = ""
    Friend sm As SharedMem

    Public Sub New()
        On Error Resume Next
        Stocks = New System.Collections.Generic.SortedList(Of String, GemStatus)
    End Sub

    Friend Sub Add(ByVal Code As String)
        On Error Resume Next
        If Len(Code) > 0 Then
            ' A missing key makes Item throw; On Error Resume Next skips the assignment, so T
            ' stays Nothing and a new Unknown entry is added, while an existing entry keeps its
            ' status.
            Dim T As GemStatus = Stocks.Item(Code)
            If IsNothing(T) Then
                T = New GemStatus With {
                    .Code = Code,
                    .Status = GemStates.Unknown
                }
                Stocks.Add(Code, T)
            End If
        End If
    End Sub

    Friend Sub ClearAll()
        On Error Resume Next
        Dim g As GemStatus
        For Each g In Stocks.Values
            g.Clear()
        Next
    End Sub

    Friend Function GetGemState(ByVal Code As String) As GemStatus
        On Error Resume Next
        Dim g As New GemStatus
        If Len(Code) > 0 Then
            ' For an unknown code the throwing lookup is skipped, so the caller gets the fresh
            ' GemStatus with no code and the enum's default status rather than Nothing.
            g = Stocks.Item(Code)
        Else
            g.Status = GemStates.None
        End If
        Return g
    End Function

    Friend Sub Remove(ByVal Code As String)
        On Error Resume Next
        If Len(Code) > 0 Then
            Dim T As GemStatus = Stocks.Item(Code)
            If Not IsNothing(T) Then
                Stocks.Remove(Code)
            End If
        End If
    End Sub

    Friend Sub UpdateStatus(ByVal Code As String, ByVal Status As GemStates)
        On Error Resume Next
        ' Unlike Add, there is no length check here, so an empty code becomes a key of its own.
        Dim win As GemStatus = Stocks.Item(Code)
        If IsNothing(win) Then
            win = New GemStatus With {
                .Code = Code,
                .Status = Status
            }
            Stocks.Add(Code, win)
        End If
        win.Status = Status
    End Sub

    Friend Sub WriteGemValues()
        On Error Resume Next
        Dim Message As String = ""
        Dim g As GemStatus
        For Each g In Stocks.Values
            Message &= g.Format()
        Next g
        ' Pads short messages to 480 characters; a longer message is written as it is, neither
        ' padded nor cut.
        If Len(Message) < 480 Then
            Message &= Space(480 - Len(Message))
        End If

        ' Unchanged text skips both writes, so the version byte advances only when readers have
        ' something new.
        If Message = LastMessage Then Exit Sub

        sm.WriteString(Message, 981877)
        LastMessage = Message

        LastVersion += CByte(1)
        ' Starting from 0, the version runs 1 to 253 and wraps from 253 back to 1, so it never
        ' overflows the Byte and is never 0 once written.
        If LastVersion > 253 Then LastVersion = 1
        sm.WriteByte(LastVersion, 981876)
    End Sub

End Class

Friend Class GemStatus
    Friend Code As String
    Friend Status As GemStates

    Friend Sub Clear()
        On Error Resume Next
        Status = GemStates.Unknown
    End Sub

    Friend Function Format() As String
        On Error Resume Next
        Dim S As String = Code
        ' Codes shorter than five characters are padded, longer ones kept whole; status 2 with
        ' code AB gives "2AB   ", six characters.
        Dim k As Integer = 5 - Len(Code)
        If k > 0 Then S &= Space(k)
        Return CType(Status, Byte).ToString & S
    End Function
End Class

End Namespace
