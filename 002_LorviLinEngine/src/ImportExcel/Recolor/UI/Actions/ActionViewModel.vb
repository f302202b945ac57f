' View model for one row in the list of recolor actions. It asks ActionDescriptor for the
' localized parts of the action's description. It spreads those parts by position over two text
' fields and two color markers, each marker with a brush and an RGB tooltip. The four commands
' only forward to callbacks supplied by the owner.
Imports System.Windows
Imports System.Windows.Media
Imports LorviLin.Common.Wpf
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace ImportExcel.Recolor.UI.Actions
Public Class ActionViewModel

    Public ReadOnly Property Index As String
    Public ReadOnly Property DescriptionFirstPart As String
    Public ReadOnly Property DescriptionSecondPart As String = ""
    Public ReadOnly Property Square As String = "█"
    Public Property FirstColorMarker As String = ""
    Public Property FirstColorToolTip As String = ""
    Public Property SecondColorMarker As String = ""
    Public Property SecondColorToolTip As String = ""
    Public Property FirstBrush As SolidColorBrush = New SolidColorBrush()
    Public Property DestBrush As SolidColorBrush = New SolidColorBrush()

    Public ReadOnly Property MoveUpCommand As ActionCommand
    Public ReadOnly Property MoveDownCommand As ActionCommand
    Public ReadOnly Property EditCommand As ActionCommand
    Public ReadOnly Property DeleteCommand As ActionCommand

    Public Sub New(action As RecolorAction, index As Integer, EditAction As Action, DeleteAction As Action, moveUpAction As Action, moveDownAction As Action)
        ' Displayed numbering starts at 1, while the incoming index is zero-based.
        Me.Index = index + 1
        ' The command parameter is ignored; each command just runs its matching callback.
        Me._EditCommand = New ActionCommand(Sub(parameter) EditAction(), True, "Recolor edit action")
        Me._DeleteCommand = New ActionCommand(Sub(parameter) DeleteAction(), True, "Recolor delete action")
        Me._MoveUpCommand = New ActionCommand(Sub(parameter) moveUpAction(), True, "Recolor move up action")
        Me._MoveDownCommand = New ActionCommand(Sub(parameter) moveDownAction(), True, "Recolor move down action")

        ' Each row creates its own descriptor, so it follows the UI culture current at creation
        ' time.
        Dim actionDescr As New ActionDescriptor(LangManager.LorviLinUICulture)
        Dim descr = actionDescr.GetDescription(action)

        ' Part positions are 0 opening text, 1 first color, 2 middle text and 3 second color. A
        ' single-color action yields only parts 0 and 1, so the second text and marker keep their
        ' empty defaults. The color carried by part 0 is not used here.
        Me.DescriptionFirstPart = descr(0).Text

        If descr.Count > 2 Then
            Me.DescriptionSecondPart = descr(2).Text
        End If

        If descr.Count > 1 Then
            SetFirstColor(descr(1))
        End If

        If descr.Count > 3 Then
            SetSecondColor(descr(3))
        End If

    End Sub

    ''' <summary>
    ''' A part without a color, such as transparent or white shown as a word, gets a black brush and
    ''' no tooltip, so the word is drawn in black.
    ''' </summary>
    Private Sub SetFirstColor(textPart As ActionDescriptor.TextPart)
        Me.FirstColorMarker = textPart.Text

        If textPart.Color IsNot Nothing Then
            FirstBrush = RGBtoBrush(textPart.Color.Value)
            FirstColorToolTip = RGBtoString(textPart.Color.Value)
        Else
            Me.FirstColorToolTip = String.Empty
            Me.FirstBrush = New SolidColorBrush(Media.Colors.Black)
        End If
    End Sub

    ''' <summary>
    ''' Applies the same rules as SetFirstColor, but to the destination marker.
    ''' </summary>
    Private Sub SetSecondColor(textPart As ActionDescriptor.TextPart)
        Me.SecondColorMarker = textPart.Text
        If textPart.Color IsNot Nothing Then
            DestBrush = RGBtoBrush(textPart.Color.Value)
            Me.SecondColorToolTip = RGBtoString(textPart.Color.Value)
        Else
            Me.SecondColorToolTip = String.Empty
            Me.DestBrush = New SolidColorBrush(Media.Colors.Black)
        End If
    End Sub

    Private Shared Function RGBtoBrush(color As RGBColor) As SolidColorBrush
        Dim wpfcolor = Media.Color.FromRgb(color.R, color.G, color.B)
        Return New SolidColorBrush(wpfcolor)
    End Function

    Private Shared Function RGBtoString(color As RGBColor) As String
        ' Pure red gives "R:255, G:0, B:0".
        Return "R:" & color.R & ", G:" & color.G & ", B:" & color.B
    End Function

End Class
End Namespace
