Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate

Namespace Tools.Debugging
    ''' <summary>
    ''' The debug pane: the log lines that DebugPaneLogManager adds, under a menu of the update
    ''' channels.
    ''' </summary>
    Public Class DebugPane
        Inherits UserControl

        Friend ReadOnly lvLogs As New ListBox With {.Dock = DockStyle.Fill}
        Private ReadOnly _updateChannelMenu As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}

        Public Sub New()
            Me.Name = Messages.DebugPane.ToolsPaneName
            For Each channel In [Enum].GetValues(GetType(UpdateChannel))
                Me._updateChannelMenu.Items.Add(channel)
            Next
            AddHandler Me._updateChannelMenu.SelectionChangeCommitted,
                Sub() Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.UpdateChannel = CType(Me._updateChannelMenu.SelectedItem, UpdateChannel)
            Me.Controls.Add(Me.lvLogs)
            Me.Controls.Add(Me._updateChannelMenu)
        End Sub

        ''' <summary>
        ''' Shows the update channel menu on the channel of the settings, or hides it.
        ''' </summary>
        Public Sub SetUpdateChannelMenu(visible As Boolean)
            Me._updateChannelMenu.Visible = visible
            If visible Then Me._updateChannelMenu.SelectedItem = Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.UpdateChannel
        End Sub

    End Class
End Namespace
