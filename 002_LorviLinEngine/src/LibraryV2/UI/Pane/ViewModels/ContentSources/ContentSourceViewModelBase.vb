' Base view model for a content source tab. It holds the tab's display name, source kind and pane
' host. It turns changes to the selection flag into enter and leave callbacks for subclasses, then
' raises a property change. Subclasses signal the arrange pane's visibility through the protected
' DisplayArrangePane helper.
Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
	Public MustInherit Class ContentSourceViewModelBase
		Inherits LorviLin.Common.Wpf.NotifyPropertyChangedBase
		Implements IContentSourceViewModel

		Private _isSelected As Boolean

#Region "Constructors"

		Protected Sub New(ByVal friendlyName As String, ByVal contentSourceType As ContentSourceType, isSelected As Boolean, paneHost As LorviLin.Engine.Tools.UI.IPaneHost)
			Me.FriendlyName = friendlyName
			Me.ContentSourceType = contentSourceType
			' The initial selection goes straight to the field, so neither OnEnteringTab nor
			' OnLeavingTab runs during construction.
			Me._isSelected = isSelected
			Me.PaneHost = paneHost
		End Sub

#End Region

		Protected MustOverride Sub OnLeavingTab()

		Protected MustOverride Sub OnEnteringTab()

#Region "Properties"

		Protected ReadOnly Property PaneHost As LorviLin.Engine.Tools.UI.IPaneHost

		Public ReadOnly Property FriendlyName As String Implements IContentSourceViewModel.FriendlyName

		Public ReadOnly Property ContentSourceType As ContentSourceType Implements IContentSourceViewModel.ContentSourceType

		Public Property IsSelected As Boolean Implements IContentSourceViewModel.IsSelected
			Get
				Return _isSelected
			End Get
			Set(value As Boolean)
				' Setting the same value does nothing. The subclass callback runs before listeners
				' are notified, so they see the state it has already set up.
				If (_isSelected <> value) Then
					_isSelected = value
					If _isSelected Then
						OnEnteringTab()
					Else
						OnLeavingTab()
					End If
					NotifyPropertyChanged("IsSelected")
				End If
			End Set
		End Property

		Public Event DisplayArrangePane(visible As Boolean) Implements IContentSourceViewModel.DisplayArrangePane

#End Region

#Region "RaiseEvents"

		Protected Sub RaiseEventDisplayArrangePane(visible As Boolean)
			RaiseEvent DisplayArrangePane(visible)
		End Sub

#End Region

	End Class
End Namespace
