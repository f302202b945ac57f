' Holds the identity of one library content item and writes it into a PowerPoint shape's tags. The
' tags record which item, content source and modification date produced the generated shape.
' Values are fixed at construction and copied out by AddTags.
Imports Microsoft.Office.Interop
Imports System.Globalization

Namespace LibraryV2.ContentSources
    Public Class ShapePersistentData
        Private ReadOnly _itemId As String
        Private ReadOnly _contentSourceName As String
        Private ReadOnly _contentSourcePath As String
        Private ReadOnly _modificationDate As Date
        Public ReadOnly ItemName As String

        Public Sub New(itemId As String, itemName As String, contentSourceName As String, contentSourcePath As String, modificationDate As Date)
            _itemId = itemId
            Me.ItemName = itemName
            _contentSourceName = contentSourceName
            _contentSourcePath = contentSourcePath
            _modificationDate = modificationDate
        End Sub

        Public Sub AddTags(shapeTags As MsPowerPoint.Tags)
            shapeTags.Add("LorviLin_Generated_Content_Item_ID", _itemId)
            shapeTags.Add("LorviLin_Generated_Content_Item_Name", Me.ItemName)
            shapeTags.Add("LorviLin_Generated_Content_Source_Name", _contentSourceName)
            shapeTags.Add("LorviLin_Generated_Content_Source_Path", _contentSourcePath)
            ' The date is formatted with the invariant culture, so the stored tag text does not
            ' depend on the user's regional settings.
            shapeTags.Add("LorviLin_Generated_Content_Item_Modification_Date", _modificationDate.ToString(CultureInfo.InvariantCulture))
        End Sub
    End Class

End Namespace
