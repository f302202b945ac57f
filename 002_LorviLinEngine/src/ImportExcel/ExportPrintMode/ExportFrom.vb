Imports System.Runtime.Serialization
Imports LorviLin.Common.Attributes

Namespace ImportExcel.ExportPrintMode

''' <summary>
''' Tag in pptx written to store the CellCoordinates (row index / col index) of a range of cells in a table are
''' </summary>
<SerializedIn("PowerPoint tags")>
Public Structure CellLocation
    ''' <summary>
    ''' Row index(starting from 1)
    ''' </summary>
    ''' <remarks>In the case of named range, it can be the rowIndex A-1 notation refers to (even if the named Range doesn't start from A1)</remarks>
    Public Row As Integer
    ''' <summary>
    ''' Column index starting from 1 ("A" referred column name is equivalent to index "1" )
    ''' </summary>
    ''' <remarks>In the case of named range, it can be the colIndex A-1 notation refers to (even if the named Range doesn't start from A1)</remarks>
    Public Column As Integer
End Structure

''' <summary>
''' This class is necessary to avoid PowerVB to throw Cannot find referenced type exception ...
''' </summary>
<SerializedIn("PowerPoint tags")>
Public Class SerializableTableTuple
    ''' <summary>
    ''' Item1 and Item2 mirror the Tuple member names, so both conversions below map field for
    ''' field.
    ''' </summary>
    Public Property Item1 As CellLocation
    Public Property Item2 As HyperlinksBackup

    ''' <summary>
    ''' Parameterless constructor so an empty instance can be created and then filled through Item1
    ''' and Item2.
    ''' </summary>
    Sub New()

    End Sub

    Sub New(v1 As CellLocation, v2 As HyperlinksBackup)
        Item1 = v1
        Item2 = v2
    End Sub

    ''' <summary>
    ''' Widening, so a Tuple can be passed where this class is expected without a cast. A Nothing
    ''' tuple throws on t.Item1. Item1 is a structure and is copied; Item2 stays the same
    ''' HyperlinksBackup reference.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal t As Tuple(Of CellLocation, HyperlinksBackup)) As SerializableTableTuple
        Return New SerializableTableTuple() With {.Item1 = t.Item1, .Item2 = t.Item2}
    End Operator

    ''' <summary>
    ''' Reverse widening conversion, so the stored object can be handed back to code that works with
    ''' the Tuple.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal t As SerializableTableTuple) As Tuple(Of CellLocation, HyperlinksBackup)
        Return Tuple.Create(t.Item1, t.Item2)
    End Operator

End Class

''' <summary>
''' Represent a hyperlink (only the bounds, we don t store the address)
''' </summary>
<Serializable>
<SerializedIn("PowerPoint tags")>
Public Class HyperlinkData
    ''' <summary>
    ''' Start index of the hyperlink
    ''' </summary>
    Public Start As Integer
    ''' <summary>
    ''' Text length of the hyperlink
    ''' </summary>
    Public Length As Integer
    ''' <summary>
    ''' ExportId that matches address the hyperlink is pointing to
    ''' </summary>
    Public ExportId As String

    ''' <summary>
    ''' OptionalField lets data that lacks this member still deserialize. Index is then 0 and
    ''' OriginalLinkContent is Nothing.
    ''' </summary>
    <OptionalField>
    Public Index As Integer = 0

    ''' <summary>
    ''' The type of HyperlinkData can be a table or a shape
    ''' In case the HyperlinkData is within a table there might be several fields having the same exportId
    ''' In this case, in order to distinguish the different fields, we store what we call the originalLinkContent which can be A-1 address or named range
    ''' and this Index can be used for collision, in case multiple fields has the same address
    ''' </summary>
    <OptionalField>
    Public OriginalLinkContent As String
End Class

''' <summary>
''' Represent all the links that are within a shape
''' </summary>
<Serializable>
<SerializedIn("PowerPoint tags")>
Public Class HyperlinksBackup
    ''' <summary>
    ''' The dynamic values inside a shape
    ''' </summary>
    Public OriginalContent As String
    ''' <summary>
    ''' The Hyperlinks that are whithin PPT shape
    ''' </summary>
    Public Hyperlinks As New List(Of HyperlinkData)
End Class
End Namespace
