' Adapts a string option view model into a rich text box parts source, so that one option can back
' a rich text editor. ToolTip, Description and Value all forward to the wrapped
' StringOptionViewModel. Content, which the editor reads and writes, maps onto Value, and each
' write is validated before it is stored and the content-changed event is raised.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels
Imports LorviLin.Engine.Tools.UI.WPF.RichTextBoxes
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls.Validation

Namespace PowerPoint.TOCV3.UI.Options
Public Class StringOptionAsRichTextBoxPartsSourceViewModel
    Inherits RichTextBoxPartsSourceViewModel
    Implements ITocOptionViewModel(Of String)

    ''' <summary>
    ''' Not used as option but because RichTextBoxToolbar is a generic control, and its SetBinding method.
    ''' </summary>
    Public Property StringOptionViewModel As ITocOptionViewModel(Of String)

    Public ReadOnly Property ToolTip As String Implements ITocOptionViewModel(Of String).ToolTip
        Get
            Return StringOptionViewModel.ToolTip
        End Get
    End Property

    Public Property Value As String Implements ITocOptionViewModel(Of String).Value
        Get
            Return StringOptionViewModel.Value
        End Get
        Set(value As String)
            StringOptionViewModel.Value = value
        End Set
    End Property

    Public ReadOnly Property Description As String Implements ITocOptionViewModel(Of String).Description
        Get
            Return StringOptionViewModel.Description
        End Get
    End Property

    Public Event ValueChanged() Implements ITocOptionViewModel(Of String).ValueChanged

    ''' <summary>
    ''' Reads go straight to the wrapped option. Writes run Validate first, so if it throws, neither
    ''' the option value nor the content event changes.
    ''' </summary>
    Public Overrides Property Content As String
        Get
            Return Value
        End Get
        Set(value As String)
            Validate(value)
            ' Goes through the wrapped option's Value setter, so that option's own update handling
            ' runs.
            Me.Value = value
            RaiseContentChangedEvent()
        End Set
    End Property

    Public Sub New(stringOptionViewModel As ITocOptionViewModel(Of String), dataValidation As IDataValidation,
                   Optional label As String = Nothing, Optional maxTextLength As Integer = 0)
        MyBase.New(dataValidation, label, maxTextLength)
        ' Every forwarded property dereferences this reference, so it must be set before any
        ' member is read.
        _StringOptionViewModel = stringOptionViewModel
    End Sub

    ''' <summary>
    ''' Re-validates the current content without writing it back or raising any event.
    ''' </summary>
    Public Sub CheckValue()
        Validate(Content)
    End Sub
End Class
End Namespace
