' Abstract base for the selectable outline tree; a derived class supplies Roots. Nodes report
' selection through RaiseSelectionChanged. Any node raises SelectionChanged, and a cross-reference
' node also raises CrossReferenceSelectionChanged with whether it can be inserted.
Imports System.Collections.Generic
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline.Nodes
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.CrossReferencing.ViewModels.Outline
Public MustInherit Class OutlineViewModel
    Inherits NotifyPropertyChangedBase

#Region "Members"

    Protected ReadOnly TocProvider As ITocProvider
    Protected ReadOnly OutlineInfo As OutlineInfo

#End Region

#Region "Events"

    Public Event CrossReferenceSelectionChanged(node As CrossReferenceNodeViewModel, canBeInserted As Boolean)
    Public Event SelectionChanged(node As NodeViewModel)

#End Region

#Region "Properties"

    Public MustOverride ReadOnly Property Roots As IEnumerable(Of NodeViewModel)

#End Region

    Protected Sub New(provider As ITocProvider)
        Me.TocProvider = provider
        ' OutlineInfo receives this instance while the derived constructor has not yet run.
        OutlineInfo = New OutlineInfo(Me)
    End Sub

    ''' <summary>
    ''' Only raises a change for Roots, so bound views re-read the derived class's tree.
    ''' </summary>
    Public Sub Refresh()
        NotifyPropertyChanged("Roots")
    End Sub

#Region "Routed events"

    Public Sub RaiseSelectionChanged(node As NodeViewModel)
        If node Is Nothing Then
            Return
        End If
        RaiseEvent SelectionChanged(node)

        Dim crossReferenceNode = TryCast(node, CrossReferenceNodeViewModel)
        If crossReferenceNode Is Nothing Then Return
        ' Raised after the general event, and only for cross-reference nodes. A plain node leaves
        ' the options and insert state unchanged.
        RaiseEvent CrossReferenceSelectionChanged(crossReferenceNode, IsInsertable(crossReferenceNode))
    End Sub

    Private Function IsInsertable(node As CrossReferenceNodeViewModel) As Boolean
        If node Is Nothing Then Return False

        ' A node that is not a subsection can always be inserted. A subsection can be inserted
        ' only when the TOC provider reports that subsections have a slide.
        Return Not node.IsSubsection OrElse TocProvider.SubsectionsHaveSlide
    End Function

#End Region

End Class

End Namespace
