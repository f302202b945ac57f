' Stores string rules under non-empty keys and keeps a dirty flag that is set by add, remove,
' clear and value-changing assignments. Callers poll the flag, which clears itself when read.
Namespace Tools.Scripting
Public Class ScriptingRules
    Inherits Dictionary(Of String, String)

    Private _hasChanged As Boolean = False
    ''' <summary>
    ''' Reading resets the flag. The first read after a change returns True, and the next returns
    ''' False until another change.
    ''' </summary>
    Public ReadOnly Property hasChangedSinceLastCheck As Boolean
        Get
            Dim hasChanged As Boolean = _hasChanged
            If _hasChanged Then
                _hasChanged = False
            End If
            Return hasChanged
        End Get
    End Property

    Public Sub New()
        ' A new instance starts dirty, so the first check reports a change even when the
        ' collection is empty.
        _hasChanged = True
    End Sub

    Public Overloads Sub Add(key As String, value As String)
        If key Is Nothing OrElse key = String.Empty Then
            Throw New ArgumentException("You can't add an empty key")
        End If

        _hasChanged = True
        MyBase.Add(key, value)
    End Sub

    Public Overloads Function Remove(key As String) As Boolean
        Dim hasChanged As Boolean = MyBase.Remove(key)
        If hasChanged Then _hasChanged = True

        Return hasChanged
    End Function

    Public Overloads Sub Clear()
        _hasChanged = True

        MyBase.Clear()
    End Sub

    Default Overloads Property Item(key As String) As String
        Get
            Return MyBase.Item(key)
        End Get
        Set
            ' Assigning an equal value to an existing key leaves the flag unchanged. A missing key
            ' is added.
            If Not MyBase.ContainsKey(key) OrElse Value <> MyBase.Item(key) Then
                MyBase.Item(key) = Value
                _hasChanged = True
            End If
        End Set
    End Property
End Class
End Namespace
