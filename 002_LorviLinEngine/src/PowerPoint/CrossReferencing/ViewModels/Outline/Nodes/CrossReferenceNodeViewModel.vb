' Turns a table of contents tree into outline nodes. The base constructor fills a node's number,
' kind flags and slide id from its item, then builds the whole subtree at once through
' CreateNodes, which picks a view-model class for each kind of item. The four subclasses differ
' only in type, so ReferenceableSlideProvider can tell them apart. OtherPresentationViewModel is a
' childless node for another presentation; its command brings that presentation's window forward
' in normal view.
Imports System.Windows.Input
Imports LorviLin.Engine.PowerpointToolbox
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline.Nodes

Namespace PowerPoint.CrossReferencing.ViewModels.Outline.Nodes
    Partial Public Class CrossReferenceNodeViewModel
        Inherits NodeViewModel

        Public ReadOnly Property SlideID As Integer

        Public ReadOnly Property SectionNumber As String

        Public ReadOnly Property IsSubsection As Boolean

        Public ReadOnly Property IsSection As Boolean

        ''' <summary>
        ''' A node of the table of contents: a section or subsection shows its number before its
        ''' name; its children are the items under it.
        ''' </summary>
        Protected Sub New(item As PowerpointToolbox.TOCV3.ITocItem, parent As NodeViewModel, outlineInfo As OutlineInfo)
            ' Items that are not a TocItem get no name and, further down, slide id 0. Every node
            ' built here is selectable.
            MyBase.New(TryCast(item, PowerpointToolbox.TOCV3.TocItem)?.Name, parent, outlineInfo, NodeIdentifier.From(item), True)
            Dim tocItem = TryCast(item, PowerpointToolbox.TOCV3.TocItem)
            SlideID = If(tocItem Is Nothing, 0, tocItem.SlideId)
            IsSubsection = TypeOf item Is PowerpointToolbox.TOCV3.SubSection
            ' Subsections are excluded here so that IsSection and IsSubsection are never both
            ' true.
            IsSection = TypeOf item Is PowerpointToolbox.TOCV3.Section AndAlso Not IsSubsection
            ' Items that are not a Section, such as plain slides, get an empty number, so they
            ' show no qualifier before their name.
            SectionNumber = If(TryCast(item, PowerpointToolbox.TOCV3.Section)?.SectionNumberString, String.Empty)
            QualifierBeforeName = SectionNumber
            ' Children are built last, after the base constructor has set Parent and restored
            ' selection, so a child that restores its own selection can flag this already existing
            ' node as its ancestor.
            Children = CreateNodes(item, Me, outlineInfo)
        End Sub

        ''' <summary>The nodes of the items under a table of contents item, by kind of item.</summary>
        Public Shared Function CreateNodes(item As PowerpointToolbox.TOCV3.ITocItem, parent As NodeViewModel, outlineInfo As OutlineInfo) As IReadOnlyList(Of NodeViewModel)
            Return item.Children.Select(Function(child) CreateNode(child, parent, outlineInfo)).ToList()
        End Function

        ''' <summary>
        ''' SubSection is tested before Section, so a subsection is never built as a section even if
        ''' it also counts as one. Any item matching none of the three kinds becomes a
        ''' SlideViewModel.
        ''' </summary>
        Private Shared Function CreateNode(item As PowerpointToolbox.TOCV3.ITocItem, parent As NodeViewModel, outlineInfo As OutlineInfo) As NodeViewModel
            If TypeOf item Is PowerpointToolbox.TOCV3.SubSection Then Return New SubsectionViewModel(item, parent, outlineInfo)
            If TypeOf item Is PowerpointToolbox.TOCV3.Section Then Return New SectionViewModel(item, parent, outlineInfo)
            If TypeOf item Is PowerpointToolbox.TOCV3.TocSlide Then Return New TocSlideViewModel(item, parent, outlineInfo)
            Return New SlideViewModel(item, parent, outlineInfo)
        End Function
    End Class

    Public Class SlideViewModel
        Inherits CrossReferenceNodeViewModel

        Public Sub New(item As PowerpointToolbox.TOCV3.ITocItem, parent As NodeViewModel, outlineInfo As OutlineInfo)
            MyBase.New(item, parent, outlineInfo)
        End Sub
    End Class


    Public Class SectionViewModel
        Inherits CrossReferenceNodeViewModel

        Public Sub New(item As PowerpointToolbox.TOCV3.ITocItem, parent As NodeViewModel, outlineInfo As OutlineInfo)
            MyBase.New(item, parent, outlineInfo)
        End Sub
    End Class


    Public Class SubsectionViewModel
        Inherits CrossReferenceNodeViewModel

        Public Sub New(item As PowerpointToolbox.TOCV3.ITocItem, parent As NodeViewModel, outlineInfo As OutlineInfo)
            MyBase.New(item, parent, outlineInfo)
        End Sub
    End Class

    Public Class TocSlideViewModel
        Inherits CrossReferenceNodeViewModel

        Public Sub New(item As PowerpointToolbox.TOCV3.ITocItem, parent As NodeViewModel, outlineInfo As OutlineInfo)
            MyBase.New(item, parent, outlineInfo)
        End Sub
    End Class

    Public Class OtherPresentationViewModel
        Inherits NodeViewModel

        Private ReadOnly _presentation As Microsoft.Office.Interop.PowerPoint.Presentation

        Public Sub New(name As String, outlineInfo As OutlineInfo, parent As NodeViewModel, presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            MyBase.New(name, parent, outlineInfo, NodeIdentifier.From(presentation), True)
            ' With an empty qualifier and no children, this node is a leaf that only names the
            ' presentation.
            QualifierBeforeName = String.Empty
            Children = New List(Of NodeViewModel)
            _presentation = presentation
        End Sub

        Public ReadOnly Property DisplayPresentationCommand As ICommand
            Get
                Return New Tools.LorviLinTheme.Commands.EngineActionCommand(AddressOf DisplayPresentation, "", New PowerpointEngineCheckList(True, False))
            End Get
        End Property

        Private Sub DisplayPresentation()
            Dim presentationWindows = _presentation.Windows
            ' Does nothing when the presentation has no window, since there is nothing to
            ' activate.
            If presentationWindows.Count = 0 Then Return
            ' Office collections are indexed from 1, so this takes the first window. The view is
            ' switched to normal and the slide pane is activated before the window itself is
            ' brought forward.
            Dim window = _presentation.Windows(1)
            window.ViewType = Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal
            window.Panes(Microsoft.Office.Interop.PowerPoint.PpPaneType.ppPaneSlide).Activate()
            window.Activate()
        End Sub
    End Class
End Namespace
