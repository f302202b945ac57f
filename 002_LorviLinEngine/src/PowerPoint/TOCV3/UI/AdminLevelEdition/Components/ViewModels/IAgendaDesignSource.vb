Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.DesignSources

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
Public Interface IAgendaDesignSource
    ReadOnly Property Name() As String
    ''' <summary>
    ''' Apply the design of the Design Source <paramref name="destinationPresentationAsTocItem"/>
    ''' </summary>
    Sub ApplyAgendaDesign(destinationPresentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem)
    ''' <summary>
    ''' IsReachable reports whether the source can be used; ApplyAgendaDesign returns nothing that
    ''' signals failure.
    ''' </summary>
    Function IsReachable() As Boolean
End Interface
End Namespace
