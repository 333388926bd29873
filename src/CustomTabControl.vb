Namespace System.Windows.Forms
    ' SKELETON - to be implemented (issue 12)
    Public Enum TabStyle
        VS2010
    End Enum
    Public Class CustomTabControl
        Inherits TabControl
        Public Property DisplayStyle As TabStyle
        Public ReadOnly Property DisplayStyleProvider As Object
        Public Property ImageSize As Integer
        Public Property ActiveIndex As Integer
    End Class
End Namespace
