' View models for the pieces of a text that has been split into plain runs and tags. The base
' class keeps each part's start offset in the full text along with the part's text, and derives
' length and end from them. A run serializes its text unchanged. A tag can be marked for deletion
' through its command, which makes it serialize to an empty string and raise MarkedForDeletion.
' Joining the serialized contents in order rebuilds the source text without the deleted tags.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.Scripting
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Tools.UI.WPF.RichTextBoxes.Inlines

    Public MustInherit Class InlineViewModelBase
        Inherits NotifyPropertyChangedBase
        Implements IInlineViewModel

        Protected Sub New(start As Integer, text As String)
            Me.Start = start
            Me.Text = text
        End Sub

        Public MustOverride ReadOnly Property SerializedContent As String Implements IInlineViewModel.SerializedContent
        ''' <summary>
        ''' Start is fixed at construction. Editing Text later changes End but does not shift the
        ''' Start of any other part.
        ''' </summary>
        Public ReadOnly Property Start As Integer Implements IInlineViewModel.Start
        Public Property Text As String Implements IInlineViewModel.Text
        Public ReadOnly Property Length As Integer Implements IInlineViewModel.Length
            Get
                Return Text.Length
            End Get
        End Property
        ''' <summary>
        ''' End is one past the last character: a Start of 5 and a Text of "abc" give an End of 8.
        ''' </summary>
        Public ReadOnly Property [End] As Integer Implements IInlineViewModel.[End]
            Get
                Return Start + Length
            End Get
        End Property
    End Class

    Public Class TextTagViewModel
        Inherits InlineViewModelBase
        Implements IDeletableInlineViewModel

        Private _isMarkedForDeletion As Boolean

        Public Event MarkedForDeletion As IDeletableInlineViewModel.MarkedForDeletionEventHandler Implements IDeletableInlineViewModel.MarkedForDeletion
        ''' <summary>
        ''' Only MarkForDeletion sets this property, and nothing sets it back to False.
        ''' </summary>
        Public Property IsMarkedForDeletion As Boolean
            Get
                Return _isMarkedForDeletion
            End Get
            Private Set(value As Boolean)
                _isMarkedForDeletion = value
                NotifyPropertyChanged()
            End Set
        End Property
        Public Property DeleteTagCommand As ActionCommand

        Public Overrides ReadOnly Property SerializedContent As String
            Get
                ' A deleted tag adds nothing to the serialized text, so the tag disappears when
                ' the parts are joined.
                Return If(IsMarkedForDeletion, "", Text)
            End Get
        End Property

        Public Sub New(start As Integer, text As String)
            MyBase.New(start, text)
            DeleteTagCommand = New ActionCommand(AddressOf MarkForDeletion, True, "delete tag")
        End Sub

        Public ReadOnly Property CleanText As String
            Get
                ' Display form of the raw tag text. Text itself keeps the raw match so
                ' serialization stays unchanged.
                Return ScriptingTool.KeyToItemName(Text)
            End Get
        End Property

        ''' <summary>
        ''' The property notification fires before the event, so listeners that rebuild from
        ''' serialized content already see the tag as deleted.
        ''' </summary>
        Public Sub MarkForDeletion() Implements IDeletableInlineViewModel.MarkForDeletion
            IsMarkedForDeletion = True
            RaiseEvent MarkedForDeletion()
        End Sub

    End Class

    Public Class RunViewModel
        Inherits InlineViewModelBase

        Public Overrides ReadOnly Property SerializedContent As String
            Get
                Return Text
            End Get
        End Property

        Public Sub New(start As Integer, text As String)
            MyBase.New(start, text)
        End Sub

    End Class

End Namespace
