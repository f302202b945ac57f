' Holds the option checkboxes shared by the Finalize and Send windows. Each setter raises a change
' notification only when the value really changes. The constructor reads the active presentation
' from the engine's application. It shows the remove-dividers box only when some slide carries the
' "SUBSECTION" tag. GetFinalizeOptions packs the current choices, file format, send flag and slide
' selection mode into the FinalizeOptions handed to the finalizer factory.
Imports LorviLin.Engine.PowerPoint.Finalization
Imports LorviLin.Engine.PowerPoint.Finalization.Models

Imports LorviLin.Engine.PowerPoint.Finalization.ViewModels
Imports LorviLin.Common.Wpf
Namespace PowerPoint.Finalization.ViewModels

Public Class FinalizeCheckboxesViewModel
    Inherits NotifyPropertyChangedBase
    ''' <summary>
    ''' Fixed at construction and passed into FinalizeOptions, so the finalizer knows whether the
    ''' output is sent or saved.
    ''' </summary>
    Private ReadOnly _isSendWindow As Boolean

    ''' <summary>
    ''' _presentation must be set before HaveSubSectionsDividers reads it. Visibility is computed
    ''' once and not refreshed if slides change later.
    ''' </summary>
    Public Sub New(isSendWindow As Boolean)
        _isSendWindow = isSendWindow
        Dim app As Microsoft.Office.Interop.PowerPoint.Application = Engine.PowerPoint.Application
        _presentation = app.ActivePresentation
        IsRemoveDividersCheckboxVisible = HaveSubSectionsDividers()
    End Sub

    ' If _isUpdateChecked is equal to True Refresh Links are checked, FALSE links are unchecked.
    Private _isUpdateChecked As Boolean

    Public Property IsUpdateChecked As Boolean
        Get
            Return _isUpdateChecked
        End Get
        Set(value As Boolean)
            ' Returning early keeps bindings from getting a notification when nothing changed.
            If value = _isUpdateChecked Then Exit Property

            _isUpdateChecked = value
            NotifyPropertyChanged()
        End Set
    End Property


    Private _isRemoveCrossRefChecked As Boolean

    Public Property IsRemoveCrossRefChecked As Boolean
        Get
            Return _isRemoveCrossRefChecked
        End Get
        Set(value As Boolean)
            If value = _isRemoveCrossRefChecked Then Exit Property

            _isRemoveCrossRefChecked = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _isRemoveDividersChecked As Boolean


    Public Property IsRemoveDividersChecked As Boolean
        Get
            Return _isRemoveDividersChecked
        End Get
        Set(value As Boolean)
            If value = _isRemoveDividersChecked Then Exit Property

            _isRemoveDividersChecked = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _isDeleteExcelExportChecked As Boolean

    Public Property IsDeleteExcelExportChecked As Boolean
        Get
            Return _isDeleteExcelExportChecked
        End Get
        Set(value As Boolean)
            If value = _isDeleteExcelExportChecked Then Exit Property

            _isDeleteExcelExportChecked = value
            NotifyPropertyChanged()
        End Set
    End Property


    Private _isDeletePowerBiExportChecked As Boolean

    Public Property IsDeletePowerBiExportChecked As Boolean
        Get
            Return _isDeletePowerBiExportChecked
        End Get
        Set(value As Boolean)
            If value = _isDeletePowerBiExportChecked Then Exit Property

            _isDeletePowerBiExportChecked = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _isRemoveNotesAndCommentsChecked As Boolean = False

    Public Property IsRemoveNotesAndCommentsChecked As Boolean
        Get
            Return _isRemoveNotesAndCommentsChecked
        End Get
        Set(value As Boolean)
            If value = _isRemoveNotesAndCommentsChecked Then Exit Property
            _isRemoveNotesAndCommentsChecked = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Plain auto-property without notification, so a change after the view binds would not update
    ''' the checkbox's visibility.
    ''' </summary>
    Public Property IsRemoveDividersCheckboxVisible As Boolean
    Private ReadOnly _presentation As Microsoft.Office.Interop.PowerPoint.Presentation

    ''' <summary>
    ''' Returns on the first tagged slide. An empty presentation gives False.
    ''' </summary>
    Private Function HaveSubSectionsDividers() As Boolean
        For Each slide As Microsoft.Office.Interop.PowerPoint.Slide In _presentation.Slides
            If PowerpointToolbox.TagKeys.SlideTags.SlideHasTag(slide, "SUBSECTION") Then
                Return True
            End If
        Next

        Return False
    End Function

    Private _isUpdateCheckboxEnabled As Boolean

    Public Property IsUpdateCheckboxEnabled As Boolean
        Get
            Return _isUpdateCheckboxEnabled
        End Get
        Set(value As Boolean)
            If value = _isUpdateCheckboxEnabled Then Exit Property

            _isUpdateCheckboxEnabled = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Function GetFinalizeOptions(presentationfileFormat As PresentationFileFormat, slideSelectionMode As SlidesSelectionMode) As FinalizeOptions
        ' The FinalizeOptions arguments are positional and six of them are adjacent Booleans, so a
        ' swapped order would still compile.
        Return New FinalizeOptions(IsUpdateChecked, IsRemoveCrossRefChecked, IsRemoveDividersChecked, IsDeleteExcelExportChecked, IsDeletePowerBiExportChecked, IsRemoveNotesAndCommentsChecked, presentationfileFormat, _isSendWindow, slideSelectionMode)
    End Function

    ''' <summary>
    ''' Refresh is allowed only for the full presentation. The box is cleared on every mode change,
    ''' even when it stays enabled.
    ''' </summary>
    Public Sub EnableOrDisableRefresh(slidesSelectionMode As SlidesSelectionMode)
        IsUpdateCheckboxEnabled = slidesSelectionMode = SlidesSelectionMode.FullPresentation
        IsUpdateChecked = False
    End Sub

    ''' <summary>
    ''' Clears five options. The notes-and-comments option keeps its current value.
    ''' </summary>
    Public Sub UncheckAllItems()
        IsUpdateChecked = False
        IsRemoveCrossRefChecked = False
        IsRemoveDividersChecked = False
        IsDeleteExcelExportChecked = False
        IsDeletePowerBiExportChecked = False
    End Sub
End Class
End Namespace
