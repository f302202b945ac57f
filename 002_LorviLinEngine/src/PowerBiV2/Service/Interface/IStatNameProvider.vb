' Maps actions to tracking stat names. The import and slicer-edit lookups return a nullable value,
' so a link or slicer type can lack a stat; the other lookups always return one.
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Model.Tag
Imports LorviLin.Stats.Tracking

Namespace PowerBiV2.Service.Interface
    Public Interface IStatNameProvider
        Function GetImportStat(type As LinkType) As LorviLinActions?
        Function GetImportLanguageStat() As LorviLinActions
        Function GetUpdateStat() As LorviLinActions
        Function GetEditSlicerStat(slicerType As SlicerType) As LorviLinActions?
        Function GetRefreshStat() As LorviLinActions
    End Interface
End Namespace
