' Wraps one PowerPoint tag as an editable row: edits write straight back to the owning Tags
' collection, then call the supplied callback, which TaggableElement uses to rebuild its whole
' list, replacing this instance.
Imports System.Windows.Input
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.Integrator.ShowTags.ViewModels
Public Class Tag
    Private ReadOnly _parentTags As Microsoft.Office.Interop.PowerPoint.Tags
    Private ReadOnly _onTagChanged As Action

    Public Sub New(tagKey As String, tagValue As String, parentTags As Microsoft.Office.Interop.PowerPoint.Tags, onTagChanged As Action)
        _key = tagKey
        _value = tagValue
        _parentTags = parentTags
        _onTagChanged = onTagChanged
    End Sub

    Private _key As String

    Public Property Key As String
        Get
            Return _key
        End Get
        Set(newValue As String)
            If _key <> newValue Then
                Dim keyOld = _key
                ' A key cannot be renamed in place, so the old entry is deleted and the value is
                ' added again under the new key.
                _parentTags.Delete(keyOld)
                _key = newValue
                _parentTags.Add(Key, Value)
                _onTagChanged.Invoke()
            End If

        End Set
    End Property

    Private _value As String

    Public Property Value As String
        Get
            ' Reads return the beautifier's output for the stored text, not necessarily the raw
            ' stored value.
            Dim beautifier As IStringBeautifier = StringBeautifierFactory.Build(_value)
            Return beautifier.Beautify()
        End Get
        Set(newValue As String)
            If _value <> newValue Then
                _value = newValue
                _parentTags.Add(Key, Value)
                _onTagChanged.Invoke()
            End If
        End Set
    End Property

    Public ReadOnly Property Delete As ICommand
        Get
            ' Each read of Delete builds a fresh command bound to the current key.
            Return New ActionCommand(Sub()
                                         _parentTags.Delete(Key)
                                         _onTagChanged.Invoke()
                                     End Sub, True, "ActionCommand")
        End Get
    End Property
End Class
End Namespace
