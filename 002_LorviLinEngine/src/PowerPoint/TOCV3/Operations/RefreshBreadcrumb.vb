' Redraws breadcrumbs across the presentation. Execute always removes the existing breadcrumbs
' first, then inserts new ones only when the breadcrumb state is Active. Before inserting, it
' builds a context provider from the OthersSections shape options and from whether the shape texts
' contain script variables. It also checks whether the agenda has subsections, and it layers a
' text replacer that may be scripted and may trim titles. Every read of a breadcrumb shape goes
' through the uiDispatcher.
Imports System.ComponentModel
Imports LorviLin.Common
Imports LorviLin.Engine.PowerPoint.TOCV3.Breadcrumb
Imports LorviLin.Engine.PowerPoint.TOCV3.Breadcrumb.Context
Imports LorviLin.Engine.PowerPoint.TOCV3.Breadcrumb.Context.BreadcrumbTextReplacers
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Breadcrumb
Imports LorviLin.Engine.Tools.Scripting

Namespace PowerPoint.TOCV3.Operations

Public Class RefreshBreadcrumb
    Implements IAgendaOperation

    Private ReadOnly _presentationAsTocItem As IPresentationAsTocItem
    Private ReadOnly _tocShapes As TocShapes

    Public ReadOnly Property Label As String Implements IAgendaOperation.Label
        Get
            Return Language.Messages.PowerPoint.Toc.Refresh.UpdatingBreadcrumbs
        End Get
    End Property

    Public Sub New(presentationAsTocItem As IPresentationAsTocItem, tocShapes As TocShapes)
        Me._presentationAsTocItem = presentationAsTocItem
        Me._tocShapes = tocShapes
    End Sub

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher, Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        ' Runs on every refresh, so when breadcrumbs are not Active this call alone leaves the
        ' slides with no breadcrumbs.
        uiDispatcher.Dispatch(Sub() BreadcrumbInserter.RemoveBreadcrumb(_presentationAsTocItem))
        If _tocShapes.BreadcrumbState = BreadcrumbStates.Active Then
            Dim contextProvider = GetBreadcrumbContextProvider(uiDispatcher)
            Dim inserter = New BreadcrumbInserter(_presentationAsTocItem, _tocShapes.BreadcrumbShapes, uiDispatcher, statusDisplay, contextProvider)
            inserter.Insert()
        End If
    End Sub

    ''' <summary>
    ''' Options are read only from the OthersSections shape; the CurrentSection shape affects only
    ''' the script check.
    ''' </summary>
    Private Function GetBreadcrumbContextProvider(uiDispatcher As Tools.Async.IThreadDispatcher) As IBreadcrumbContextProvider
        Dim othersSectionsShape = _tocShapes.BreadcrumbShapes(BreadcrumbShapeType.OthersSections)
        Dim options = uiDispatcher.Dispatch(Function() othersSectionsShape.Options)
        Dim trimTitles = options.TrimTitles
        Dim useScripts = ShouldUseScripts(uiDispatcher)
        Dim breadcrumbForSubsections = IsBreadcrumbForSubsections(options)
        Dim breadcrumbTextReplacer = GetBreadcrumbTextReplacer(trimTitles, useScripts, breadcrumbForSubsections)
        ' A section provider is used unless IsBreadcrumbForSubsections returned True. The same
        ' flag also chose the scripting context, so the two always agree.
        If breadcrumbForSubsections = False Then
            Return New SectionBreadcrumbContextProvider(_presentationAsTocItem, breadcrumbTextReplacer)
        End If

        Dim subsectionBreadcrumbContextProvider = New SubsectionBreadcrumbContextProvider(_presentationAsTocItem, breadcrumbTextReplacer)
        Return subsectionBreadcrumbContextProvider
    End Function

    ''' <summary>
    ''' Returns True only when the presentation has at least one subsection, with or without a
    ''' divider, and the display mode is not SectionsOnly. For example, with no subsections the
    ''' result is False whatever the mode.
    ''' </summary>
    Private Function IsBreadcrumbForSubsections(breadcrumbOptions As PowerpointToolbox.TOCV3.Breadcrumb.BreadcrumbOptions) As Boolean
        Dim agendaHasSubsections = _presentationAsTocItem.SubSectionsWithDivider.Any() _
                                   OrElse _presentationAsTocItem.SubSectionsWithoutDivider.Any()
        Dim breadcrumbDisplayOnlySections = breadcrumbOptions.DisplayMode = BreadcrumbDisplayMode.SectionsOnly
        Return agendaHasSubsections AndAlso Not breadcrumbDisplayOnlySections
    End Function

    ''' <summary>
    ''' Both texts are read through the dispatcher and then tested together, current section first.
    ''' When no script variable pattern matches, the legacy replacer is used.
    ''' </summary>
    Private Function ShouldUseScripts(uiDispatcher As Tools.Async.IThreadDispatcher) As Boolean
        Dim textOfOtherSections = uiDispatcher.Dispatch(Function() _tocShapes.BreadcrumbShapes(BreadcrumbShapeType.OthersSections).Text)
        Dim textOfCurrentSection = uiDispatcher.Dispatch(Function() _tocShapes.BreadcrumbShapes(BreadcrumbShapeType.CurrentSection).Text)
        Return ScriptingTool.TextVariableRegex.IsMatch(textOfCurrentSection & textOfOtherSections)
    End Function

    ''' <summary>
    ''' Builds the replacer in layers. For example, trimTitles True with useScripts False gives
    ''' WithTextTrimming(LegacyBreadcrumbTextReplacer). When both are True, trimming wraps the
    ''' scripted replacer.
    ''' </summary>
    Private Function GetBreadcrumbTextReplacer(trimTitles As Boolean, useScripts As Boolean, breadcrumbForSubsections As Boolean
                                              ) As IBreadcrumbTextReplacer

        Dim breadcrumbTextReplacer As IBreadcrumbTextReplacer
        If Not useScripts Then
            breadcrumbTextReplacer = New LegacyBreadcrumbTextReplacer
        Else
            ' The ZeroBeforeSecNum option is the same value that
            ' SetZeroBeforeSectionNumberViewModel reads and writes.
            Dim tool = New ScriptingTool(_presentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.ZeroBeforeSecNum)
            breadcrumbTextReplacer = New ScriptedBreadcrumbTextReplacer(tool,
                                                                        GetScriptingToolContextProvider(breadcrumbForSubsections))
        End If

        If trimTitles Then
            breadcrumbTextReplacer = New WithTextTrimming(breadcrumbTextReplacer)
        End If
        Return breadcrumbTextReplacer
    End Function

    ''' <summary>
    ''' Picks the scripting context that matches the section or subsection mode chosen in
    ''' GetBreadcrumbContextProvider.
    ''' </summary>
    Private Shared Function GetScriptingToolContextProvider(breadcrumbForSubsections As Boolean) As IScriptingToolContextProvider
        If breadcrumbForSubsections Then
            Return New BreadcrumbTextReplacers.SubsectionScriptingToolContextProvider
        Else
            Return New BreadcrumbTextReplacers.SectionScriptingToolContextProvider
        End If
    End Function
End Class

End Namespace
