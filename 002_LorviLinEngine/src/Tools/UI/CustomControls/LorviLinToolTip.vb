' Replaces the standard tooltip look with an owner-drawn box that can show a bold title above the
' body text. Each showing runs in two steps. First the Popup handler measures title and text,
' works out the box size and stores the results in instance fields. The Draw handler then paints
' from those same fields, so it depends on Popup having run for that showing. Both constructors
' end in initializeBehavior, which sets the timing delays and white background, and Dispose
' releases the fonts and brush the instance creates.
Imports System.ComponentModel

Namespace Tools.UI.CustomControls
Public Class LorviLinToolTip
    Inherits ToolTip

    Private components As IContainer

    <Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design", "System.Drawing.Design.UITypeEditor")> _
     <Browsable(True), Localizable(True), _
    DefaultValue("")> _
    Public Property ToolTipTitle As String = ""

    <Description("Set the text color of the tooltip")> _
    <Browsable(True)> _
    <DefaultValue(GetType(Color), "Color.Black")> Public Property ToolTipTextColor As Color = Color.DimGray

    ReadOnly titledefaultcolor As Color = Color.FromArgb(Integer.Parse("#FF5D5D5D".Replace("#", ""), Globalization.NumberStyles.HexNumber))
    <Description("Set the title color of the tooltip")> _
    <Browsable(True)> _
    <DefaultValue(GetType(Color), "titledefaultcolor")> Public Property ToolTipTitleColor As Color = titledefaultcolor

    ReadOnly borderColor As New SolidBrush(Color.FromArgb(Integer.Parse("#FFBEBEBE".Replace("#", ""), Globalization.NumberStyles.HexNumber)))
    ReadOnly textFont As Font = New Font("Segoe UI", 9, FontStyle.Regular)
    ReadOnly titlefont As Font = New Font("Segoe UI", 9, FontStyle.Bold)
    Dim toolTipPadding As Padding = New Padding(10, 5, 10, 5)
    ''' <summary>
    ''' Zeroed by the Popup handler when the title is empty, so no gap is added above the text.
    ''' </summary>
    Dim SpaceBetweenTitleAndText As Integer = 5

    ''' <summary>
    ''' backgroundRectangleSize, titleSize and textSize are written in custom_Popup and read back in
    ''' custom_Draw for the same showing.
    ''' </summary>
    Dim backgroundRectangleSize As Size = New Size

    Dim titleSize As Size
    Dim textSize As Size
    ''' <summary>
    ''' Holds the text registered for whichever control triggered the current popup, filled in by
    ''' custom_Popup.
    ''' </summary>
    Dim ToolTipText As String = String.Empty

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The Finally block makes the base Dispose run even if releasing one of the owned
        ' resources throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If disposing AndAlso borderColor IsNot Nothing Then
                borderColor.Dispose()
            End If
            If disposing AndAlso textFont IsNot Nothing Then
                textFont.Dispose()
            End If
            If disposing AndAlso titlefont IsNot Nothing Then
                titlefont.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' LorviLin AutoPopDelay default 32767
    ''' </summary>
    <Description("LorviLin AutoPopDelay default 32XXX")> _
    <DefaultValue(CShort(32767))> _
    <Browsable(False)> _
    Overloads Property AutoPopDelay As Short
        Get
            Return MyBase.AutoPopDelay
        End Get
        Set(value As Short)
            ' Typed as Short, so 32767 (Short.MaxValue) is the largest delay this property can
            ' take.
            MyBase.AutoPopDelay = value
        End Set
    End Property


    ''' <summary>
    ''' LorviLin InitialDelay default 50
    ''' </summary>
    <Description("LorviLin InitialDelay default 0")> _
    <DefaultValue(50)> _
    <Browsable(False)> _
    Overloads Property InitialDelay As Integer
        Get
            Return MyBase.InitialDelay
        End Get
        Set(value As Integer)
            MyBase.InitialDelay = value
        End Set
    End Property

    ''' <summary>
    ''' LorviLin ReshowDelay default 50
    ''' </summary>
    <Description("LorviLin ReshowDelay default 0")> _
    <DefaultValue(50)> _
    <Browsable(False)> _
    Overloads Property ReshowDelay As Integer
        Get
            Return MyBase.ReshowDelay
        End Get
        Set(value As Integer)
            MyBase.ReshowDelay = value
        End Set
    End Property

    <Browsable(False)> _
    <DefaultValue(0)> Overloads Property AutomaticDelay() As Integer
        Get
            Return MyBase.AutomaticDelay
        End Get
        Set(ByVal value As Integer)
            MyBase.AutomaticDelay = value
        End Set
    End Property

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' MyClass.New runs the parameterless constructor first, so component setup and
        ' initializeBehavior happen before the tooltip is added to the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (Not container Is Nothing) Then
            container.Add(Me)
        End If
        initializeBehavior()

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        initializeBehavior()

    End Sub

    Private Sub initializeBehavior()

        ' AutomaticDelay must be set first, because on the base ToolTip setting it recalculates
        ' the other three delays; the explicit values on the following lines then override that.
        Me.AutomaticDelay = 0
        Me.AutoPopDelay = 32767
        Me.InitialDelay = 50
        Me.ReshowDelay = 50
        Me.BackColor = Color.White
    End Sub

    Protected Sub custom_Popup(sender As System.Object, e As System.Windows.Forms.PopupEventArgs) Handles Me.Popup

        ' Turning on OwnerDraw makes the base class raise Draw, which custom_Draw handles.
        Me.OwnerDraw = True

        ToolTipText = Me.GetToolTip(e.AssociatedControl)

        'figure out padding left top + text size + padding right + bottom = size
        Using titleRichTextBox As New RichTextBox
            titleRichTextBox.Font = titlefont
            titleRichTextBox.Text = Me.ToolTipTitle

            ' An empty proposed size leaves the measurement unconstrained, so the preferred size
            ' of a RichTextBox holding the text in the matching font serves as the block size.
            titleSize = titleRichTextBox.GetPreferredSize(New Size())

        End Using
        Using textRichTextBox As New RichTextBox
            textRichTextBox.Font = textFont
            textRichTextBox.Text = Me.ToolTipText

            textSize = textRichTextBox.GetPreferredSize(New Size())
        End Using

        ' An untitled tooltip drops the title block and the gap entirely, so the text starts right
        ' at the top padding.
        If Me.ToolTipTitle.Length = 0 Then
            SpaceBetweenTitleAndText = 0
            titleSize.Height = 0
            titleSize.Width = 0
        End If

        Dim maxWidth As Integer = If(titleSize.Width > textSize.Width, titleSize.Width, textSize.Width)
        backgroundRectangleSize.Width = maxWidth + toolTipPadding.Left + toolTipPadding.Right
        ' Example with padding 10/5/10/5 and a gap of 5: a 100×20 title and 180×40 text give 180 +
        ' 20 = 200 wide and 20 + 40 + 5 + 5 + 5 = 75 high. Without a title the size is 200 × 50.
        backgroundRectangleSize.Height = titleSize.Height + textSize.Height + toolTipPadding.Top + toolTipPadding.Bottom + SpaceBetweenTitleAndText

        e.ToolTipSize = New Size(backgroundRectangleSize.Width, backgroundRectangleSize.Height)

    End Sub

    Protected Sub custom_Draw(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawToolTipEventArgs) Handles Me.Draw

        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit

        'draw background
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality

        ' Only the position of the client rectangle is kept; the size comes from the one computed
        ' in custom_Popup.
        Dim u2sBounds As Rectangle = e.AssociatedControl.ClientRectangle
        u2sBounds.Size = backgroundRectangleSize
        e.Graphics.FillRectangle(New SolidBrush(Me.BackColor), u2sBounds)
        ' Width and height minus one keep the one-pixel border inside the filled area.
        e.Graphics.DrawRectangle(New Pen(borderColor), 0, 0, u2sBounds.Width - 1, u2sBounds.Height - 1)

        Dim sf As New StringFormat
        With sf
            .Alignment = StringAlignment.Near
            ' Strings start at the left of their box and are vertically centred in it, with no
            ' trimming of text that overflows.
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.None
        End With

        'draw title
        Dim titleBounds As New Rectangle(0, 0, titleSize.Width, titleSize.Height)
        ' The title sits at the top-left padding corner; with an empty title its box has zero
        ' size.
        titleBounds.Location = New Point(toolTipPadding.Left, toolTipPadding.Top)
        e.Graphics.DrawString(Me.ToolTipTitle, titlefont, New SolidBrush(Me.ToolTipTitleColor), titleBounds, sf)

        'draw text
        Dim textBounds As New Rectangle(titleBounds.Left, titleBounds.Top + titleBounds.Height + SpaceBetweenTitleAndText, textSize.Width, textSize.Height)
        ' The text box starts below the title's bottom edge plus the gap, reusing the sizes
        ' measured in custom_Popup.
        e.Graphics.DrawString(Me.ToolTipText, textFont, New SolidBrush(Me.ToolTipTextColor), textBounds, sf)

    End Sub

End Class
End Namespace
