Namespace IB_Data_Feed
''' <summary>
''' Control is clipped to a circle. The fixed image is centred and the second image spins only while
''' the mouse is over it.
''' </summary>
Public Class RoundButton


  Public Property BorderColor As Color = Color.Black
  Public Property BorderWidth As Integer = 1
  Public Property ClickColor As Color = Color.Red
  Public Property ClickWidth As Integer = 3

  Private rotatingImage As Image
  Private rotationAngle As Single = 0.0F
  Private tmrRotate As Timer

  Private WithEvents _button As Button

  Public Sub New()

    On Error Resume Next

    ' This call is required by the designer.
    InitializeComponent()

    ' Quick repeated clicks each raise Click instead of turning into a double-click.
    Me.SetStyle(ControlStyles.StandardDoubleClick, False) ' Apply the Style

    BackColor = Color.Transparent
    BackgroundImageLayout = ImageLayout.Center

    ' Create a Timer object, don't forget to Add the tick handler
    ' and set its interval to 100 ms(or less)
    tmrRotate = New Timer()
    AddHandler tmrRotate.Tick, New EventHandler(AddressOf Me.OnTimerTick)
    ' 10 degrees per 100 ms tick makes one full turn every 3.6 seconds.
    tmrRotate.Interval = 100
    ' Add any initialization after the InitializeComponent() call.

  End Sub

  ' A Property to set the not rotating  foreground image
  Public Property ButtonImage As Image
    Set(ByVal value As Image)
      _image = value
      Invalidate()
    End Set
    Get
      Return _image
    End Get
  End Property

  ' A Property to set the  rotating Image
  Public Property ImageToRotate As Image
    Set(ByVal value As Image)
      rotatingImage = value
      Invalidate()
    End Set
    Get
      Return rotatingImage
    End Get
  End Property

  Dim _image As Image

  Dim _isMouseOver As Boolean = False

  Dim _isMouseDown As Boolean = False

  Function Hovering() As Boolean
    On Error Resume Next
    Return _isMouseOver
  End Function


  Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

    MyBase.OnPaint(e)

    On Error Resume Next

    Dim gp As New System.Drawing.Drawing2D.GraphicsPath()
    ' The circle uses the shorter side so it fits a non-square control. The Region clips both
    ' drawing and mouse input to it.
    Dim intSize As Integer = Math.Min(Me.Width, Me.Height)
    gp.AddEllipse(0, 0, intSize, intSize)
    Dim oldRegion As Region = Me.Region
    Me.Region = New Region(gp)
    gp.Dispose()
    If oldRegion IsNot Nothing Then oldRegion.Dispose()

    Using brushBack As New SolidBrush(Me.BackColor)
      e.Graphics.FillEllipse(brushBack, 0, 0, intSize, intSize)
    End Using

    Using penBorder As New Pen(Me.BorderColor, Me.BorderWidth)
      e.Graphics.DrawEllipse(penBorder, 0, 0, intSize, intSize)
    End Using
    If _image IsNot Nothing Then
      ' Example: a 32 pixel image on a 60 pixel circle is drawn at offset 14.
      Dim x As Integer = (intSize - _image.Width) / 2
      Dim y As Integer = (intSize - _image.Height) / 2
      e.Graphics.DrawImage(_image, x, y)
    End If
    If _isMouseOver Then
      If rotatingImage IsNot Nothing Then
        ' Then Calculate the rectangle that will hold the image
        Dim destRect As New Rectangle(0, 0, Me.Width, Me.Height)
        ' Begin Rotating
        Dim g As Graphics = e.Graphics
        'Set The Antialisising To the highest quality
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' Translate, rotate, then translate back to spin around the control centre. The image is
        ' stretched to the whole control.
        g.TranslateTransform((Me.Width * 0.5F), (Me.Height * 0.5F))
        g.RotateTransform(rotationAngle)
        g.TranslateTransform((-(Me.Width) * 0.5F), (-(Me.Height) * 0.5F))
        g.DrawImage(rotatingImage, destRect)
        ' Resets the transform so later drawing on this Graphics is not rotated.
        g.ResetTransform()
        ' End Rotating
      End If
    End If


  End Sub

  Private Sub OnTimerTick(ByVal sender As Object, ByVal e As EventArgs)

    ' Change the rotation angle
    rotationAngle += 10.0F
    ' Wrapping keeps the angle between 0 and 350.
    If rotationAngle >= 360.0F Then
      rotationAngle = 0
    End If
    ' Redraw the Control
    Invalidate()
  End Sub

  Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
    MyBase.OnMouseEnter(e)
    ' Start the Timer
    _isMouseOver = True
    tmrRotate.Start()
    Invalidate()
  End Sub

  Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
    MyBase.OnMouseLeave(e)
    ' Stop The Timer
    _isMouseOver = False
    tmrRotate.Stop()
    ' The next hover starts upright.
    rotationAngle = 0.0F
    Invalidate()
  End Sub

  Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
    MyBase.OnMouseDown(e)
    _isMouseDown = True
    Invalidate()
  End Sub

  Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
    MyBase.OnMouseUp(e)
    _isMouseDown = False
    Invalidate()
  End Sub

End Class
End Namespace
