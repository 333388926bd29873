' A Windows Forms control with a transparent background that keeps an image reference and repaints
' whenever that image changes. The Opaque style stops it from painting its own background, and the
' transparent extended window style lets the windows underneath show through where nothing is
' drawn.
Namespace IB_Data_Feed
Public Class TransparentPictureBox
    Inherits Windows.Forms.Control
    Private Shared ReadOnly DefaultBackground As Color = Color.Transparent
    Private _myImage As Image
    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.Opaque, True)
        ' Without this style, setting BackColor to Color.Transparent throws an ArgumentException
        ' in the constructor.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        BackColor = DefaultBackground
    End Sub

    Overrides Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
        End Set
    End Property

    Friend Overloads Property Image As Image
        Get
            Return _myImage
        End Get

        Set(value As Image)
            _myImage = value
            Invalidate()
        End Set
    End Property

    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim v As CreateParams = MyBase.CreateParams
            ' &H20 is the Win32 WS_EX_TRANSPARENT extended style, which has sibling windows
            ' underneath paint before this control does.
            v.ExStyle = v.ExStyle Or &H20
            Return v
        End Get
    End Property

    Friend Function ShouldSerializeBackColor() As Boolean
        ' Reports True only when BackColor differs from Transparent.
        Return BackColor <> DefaultBackground
    End Function

    Friend Sub ResetBackground()
        BackColor = DefaultBackground
    End Sub
End Class
End Namespace
