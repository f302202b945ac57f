' Adds a title to table-of-contents and divider slides that the base drawing leaves without one.
' After the base ShapeDAL fills a slide, the override formats a temporary title shape at a fixed
' position and writes the title text taken from the options. Three constants set that position and
' height. The same Top and Left values are used to find an existing title, so a slide that already
' has a shape at exactly those coordinates keeps it untouched. The algorithm class supplies only
' identity text and passes its DAL objects to the base constructor.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Namespace PowerpointToolbox.TOCV3.CustomAlgo

    Public Class ObmeniaCompatibilityShapeDAL
        Inherits ShapeDAL

        ''' <summary>
        ''' These are the title position and height in points. Top and Left also serve as the
        ''' signature that TitleShapeAlreadyExists searches for.
        ''' </summary>
        Const titleTop As Single = 71.50008
        Const titleLeft As Single = 24.510473
        Const titleHeigth As Single = 22.75

        Public Sub New(ByVal presentationAsTocItem As IPresentationAsTocItem)
            MyBase.New(presentationAsTocItem)
        End Sub


        Protected Overrides Sub FillSlideWithTocItems(ByVal slide As MsPowerPoint.Slide, ByRef itemsToInsert As List(Of TocItem), ByVal algoShapes As AlgoShapesWrapper, ByVal options As TocContentOptions, ByVal currentItem As TocItem, ByVal drawCurrentOnTwoColumns As Boolean, ForceTwoColumnDraw As Boolean)
            ' The base filling runs first, and the title is styled only afterwards. It is styled
            ' only when no shape on the slide already sits at the title coordinates.
            MyBase.FillSlideWithTocItems(slide, itemsToInsert, algoShapes, options, currentItem, drawCurrentOnTwoColumns, ForceTwoColumnDraw)

            If Not TitleShapeAlreadyExists(slide) Then
                With algoShapes.TemporaryShapes("SECTIONTITLE")
                    .Top = titleTop
                    .Left = titleLeft
                    ' Autosize and word wrap are turned off so that the fixed height and
                    ' single-line layout set here hold whatever the text length.
                    .TextFrame.AutoSize = MsPowerPoint.PpAutoSize.ppAutoSizeNone
                    .TextFrame.WordWrap = MsoTriState.msoFalse
                    .Height = titleHeigth
                    .TextFrame.MarginTop = 0
                    .TextFrame.MarginRight = 0
                    .TextFrame.MarginLeft = 0
                    .TextFrame.MarginBottom = 0
                    .TextFrame.VerticalAnchor = MsoVerticalAnchor.msoAnchorMiddle
                    .TextFrame.TextRange.Font.Bold = MsoTriState.msoTrue
                    ' The text is written after all formatting, so it takes on the bold font and
                    ' zero margins.
                    .TextFrame.TextRange.Text = GetSlideTitleText(currentItem, options)
                End With
            End If
        End Sub

        ''' <summary>
        ''' Chooses the title by item. Nothing means a table-of-contents slide, a Section item gives
        ''' the section divider title, and any other item type falls back to the subsection divider
        ''' title.
        ''' </summary>
        Private Function GetSlideTitleText(currentItem As TocItem, options As TocContentOptions) As String
            If currentItem Is Nothing Then
                Return options.TocSlidesOptions.SlideTitle
            Else
                If (currentItem.Type = TocItem.TocItemType.Section) Then
                    Return options.SectionSlideOptions.SlideTitle
                Else
                    Return options.SubSectionSlideOptions.SlideTitle
                End If
            End If
        End Function

        ''' <summary>
        ''' Matches only when Top and Left are exactly equal as Single values, so a shape moved by a
        ''' fraction of a point is not recognized. Size and text are not checked, and the first
        ''' match ends the scan.
        ''' </summary>
        Private Function TitleShapeAlreadyExists(ByVal sli As MsPowerPoint.Slide) As Boolean
            For Each sh As MsPowerPoint.Shape In sli.Shapes
                If sh.Top = titleTop AndAlso sh.Left = titleLeft Then Return True
            Next
            Return False
        End Function
    End Class


    Public Class TocAlgoObmeniaCompatibility
        Inherits TOCalgorithm

        Public Const AlgoUID As String = "TocAlgoObmeniaCompatibility"


        Public Overrides ReadOnly Property UID As String
            Get
                Return AlgoUID
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return "Obmenia (compatibility with V1)"
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Differences with the base algorithm : " & Environment.NewLine &
                    "Hack to create the title of the divider and toc on a V1 pres (on which no layout exists with a title and no other placeholder) "
            End Get
        End Property


        ''' <summary>
        ''' The DAL objects are passed to the base unchanged, so the caller decides which ShapeDAL,
        ''' such as the compatibility one, is used.
        ''' </summary>
        Public Sub New(reminderShapesDAL As ReminderShapesDAL, slideDAL As SlideDAL, shapeDAL As ShapeDAL)
            MyBase.New(reminderShapesDAL, slideDAL, shapeDAL)
        End Sub

    End Class

End Namespace
