Namespace IB_Data_Feed
''' <summary>
''' Keeps a container's child controls in proportion: FindAllControls records every child's bounds
''' and font against the container's size at that moment, and ResizeAllControls scales them to the
''' container's new size. The font scales by the smaller of the two ratios, so text fits its box.
''' </summary>
Friend Class Resizer
    Private Structure ControlInfo
        Friend Bounds As Rectangle
        Friend FontSize As Single
    End Structure

    Private ReadOnly mOriginal As New Dictionary(Of Control, ControlInfo)
    Private mOriginalSize As Size

    Friend Sub FindAllControls(c As Control)
        mOriginal.Clear()
        mOriginalSize = c.ClientSize
        AddChildren(c)
    End Sub

    Private Sub AddChildren(c As Control)
        Dim ci As ControlInfo
        For Each child As Control In c.Controls
            ci.Bounds = child.Bounds
            ci.FontSize = child.Font.Size
            mOriginal(child) = ci
            AddChildren(child)
        Next
    End Sub

    Friend Sub ResizeAllControls(c As Control)
        ' Nothing recorded yet (Resize comes before Load while the designer sizes the control).
        If mOriginal.Count = 0 OrElse mOriginalSize.Width <= 0 OrElse mOriginalSize.Height <= 0 Then Exit Sub
        If c.ClientSize.Width <= 0 OrElse c.ClientSize.Height <= 0 Then Exit Sub

        Dim xRatio As Single = CSng(c.ClientSize.Width / mOriginalSize.Width)
        Dim yRatio As Single = CSng(c.ClientSize.Height / mOriginalSize.Height)
        Dim fRatio As Single = Math.Min(xRatio, yRatio)

        For Each kv As KeyValuePair(Of Control, ControlInfo) In mOriginal
            Dim child As Control = kv.Key
            Dim r As Rectangle = kv.Value.Bounds
            child.SetBounds(CInt(r.X * xRatio), CInt(r.Y * yRatio), CInt(r.Width * xRatio), CInt(r.Height * yRatio))
            Dim fSize As Single = kv.Value.FontSize * fRatio
            If fSize > 0 AndAlso child.Font.Size <> fSize Then
                child.Font = New Font(child.Font.FontFamily, fSize, child.Font.Style, child.Font.Unit)
            End If
        Next
    End Sub
End Class
End Namespace
