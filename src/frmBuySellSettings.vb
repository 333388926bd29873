Namespace IB_Data_Feed
    ' SKELETON - to be implemented (issue 10)
    Friend Class frmBuySellSettings
        Inherits Form
        Friend Sub Display(Optional ResetWindow As Boolean = False)
        End Sub
        Friend Sub LoadSettings()
        End Sub
        Friend Sub HighlightConfirm()
        End Sub
    End Class
End Namespace
