Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.Extensions
    ''' <summary>
    ''' Accessibility extensions
    ''' </summary>
    <HideModuleName>
    Public Module IAccessibleExtensions

        ''' <summary>
        ''' Gets the name.
        ''' </summary>
        ''' <param name="item">The item.</param>
        ''' <returns></returns>
        <Extension()>
        <DebuggerNonUserCode>
        Public Function Name(item As IAccessible) As String
            If item Is Nothing Then Throw New ArgumentNullException(NameOf(item))

            Try
                ' Child id 0 means the object itself, not one of its children. Any exception gives
                ' Nothing, so Nothing can mean either no name or an unreadable one.
                Return item.accName(0)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Determines whether the specified handler has name.
        ''' </summary>
        ''' <param name="item">The item.</param>
        ''' <returns>True if the specified handler has name.</returns>
        <Extension()>
        Public Function HasName(item As IAccessible) As Boolean
            ' A Nothing item throws ArgumentNullException through Name.
            Return Not String.IsNullOrEmpty(item.Name())
        End Function

        ''' <summary>
        ''' Gets the role.
        ''' </summary>
        ''' <param name="item">The item.</param>
        ''' <returns></returns>
        <Extension()>
        Public Function Role(item As IAccessible) As AccessibleRole
            Return DirectCast(item.accRole(0), AccessibleRole)
        End Function

        ''' <summary>
        ''' Gets the state.
        ''' </summary>
        ''' <param name="item">The item.</param>
        ''' <returns></returns>
        <Extension()>
        Public Function State(item As IAccessible) As Accessibility.AccessibleState
            Return DirectCast(item.accState(0), Accessibility.AccessibleState)
        End Function

        ''' <summary>
        ''' Gets the parent.
        ''' </summary>
        ''' <param name="item">The item.</param>
        ''' <returns></returns>
        <Extension()>
        Public Function Parent(item As IAccessible) As IAccessible
            Return item.accParent
        End Function

        ''' <summary>
        ''' Gets the child count.
        ''' </summary>
        ''' <param name="item">The item.</param>
        ''' <returns></returns>
        <Extension()>
        <DebuggerNonUserCode>
        Private Function ChildCount(item As IAccessible) As Integer
            If item Is Nothing Then Throw New ArgumentNullException(NameOf(item))

            Try
                ' A failed read gives 0, which ends the traversal at this node.
                Return item.accChildCount
            Catch
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Gets the children.
        ''' </summary>
        ''' <param name="item">The item.</param>
        ''' <returns></returns>
        <Extension()>
        Public Function GetChildren(item As IAccessible, Optional recursively As Boolean = False) As IEnumerable(Of IAccessible)
            If item Is Nothing Then Throw New ArgumentNullException(NameOf(item))

            Dim count As Integer = ChildCount(item)

            ' With count 0 the bounds are 0 To -1, which makes an empty array.
            Dim children(0 To count - 1) As IAccessible
            Dim obtained As Integer = 0

            ' The native call is skipped when there are no children and fills the array from index
            ' 0.
            If count <> 0 Then NativeAPI.AccessibleChildren(item, 0, count, children, obtained)

            If recursively Then
                ' Union drops repeated references. Results are produced lazily, so deeper levels
                ' are queried only as the sequence is read.
                Return children.Union(children.SelectMany(Function(child) child.GetChildren(True)))
            Else
                Return children
            End If
        End Function

        ''' <summary>
        ''' Gets the first recursive child with given name and role.
        ''' </summary>
        ''' <param name="item">The item.</param>
        ''' <returns></returns>
        <Extension()>
        Public Function FirstDescendant(item As IAccessible, name As String, role As AccessibleRole) As IAccessible
            ' Direct children are tested before any grandchild, unlike FindDescendant, which goes
            ' depth-first.
            Return item.GetChildren(True).FirstOrDefault(Function(child) child.Name() = name AndAlso child.Role = role)
        End Function

        ''' <summary>
        ''' Find a child with given name and role.
        ''' </summary>
        ''' <param name="item">The item.</param>
        ''' <returns></returns>
        <Extension()>
        Public Function FindDescendant(item As IAccessible, name As String, role As AccessibleRole) As IAccessible
            Dim children = item.GetChildren()

            For Each child In children
                ' Each child's whole subtree is searched before its next sibling is tested.
                If child.Name = name AndAlso child.Role = role Then Return child

                Dim grandchild = FindDescendant(child, name, role)
                If grandchild IsNot Nothing Then Return grandchild
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Does the default action.
        ''' </summary>
        ''' <param name="item">The item.</param>
        <Extension()>
        Public Sub DoDefaultAction(item As IAccessible)
            ' Child id 0 acts on the object itself.
            item.accDoDefaultAction(0)
        End Sub

        ''' <summary>
        ''' Gets the rect.
        ''' </summary>
        ''' <param name="item">The item.</param>
        ''' <returns></returns>
        <Extension()>
        Public Function GetRect(item As IAccessible) As System.Windows.Rect
            Dim bounds As System.Windows.Rect

            Dim x, y, width, height As Integer
            ' The four ByRef arguments receive the screen position and size of the object itself
            ' (child id 0).
            item.accLocation(x, y, width, height, 0)

            bounds = New System.Windows.Rect(x, y, width, height)

            Return bounds
        End Function
    End Module
End Namespace
