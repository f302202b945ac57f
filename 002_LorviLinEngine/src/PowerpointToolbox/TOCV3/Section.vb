Imports LorviLin.Engine.Tools.UI.CustomTreeView
Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' Object that has a name, a level and it's a title slide
    ''' </summary>
    Public Class Section
        Inherits TocItem
        Implements ITocItem

        Protected OUID As Integer ' Reference Id
        ''' <summary>
        ''' String that contains the original text in the section title shape
        ''' </summary>
        Public ContentString As String
        ''' <summary>
        ''' Position of the section in the ppt, 1 being the first slide
        ''' </summary>
        Public SectionNumber As Integer
        Public SectionNumberString As String

        Private ReadOnly Property ITocItem_SectionNumber As Integer Implements ITocItem.SectionNumber
            Get
                ' Unnumbered sections report 0 here, whatever their stored SectionNumber is.
                Return If(IsNumbered, SectionNumber, 0)
            End Get
        End Property

        Public Property IsNumbered As Boolean
        Public IsAppendix As Boolean

        Public ReadOnly Property UID() As Integer
            Get
                Return OUID
            End Get
        End Property

        Public ReadOnly Property TypeAndNumberAndName As String
            Get
                ' The three parts are joined by single spaces, so an empty SectionNumberString
                ' leaves a double space.
                Return $"{TypeForDisplay} {SectionNumberString} {Name}"
            End Get
        End Property

        Protected Overridable ReadOnly Property TypeForDisplay As String = Common.Language.Messages.PowerPoint.Toc.Section

        Public Sub New(sectionId As Integer, slideIndex As Integer)
            OUID = sectionId
            currentSlideIndex = slideIndex
            Children = New List(Of Item)
            Level = 1
            Type = TocItemType.Section
            IsNumbered = True
            IsAppendix = False
        End Sub

        ''' <summary>
        ''' Pads only single-digit numbers: SectionNumber 7 with SectionNumberString "7" gives "07",
        ''' and 12 stays "12". The test reads SectionNumber but the output uses SectionNumberString,
        ''' so the two must agree.
        ''' </summary>
        Public Function GetSectionNumberWithZeroIfNeeded(zeroBeforeSecNum As Boolean) As String
            Return (If(zeroBeforeSecNum AndAlso SectionNumber < 10, "0", "")) & SectionNumberString
        End Function
    End Class
End Namespace
