' Wraps an IDataValidation so a view model can run validation and expose HasErrors, FirstError and
' an ErrorsChanged event. Derived classes hand the validator to the constructor and must then call
' HookOnErrorsChangedEvent. Each change the validator reports is re-raised with this object as
' sender, then every property is re-notified so computed values like HasErrors and FirstError
' refresh in bindings.
Imports System.ComponentModel
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls.Validation

Namespace Tools.LorviLinTheme.Controls

	Public MustInherit Class BaseViewModelWithValidation
		Inherits NotifyPropertyChangedBase
		Implements IWithValidation

		Private ReadOnly Property DataValidation As IDataValidation

		Protected Sub New(dataValidation As IDataValidation)
			Me.DataValidation = dataValidation
		End Sub

		''' <summary>
		''' The constructor does not call this, so a derived class that never calls it gets no
		''' relayed events; calling it twice adds the handler twice and doubles every notification.
		''' </summary>
		Protected Sub HookOnErrorsChangedEvent()
			AddHandler DataValidation.ErrorsChanged, AddressOf OnErrorsChanged
		End Sub

		Protected Sub Validate(value As String)
			DataValidation.Validate(value)
		End Sub

		Public ReadOnly Property HasErrors As Boolean Implements IWithValidation.HasErrors
			Get
				Return DataValidation.HasErrors
			End Get
		End Property

		Private Sub OnErrorsChanged(sender As Object, e As DataErrorsChangedEventArgs)
			RaiseEvent ErrorsChanged(Me, New DataErrorsChangedEventArgs(e.PropertyName))
			NotifyAllPropertiesChanged()
		End Sub

		Public ReadOnly Property FirstError As String Implements IWithValidation.FirstError
			Get
				Return DataValidation.GetErrors().FirstOrDefault()
			End Get
		End Property

		Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements IWithValidation.ErrorsChanged
	End Class

End Namespace
