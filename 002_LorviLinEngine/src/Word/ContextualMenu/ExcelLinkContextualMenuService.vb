' Keeps the list of open Excel-link contextual menus and announces each creation and deletion
' through events. Opening is allowed only when the feature manager reports an integrator. Before
' adding the new menu it deletes every existing one, so exactly one menu remains afterwards.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Excel.Hooks
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.WindowsAPI
Imports LorviLin.Engine.Word.ContextualMenu.Event
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Word.ContextualMenu.ExcelLink
Imports ContextualMenu = LorviLin.Engine.Word.ContextualMenu

Namespace Word.ContextualMenu
  Public Class ExcelLinkContextualMenuService
    Private ReadOnly _excelLinkContextualMenus As List(Of ExcelLinkContextualMenu) = New List(Of ExcelLinkContextualMenu)

    Public Event Created(excelLinkContextualMenu As ExcelLinkContextualMenu)
    Public Event Deleted(excelLinkContextualMenu As ExcelLinkContextualMenu)

    Public Sub OpenContextualMenu(pastedElement As PastedShapeWrapper.IPastedInlineElement)
      If Not FeatureManager.GetInstance().IsIntegrator() Then
        Exit Sub
      End If

      ClearAll()

      Dim excelLinkContextualMenu As New ExcelLinkContextualMenu(pastedElement)
      _excelLinkContextualMenus.Add(excelLinkContextualMenu)

      RaiseEvent Created(excelLinkContextualMenu)
    End Sub

    Public Sub CloseContextualMenu()
      ClearAll()
    End Sub

    Private Sub ClearAll()
      ' The loop iterates a copy because Delete removes items from the list, and changing a List
      ' while enumerating it throws.
      _excelLinkContextualMenus.ToList().ForEach(Sub(ecm As ExcelLinkContextualMenu) Delete(ecm))
    End Sub

    Public Sub Delete(excelLinkContextualMenu As ExcelLinkContextualMenu)
      _excelLinkContextualMenus.Remove(excelLinkContextualMenu)
      ' Deleted is raised even when the menu was not in the list.
      RaiseEvent Deleted(excelLinkContextualMenu)
    End Sub
  End Class
End Namespace
