Imports System.ComponentModel

Namespace System.Windows.Forms
    ''' <summary>
    ''' Look of the tabs. Only one is drawn: the selected tab light, the others on the parent's colour.
    ''' </summary>
    Public Enum TabStyle
        VS2010
    End Enum

    ''' <summary>
    ''' Settings the designer and frmOptionTabs give the tab strip. The text colours are what the
    ''' drawing uses; the rest are kept for the designer.
    ''' </summary>
    Public Class TabDisplayStyleProvider
        Public Property BorderColor As Color = Color.Transparent
        Public Property BorderColorHot As Color = SystemColors.ControlDark
        Public Property BorderColorSelected As Color = SystemColors.ControlDark
        Public Property CloserColor As Color = Color.DarkGray
        Public Property FocusTrack As Boolean
        Public Property HotTrack As Boolean
        Public Property ShowTabCloser As Boolean
        Public Property ImageAlign As ContentAlignment = ContentAlignment.MiddleLeft
        Public Property Opacity As Single = 1.0!
        Public Property Overlap As Integer
        Public Property Radius As Integer
        Public Property Padding As Point = New Point(6, 3)
        Public Property TextColor As Color = SystemColors.ControlText
        Public Property TextColorDisabled As Color = SystemColors.ControlDark
        Public Property TextColorSelected As Color = SystemColors.ControlText
    End Class

    ''' <summary>
    ''' A TabControl that draws its own tabs: the tab's image at the left, then its text in
    ''' TextColor, TextColorSelected for the selected tab, or TextColorDisabled when disabled.
    ''' </summary>
    Public Class CustomTabControl
        Inherits TabControl

        Private ReadOnly mProvider As New TabDisplayStyleProvider

        Public Sub New()
            DrawMode = TabDrawMode.OwnerDrawFixed
        End Sub

        Public Property DisplayStyle As TabStyle = TabStyle.VS2010

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property DisplayStyleProvider As TabDisplayStyleProvider
            Get
                Return mProvider
            End Get
        End Property

        ''' <summary>
        ''' Width and height the tab images are drawn at.
        ''' </summary>
        Public Property ImageSize As Integer = 16

        ''' <summary>
        ''' The selected tab (-1 when there is none).
        ''' </summary>
        Public ReadOnly Property ActiveIndex As Integer
            Get
                Return SelectedIndex
            End Get
        End Property

        Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
            On Error Resume Next
            Dim r As Rectangle = GetTabRect(e.Index)
            Dim page As TabPage = TabPages(e.Index)
            Dim blnSelected As Boolean = (e.Index = SelectedIndex)

            ' The selected tab is light; the others take the colour behind the control.
            Dim back As Color = SystemColors.Control
            If Parent IsNot Nothing Then back = Parent.BackColor
            If blnSelected Then back = SystemColors.ControlLightLight
            Using b As New SolidBrush(back)
                e.Graphics.FillRectangle(b, r)
            End Using

            Dim textLeft As Integer = r.Left + mProvider.Padding.X
            If ImageList IsNot Nothing AndAlso page.ImageIndex >= 0 AndAlso page.ImageIndex < ImageList.Images.Count Then
                Dim sz As Integer = Math.Min(ImageSize, r.Height)
                e.Graphics.DrawImage(ImageList.Images(page.ImageIndex), textLeft, r.Top + (r.Height - sz) \ 2, sz, sz)
                textLeft += sz + mProvider.Padding.X
            End If

            Dim fore As Color = mProvider.TextColor
            If blnSelected Then fore = mProvider.TextColorSelected
            If Not Enabled Then fore = mProvider.TextColorDisabled
            Dim rText As New Rectangle(textLeft, r.Top, r.Right - textLeft, r.Height)
            TextRenderer.DrawText(e.Graphics, page.Text, Font, rText, fore,
                                  TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)

            MyBase.OnDrawItem(e)
        End Sub
    End Class
End Namespace
