Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Model.Tag
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Stats.Tracking

Namespace PowerBiV2.Service.PowerPoint
    ''' <summary>
    ''' The usage statistics of Power BI links in PowerPoint: the actions named with the PPT prefix
    ''' (Word's provider gives the same actions with its own prefix).
    ''' </summary>
    Public Class StatNameProvider
        Implements IStatNameProvider

        Private ReadOnly _applicationPrefix As String

        Public Sub New()
            Me.New("PPT")
        End Sub

        Protected Sub New(applicationPrefix As String)
            _applicationPrefix = applicationPrefix
        End Sub

        Private Function Action(name As String) As LorviLinActions
            Return DirectCast([Enum].Parse(GetType(LorviLinActions), _applicationPrefix & name), LorviLinActions)
        End Function

        Public Function GetImportStat(type As LinkType) As LorviLinActions? Implements IStatNameProvider.GetImportStat
            Select Case type
                Case LinkType.Visual
                    Return Action("ExportSingleVisualPBI")
                Case LinkType.Page
                    Return Action("ExportPagePBI")
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Function GetImportLanguageStat() As LorviLinActions Implements IStatNameProvider.GetImportLanguageStat
            Return Action("ImportPBIotherLanguage")
        End Function

        Public Function GetUpdateStat() As LorviLinActions Implements IStatNameProvider.GetUpdateStat
            Return Action("UpdatePbiVisual")
        End Function

        Public Function GetEditSlicerStat(slicerType As SlicerType) As LorviLinActions? Implements IStatNameProvider.GetEditSlicerStat
            Select Case slicerType
                Case SlicerType.Basic
                    Return Action("EditandUpdateBasicSlicerPBI")
                Case SlicerType.DateInterval
                    Return Action("EditandUpdateDateSlicerPBI")
                Case SlicerType.Hierarchical
                    Return Action("EditandUpdateHierachicalSlicerPBI")
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Function GetRefreshStat() As LorviLinActions Implements IStatNameProvider.GetRefreshStat
            Return Action("ImportRefreshPBIreport")
        End Function
    End Class
End Namespace
