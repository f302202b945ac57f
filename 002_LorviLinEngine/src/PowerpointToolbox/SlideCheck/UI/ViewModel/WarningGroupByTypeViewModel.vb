' Accordion group that collects the warnings of one type. It stores the type text as its title,
' and the constructor maps that text onto one boolean flag per known warning type. Because the
' sibling sequence is typed to by-type groups, opening one collapses only other by-type groups.
Imports System.Collections.Generic
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.UI.Commands

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
    Friend Class WarningGroupByTypeViewModel
        Inherits WarningGroupBaseViewModel

        ''' <summary>
        ''' At most one of these flags is set. A warning type text matching no case leaves all of
        ''' them False.
        ''' </summary>
        Public ReadOnly Property IsDoubleSpace As Boolean
        Public ReadOnly Property IsEmptyPlaceHolders As Boolean
        Public ReadOnly Property IsMisalignedShapes As Boolean
        Public ReadOnly Property IsPunctuationSpacing As Boolean
        Public ReadOnly Property IsOutdatedContent As Boolean
        Public ReadOnly Property IsHighlightedText As Boolean
        Public ReadOnly Property IsFontDeviatesFromLayout As Boolean
        Public ReadOnly Property IsNonCompliantFont As Boolean
        Public ReadOnly Property Title As String
        Public ReadOnly Property Description As String

        Public Sub New(warningList As List(Of WarningViewModel), warningType As String, descriptionText As String, group As IEnumerable(Of WarningGroupByTypeViewModel))
            MyBase.New(warningList, group)
            Me._Description = descriptionText
            Me._Title = warningType

            ' Matches the incoming text against the localized message constants, so warningType
            ' must be exactly one of those strings for any flag to be set.
            Select Case warningType
                Case Messages.PowerPoint.SlideCheck.WarningType.EmptyPlaceholder
                    _IsEmptyPlaceHolders = True
                Case Messages.PowerPoint.SlideCheck.WarningType.DoubleSpace
                    _IsDoubleSpace = True
                ' Outdated library shapes and outdated library slides share one flag.
                Case Messages.PowerPoint.SlideCheck.WarningType.LibraryShapeOutdated, Messages.PowerPoint.SlideCheck.WarningType.LibrarySlidesOutdated
                    _IsOutdatedContent = True
                Case Messages.PowerPoint.SlideCheck.WarningType.PunctuationSpace
                    _IsPunctuationSpacing = True
                Case Messages.PowerPoint.SlideCheck.WarningType.ShapeAlignment
                    _IsMisalignedShapes = True
                Case Messages.PowerPoint.SlideCheck.WarningType.HighlightedText
                    _IsHighlightedText = True
                Case Messages.PowerPoint.SlideCheck.WarningType.FontDeviatesFromLayout
                    _IsFontDeviatesFromLayout = True
                Case Messages.PowerPoint.SlideCheck.WarningType.NonCompliantFont
                    _IsNonCompliantFont = True
            End Select
        End Sub
    End Class
End Namespace
