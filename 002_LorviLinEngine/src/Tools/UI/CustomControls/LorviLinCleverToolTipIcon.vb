' Exposes designer-editable tooltip title, text and colours on a control and forwards each change
' to the ToolTipControl member, which also shows the tip when the control is clicked. Every setter
' stores its value and then reapplies all four values through refreshToolTipContent. As a result,
' the tooltip reflects the latest combination whatever order the properties are set in.
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace Tools.UI.CustomControls
<System.Reflection.Obfuscation(Exclude:=True,ApplyToMembers:=False)>
Public Class LorviLinCleverToolTipIcon

    ''' <summary>
    ''' Shadowed only to add Localizable, so the designer can store the position per culture; reads
    ''' and writes pass straight to the base Location.
    ''' </summary>
    <Localizable(True)>
    Public Shadows Property Location As Point
        Get
            Return MyBase.Location
        End Get
        Set(value As Point)
            MyBase.Location = value
        End Set
    End Property

    Private _ToolTipTitle As String = ""

    ''' <summary>
    ''' The multiline string editor lets the designer enter line breaks in the title.
    ''' </summary>
    <System.ComponentModel.Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design",
       "System.Drawing.Design.UITypeEditor")>
    <System.ComponentModel.Description("Set the title content of the tooltip")>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.Localizable(True)>
    <System.ComponentModel.DefaultValue("")>
    Public Property ToolTipTitle As String
        Get
            Return Me._ToolTipTitle
        End Get
        Set(value As String)
            Me._ToolTipTitle = value
            Me.refreshToolTipContent()
        End Set
    End Property

    Private _ToolTipText As String = String.Empty

    <System.ComponentModel.Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design",
       "System.Drawing.Design.UITypeEditor")>
    <System.ComponentModel.Description("Set the text content of the tooltip")>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.Localizable(True)>
    <System.ComponentModel.DefaultValue("")>
    Public Property ToolTipText As String
        Get
            Return Me._ToolTipText
        End Get
        Set(value As String)
            Me._ToolTipText = value
            Me.refreshToolTipContent()
        End Set
    End Property

    Private _ToolTipTextColor As Color = Color.DimGray

    <System.ComponentModel.Description("Set the text color of the tooltip")>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.DefaultValue(GetType(Color), "Color.Black")>
    Public Property ToolTipTextColor As Color
        Get
            Return Me._ToolTipTextColor
        End Get
        Set(value As Color)
            Me._ToolTipTextColor = value
            Me.refreshToolTipContent()
        End Set
    End Property

    ''' <summary>
    ''' Declared before _ToolTipTitleColor because field initialisers run in declaration order; the
    ''' title colour copies this value when the instance is created.
    ''' </summary>
    Private ReadOnly defaultTitleColor As Color = Color.FromArgb(Integer.Parse("#FF5D5D5D".Replace("#", ""), Globalization.NumberStyles.HexNumber))
    Private _ToolTipTitleColor As Color = defaultTitleColor

    <System.ComponentModel.Description("Set the title color of the tooltip")>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.DefaultValue(GetType(Color), "titledefaultcolor")>
    Public Property ToolTipTitleColor As Color
        Get
            Return Me._ToolTipTitleColor
        End Get
        Set(value As Color)
            Me._ToolTipTitleColor = value
            Me.refreshToolTipContent()
        End Set
    End Property

    ''' <summary>
    ''' The text is bound to this control through SetToolTip, while the title and colours are
    ''' assigned on the tooltip object itself and so apply to whatever it displays.
    ''' </summary>
    Private Sub refreshToolTipContent()
        ToolTipControl.SetToolTip(Me, Me.ToolTipText)
        ToolTipControl.ToolTipTitle = Me.ToolTipTitle
        ToolTipControl.ToolTipTextColor = Me.ToolTipTextColor
        ToolTipControl.ToolTipTitleColor = Me.ToolTipTitleColor
    End Sub

    ''' <summary>
    ''' Shows the text registered for sender, which is this control, next to the control on a mouse
    ''' click, so the tip appears without waiting for hover.
    ''' </summary>
    Protected Sub Custom_Click(sender As Object, e As MouseEventArgs) Handles MyClass.MouseClick
        Me.ToolTipControl.Show(Me.ToolTipControl.GetToolTip(sender), Me)
    End Sub
End Class
End Namespace
