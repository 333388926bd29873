' A user control that shows an option's delta and last price, showing those two values only once
' it has a positive contract id. Clicks on the control or its labels are passed on as one
' ClickFace event, and a Resizer is set up on load and applied on every resize.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace IB_Data_Feed
Partial Public Class OptionControlSlim

#Region " Option Control"

  Public Event ClickFace(ByVal sender As Object, ByVal e As System.EventArgs)
  Private ReadOnly myResizer As Resizer = New Resizer
  Public CONID As Integer = -1

  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

#End Region

  Public Sub HasCon(ByVal vConID As Integer)
    On Error Resume Next
    ' A repeated id changes nothing.
    If CONID = vConID Then Exit Sub
    CONID = vConID
    ' Zero or a negative id hides the delta and last price labels.
    If vConID > 0 Then
      lDelta.Visible = True
      lLastPrice.Visible = True
    Else
      lDelta.Visible = False
      lLastPrice.Visible = False
    End If
  End Sub

  Private Sub MyUserControl_Load(sender As Object, e As System.EventArgs) Handles Me.Load
    On Error Resume Next
    ' Gives the resizer the control's children once, before later Resize events call
    ' ResizeAllControls.
    myResizer.FindAllControls(Me)
  End Sub

  ''' <summary>
  ''' Every label click is raised as ClickFace with the clicked label as sender.
  ''' </summary>
  Private Sub myLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lDelta.Click, lblDelta.Click, lLastPrice.Click, lblLast.Click, lblTitle.Click
    On Error Resume Next
    RaiseEvent ClickFace(sender, e)
  End Sub

  Private Sub MyUserControl_Click(sender As Object, e As System.EventArgs) Handles Me.Click
    On Error Resume Next
    RaiseEvent ClickFace(sender, e)
  End Sub

  Private Sub picGoldStar_Click(sender As Object, e As System.EventArgs)
    On Error Resume Next
    RaiseEvent ClickFace(sender, e)
  End Sub

  Private Sub OptionControlSlim_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
    On Error Resume Next
    myResizer.ResizeAllControls(Me)
  End Sub

End Class
End Namespace
