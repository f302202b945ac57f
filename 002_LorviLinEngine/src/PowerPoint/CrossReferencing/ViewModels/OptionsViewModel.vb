' Edits the cross-reference display format, keeping separate section and slide formats in the
' UserSettings singleton. The section flag decides which format every property reads and writes.
' The outline's CrossReferenceSelectionChanged event drives UpdateRadioButtons. That method sets
' the section flag from the selected node and copies its insertability into IsEnabled. It then
' refreshes all bindings and raises Changed with the now-current format. Setting Type or
' CustomFormula changes the current format object in place and writes it back through the settings
' property. Listeners are then notified the same way.
Imports System.Collections.Generic
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline

Namespace PowerPoint.CrossReferencing.ViewModels
Public Class OptionsViewModel
    Inherits NotifyPropertyChangedBase
    Implements ICrossReferenceFormatProvider

#Region "Members"

    ''' <summary>
    ''' Selects whether the section or the slide format is current. It must stay unchanged between
    ''' reading the format and writing it back.
    ''' </summary>
    Private _isCurrentNodeASection As Boolean
    Private ReadOnly _userSettings As UserSettings = UserSettings.Instance
    Private ReadOnly _slideSampleFormulas As IEnumerable(Of String)
    Private ReadOnly _sectionSampleFormulas As IEnumerable(Of String)

#End Region

#Region "Events"

    Public Event Changed(format As CrossReferenceFormat) Implements ICrossReferenceFormatProvider.Changed

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns the object held by the settings. The setters below change it directly, then pass it
    ''' to SetAndSerializeCrossReferenceFormat.
    ''' </summary>
    Private ReadOnly Property CrossReferenceFormat As CrossReferenceFormat
        Get
            Return If(_isCurrentNodeASection, _userSettings.SectionCrossReferenceFormat, _userSettings.SlideCrossReferenceFormat)
        End Get
    End Property

    ''' <summary>
    ''' Assigns through the matching UserSettings property, so that property's setter runs on every
    ''' edit. Afterwards every binding is refreshed and Changed is raised, in that order.
    ''' </summary>
    Private Sub SetAndSerializeCrossReferenceFormat(value As CrossReferenceFormat)
        If _isCurrentNodeASection Then
            _userSettings.SectionCrossReferenceFormat = value
        Else
            _userSettings.SlideCrossReferenceFormat = value
        End If

        NotifyAllPropertiesChanged()

        RaiseEvent Changed(value)
    End Sub

    Public ReadOnly Property DisplayOptions As String = Messages.CrossReferencing.DisplayOptions
    Public ReadOnly Property Name As String = Messages.CrossReferencing.Name
    Public ReadOnly Property SectionNumber As String = Messages.CrossReferencing.SectionNumber
    Public ReadOnly Property SlideNumber As String = Messages.CrossReferencing.SlideNumber
    Public ReadOnly Property Custom As String = Messages.CrossReferencing.Custom

    Public ReadOnly Property CustomTooltip As String
        Get
            Return If(_isCurrentNodeASection, Messages.CrossReferencing.SectionCustomTooltip, Messages.CrossReferencing.SlideCustomTooltip)
        End Get
    End Property

    Public Property Type As CrossReferenceFormatType
        Get
            Return CrossReferenceFormat.Type
        End Get
        Set(value As CrossReferenceFormatType)
            ' Changes the current format first, then hands the same instance back so it is stored
            ' and announced.
            CrossReferenceFormat.Type = value
            SetAndSerializeCrossReferenceFormat(CrossReferenceFormat)
        End Set
    End Property

    Public Property CustomFormula As String
        Get
            Return CrossReferenceFormat.CustomFormula
        End Get
        Set(value As String)
            CrossReferenceFormat.CustomFormula = value

            SetAndSerializeCrossReferenceFormat(CrossReferenceFormat)
        End Set
    End Property

    Public ReadOnly Property SampleExpressions As IEnumerable(Of String)
        Get
            Return If(_isCurrentNodeASection, _sectionSampleFormulas, _slideSampleFormulas)
        End Get
    End Property

    ''' <summary>
    ''' Shows the section flag. Setting it switches which format is edited but announces only this
    ''' property, so Type, CustomFormula, CustomTooltip and SampleExpressions keep stale values
    ''' until the next full refresh.
    ''' </summary>
    Public Property IsNumberRadioButtonVisible As Boolean
        Get
            Return _isCurrentNodeASection
        End Get
        Set(value As Boolean)
            If value = _isCurrentNodeASection Then
                Return
            End If
            _isCurrentNodeASection = value

            NotifyPropertyChanged("IsNumberRadioButtonVisible")
        End Set
    End Property

    ''' <summary>
    ''' Only UpdateRadioButtons changes this, through the private setter. Equal values raise no
    ''' notification.
    ''' </summary>
    Private _isEnabled As Boolean
    Public Property IsEnabled As Boolean
        Get
            Return _isEnabled
        End Get
        Private Set(value As Boolean)
            If value = _isEnabled Then
                Return
            End If
            _isEnabled = value

            NotifyPropertyChanged("IsEnabled")
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Both sample lists are built once. Until the outline first reports a selection, the slide
    ''' format and samples apply and IsEnabled is False.
    ''' </summary>
    Public Sub New(outline As OutlineViewModel)
        _sectionSampleFormulas = CreateSectionSampleFormulas()
        _slideSampleFormulas = CreateSlideSampleFormulas()

        AddHandler outline.CrossReferenceSelectionChanged, AddressOf UpdateRadioButtons
    End Sub

    ''' <summary>
    ''' The "#"-prefixed tokens go in literally. For example, the second entry becomes "#Name p.
    ''' #SlideNumber".
    ''' </summary>
    Private Shared Function CreateSlideSampleFormulas() As List(Of String)
        Dim slideSampleFormulas = New List(Of String)

        slideSampleFormulas.Add(String.Format("Slide {0}", "#SlideNumber"))
        slideSampleFormulas.Add(String.Format("{0} p. {1}", "#Name", "#SlideNumber"))
        slideSampleFormulas.Add(String.Format("{0} page {1}", "#Name", "#SlideNumber"))

        Return slideSampleFormulas
    End Function

    ''' <summary>
    ''' Same pattern for sections. For example, the second entry becomes "Section #SectionNumber
    ''' (#Name)".
    ''' </summary>
    Private Shared Function CreateSectionSampleFormulas() As List(Of String)
        Dim sampleExpressions = New List(Of String)

        sampleExpressions.Add(String.Format("Section {0}", "#SectionNumber"))
        sampleExpressions.Add(String.Format("Section {0} ({1})", "#SectionNumber", "#Name"))
        sampleExpressions.Add(String.Format("{0} (page {1})", "#SectionNumber", "#SlideNumber"))

        Return sampleExpressions
    End Function

    Private Sub UpdateRadioButtons(node As Nodes.CrossReferenceNodeViewModel, canBeInserted As Boolean)
        ' A null node or an empty SectionNumber means slide mode, while a SectionNumber such as
        ' "2" means section mode.
        _isCurrentNodeASection = Not String.IsNullOrEmpty(node?.SectionNumber)
        IsEnabled = canBeInserted

        NotifyAllPropertiesChanged()

        ' Raised even when nothing changed, so listeners always see the format that matches the
        ' new selection.
        RaiseEvent Changed(CrossReferenceFormat)
    End Sub

End Class
End Namespace
