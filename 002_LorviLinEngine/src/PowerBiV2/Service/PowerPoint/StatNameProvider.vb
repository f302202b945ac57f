Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Model.Tag
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Stats.Tracking

Namespace PowerBiV2.Service.PowerPoint
    ''' <summary>
    ''' The usage statistics of Power BI links in PowerPoint.
    ''' </summary>
    Public Class StatNameProvider
        Implements IStatNameProvider

        Public Function GetImportStat(type As LinkType) As LorviLinActions? Implements IStatNameProvider.GetImportStat
            Select Case type
                Case LinkType.Visual
                    Return LorviLinActions.PPTExportSingleVisualPBI
                Case LinkType.Page
                    Return LorviLinActions.PPTExportPagePBI
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Function GetImportLanguageStat() As LorviLinActions Implements IStatNameProvider.GetImportLanguageStat
            Return LorviLinActions.PPTImportPBIotherLanguage
        End Function

        Public Function GetUpdateStat() As LorviLinActions Implements IStatNameProvider.GetUpdateStat
            Return LorviLinActions.PPTUpdatePbiVisual
        End Function

        Public Function GetEditSlicerStat(slicerType As SlicerType) As LorviLinActions? Implements IStatNameProvider.GetEditSlicerStat
            Select Case slicerType
                Case SlicerType.Basic
                    Return LorviLinActions.PPTEditandUpdateBasicSlicerPBI
                Case SlicerType.DateInterval
                    Return LorviLinActions.PPTEditandUpdateDateSlicerPBI
                Case SlicerType.Hierarchical
                    Return LorviLinActions.PPTEditandUpdateHierachicalSlicerPBI
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Function GetRefreshStat() As LorviLinActions Implements IStatNameProvider.GetRefreshStat
            Return LorviLinActions.PPTImportRefreshPBIreport
        End Function
    End Class
End Namespace
