' Holds one shortcut setting. ID, the active flag, the key text and the modifier go to XML. Name,
' description and handler are runtime-only and are filled from the shortcuts defined in code. A
' Keys value read from an XML Key element is kept privately and turned into KeyString by
' AfterDeserialize. Clone copies both groups of fields.
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Language

Namespace Tools.ShortCuts
    <Serializable>
    <SerializedIn("Settings")>
    Public Class ShortCutItem

        <XmlIgnore>
        Public Property Name As String
        <XmlIgnore>
        Public Property Description As String

        <XmlIgnore>
        Public Handler As Action
        Public Property ID As Integer
        Public Property Active As Boolean

        <XmlIgnore>
        Public Property ActiveAndSet As Boolean
            Get
                Return Active AndAlso IsSet
            End Get
            Set(value As Boolean)
                Active = value
            End Set
        End Property

        Public ReadOnly Property IsSet As Boolean
            Get
                ' A shortcut counts as set only when both the key text and the modifier are
                ' present.
                Return KeyString IsNot Nothing AndAlso Modifier.HasValue
            End Get
        End Property

        Private _key As Keys?

        ''' <summary>
        ''' The getter always returns Nothing and ShouldSerializeKey returns False. So XmlSerializer
        ''' can read a Key element into _key but never writes one back.
        ''' </summary>
        Public Property Key As Keys?
            Get
                Return Nothing
            End Get
            Set(value As Keys?)
                _key = value
            End Set
        End Property

        Public Function ShouldSerializeKey() As Boolean
            Return False
        End Function

        Public Sub New()
            Active = True
        End Sub

        ''' <summary>
        ''' A missing modifier defaults to Shift before the key is converted, so Modifier.Value
        ''' below cannot be empty. _key is cleared after conversion, and an existing KeyString is
        ''' never overwritten.
        ''' </summary>
        Public Sub AfterDeserialize()
            If Not Modifier.HasValue Then
                Modifier = LorviLin.Engine.Tools.ShortCuts.Modifier.Shift
            End If

            If _key.HasValue AndAlso KeyString Is Nothing Then
                ' The forced key state passed to the text conversion depends on whether the
                ' shortcut has no modifier.
                Dim forcedKeyState As ForcedKeyState = If(Modifier.Value = LorviLin.Engine.Tools.ShortCuts.Modifier.None, ForcedKeyState.None, ForcedKeyState.Alphabet)
                KeyString = ShortcutKeyText.GetKeyString(CUInt(_key.Value), forcedKeyState)
                _key = Nothing
            End If
        End Sub

        Public Property KeyString As String
        Public Property Modifier As Modifier?

        Public ReadOnly Property KeyWithModifiers As String
            Get
                Return ShortcutKeyText.GetKeyAndModifiersString(KeyString, Modifier)
            End Get
        End Property

        ''' <summary>
        ''' Copies only the fields excluded from XML. The Handler delegate reference is shared, not
        ''' duplicated.
        ''' </summary>
        Friend Sub CopyNonSerializedFields(shortCutToCopy As ShortCutItem)
            Handler = shortCutToCopy.Handler
            Description = shortCutToCopy.Description
            Name = shortCutToCopy.Name
        End Sub

        Private Sub CopySerializedFields(shortCutToCopy As ShortCutItem)
            ID = shortCutToCopy.ID
            Modifier = shortCutToCopy.Modifier
            KeyString = shortCutToCopy.KeyString
            Active = shortCutToCopy.Active
        End Sub

        ''' <summary>
        ''' Copies the serialized fields first, then the runtime-only ones, giving a complete
        ''' independent item apart from the shared handler.
        ''' </summary>
        Public Function Clone() As ShortCutItem
            Dim shortCutItem As ShortCutItem = New ShortCutItem()
            shortCutItem.CopySerializedFields(Me)
            shortCutItem.CopyNonSerializedFields(Me)
            Return shortCutItem
        End Function
    End Class

End Namespace
