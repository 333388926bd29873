' Saves and restores a form's placement as a space-separated string of Left, Top, Width, Height
' and WindowState, such as "120 40 300 200 0". FormDimensionsToString builds the string.
' FormDimensionsFromString splits it with ParseStringToArray and applies it, taking current values
' for any piece that is missing or not numeric. A minimized or maximized window can be stored as
' "0 0 0 0 state", which restores only the state.
Option Strict Off
Option Explicit On



Namespace IB_Data_Feed
Module libStrings
    Public Sub FormDimensionsFromString(ByVal rForm As Form, ByVal vstrDimensions As String)
        On Error Resume Next
        Dim strPieces() As String = {"", "", "", "", "", "", ""}
        Dim lngParsed As Integer, I As Integer
        ' Kept as Object so VarType can later tell which slots received an Integer; slots whose
        ' piece was absent or not numeric stay unset.
        Dim lngPieces(5) As Object
        Dim bytWindowState As Integer, blnVisible As Boolean, blnLookAtOthers As Boolean
        Dim blnSetOthers As Boolean

        lngParsed = ParseStringToArray(vstrDimensions, " ", strPieces)
        If lngParsed = 0 Then
            Exit Sub
        End If
        For I = 1 To lngParsed
            If IsNumeric(strPieces(I)) Then
                lngPieces(I) = CInt(strPieces(I))
            End If
        Next
        bytWindowState = rForm.WindowState
        blnVisible = rForm.Visible
        ' This is the saved-state marker: "0 0 0 0 2" only sets the window to maximized and
        ' returns.
        If Left(vstrDimensions, 8) = "0 0 0 0 " Then
            If VarType(lngPieces(5)) = vbInteger Then
                rForm.WindowState = lngPieces(5)
                Exit Sub
            End If
        End If

        ' A normal form can supply its own bounds for missing pieces. Otherwise a missing geometry
        ' piece forces the form to Normal, and visible, so its normal bounds can be read, and
        ' blnLookAtOthers records that state and visibility must be put back.
        If bytWindowState = 0 Then
            blnSetOthers = True
        Else
            For I = 1 To 4
                If VarType(lngPieces(I)) <> vbInteger Then
                    blnSetOthers = True
                    blnLookAtOthers = True

                    rForm.WindowState = FormWindowState.Normal
                    If blnVisible = False Then rForm.Visible = True
                    Exit For
                End If
            Next
        End If

        If blnSetOthers Then
            If VarType(lngPieces(1)) <> vbInteger Then lngPieces(1) = rForm.Left
            If VarType(lngPieces(2)) <> vbInteger Then lngPieces(2) = rForm.Top
            If VarType(lngPieces(3)) <> vbInteger Then lngPieces(3) = rForm.Width
            If VarType(lngPieces(4)) <> vbInteger Then lngPieces(4) = rForm.Height
        End If

        ' For "100 50" the form moves to 100,50 while its width, height and state stay as they
        ' were.
        If VarType(lngPieces(5)) <> vbInteger Then lngPieces(5) = bytWindowState

        ' Sizes under 20 are replaced with the current size, but only for a normal window.
        If rForm.WindowState = FormWindowState.Normal Then
            If lngPieces(3) < 20 Then lngPieces(3) = rForm.Width
            If lngPieces(4) < 20 Then lngPieces(4) = rForm.Height
        End If

        If rForm.Left <> lngPieces(1) Then rForm.Left = lngPieces(1)
        If rForm.Top <> lngPieces(2) Then rForm.Top = lngPieces(2)
        If rForm.Width <> lngPieces(3) Then rForm.Width = lngPieces(3)
        If rForm.Height <> lngPieces(4) Then rForm.Height = lngPieces(4)


        ' A form that was made normal here gets the target state back if that state is not Normal,
        ' and regains its visibility from entry.
        If blnLookAtOthers Then
            If lngPieces(5) <> FormWindowState.Normal Then rForm.WindowState = lngPieces(5)
            If rForm.Visible <> blnVisible Then
                rForm.Visible = blnVisible
            End If
        Else
            If bytWindowState <> lngPieces(5) Then rForm.WindowState = lngPieces(5)
        End If
    End Sub

    Function FormDimensionsToString(ByRef rForm As Form, Optional vblnFixNONNormals As Boolean = False, Optional vblnOnlyLeftAndTop As Boolean = False) As String
        On Error Resume Next

        Dim strValue As String, bnyWinState As FormWindowState
        Dim blnVisible As Boolean

        bnyWinState = rForm.WindowState
        ' Without vblnFixNONNormals, a minimized or maximized form is stored as the state marker
        ' alone. With it, the form is briefly made normal and visible so its normal bounds are
        ' recorded, then restored below.
        If Not bnyWinState = 0 Then
            If vblnFixNONNormals = False Then
                FormDimensionsToString = "0 0 0 0 " & CStr(bnyWinState)
                Exit Function
            Else
                rForm.WindowState = FormWindowState.Normal
                blnVisible = rForm.Visible
                If blnVisible = False Then rForm.Visible = True
            End If
        End If

        ' A form at 120,40 gives "120 40", so a later restore keeps the current size and state.
        If vblnOnlyLeftAndTop Then
            strValue = rForm.Left & " " & rForm.Top
        Else
            strValue = rForm.Left & " " & rForm.Top & " " & rForm.Width & " " & rForm.Height & " " & CStr(bnyWinState)
        End If

        If Not (bnyWinState = 0) Then
            rForm.WindowState = bnyWinState
            If blnVisible = False Then rForm.Visible = False
        End If
        FormDimensionsToString = strValue
    End Function

    ''' <summary>
    ''' Fills rstrPieces from index 1 and returns the count; the caller must size the array.
    ''' Adjacent delimiters give an empty piece and a trailing delimiter adds none, so "10  20 "
    ''' gives "10", "", "20" with a count of 3. An empty source returns 0.
    ''' </summary>
    Function ParseStringToArray(ByVal vstrSource As String, ByVal vstrDelimiter As String, ByRef rstrPieces() As String) As Integer
        On Error Resume Next

        Dim lngStart As Integer, lngNextDelimiter As Integer
        Dim lngItemCount As Integer, lngLengthOfDelimiter As Integer

        lngLengthOfDelimiter = Len(vstrDelimiter)
        lngItemCount = 0

        lngStart = 1
        Do
            lngNextDelimiter = InStr(lngStart, vstrSource, vstrDelimiter)
            ' InStr returns 0 when no delimiter remains, which ends the loop.
            If lngStart > lngNextDelimiter Then Exit Do

            lngItemCount = lngItemCount + 1
            If lngNextDelimiter > lngStart Then
                rstrPieces(lngItemCount) = Mid(vstrSource, lngStart, lngNextDelimiter - lngStart)
            Else
                rstrPieces(lngItemCount) = ""
            End If
            lngStart = lngNextDelimiter + lngLengthOfDelimiter
        Loop

        ' Text after the last delimiter becomes the final piece.
        If Len(vstrSource) >= lngStart Then
            lngItemCount = lngItemCount + 1
            rstrPieces(lngItemCount) = Mid(vstrSource, lngStart)
        End If

        ParseStringToArray = lngItemCount
    End Function

End Module
End Namespace
