' Wraps one PowerPoint slide for the publish window's selection list, reading its title, lock
' state and library origin once at construction. Selection is allowed only for slides that came
' individually from the library. Each real change of IsSelected raises IsSelectedChanged before
' the property notification.
Imports Microsoft.Office.Interop
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language.Messages.LibraryV2.Publish.PublishWindow
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.Extensions

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels

    Public Class SelectableSlideViewModel
        Inherits NotifyPropertyChangedBase


        Public ReadOnly Property Slide As MsPowerPoint.Slide

        Public Delegate Sub IsSelectedChangedEventHandler(sender As SelectableSlideViewModel)

        Public Sub New(slide As MsPowerPoint.Slide)
            Me.Slide = slide
            ' A slide whose title is Nothing or empty shows the localized untitled text instead.
            Title = If(String.IsNullOrEmpty(Me.Slide.Title()), UntitledSlide, Me.Slide.Title())
            IsLocked = slide.IsLocked()
            IsIndividualSlideFromLibrary = slide.IsIndividualSlideFromLibrary()
        End Sub

        Public Property Title As String

        Public Event IsSelectedChanged As IsSelectedChangedEventHandler

        Private _isSelected As Boolean

        Public Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                ' Sets on slides that did not come individually from the library are ignored. Sets
                ' to the current value are ignored too, so listeners hear only real changes.
                If Not IsIndividualSlideFromLibrary Then Return
                If value = _isSelected Then Return

                _isSelected = value
                RaiseEvent IsSelectedChanged(Me)
                NotifyPropertyChanged(NameOf(IsSelected))
            End Set
        End Property

        Public Property IsLocked As Boolean
            Get
                Return _isLocked
            End Get
            Set(value As Boolean)
                _isLocked = value
                NotifyPropertyChanged(NameOf(IsLocked))
            End Set
        End Property

        Private _isLocked As Boolean

        Private _canBeSelected As Boolean = True

        Public Property CanBeSelected As Boolean
            Get
                Return _canBeSelected
            End Get
            Set(value As Boolean)
                ' Starts True and notifies only when the value actually changes.
                If value = _canBeSelected Then Return
                _canBeSelected = value
                NotifyPropertyChanged(NameOf(CanBeSelected))
            End Set
        End Property

        Public ReadOnly Property Tooltip As String
            Get
                ' Library slides show their title; other slides show the message that the slide
                ' cannot be linked. The value is computed on each read and raises no notification
                ' of its own.
                Return If(IsIndividualSlideFromLibrary,
                    Title,
                    SlideCannotBeLinked)
            End Get
        End Property

        Public Property IsIndividualSlideFromLibrary As Boolean
            Get
                Return _isIndividualSlideFromLibrary
            End Get
            Set(value As Boolean)
                _isIndividualSlideFromLibrary = value
                NotifyPropertyChanged(NameOf(IsIndividualSlideFromLibrary))
            End Set
        End Property

        Private _isIndividualSlideFromLibrary As Boolean
    End Class

End Namespace
