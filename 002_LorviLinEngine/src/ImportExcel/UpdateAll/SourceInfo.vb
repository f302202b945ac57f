Imports LorviLin.Engine.ImportExcel.Source
Imports System.Collections.ObjectModel
Imports LorviLin.Engine.ImportExcel.Charts
Imports LorviLin.Engine.ImportExcel.Tables
Imports LorviLin.Engine.ImportExcel.Maps
Imports LorviLin.Engine.ImportExcel.Others

Namespace ImportExcel.UpdateAll
    ''' <summary>
    ''' One entry per import source, holding its workbook, sheet and element name, whether it is
    ''' outdated, and the scope it is shown at. Equality compares every field, so the empty fields
    ''' left by a wider scope take part too.
    ''' </summary>
    Public Structure SourceInfo
        Public Sub New(wbPath As String, sheetName As String, chartName As String, isOutdated As Boolean, scope As SourceScope)
            Me.WbPath = wbPath
            Me.SheetName = sheetName
            Me.ChartName = chartName
            Me.IsOutdated = isOutdated
            Me.Scope = scope
        End Sub

        Public ReadOnly Property WbPath As String
        Public ReadOnly Property SheetName As String
        Public ReadOnly Property ChartName As String
        Public ReadOnly Property IsOutdated As Boolean
        Public ReadOnly Property Scope As SourceScope
        Public Enum SourceScope
            Workbook
            WorkSheet
            SheetElement
        End Enum

        Public Shared Function Create(potentialSources As IEnumerable(Of IImportSource), lastExportDate As Date) As ReadOnlyCollection(Of SourceInfo)
            ' Only the values are kept. The caller gets one entry per distinct source, without the
            ' source itself.
            Return New ReadOnlyCollection(Of SourceInfo)(CreateImportSourceToSourceInfo(potentialSources, lastExportDate).Values.ToList)
        End Function

        ''' <summary>
        '''     Creates a dictionary of importSource to SourceInfo
        ''' </summary>
        Public Shared Function CreateImportSourceToSourceInfo(potentialSources As IEnumerable(Of IImportSource), lastExportDate As Date) As Dictionary(Of IImportSource, SourceInfo)

            ' Different source scopes
            ' -
            '  our potentialSources are the IImportSource with the smallest scope 
            '  that can be updated

            ' 1) With single source that can be updated
            ' source scope is Wb, WbFullPath = potentialSource.Wb.Path and potentialSource.Wb.Name
            '   -> IsOutdated <=> potentialSource.isOutdated
            '
            ' 2) With single source in a worksheet that can be updated
            ' source scope is WorkSheet, SheetName = potentialSource.SheetName
            '   -> IsOutdated <=> potentialSource.isOutdated

            ' 3) With different sources that can be updated
            ' source scope is SheetElement, 
            ' Name = potentialSource.Name
            ' IsOutdated <=> potentialSource.isOutdated
            ' Key = potentialSource
            
            ' we use the dictionary method to create a dictionary of IImportSource to SourceInfo 
            ' the key is the importSource itself, the values are the SourceInfo we want to create



            ' 1)  single source that can be updated

            Dim groupsByWbPathAndName As List(Of IGrouping(Of String, IImportSource)) = potentialSources.GroupBy(
                Function(potentialSource As IImportSource) potentialSource.Wb.Path & potentialSource.Wb.Name,
                Function(potentialSource As IImportSource) potentialSource).ToList


            '1) Get the groups filter them if they have only one source model
            Dim groupsWithWb As List(Of IGrouping(Of String, IImportSource)) = (From group As IGrouping(Of String, IImportSource) In groupsByWbPathAndName
                                                      Where group.Count = 1).ToList

            'Bring the groups with more than one source model, to next levels
            Dim groupsToProcess As IEnumerable(Of IGrouping(Of String, IImportSource)) = groupsByWbPathAndName.Except(groupsWithWb)

            ' 2) Group the rest by wbPath & SheetName
            Dim groupsByWbPathAndSheet As List(Of IGrouping(Of String, IImportSource)) = groupsToProcess.SelectMany(
                                                                                             Function(group As IGrouping(Of String, IImportSource)) As IEnumerable(Of IImportSource)
                                                                                                 ' Flattens the groups back to single sources, so
                                                                                                 ' they can be regrouped by sheet.
                                                                                                 Return (group)
                                                                                             End Function
                                                                                        ).GroupBy(
                                              Function(potentialSource As IImportSource) potentialSource.Wb.Path & potentialSource.Wb.Name & potentialSource.SheetName,
                                              Function(potentialSource As IImportSource) potentialSource).ToList

            ' 2), do it again but specified the remaining list sheets
            Dim groupsWithWorkSheet As List(Of IGrouping(Of String, IImportSource)) = (From group As IGrouping(Of String, IImportSource) In groupsByWbPathAndSheet
                                                           Where group.Count = 1).ToList
            ' 3) The rest keeps the element scope
            Dim groupsToProcess2 As List(Of IGrouping(Of String, IImportSource)) = groupsByWbPathAndSheet.Except(groupsWithWorkSheet).ToList
            
            
            ' A source alone in its workbook is named by the workbook only. For example, with D
            ' alone in book X, A on Sheet1 of book Y, and B and C on Sheet2 of Y: D gets Workbook
            ' scope, A gets WorkSheet scope, and B and C get SheetElement scope.
            Dim importSourceToSourceInfoWb = From group As IGrouping(Of String, IImportSource) In groupsWithWb
                                             From importSource As IImportSource In group
                                             Select GetImportSourceSourceInfoPair(importSource, SourceScope.Workbook, lastExportDate)

            ' A source alone on its sheet, inside a workbook holding several, is named by workbook
            ' and sheet.
            Dim importSourceToSourceInfoSheet = From group As IGrouping(Of String, IImportSource) In groupsWithWorkSheet
                                                From importSource As IImportSource In group
                                                Select GetImportSourceSourceInfoPair(importSource, SourceScope.WorkSheet, lastExportDate)
            
            ' Sources sharing both workbook and sheet keep the element name. If the same source
            ' instance is passed twice, it lands here, since its groups never count one.
            Dim importSourceToSourceInfoElement = From group As IGrouping(Of String, IImportSource) In groupsToProcess2
                                                  From importSource As IImportSource In group
                                                  Select GetImportSourceSourceInfoPair(importSource, SourceScope.SheetElement, lastExportDate)


            'Returns the dictionary of importSource to SourceInfos
            Dim ImportSourceToSourceInfos As IEnumerable(Of KeyValuePair(Of IImportSource, SourceInfo)) =
                importSourceToSourceInfoWb.Union(importSourceToSourceInfoSheet).Union(importSourceToSourceInfoElement)

            ' Each source falls into exactly one of the three sets, so keys do not clash. Union
            ' has already merged identical pairs from a repeated instance.
            Return ImportSourceToSourceInfos.ToDictionary(Function(pair As KeyValuePair(Of IImportSource, SourceInfo)) As IImportSource
                                                              Return pair.Key
                                                          End Function,
                                                              Function(pair As KeyValuePair(Of IImportSource, SourceInfo)) As SourceInfo
                                                                  Return pair.Value
                                                              End Function)
        End Function


        ''' <summary>
        ''' Pairs the source with its info, so the three scope sets can be merged and keyed by
        ''' source.
        ''' </summary>
        Private Shared Function GetImportSourceSourceInfoPair(importSource As IImportSource, scope As SourceScope, lastExportDate As Date) As KeyValuePair(Of IImportSource, SourceInfo)
            Dim info As SourceInfo = Create(importSource, lastExportDate, scope)
            Return New KeyValuePair(Of IImportSource, SourceInfo)(importSource, info)
        End Function
        
        ''' <summary>
        ''' The scope decides which fields are filled. Fields wider than the scope stay empty, so
        ''' the same source compares differently at different scopes.
        ''' </summary>
        Private Shared Function Create(source As IImportSource, lastExportDate As Date, scope As SourceScope) As SourceInfo
            Dim wbFullPath As String = source.Wb.Path & source.Wb.Name
            Dim sheet As String = String.Empty
            Dim elementName As String = String.Empty
            If scope = SourceScope.WorkSheet Then sheet = source.SheetName
            If scope = SourceScope.SheetElement Then
                sheet = source.SheetName
                elementName = source.Name
            End If

            ' Strictly earlier counts as outdated. An export at exactly lastExportDate is not.
            Dim outdated As Boolean = (source.LastExportTime < lastExportDate)
            Return New SourceInfo(wbFullPath, sheet, elementName, outdated, scope)
        End Function

        ''' <summary>
        ''' Order is ignored. Each entry need only appear somewhere in the other collection, so
        ''' repeated entries are not matched one to one. Null collections are not handled and throw.
        ''' </summary>
        Public Shared Function AreEqual(potentialSourcesInfo As ICollection(Of SourceInfo), otherPotentialSourcesInfo As ICollection(Of SourceInfo)) As Boolean
            Return (potentialSourcesInfo.Count = otherPotentialSourcesInfo.Count) AndAlso potentialSourcesInfo.All(Function(sourceX As SourceInfo) otherPotentialSourcesInfo.Contains(sourceX))
        End Function
    End Structure
End Namespace
