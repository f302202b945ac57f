' Declares creating a LinkViewModel from a link with its slide, given the parent tree node.
Imports System.ComponentModel
Imports LorviLin.Common.Collections
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager.LinkItem
Public Interface ILinkFactory

    Function Create(link As LinkWithAssociatedSlide, parentNode As ITreeNode(Of ICollectionView)) As LinkViewModel

End Interface
End Namespace
