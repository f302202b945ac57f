' Exposes the recoloring scope for binding together with its localized labels. The scope property
' stores nothing itself: reads and writes pass straight through to the settings object given at
' construction.
Namespace PowerPoint.ConversionTools.RecoloringTool
    Public Class ScopePanelViewModel
        Private ReadOnly _recoloringSettings As IRecoloringSettings

        Public Sub New(recoloringSettings As IRecoloringSettings)
            _recoloringSettings = recoloringSettings
        End Sub

        Public ReadOnly Property ApplyChangesTo As String
            Get
                Return Common.Language.Messages.PowerPoint.RecoloringTool.ApplyChangesTo
            End Get
        End Property

        ''' <summary>
        ''' Setting this writes IRecoloringSettings.Scope immediately, so any code reading that
        ''' settings object sees the new scope on its next access.
        ''' </summary>
        Public Property RecoloringToolScope As RecoloringToolScope
            Get
                Return _recoloringSettings.Scope
            End Get
            Set(value As RecoloringToolScope)
                _recoloringSettings.Scope = value
            End Set
        End Property

        Public ReadOnly Property WholePresentation As String
            Get
                Return Common.Language.Messages.PowerPoint.RecoloringTool.WholePresentation
            End Get
        End Property

        Public ReadOnly Property Selection As String
            Get
                Return Common.Language.Messages.PowerPoint.RecoloringTool.Selection
            End Get
        End Property

        Public ReadOnly Property SelectionToolTip As String
            Get
                Return Common.Language.Messages.PowerPoint.RecoloringTool.SelectionToolTip
            End Get
        End Property
    End Class
End Namespace
