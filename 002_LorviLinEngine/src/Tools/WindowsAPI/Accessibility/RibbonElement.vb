Imports System.Windows
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports ManagedWinapi.Accessibility

Namespace Tools.WindowsAPI.Accessibility
    ''' <summary>
    ''' A ribbon control of the host's main window, found in its accessibility tree by its label,
    ''' the label of its group and its role, so an onboarding message can point at it.
    ''' </summary>
    Public Class RibbonElement
        Implements IHighlightableElement

        Public ReadOnly Property Name As String
        Public ReadOnly Property GroupName As String
        Public ReadOnly Property Role As AccessibleRole

        Public Event Disappeared As IHighlightableElement.DisappearedEventHandler Implements IHighlightableElement.Disappeared

        Public Sub New(name As String, groupName As String, role As AccessibleRole)
            Me.Name = name
            Me.GroupName = groupName
            Me.Role = role
        End Sub

        ''' <summary>
        ''' The control and group given by their ribbon ids; their labels are the ribbon's own.
        ''' </summary>
        Public Shared Function FromResourceIds(controlId As String, groupId As String, role As AccessibleRole) As RibbonElement
            Return New RibbonElement(OfficeAddin.LorviLinRibbon.GetLabel(controlId), OfficeAddin.LorviLinRibbon.GetLabel(groupId), role)
        End Function

        Public Function GetBounds() As Rect Implements IHighlightableElement.GetBounds
            Dim window = SystemAccessibleObject.FromWindow(New IntPtr(Engine.Instance.GetMainWindowHandle()), AccessibleObjectID.OBJID_WINDOW)
            Dim group = Find(window, Function(o) o.Name = GroupName AndAlso o.RoleIndex = AccessibleRole.Grouping)
            Dim element = If(Name Is Nothing, group, Find(group, Function(o) o.Name = Name AndAlso o.RoleIndex = Role))
            If element Is Nothing Then
                RaiseEvent Disappeared()
                Return Rect.Empty
            End If
            Dim location = element.Location
            Return New Rect(location.X, location.Y, location.Width, location.Height)
        End Function

        Private Shared Function Find(root As SystemAccessibleObject, match As Func(Of SystemAccessibleObject, Boolean)) As SystemAccessibleObject
            If root Is Nothing Then Return Nothing
            For Each child In root.Children
                If match(child) Then Return child
                Dim found = Find(child, match)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function
    End Class
End Namespace
