Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Model.Tag
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Stats.Tracking

Namespace PowerBiV2.Service.Word
    ''' <summary>
    ''' The usage statistics of Power BI links in Word.
    ''' </summary>
    Public Class StatNameProvider
        Implements IStatNameProvider

        Public Function GetImportStat(type As LinkType) As LorviLinActions? Implements IStatNameProvider.GetImportStat
            Select Case type
                Case LinkType.Visual
                    Return LorviLinActions.WRDExportSingleVisualPBI
                Case LinkType.Page
                    Return LorviLinActions.WRDExportPagePBI
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Function GetImportLanguageStat() As LorviLinActions Implements IStatNameProvider.GetImportLanguageStat
            Return LorviLinActions.WRDImportPBIotherLanguage
        End Function

        Public Function GetUpdateStat() As LorviLinActions Implements IStatNameProvider.GetUpdateStat
            Return LorviLinActions.WRDUpdatePbiVisual
        End Function

        Public Function GetEditSlicerStat(slicerType As SlicerType) As LorviLinActions? Implements IStatNameProvider.GetEditSlicerStat
            Select Case slicerType
                Case SlicerType.Basic
                    Return LorviLinActions.WRDEditandUpdateBasicSlicerPBI
                Case SlicerType.DateInterval
                    Return LorviLinActions.WRDEditandUpdateDateSlicerPBI
                Case SlicerType.Hierarchical
                    Return LorviLinActions.WRDEditandUpdateHierachicalSlicerPBI
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Function GetRefreshStat() As LorviLinActions Implements IStatNameProvider.GetRefreshStat
            Return LorviLinActions.WRDImportRefreshPBIreport
        End Function
    End Class
End Namespace
