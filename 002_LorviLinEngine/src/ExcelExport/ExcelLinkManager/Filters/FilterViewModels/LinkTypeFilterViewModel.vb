' Filter option for one kind of link, which may cover several export types. The first type chosen
' sets the localized label and the id. The full set of types goes to the LinkTypeFilter it builds.
Imports System.ComponentModel
Imports LorviLin.Common

Namespace ExcelExport.ExcelLinkManager.Filters.FilterViewModels
    Public Class LinkTypeFilterViewModel
        Inherits BaseFilterViewModel

        ''' <summary>
        ''' The first type passed in; it stands for the whole group.
        ''' </summary>
        Public ReadOnly Property LinkTypeToDisplay As ImportExcel.ExportTypes
        Private ReadOnly _types As ImportExcel.ExportTypes()

        ''' <summary>
        ''' At least one type is required: with none, First throws InvalidOperationException here.
        ''' Passing Chart and ChartObject together makes one "chart" option that matches both.
        ''' </summary>
        Public Sub New(ParamArray types As ImportExcel.ExportTypes())
            _types = types
            LinkTypeToDisplay = _types.First
        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                ' Only the first type picks the label, so Chart and ChartObject share one text.
                Select Case _types.First
                    Case ImportExcel.ExportTypes.CellContent
                        Return Language.ExcelCommonMessages.ExcelLinkManager.TextType

                    Case ImportExcel.ExportTypes.Chart, ImportExcel.ExportTypes.ChartObject
                        Return Language.ExcelCommonMessages.ExcelLinkManager.ChartType

                    Case ImportExcel.ExportTypes.Range
                        Return Language.ExcelCommonMessages.ExcelLinkManager.TableType

                    Case ImportExcel.ExportTypes.RangeContent
                        Return Language.ExcelCommonMessages.ExcelLinkManager.PowerPointTableType

                    Case Else
                        ' A first type outside the four handled cases fails when the name is read,
                        ' not when the option is built.
                        Throw New InvalidEnumArgumentException(NameOf(_types), _types.First, GetType(ImportExcel.ExportTypes))
                End Select

            End Get
        End Property


        Public Overrides Function GetFilter() As IFilter
            ' ToArray hands the filter its own copy, so the filter does not share this option's
            ' array.
            Return New LinkTypeFilter(_types.ToArray)
        End Function

        ''' <summary>
        ''' Built from the first type only, so two options that share a first type but differ in
        ''' later types get the same id.
        ''' </summary>
        Public Overrides Function GetId() As String
            Return _types.First.ToString()
        End Function

        Public Overrides Function CompareTo(otherObj As Object) As Integer
            Dim other = TryCast(otherObj, LinkTypeFilterViewModel)
            If other Is Nothing Then Return 1
            ' Sorted by localized label, so the order of link types can change with the UI
            ' language.
            Return Name.CompareTo(other.Name)
        End Function
    End Class
End Namespace
