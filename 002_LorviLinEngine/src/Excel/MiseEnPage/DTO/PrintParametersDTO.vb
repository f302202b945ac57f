' Converts page-setup settings between ExcelToolbox's PrintParameters and immutable snapshots of
' them that can be serialized to JSON. PrintPictureDTO does the same for each of the six header
' and footer pictures. CreateFrom copies a live PrintParameters into a PrintParametersDTO and
' hands each picture slot to PrintPictureDTO.CreateFrom. ToPrintParameters goes the other way,
' rebuilding a fresh PrintParameters and calling ToPrintPicture for each picture. A null source
' yields Nothing, and an empty picture slot stays Nothing in both directions, so a round trip
' keeps absent pictures absent.
Imports Newtonsoft.Json

Namespace Excel.MiseEnPage.DTO
    ''' <summary>
    ''' All properties are get-only, so an instance cannot change once built. A deserializer can
    ''' fill it only through the JsonConstructor, whose parameter names must keep matching the
    ''' property names.
    ''' </summary>
    <Common.Attributes.SerializedIn("StyleLibraryPersistence", Common.Attributes.Method.Json, "")>
    <Serializable>
    Public Class PrintParametersDTO

        ''' <summary>
        ''' The six margins are copied as raw Double values, with no range check or unit conversion
        ''' in either direction.
        ''' </summary>
        Public ReadOnly Property BottomMargin As Double
        Public ReadOnly Property TopMargin As Double
        Public ReadOnly Property HeaderMargin As Double
        Public ReadOnly Property FooterMargin As Double
        Public ReadOnly Property LeftMargin As Double
        Public ReadOnly Property RightMargin As Double
        ''' <summary>
        ''' Header and footer texts pass through unchanged, including Nothing or empty strings.
        ''' </summary>
        Public ReadOnly Property CenterFooter As String
        Public ReadOnly Property CenterHeader As String
        Public ReadOnly Property LeftFooter As String
        Public ReadOnly Property LeftHeader As String
        Public ReadOnly Property RightHeader As String
        Public ReadOnly Property RightFooter As String
        ''' <summary>
        ''' Any picture slot may be Nothing, meaning no picture is set for that header or footer
        ''' position.
        ''' </summary>
        Public ReadOnly Property CenterFooterPicture As PrintPictureDTO
        Public ReadOnly Property LeftFooterPicture As PrintPictureDTO
        Public ReadOnly Property LeftHeaderPicture As PrintPictureDTO
        Public ReadOnly Property RightFooterPicture As PrintPictureDTO
        Public ReadOnly Property CenterHeaderPicture As PrintPictureDTO
        Public ReadOnly Property RightHeaderPicture As PrintPictureDTO

        ''' <summary>
        ''' Newtonsoft.Json calls this constructor when deserializing and matches each parameter to
        ''' a JSON property by name, ignoring case. Renaming a parameter without its property would
        ''' leave that value at its default.
        ''' </summary>
        <JsonConstructor>
        Public Sub New(bottomMargin As Double, topMargin As Double, headerMargin As Double, footerMargin As Double, leftMargin As Double, rightMargin As Double, centerFooter As String, centerHeader As String, leftFooter As String, leftHeader As String, rightHeader As String, rightFooter As String, centerFooterPicture As PrintPictureDTO, leftFooterPicture As PrintPictureDTO, leftHeaderPicture As PrintPictureDTO, rightFooterPicture As PrintPictureDTO, centerHeaderPicture As PrintPictureDTO, rightHeaderPicture As PrintPictureDTO)
            Me.BottomMargin = bottomMargin
            Me.TopMargin = topMargin
            Me.HeaderMargin = headerMargin
            Me.FooterMargin = footerMargin
            Me.LeftMargin = leftMargin
            Me.RightMargin = rightMargin
            Me.CenterFooter = centerFooter
            Me.CenterHeader = centerHeader
            Me.LeftFooter = leftFooter
            Me.LeftHeader = leftHeader
            Me.RightHeader = rightHeader
            Me.RightFooter = rightFooter
            Me.CenterFooterPicture = centerFooterPicture
            Me.LeftFooterPicture = leftFooterPicture
            Me.LeftHeaderPicture = leftHeaderPicture
            Me.RightFooterPicture = rightFooterPicture
            Me.CenterHeaderPicture = centerHeaderPicture
            Me.RightHeaderPicture = rightHeaderPicture
        End Sub

        ''' <summary>
        ''' Builds a fresh PrintParameters on each call by setting its properties one by one; no
        ''' instance is cached or shared between calls.
        ''' </summary>
        Public Function ToPrintParameters() As ExcelToolbox.Formatting.PrintParameters
            Dim t As New ExcelToolbox.Formatting.PrintParameters
            t.BottomMargin = Me.BottomMargin
            t.TopMargin = Me.TopMargin
            t.HeaderMargin = Me.HeaderMargin
            t.FooterMargin = Me.FooterMargin
            t.LeftMargin = Me.LeftMargin
            t.RightMargin = Me.RightMargin
            t.CenterFooter = Me.CenterFooter
            t.CenterHeader = Me.CenterHeader
            t.LeftFooter = Me.LeftFooter
            t.LeftHeader = Me.LeftHeader
            t.RightHeader = Me.RightHeader
            t.RightFooter = Me.RightFooter
            ' The null-conditional call leaves a picture Nothing when its slot is empty instead of
            ' throwing. For example, a DTO with only LeftHeaderPicture set yields five Nothing
            ' pictures and one converted PrintPicture.
            t.CenterFooterPicture = Me.CenterFooterPicture?.ToPrintPicture()
            t.LeftFooterPicture = Me.LeftFooterPicture?.ToPrintPicture()
            t.LeftHeaderPicture = Me.LeftHeaderPicture?.ToPrintPicture()
            t.RightFooterPicture = Me.RightFooterPicture?.ToPrintPicture()
            t.CenterHeaderPicture = Me.CenterHeaderPicture?.ToPrintPicture()
            t.RightHeaderPicture = Me.RightHeaderPicture?.ToPrintPicture()
            Return t
        End Function

        ''' <summary>
        ''' Maps Nothing to Nothing rather than throwing. The arguments below are positional, and
        ''' many neighbours share a type, so they must follow the constructor's parameter order
        ''' exactly: swapping TopMargin with BottomMargin, or two header strings, would still
        ''' compile.
        ''' </summary>
        Public Shared Function CreateFrom(printParameters As ExcelToolbox.Formatting.PrintParameters) As PrintParametersDTO
            If printParameters Is Nothing Then Return Nothing
            Return New PrintParametersDTO(
                printParameters.BottomMargin,
                printParameters.TopMargin,
                printParameters.HeaderMargin,
                printParameters.FooterMargin,
                printParameters.LeftMargin,
                printParameters.RightMargin,
                printParameters.CenterFooter,
                printParameters.CenterHeader,
                printParameters.LeftFooter,
                printParameters.LeftHeader,
                printParameters.RightHeader,
                printParameters.RightFooter,
                PrintPictureDTO.CreateFrom(printParameters.CenterFooterPicture),
                PrintPictureDTO.CreateFrom(printParameters.LeftFooterPicture),
                PrintPictureDTO.CreateFrom(printParameters.LeftHeaderPicture),
                PrintPictureDTO.CreateFrom(printParameters.RightFooterPicture),
                PrintPictureDTO.CreateFrom(printParameters.CenterHeaderPicture),
                PrintPictureDTO.CreateFrom(printParameters.RightHeaderPicture))
        End Function
    End Class

    ''' <summary>
    ''' Holds a picture's file name plus its width and height as Single values. Like its parent, it
    ''' is immutable and built only through its constructor.
    ''' </summary>
    <Common.Attributes.SerializedIn("StyleLibraryPersistence", Common.Attributes.Method.Json, "")>
    <Serializable>
    Public Class PrintPictureDTO
        Public ReadOnly Property Height As Single
        Public ReadOnly Property Width As Single
        Public ReadOnly Property FileName As String

        ''' <summary>
        ''' The parameter order (file name, width, height) differs from the property declaration
        ''' order, which does not matter for JSON because Newtonsoft binds by name.
        ''' </summary>
        <JsonConstructor>
        Public Sub New(fileName As String, width As Single, height As Single)
            Me.FileName = fileName
            Me.Width = width
            Me.Height = height
        End Sub

        ''' <summary>
        ''' Produces a new PrintPicture with the three values copied through an object initializer;
        ''' the file name is copied as a plain string and is not resolved or checked.
        ''' </summary>
        Public Function ToPrintPicture() As ExcelToolbox.Formatting.PrintParameters.PrintPicture
            Return New ExcelToolbox.Formatting.PrintParameters.PrintPicture With {.FileName = Me.FileName, .Height = Me.Height, .Width = Me.Width}
        End Function

        ''' <summary>
        ''' Returning Nothing for Nothing is what lets PrintParametersDTO.CreateFrom pass every
        ''' picture slot through without null checks of its own.
        ''' </summary>
        Public Shared Function CreateFrom(printPicture As ExcelToolbox.Formatting.PrintParameters.PrintPicture) As PrintPictureDTO
            If printPicture Is Nothing Then Return Nothing
            Return New PrintPictureDTO(printPicture.FileName, printPicture.Width, printPicture.Height)
        End Function
    End Class
End Namespace
