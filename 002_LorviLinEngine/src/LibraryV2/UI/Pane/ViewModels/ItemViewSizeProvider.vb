Imports LorviLin.Engine.Config.LocalSettings

Namespace LibraryV2.UI.Pane.ViewModels
    ''' <summary>
    ''' The size the user chose for the items of one list of the pane, kept in the user settings:
    ''' one per application, and one more for the PowerPoint favorites.
    ''' </summary>
    Public Class ItemViewSizeProvider
        Private ReadOnly _tabType As TabType
        Private ReadOnly _settings As IUserSettingsViewSize

        Public Sub New(tabType As TabType)
            Me.New(tabType, UserSettings.Instance)
        End Sub

        Public Sub New(tabType As TabType, settings As IUserSettingsViewSize)
            _tabType = tabType
            _settings = settings
        End Sub

        Public Property ViewSize As Integer
            Get
                If Engine.IsExcel Then Return _settings.LibraryXlsItemViewSize
                If Engine.IsWord Then Return _settings.LibraryWrdItemViewSize
                Return If(_tabType = TabType.Favorite, _settings.LibraryFavoritePptItemViewSize, _settings.LibraryPptItemViewSize)
            End Get
            Set(value As Integer)
                If Engine.IsExcel Then
                    _settings.LibraryXlsItemViewSize = value
                ElseIf Engine.IsWord Then
                    _settings.LibraryWrdItemViewSize = value
                ElseIf _tabType = TabType.Favorite Then
                    _settings.LibraryFavoritePptItemViewSize = value
                Else
                    _settings.LibraryPptItemViewSize = value
                End If
            End Set
        End Property
    End Class
End Namespace
