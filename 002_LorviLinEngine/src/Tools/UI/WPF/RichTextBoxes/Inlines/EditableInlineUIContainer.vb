' Wraps a ContentPresenter in an inline container so a part of the text can sit inside a rich text
' box, and turns the events of the TextBoxes inside it into offsets in the whole text. On Loaded
' it searches the presenter's visual tree for TextBoxes, hooks their text, selection, focus and
' binding events, and can focus the first one with a preset caret. Every offset it raises is the
' view model's Start plus a caret index. A text edit sets a pending flag, and the SourceUpdated
' event clears it and raises ContentChanged. Deleting a deletable view model raises ContentChanged
' at the part's start.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports LorviLin.Common.Extensions

Namespace Tools.UI.WPF.RichTextBoxes.Inlines

    Public Class EditableInlineUIContainer
        Inherits Documents.InlineUIContainer

        Private WithEvents _inlineViewModel As IInlineViewModel
        ''' <summary>
        ''' Caret index relative to this part's start. It is applied only when the part is initially
        ''' focused.
        ''' </summary>
        Private ReadOnly _initialCursorPosition As Integer
        Private ReadOnly _initiallyFocused As Boolean

        Public Event ContentChanged(cursorOffset As Integer)
        Public Event CursorMoved(cursorOffset As Integer)

        Public ReadOnly Property InlineViewModel As IInlineViewModel
            Get
                Return _inlineViewModel
            End Get
        End Property

        Public ReadOnly Property SerializedContent As String
            Get
                Return _inlineViewModel.SerializedContent
            End Get
        End Property

        Public Sub New(presenter As ContentPresenter, inlineViewModel As IInlineViewModel,
                       initialCursorPosition As Integer, initiallyFocused As Boolean)
            MyBase.New(presenter)
            _inlineViewModel = inlineViewModel
            _initialCursorPosition = initialCursorPosition
            _initiallyFocused = initiallyFocused

            Dim deletableInlineViewModel = TryCast(inlineViewModel, IDeletableInlineViewModel)
            If deletableInlineViewModel IsNot Nothing Then
                AddHandler deletableInlineViewModel.MarkedForDeletion, AddressOf RaiseContentChangedWithCursorAtStartPosition
            End If
        End Sub

        ''' <summary>
        ''' Deletion reports the part's own start as the cursor offset, so the cursor lands where
        ''' the deleted part began.
        ''' </summary>
        Private Sub RaiseContentChangedWithCursorAtStartPosition()
            RaiseEvent ContentChanged(InlineViewModel.Start)
        End Sub

        ''' <summary>
        ''' Runs on Loaded, when the presenter's generated visual tree can be searched. With no
        ''' TextBoxes found, nothing is hooked or focused.
        ''' </summary>
        Private Sub AddInnerTextBoxesHandler() Handles MyBase.Loaded
            Dim presenter As UIElement = Child
            Dim blocks = presenter.FindVisualChildren(Of TextBox)().ToList()
            blocks.ForEach(AddressOf AddHandlers)
            If Not _initiallyFocused OrElse Not blocks.Any() Then Return
            Dim block = blocks.First()
            ' The caret is relative, so a cursor at 12 in a part starting at 10 gives a caret of
            ' 2.
            block.CaretIndex = _initialCursorPosition
            block.Focus()
        End Sub

        Private Sub AddHandlers(textBox As TextBox)
            AddHandler textBox.TextChanged, AddressOf SetTextUndergoingChanges
            AddHandler textBox.SelectionChanged, AddressOf ForwardCursorMoved
            AddHandler textBox.GotFocus, AddressOf ForwardCursorMoved
            AddHandler textBox.SourceUpdated, AddressOf ForwardContentChanged
        End Sub

        ''' <summary>
        ''' True from any text edit until a binding writes the value back through SourceUpdated, so
        ''' it marks text not yet pushed to the view model.
        ''' </summary>
        Private _ongoingTextChanges As Boolean = False

        Public ReadOnly Property OngoingTextChanges As Boolean
            Get
                Return _ongoingTextChanges
            End Get
        End Property

        Private Sub SetTextUndergoingChanges(sender As Object, e As TextChangedEventArgs)
            _ongoingTextChanges = True
        End Sub

        Private Sub ForwardCursorMoved(sender As Object, e As RoutedEventArgs)
            ' For example, a part starting at 10 with its caret at 3 reports 13.
            RaiseEvent CursorMoved(InlineViewModel.Start + DirectCast(sender, TextBox).CaretIndex)
        End Sub

        Private Sub ForwardContentChanged(sender As Object, e As DataTransferEventArgs)
            _ongoingTextChanges = False
            RaiseEvent ContentChanged(InlineViewModel.Start + DirectCast(sender, TextBox).CaretIndex)
        End Sub

    End Class

End Namespace
