Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.SlideConverter.UI.Destination.ViewModels
Imports LorviLin.Engine.Tools.Extensions


Imports MSPPT = Microsoft.Office.Interop.PowerPoint


Namespace PowerPoint.SlideConverter.UI.Source.ViewModels

    ''' <summary>
    ''' The View model for the main view <see cref="SlideConverterPane"/>.
    ''' </summary>
    ''' <seealso cref="NotifyPropertyChangedBase" />
    Partial Public Class SlideConverterPaneViewModel
        Inherits NotifyPropertyChangedBase

#Region "Attributes"

        ''' <summary>
        ''' The source presentation </summary>
        Private ReadOnly _sourcePresentation As MSPPT.Presentation

        ''' <summary>
        ''' The application.
        ''' </summary>
        Private ReadOnly _application As MSPPT.Application

        ''' <summary>
        ''' A factory that creates <see cref="PresentationViewModel">PresentationViewModel</see>.
        ''' </summary>
        Private ReadOnly _presentationViewModelFactory As IPresentationViewModelFactory


#End Region


#Region "Properties"

        ''' <summary>
        ''' Collection of presentations in the application.
        ''' </summary>
        ''' <remarks>Presentation items exclude the currently opened presentation.</remarks>
        Public Property Presentations As ObservableCollection(Of PresentationViewModel) = New ObservableCollection(Of PresentationViewModel)()

        ''' <summary>
        ''' Indicates if there is any presentations in the collection.
        ''' </summary>
        Public ReadOnly Property AnyPresentations As Boolean
            Get
                ' Computed on each read; change notification is raised by
                ' UpdatePresentationProperties.
                Return Presentations.Any()
            End Get
        End Property

        ''' <summary>
        ''' Indicates that there is no available presentation.
        ''' </summary>
        Public ReadOnly Property NoPresentation As Boolean
            Get
                Return Not AnyPresentations
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SlideConverterPaneViewModel">SlideConverterPaneViewModel</see>
        ''' class.
        ''' </summary>
        ''' <param name="application">The application.</param>
        ''' <param name="presentationViewModelFactory">A factory that creates <see cref="PresentationViewModel">PresentationViewModel</see>.</param>
        Public Sub New(application As MSPPT.Application, presentationViewModelFactory As IPresentationViewModelFactory, sourcePresentation As MSPPT.Presentation)
            _application = application
            _presentationViewModelFactory = presentationViewModelFactory
            _sourcePresentation = sourcePresentation
            Initialize()

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Failures are logged and not rethrown, so the presentation is simply missing from the
        ''' list.
        ''' </summary>
        Private Sub TryAddViewModel(presentation As MSPPT.Presentation)
            Try
                Dim newViewMode = GetNewPresentationViewModelFrom(presentation)
                Presentations.Add(newViewMode)
            Catch ex As Exception
                Log.Error("Error while adding a new presentation viewmodel in Slide converter", ex)
            End Try
        End Sub

        Private Sub TryRemoveViewModel(presentation As MSPPT.Presentation)
            Try
                Dim viewmodelToRemove = GetPresentationViewModelInPresentations(presentation)
                ' If no view model matches, Nothing is passed and Remove returns False without
                ' changing the collection.
                Presentations.Remove(viewmodelToRemove)
            Catch ex As Exception
                Log.Error("Error while removing a new presentation viewmodel in Slide converter", ex)
            End Try
        End Sub


        ''' <summary>
        ''' Presentations not already listed are ignored, so an update never adds a new entry.
        ''' </summary>
        Private Sub TryUpdateViewModel(presentation As MSPPT.Presentation)
            Try
                Dim viewmodelToUpdate = GetPresentationViewModelInPresentations(presentation)
                If viewmodelToUpdate Is Nothing Then Return
                ' The new view model is built before the old one is removed, so a failed creation
                ' leaves the old entry in place.
                Dim updatedViewMode = GetNewPresentationViewModelFrom(presentation)
                Presentations.Remove(viewmodelToUpdate)
                ' The replacement is appended, so the updated presentation moves to the end of the
                ' list.
                Presentations.Add(updatedViewMode)
            Catch ex As Exception
                Log.Error("Error while updating a new presentation viewmodel in Slide converter", ex)
            End Try
        End Sub


        ''' <summary>
        ''' Matches the collection-changed event signature; both properties are computed, so they
        ''' must be raised by hand.
        ''' </summary>
        Private Sub UpdatePresentationProperties(sender As Object, e As NotifyCollectionChangedEventArgs)
            NotifyPropertyChanged(NameOf(AnyPresentations))
            NotifyPropertyChanged(NameOf(NoPresentation))
        End Sub

        ''' <summary>
        ''' Updates the presentations collection.
        ''' </summary>
        Private Sub Initialize()
            StartUpdating()
            Presentations.Clear()

            ' Is compares references, so the source presentation is left out only when the
            ' collection yields the same object as _sourcePresentation. The query is deferred and
            ' runs inside AddRange, with no Try here, so a factory failure propagates out of the
            ' constructor.
            Dim presentationViewModel = From targetPresentation In _application.Presentations.OfType(Of MSPPT.Presentation)()
                                        Where Not targetPresentation Is _sourcePresentation
                                        Select GetNewPresentationViewModelFrom(targetPresentation)
            Presentations.AddRange(presentationViewModel)

        End Sub

        ''' <summary>
        ''' Gets the collection of presentations in the application.
        ''' </summary>
        ''' <param name="presentation">The presentation to find the <see cref="PresentationViewModel">PresentationViewModel</see> from. </param>
        ''' <returns>The <see cref="PresentationViewModel">PresentationViewModel</see> bound to the <see cref="Presentation">Presentation</see> <paramref name="presentation"></paramref>.</returns>
        Private Function GetPresentationViewModelInPresentations(presentation As MSPPT.Presentation) As PresentationViewModel
            ' Matches by reference, not by name; returns Nothing when no view model wraps this
            ' presentation.
            Return Presentations.FirstOrDefault(Function(viewModel) viewModel.TargetPresentation Is presentation)
        End Function


        ''' <summary>
        ''' Creates a <see cref="PresentationViewModel">PresentationViewModel</see> from a powerpoint opened <see cref="Presentation">Presentation</see>.
        ''' </summary>
        ''' <param name="presentation">The opened presentation.</param>
        ''' <returns>A <see cref="PresentationViewModel">PresentationViewModel</see> which wraps the <see cref="Presentation">Presentation</see> object.</returns>
        Private Function GetNewPresentationViewModelFrom(presentation As MSPPT.Presentation) As PresentationViewModel
            ' Every view model created here has its preview load queued, so callers need not call
            ' LoadPreviews themselves.
            Dim vm = _presentationViewModelFactory.Create(presentation)
            vm.LoadPreviews()
            Return vm
        End Function

#End Region

    End Class

End Namespace
