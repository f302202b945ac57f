' Picks which side of a hierarchical pair to take, either as the item itself or as its name.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Enums

Namespace PowerPoint.TemplateWizard.ContentProviders
    Public Enum HierarchicalPairItemSelection
        TakeMain
        TakeSub
        TakeMainName
        TakeSubName
    End Enum
End Namespace
