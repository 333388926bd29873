Namespace IB_Data_Feed
    ' SKELETON - to be implemented (issue 12)
    Friend Class Resizer
        Friend Sub FindAllControls(c As Control)
        End Sub
        Friend Sub ResizeAllControls(c As Control)
        End Sub
    End Class
End Namespace
