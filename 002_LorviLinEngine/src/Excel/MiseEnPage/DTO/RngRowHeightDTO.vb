' Stores a single row height as a DTO and converts it to and from RngRowHeight.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Excel.MiseEnPage.DTO.JsonConverter

Namespace Excel.MiseEnPage.DTO
<Serializable()>
<JsonConverter(GetType(NoConverter))>
<SerializedIn("StyleLibraryPersistence", Method.Json, "")>
Public Class RngRowHeightDTO
    Inherits RngFormatItemDTO
    Public ReadOnly Property MyRowHeight As Double

    <JsonConstructor()>
    Public Sub New(myRowHeight As Double)
        _MyRowHeight = myRowHeight
    End Sub

    ''' <summary>
    ''' Delegates to ToRngRowHeight, which lets callers holding this concrete DTO get a typed
    ''' RngRowHeight without a cast, while the base contract still returns RngFormatItem.
    ''' </summary>
    Public Overrides Function ToRngFormatItem() As RngFormatItem
        Return ToRngRowHeight()
    End Function

    Public Function ToRngRowHeight() As RngRowHeight
        Return New RngRowHeight(MyRowHeight)
    End Function

    ''' <summary>
    ''' A Nothing input gives Nothing. The height is copied unchanged, so no range check happens
    ''' here.
    ''' </summary>
    Public Shared Function CreateFrom(rngRowHeight As RngRowHeight) As RngRowHeightDTO
        If rngRowHeight Is Nothing Then
            Return Nothing
        End If
        Return New RngRowHeightDTO(rngRowHeight.MyRowHeight)
    End Function

    Public Overrides ReadOnly Property Type As RngFormatItemType = RngFormatItemType.RngRowHeight
End Class
End Namespace
