' Maps each listed storage interface to the concrete class Newtonsoft.Json should build when it
' meets that interface in stored content JSON, since an interface cannot be instantiated.
' CreateContract lets the base resolver build the normal contract. Then, for an exact match on one
' of the interfaces, it attaches a ConverterBuilder that creates the matching concrete class, and
' the converter's base class fills the new object from the JSON. The deserializer keeps one
' instance of this resolver in its shared serializer.
Imports Newtonsoft.Json.Converters
Imports Newtonsoft.Json.Serialization
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Sheet
Imports LorviLin.Engine.LibraryV2.Storage.Excel.SheetDeck
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Workbook
Imports LorviLin.Engine.LibraryV2.Storage.JsonFile
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.DynamicTemplate
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Shape
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Engine.LibraryV2.Storage.Word.Range

Namespace LibraryV2.Storage.StoredContent.Deserialization
    Public Class StoredContentContractResolver
        Inherits DefaultContractResolver

        ''' <summary>
        ''' The comparisons use Is on the exact Type, so only a declared type equal to one of these
        ''' interfaces gets a converter, and concrete types and any other interface keep the plain
        ''' contract. The order of the branches does not matter, because IPowerpointStoredShape and
        ''' IStoredShape are told apart by identity rather than by inheritance.
        ''' </summary>
        Protected Overrides Function CreateContract(ByVal objectType As Type) As JsonContract
            Dim contract = MyBase.CreateContract(objectType)

            If objectType Is GetType(IPowerpointStoredShape) Then
                contract.Converter = New ConverterBuilder(Of IPowerpointStoredShape, PowerpointStoredShape)()
            ElseIf objectType Is GetType(IStoredShape) Then
                contract.Converter = New ConverterBuilder(Of IStoredShape, StoredShape)()
            ElseIf objectType Is GetType(IStoredSlide) Then
                contract.Converter = New ConverterBuilder(Of IStoredSlide, StoredSlide)()
            ElseIf objectType Is GetType(IStoredSlideDeck) Then
                contract.Converter = New ConverterBuilder(Of IStoredSlideDeck, StoredSlideDeck)()
            ElseIf objectType Is GetType(IStoredDynamicTemplate) Then
                contract.Converter = New ConverterBuilder(Of IStoredDynamicTemplate, StoredDynamicTemplate)()
            ElseIf objectType Is GetType(IStoredWorkbook) Then
                contract.Converter = New ConverterBuilder(Of IStoredWorkbook, StoredWorkbook)()
            ElseIf objectType Is GetType(IStoredSheet) Then
                contract.Converter = New ConverterBuilder(Of IStoredSheet, StoredSheet)()
            ElseIf objectType Is GetType(IStoredSheetDeck) Then
                contract.Converter = New ConverterBuilder(Of IStoredSheetDeck, StoredSheetDeck)()
            ElseIf objectType Is GetType(IStoredDocument) Then
                contract.Converter = New ConverterBuilder(Of IStoredDocument, StoredDocument)()
            ElseIf objectType Is GetType(IStoredRange) Then
                contract.Converter = New ConverterBuilder(Of IStoredRange, StoredRange)()
            ElseIf objectType Is GetType(IStoredJsonFile) Then
                contract.Converter = New ConverterBuilder(Of IStoredJsonFile, StoredJsonFile)()
            ElseIf objectType Is GetType(IStoredSuggestionSlideDeck) Then
                contract.Converter = New ConverterBuilder(Of IStoredSuggestionSlideDeck, StoredSuggestionSlideDeck)()
            End If

            Return contract
        End Function

        ''' <summary>
        ''' The constraint makes the compiler check that TConcreteType has a parameterless
        ''' constructor and implements TFromInterface. CustomCreationConverter calls Create to get
        ''' an empty instance and then populates its properties from the JSON.
        ''' </summary>
        Private Class ConverterBuilder(Of TFromInterface, TConcreteType As {New, TFromInterface})
            Inherits CustomCreationConverter(Of TFromInterface)

            Public Overrides Function Create(ByVal objectType As Type) As TFromInterface
                Return DirectCast(Activator.CreateInstance(Of TConcreteType)(), TFromInterface)
            End Function
        End Class
    End Class
End Namespace
