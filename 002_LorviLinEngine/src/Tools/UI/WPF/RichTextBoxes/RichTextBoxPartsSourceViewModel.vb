' Base class for text box view models whose text is stored in an abstract Content property and
' that can tell a rich text box when the content changes. Text reads and writes Content, so the
' validation and text box logic in the base class work on the same string. Subclasses decide how
' Content is stored and call RaiseContentChangedEvent when it changes.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls.Validation

Namespace Tools.UI.WPF.RichTextBoxes

    Public MustInherit Class RichTextBoxPartsSourceViewModel
        Inherits TextBoxViewModelWithValidationBase
        Implements IRichTextBoxPartsSource

        Protected Sub New(dataValidation As IDataValidation, Optional label As String = Nothing, Optional maxTextLength As Integer = 0)
            MyBase.New(dataValidation, label, maxTextLength)
        End Sub

        Public MustOverride Property Content As String Implements IRichTextBoxPartsSource.Content
        Public Event ContentChanged As IRichTextBoxPartsSource.ContentChangedEventHandler Implements IRichTextBoxPartsSource.ContentChanged

        Public Overrides Property Text As String
            Get
                Return Content
            End Get
            Set(value As String)
                Content = value
            End Set
        End Property

        ''' <summary>
        ''' An event can only be raised in the class that declares it, so derived classes raise
        ''' ContentChanged through this method.
        ''' </summary>
        Protected Sub RaiseContentChangedEvent()
            RaiseEvent ContentChanged()
        End Sub

    End Class

End Namespace
