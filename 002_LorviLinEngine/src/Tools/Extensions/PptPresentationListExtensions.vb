Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for PowerPoint <see cref="Presentation"/>: its masters and layouts, with or
    ''' without the agenda (table of contents) storage master.
    ''' </summary>
    Public Module PptPresentationListExtensions

        Private Function IsTocDesign(design As Design) As Boolean
            Return design.Name = TocShapes.TocStorageSlideMasterName
        End Function

        ''' <summary>
        ''' The designs that store the agenda layouts.
        ''' </summary>
        <Extension>
        Public Function TocDesigns(presentation As Presentation) As List(Of Design)
            Return presentation.DesignsList().Where(AddressOf IsTocDesign).ToList()
        End Function

        ''' <summary>
        ''' The master that stores the agenda layouts, or Nothing when the presentation has none.
        ''' </summary>
        <Extension>
        Public Function TocMaster(presentation As Presentation) As Master
            Return presentation.TocDesigns().FirstOrDefault()?.SlideMaster
        End Function

        <Extension>
        Public Function IsAgendaSetUp(presentation As Presentation) As Boolean
            Return presentation.TocMaster() IsNot Nothing
        End Function

        ''' <summary>
        ''' The layouts of the agenda master; Nothing when the presentation has none.
        ''' </summary>
        <Extension>
        Public Function GetTocLayouts(presentation As Presentation) As CustomLayouts
            Return presentation.TocMaster()?.CustomLayouts
        End Function

        <Extension>
        Public Function MastersList(presentation As Presentation, excludeTocMaster As Boolean) As List(Of Master)
            Return presentation.DesignsList().
                Where(Function(design) Not (excludeTocMaster AndAlso IsTocDesign(design))).
                Select(Function(design) design.SlideMaster).ToList()
        End Function

        <Extension>
        Public Function LayoutsList(presentation As Presentation, Optional excludeTocLayouts As Boolean = False) As List(Of CustomLayout)
            Return presentation.MastersList(excludeTocLayouts).SelectMany(Function(master) master.LayoutsList()).ToList()
        End Function

        ''' <summary>
        ''' The layout of that name, taken from <paramref name="preferredMaster"/> when it has one,
        ''' else from the first master that has one; Nothing when none has.
        ''' </summary>
        <Extension>
        Public Function GetLayoutByName(presentation As Presentation, layoutName As String, Optional preferredMaster As Master = Nothing) As CustomLayout
            If preferredMaster IsNot Nothing Then
                Dim fromPreferred = preferredMaster.LayoutsList().FirstOrDefault(Function(layout) layout.Name = layoutName)
                If fromPreferred IsNot Nothing Then Return fromPreferred
            End If
            Return presentation.LayoutsList().FirstOrDefault(Function(layout) layout.Name = layoutName)
        End Function

        ''' <summary>
        ''' Activates the first window of the presentation, trying again up to
        ''' <paramref name="retries"/> times; False when it could not be activated.
        ''' </summary>
        <Extension>
        Public Function TryActivate(presentation As Presentation, retries As Integer) As Boolean
            For attempt As Integer = 0 To retries
                Try
                    If presentation.Windows.Count = 0 Then Return False
                    presentation.Windows(1).Activate()
                    Return True
                Catch ex As Exception
                    Threading.Thread.Sleep(100)
                End Try
            Next
            Return False
        End Function

        <Extension>
        Public Function DesignsExceptToc(presentation As Presentation) As List(Of Design)
            Return presentation.DesignsList().Where(Function(design) Not IsTocDesign(design)).ToList()
        End Function

        ''' <summary>
        ''' The design of that name, or Nothing when the presentation has none.
        ''' </summary>
        <Extension>
        Public Function TryGetDesignByName(presentation As Presentation, designName As String) As Design
            Return presentation.DesignsList().FirstOrDefault(Function(design) design.Name = designName)
        End Function

        <Extension>
        Public Function LastLayoutOfFirstMaster(presentation As Presentation) As CustomLayout
            Return presentation.Designs(1).SlideMaster.LayoutsList().Last()
        End Function

        ''' <summary>
        ''' The shapes of every slide, slide after slide.
        ''' </summary>
        <Extension>
        Public Function SlidesShapeList(presentation As Presentation) As List(Of Shape)
            Return presentation.SlideList().SelectMany(Function(slide) slide.ShapeList()).ToList()
        End Function

    End Module
End Namespace
