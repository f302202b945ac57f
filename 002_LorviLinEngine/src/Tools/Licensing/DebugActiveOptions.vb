' Keeps a persisted on/off flag for each licensing option, stored in the user settings as
' DebugFeatures. The shared constructor loads the defaults from OptionSystem.UserOptions and then
' reconciles the stored map with the full option list, before any other member runs. Writes never
' change the stored dictionary in place: they build a copy and assign it through ActiveOptions,
' which wraps it in a serializable dictionary. Changes raise DebugActiveOptionsChanged unless the
' caller turns that off.
Imports System.Runtime.CompilerServices
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions

Namespace Tools.Licensing
Public Class DebugActiveOptions
    Private Shared Property ActiveOptions As Dictionary(Of LicensingOptions, Boolean)
        Get
            Return Config.LocalSettings.UserSettings.Instance.DebugFeatures
        End Get
        Set(value As Dictionary(Of LicensingOptions, Boolean))
            Config.LocalSettings.UserSettings.Instance.DebugFeatures = New CustomCollections.SerializableDictionary(Of LicensingOptions, Boolean)(value)
        End Set
    End Property
    Private Shared ReadOnly Property DefaultOptions As HashSet(Of LicensingOptions)

    Public Shared Event DebugActiveOptionsChanged()

    Shared Sub New()
        ' This must run before InitializeOptions, because GetDefaults reads DefaultOptions through
        ' IsActiveByDefault.
        DefaultOptions = OptionSystem.UserOptions.ToHashSet
        InitializeOptions(OptionSystem.EnumerateAllOptionsInOrder)
    End Sub

    Public Shared Function IsOptionActivated(licensingOption As LicensingOptions) As Boolean
        ' The dictionary indexer throws if the option has no entry in the stored map.
        Return ActiveOptions(licensingOption)
    End Function

    Public Shared Sub SetOption(licensingOption As LicensingOptions, active As Boolean, Optional raiseActiveOptionsChanged As Boolean = True)
        Dim newValues = New Dictionary(Of LicensingOptions, Boolean)(ActiveOptions)
        newValues(licensingOption) = active
        ActiveOptions = newValues

        If raiseActiveOptionsChanged Then _
            RaiseEvent DebugActiveOptionsChanged()
    End Sub

    Public Shared Sub ResetToDefaults()
        ActiveOptions = GetDefaults()
        RaiseEvent DebugActiveOptionsChanged()
    End Sub

    Private Shared Sub InitializeOptions(allFeatures As IEnumerable(Of LicensingOptions))
        ' An empty map gets all the defaults. If the count differs from the full list, the map is
        ' rebuilt from the defaults, keeping stored values only for options still listed. For
        ' example, 3 stored entries against 25 options give 25 entries, and the 3 keep their
        ' stored values. If the counts match, the stored map is kept as it is.
        If Not ActiveOptions.Any Then
            ActiveOptions = GetDefaults()
        ElseIf ActiveOptions.Count <> allFeatures.Count Then
            'Retrieve actual values
            Dim actualValues = ActiveOptions
            'Remove old values
            Dim newValues = GetDefaults()
            'Merge actual values with newValues
            For Each value In actualValues
                If newValues.ContainsKey(value.Key) Then
                    newValues(value.Key) = value.Value
                End If
            Next
            'Set new values
            ActiveOptions = newValues
        End If
    End Sub

    Private Shared Function GetDefaults() As Dictionary(Of LicensingOptions, Boolean)
        ' User options such as Freezer default to True, and every option outside UserOptions, such
        ' as Trial, defaults to False.
        Dim dict = OptionSystem.EnumerateAllOptionsInOrder().ToDictionary(Function(f) f, Function(f) IsActiveByDefault(f))

        Return dict
    End Function

    Private Shared Function IsActiveByDefault(licensingOption As LicensingOptions) As Boolean
        Return DefaultOptions.Contains(licensingOption)
    End Function

End Class
End Namespace
