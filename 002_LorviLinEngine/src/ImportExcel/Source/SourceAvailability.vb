' Holds the outcome of checking whether an import source can be used, pairing a reason code with
' short and long user messages. Only the Available reason counts as usable.
Imports LorviLin.Common.Language

Namespace ImportExcel.Source
Public Class SourceAvailability
    Public Sub New(availabilityType As SourceAvailabilityType)
        [Type] = availabilityType
    End Sub

    Public ReadOnly Property IsOk As Boolean
        Get
            Return [Type] = SourceAvailabilityType.Available
        End Get
    End Property

    Public ReadOnly Property UserFriendlyTextShort As String
        Get
            ' Each failure reason maps to its short message; Available and any unlisted value
            ' yield an empty string.
            Select Case [Type]
                Case SourceAvailabilityType.SourceSheetProtected
                    Return Messages.Instance.ExcelWordPptLink.WrongExcelSelection.SourceShProtectedShort
                Case SourceAvailabilityType.SourceWbFinal
                    Return Messages.Instance.ExcelWordPptLink.WrongExcelSelection.ExcelWbUnavailableShort
                Case SourceAvailabilityType.SourceIsHidden
                    Return Messages.Instance.ExcelWordPptLink.WrongExcelSelection.SourceIsHiddenShort
                Case SourceAvailabilityType.SourceChartIsGrouped
                    Return Messages.Instance.ExcelWordPptLink.WrongExcelSelection.CannotUpdateFromGroupedChartShort
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public ReadOnly Property UserFriendlyText As String
        Get
            ' Same mapping as UserFriendlyTextShort, with the full-length message for each reason.
            Select Case [Type]
                Case SourceAvailabilityType.SourceSheetProtected
                    Return Messages.Instance.ExcelWordPptLink.WrongExcelSelection.SourceShProtected
                Case SourceAvailabilityType.SourceWbFinal
                    Return Messages.Instance.ExcelWordPptLink.WrongExcelSelection.ExcelWbUnavailable
                Case SourceAvailabilityType.SourceIsHidden
                    Return Messages.Instance.ExcelWordPptLink.WrongExcelSelection.SourceIsHidden
                Case SourceAvailabilityType.SourceChartIsGrouped
                    Return Messages.Instance.ExcelWordPptLink.WrongExcelSelection.CannotUpdateFromGroupedChart
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Set once in the constructor; IsOk and both message properties derive from it.
    ''' </summary>
    Public ReadOnly [Type] As SourceAvailabilityType

    Public Enum SourceAvailabilityType
        ''' <summary>
        ''' First member, so it is the zero value and the default of an unset
        ''' SourceAvailabilityType.
        ''' </summary>
        Available
        SourceSheetProtected
        SourceWbFinal
        SourceIsHidden
        SourceChartIsGrouped
    End Enum
End Class
End Namespace
