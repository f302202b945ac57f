' Paints a TabControl whose tabs sit in a fixed-size panel on the left, with flat colours for
' selected, hovered and plain tabs, and lets callers hide and restore pages by name. The
' constructor turns on owner drawing and user painting, so OnPaint draws the whole surface itself.
' It narrows each tab rectangle by the spacing and padding through GetPanelTabContainer. Mouse
' moves and leaves go through MouseHoverMoved, which tracks the hovered tab index; only when that
' index changes is the strip from GetTabsRectangle invalidated and repainted. Hidden pages stay in
' a dictionary until they are shown again or the control is disposed.
Namespace Tools.UI.CustomControls
Public Class LorviLinTabControl
    Inherits TabControl

    Private ReadOnly _selectedBackColor As Color
    Private ReadOnly _borderColor As Color
    Private ReadOnly _backgroundColor As Color
    Private ReadOnly _hoverBackColor As Color

    ''' <summary>
    ''' Backs LeftPanelTabSize; with left-aligned tabs the Height of ItemSize is the horizontal
    ''' width of the tab panel, which OnPaint relies on when drawing borders.
    ''' </summary>
    Private _leftPanelTabSize As Size

    <System.ComponentModel.Description("Set the spacing between the left panel and the tabPage's content.")>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.Localizable(False)>
    Public Property LeftPanelTabSize As Size
        Get
            Return _leftPanelTabSize
        End Get
        Set(value As Size)
            _leftPanelTabSize = value
            ' Writing ItemSize makes the base control lay out its tabs again at the new size.
            Me.ItemSize = _leftPanelTabSize
        End Set
    End Property


    <System.ComponentModel.Description("Set the spacing between the left panel and the tabPage's content.")>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.Localizable(False)>
    <System.ComponentModel.DefaultValue(9)>
    Public Property SpacingPanelTabPage As Integer = 9

    <System.ComponentModel.Description("Set a padding that will be around the tabcontrol.")>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.Localizable(False)>
    <System.ComponentModel.DefaultValue(2)>
    Public Property CustomPadding As Integer = 2

    <System.ComponentModel.Description("Set a left padding that will be applied to the text in each tabs.")>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.Localizable(False)>
    <System.ComponentModel.DefaultValue(10)>
    Public Property TabTextLeftPadding As Integer = 10

    ''' <summary>
    ''' Keyed by TabPage.Name; a page stored here is not in TabPages, so the base control neither
    ''' shows nor disposes it.
    ''' </summary>
    Protected ReadOnly HiddenPages As New Dictionary(Of String, TabPage)()

    Public Sub New()
        Me.SetStyle(ControlStyles.UserPaint, True)

        Me.DrawMode = TabDrawMode.OwnerDrawFixed
        Me.Alignment = TabAlignment.Left
        Me.SizeMode = TabSizeMode.Fixed
        Me.DrawMode = TabDrawMode.OwnerDrawFixed
        ' Width 32 is each tab's vertical extent and 140 the panel width, since ItemSize is
        ' rotated for left alignment.
        Me.LeftPanelTabSize = New Size(32, 140)
        Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        Me.ForeColor = Color.FromArgb(Integer.Parse("#FF444444".Replace("#", ""), Globalization.NumberStyles.HexNumber))
        Me.Font = New Font("Segoe UI", 9, FontStyle.Regular)
        _hoverBackColor = Color.FromArgb(Integer.Parse("#FFD5E1F2".Replace("#", ""), Globalization.NumberStyles.HexNumber))
        _selectedBackColor = Color.FromArgb(Integer.Parse("#FFA3BDE3".Replace("#", ""), Globalization.NumberStyles.HexNumber))
        _borderColor = Color.FromArgb(Integer.Parse("#FF888888".Replace("#", ""), Globalization.NumberStyles.HexNumber))
        _backgroundColor = Color.White

        ' Double buffering plus AllPaintingInWmPaint keeps the owner-drawn surface from
        ' flickering; Opaque skips the background erase because OnPaint fills the area itself.
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.Opaque, True)
    End Sub

    Friend Sub HideCategory(tabName As String)
        ' The string indexer looks pages up by Name and gives Nothing when no page matches, so an
        ' unknown or already hidden name does nothing. Adding to the dictionary throws if a page
        ' with the same Name is already hidden.
        Dim o = Me.TabPages(tabName)
        If o Is Nothing Then Return
        HiddenPages.Add(o.Name, o)
        Me.TabPages.Remove(o)

    End Sub

    Friend Sub ShowCategory(tabName As String)
        If Me.HiddenPages.ContainsKey(tabName) Then
            Dim o As TabPage = Me.HiddenPages(tabName)
            ' Add appends, so a restored page ends up after all visible pages rather than at its
            ' former position.
            Me.TabPages.Add(o)
            Me.HiddenPages.Remove(tabName)
        End If
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Hidden pages are outside the Controls collection, so they are disposed here before the
        ' base disposes the visible ones.
        For Each hiddenPage As KeyValuePair(Of String, TabPage) In Me.HiddenPages
            hiddenPage.Value.Dispose()
        Next
        MyBase.Dispose(disposing)
    End Sub

    Private Sub ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ClientSizeChanged
        ResizeLorviLinGroupBoxes()
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
    End Sub

    Private Sub ResizeLorviLinGroupBoxes()
        If (SelectedTab Is Nothing OrElse TabPages.Count = 0) Then
            Return
        End If
        Dim listOfControls = GetControlsArrayFromControlCollection(SelectedTab.Controls)
        ResizeControls(listOfControls)

    End Sub

    Private Sub ResizeControls(ByRef Controls() As Control)
        For Each SubObject As Control In Controls
            Dim contr = TryCast(SubObject, UserControl)
            If (contr IsNot Nothing) Then
                Dim listOfControls = GetControlsArrayFromControlCollection(contr.Controls)
                ResizeControls(listOfControls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the collection into a new array; an empty collection yields a zero-length array
    ''' because the upper bound is -1.
    ''' </summary>
    Private Function GetControlsArrayFromControlCollection(controls As Control.ControlCollection) As Control()
        Dim ControlList(controls.Count - 1) As Control
        controls.CopyTo(ControlList, 0)
        Return ControlList
    End Function

    Private LastIndexOfTabHover As Integer = -1

    ''' <summary>
    ''' Returns True only when the hovered tab index changes, including moving off every tab. For
    ''' example, when the cursor goes from tab 1 to tab 2, LastIndexOfTabHover becomes 2 and the
    ''' call returns True. Moving within tab 2 then returns False. Leaving the panel resets the
    ''' index to -1 and returns True once, then False.
    ''' </summary>
    Private Function MouseHoverMoved() As Boolean
        For Each tabPage As TabPage In TabPages
            Dim index = TabPages.IndexOf(tabPage)
            Dim bouds = GetPanelTabContainer(index)
            If bouds.Contains(PointToClient(Cursor.Position)) Then
                If Not LastIndexOfTabHover = index Then
                    LastIndexOfTabHover = index
                    Return True
                End If
                LastIndexOfTabHover = index
                Return False
            End If
        Next
        If Not LastIndexOfTabHover < 0 Then
            LastIndexOfTabHover = -1
            Return True
        End If
        LastIndexOfTabHover = -1
        Return False
    End Function

    ''' <summary>
    ''' Width and height are overwritten on every GetTabsRectangle call, so only the zero X and Y
    ''' persist.
    ''' </summary>
    Private _tabsRectangle As Rectangle = New Rectangle(0, 0, LeftPanelTabSize.Width, LeftPanelTabSize.Height)
    Protected Function GetTabsRectangle() As Rectangle
        If TabPages.Count > 0 Then
            Dim firstTabContainerBounds = GetPanelTabContainer(0)
            ' X plus Width is the right edge of the first tab's container, so the rectangle spans
            ' from the left edge to there over the full control height.
            _tabsRectangle.Width = firstTabContainerBounds.Width + firstTabContainerBounds.X
            _tabsRectangle.Height = Size.Height
        Else
            _tabsRectangle.Width = LeftPanelTabSize.Width
            _tabsRectangle.Height = LeftPanelTabSize.Height
        End If
        Return _tabsRectangle
    End Function

    Protected Sub eventMouseMove() Handles Me.MouseMove, Me.MouseLeave
        ' Skips hover tracking in the designer when the debug flag is set.
        If Common.Config.EnvironmentDetector.Debug AndAlso DesignMode Then Return
        If MouseHoverMoved() Then
            ' Invalidating only the tab strip and then calling Update repaints the tabs at once
            ' instead of waiting for a later paint.
            Invalidate(GetTabsRectangle())
            Update()
        End If
    End Sub


    Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
        If Common.Config.EnvironmentDetector.Debug AndAlso DesignMode Then Return
        MyBase.OnParentChanged(e)
    End Sub

    Protected Function GetPanelTabContainer(index As Integer) As Rectangle
        Dim tabRectangle As Rectangle = GetTabRect(index)
        ' Removes the gap to the page content and the padding on both sides. With the defaults 9
        ' and 2, the width shrinks by 9 + 4 = 13 pixels, so a 140-wide tab rectangle becomes 127.
        tabRectangle.Width = tabRectangle.Width - (SpacingPanelTabPage + (CustomPadding * 2))
        Return tabRectangle
    End Function


    Private _preventRedrawOnFontChange As Boolean = False

    Protected Overrides Sub OnFontChanged(e As EventArgs)
        'prevent redraw when the font changed in the paint event
        If Not _preventRedrawOnFontChange Then
            MyBase.OnFontChanged(e)
        End If
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        If TabPages.Count <= 0 Then Return
        'draw panel whole background
        Dim drawBounds As New Rectangle(0 - CustomPadding, 0 - CustomPadding, Size.Width + CustomPadding, Size.Height + CustomPadding)
        With e.Graphics
            .FillRectangle(New SolidBrush(_backgroundColor), drawBounds.X, drawBounds.Y, drawBounds.Width, drawBounds.Height)

            Dim firstTabContainerBounds As RectangleF = GetTabRect(0)

            ' Fills a strip SpacingPanelTabPage wide at the right end of the tab panel with the
            ' parent form's colour, separating the tabs from the page content.
            .FillRectangle(New SolidBrush(FindForm().BackColor), firstTabContainerBounds.Width - SpacingPanelTabPage, 0, SpacingPanelTabPage, drawBounds.Height)

            ' Reassigning Font below raises FontChanged; the flag makes OnFontChanged skip the
            ' base handling until the loop is done.
            _preventRedrawOnFontChange = True

            Dim currentFontSize = Font.Size
            Font = New Font(Font.FontFamily, Font.Size, Font.Style, Font.Unit)
            For Each tabPage As TabPage In TabPages
                Dim index = TabPages.IndexOf(tabPage)
                Dim drawContainer = GetPanelTabContainer(index)
                ' The selected-and-hovered case must be tested first, or it would fall into the
                ' plain selected branch. It gets the hover fill with a border in the selected
                ' colour, inset by one pixel.
                If SelectedIndex = index AndAlso drawContainer.Contains(PointToClient(Cursor.Position)) Then
                    .FillRectangle(New SolidBrush(_hoverBackColor), drawContainer)
                    .DrawRectangle(New Pen(_selectedBackColor), drawContainer.X, drawContainer.Y, drawContainer.Width - 1, drawContainer.Height - 1)
                ElseIf SelectedIndex = index Then
                    .FillRectangle(New SolidBrush(_selectedBackColor), drawContainer)
                ElseIf drawContainer.Contains(PointToClient(Cursor.Position)) Then
                    .FillRectangle(New SolidBrush(_hoverBackColor), drawContainer)
                Else
                    .FillRectangle(New SolidBrush(_backgroundColor), drawContainer)
                End If

                ' Shifts the text area right by TabTextLeftPadding and shrinks it by the same
                ' amount, so its right edge stays put.
                drawContainer.X += TabTextLeftPadding
                drawContainer.Width -= TabTextLeftPadding

                'DRAW TEXTE SANS MNEMONIC
                Dim stringFormat = New StringFormat
                stringFormat.Alignment = StringAlignment.Near
                stringFormat.LineAlignment = StringAlignment.Center


                .DrawString(tabPage.Text, Font, New SolidBrush(tabPage.ForeColor), drawContainer, stringFormat)

            Next
            ' Restores the size captured before the loop, then clears the flag so later font
            ' changes reach the base again.
            Font = New Font(Font.FontFamily, currentFontSize, Font.Style, Font.Unit)
            _preventRedrawOnFontChange = False

            ' Outlines the tab panel minus the spacing strip; with ItemSize.Height 140 and spacing
            ' 9, the outline is 130 wide.
            .DrawRectangle(New Pen(_borderColor), New Rectangle(0, 0, ItemSize.Height - SpacingPanelTabPage - 1, Size.Height - 1))

            ' Outlines the page area from x = ItemSize.Height to the right edge; both borders stay
            ' one pixel inside the control.
            .DrawRectangle(New Pen(_borderColor), New Rectangle(ItemSize.Height, 0, Size.Width - ItemSize.Height - 1, Size.Height - 1))
        End With

    End Sub

End Class
End Namespace
