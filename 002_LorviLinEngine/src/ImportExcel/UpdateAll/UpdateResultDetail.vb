' Records the outcome of updating one link: the result code, the source workbook's friendly name
' and path, the sheet, the candidate sources and the previous link ID. The SourceAvailability
' setter keeps Result consistent by switching it to SingleSourceUnavailable whenever an
' availability that is not OK is assigned. The constructor also goes through that setter when it
' assigns an Available value. UserFriendlyTextShort turns the result into a short localized
' message and delegates to the availability object for the unavailable case.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ImportExcel.Helpers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ImportExcel.UpdateAll
Public Class UpdateResultDetail

    Friend Result As UpdateResult
    Friend ReadOnly SourceWbName As String
    Friend ReadOnly SourceWbPath As String
    Friend ReadOnly SourceSheetName As String

    Public Property UpdatedLink As ILorviLinLink
    Public ReadOnly Property PotentialSourcesInfo As ReadOnlyCollection(Of SourceInfo)
    Public ReadOnly Property OldLinkId As String
    Private _sourceAvailability As SourceAvailability

    Friend Property SourceAvailability As SourceAvailability
        Get
            Return _sourceAvailability
        End Get
        Set(value As SourceAvailability)
            ' The setter never sets Result back, so after an availability that is not OK, Result
            ' stays SingleSourceUnavailable even if an OK availability is assigned later.
            If Not value.IsOk Then Result = UpdateResult.SingleSourceUnavailable
            _sourceAvailability = value
        End Set
    End Property

    Friend Sub New(res As UpdateResult, sourceWb As MsExcel.Workbook, sheetName As String,
                    sourcesInfo As ReadOnlyCollection(Of SourceInfo), linkId As String)
        Result = res
        ' With no workbook, the name and path stay Nothing.
        If sourceWb IsNot Nothing Then
            SourceWbName = FileSystemProxy.GetFriendlyName(sourceWb)
            SourceWbPath = FileSystemProxy.GetFriendlyFullPath(sourceWb)
        End If

        SourceSheetName = sheetName
        PotentialSourcesInfo = sourcesInfo
        _OldLinkId = linkId

        SourceAvailability = New SourceAvailability(SourceAvailability.SourceAvailabilityType.Available)
    End Sub

    Friend ReadOnly Property UserFriendlyTextShort As String
        Get
            Select Case Result
                Case UpdateResult.DateConflict
                    Return Messages.Instance.ExcelWordPptLink.UpdateResults.DateConflictShort
                Case UpdateResult.MultipleSourcesConflict
                    Return Messages.Instance.ExcelWordPptLink.UpdateResults.MultipleSourceConflictShort
                Case UpdateResult.NoSource
                    Return Messages.Instance.ExcelWordPptLink.UpdateResults.NoSourceShort
                Case UpdateResult.AuthorLockingInWord
                    Return Messages.Instance.ExcelWordPptLink.UpdateResults.AuthorLockingShort
                Case UpdateResult.SingleSourceUnavailable
                    Return SourceAvailability.UserFriendlyTextShort
                Case UpdateResult.UnsupportedStoryType
                    Return Messages.Instance.ExcelWordPptLink.UpdateResults.UnsupportedStoryTypeShort
                Case UpdateResult.Ok
                    Return ""
                ' Any other result value raises InvalidEnumArgumentException instead of returning
                ' text.
                Case Else
                    Throw New InvalidEnumArgumentException("Result")
            End Select
        End Get
    End Property
End Class
End Namespace
