' Edits a text field restricted to a list of allowed values, shown in a combo box. Optional fields
' get a single-space entry so the choice can be cleared. Setting the selection runs validation and
' raises PropertyChanged. A blank selection is reported as Nothing.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.InsertEdit.ViewModels


Namespace PowerpointToolbox.Tombstone.InsertEdit.ViewModels

    Friend Class ConstrainedTextViewModel
        Inherits InsertEditWithValidationViewModel
        Implements INotifyPropertyChanged


        ''' <summary>
        ''' Stored for the view; nothing in this class reads it.
        ''' </summary>
        Public ReadOnly Property AllowAdd As Boolean

        Public Property ItemsSource() As ObservableCollection(Of String)
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private _selectedValue As String
        Public Property SelectedValue As String
            Get
                Return _selectedValue
            End Get
            Set(ByVal value As String)
                ' The value is stored before validation, so an invalid choice is kept even when
                ' CheckValidation throws.
                _selectedValue = value
                CheckValidation()
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(FieldName))
            End Set
        End Property

        Public Overrides ReadOnly Property Value() As Object
            Get
                ' The " " placeholder and empty selections both become Nothing.
                If String.IsNullOrWhiteSpace(SelectedValue) Then Return Nothing
                Return SelectedValue
            End Get
        End Property

        Public Sub New(fieldName As String, friendlyName As String, values As List(Of String), isRequired As Boolean, isEditable As Boolean, isVisible As Boolean, allowAdd As Boolean,
                       callbackOnValidation As IValidationListener, initialValue As String, noDefaultValue As Boolean)

            MyBase.New(fieldName, friendlyName, isRequired, isEditable, isVisible, callbackOnValidation)
            ItemsSource = New ObservableCollection(Of String)
            _AllowAdd = allowAdd

            If Not IsRequired Then
                ' The single space is the clearable entry; Value later turns it into Nothing.
                ItemsSource.Add(" ")
            End If

            If values IsNot Nothing Then
                ' Blank candidates are skipped, so the placeholder is the only whitespace entry.
                For Each possibleValue As String In values.Where(Function(s) Not String.IsNullOrWhiteSpace(s))
                    ItemsSource.Add(possibleValue)
                Next
            End If

            If Not String.IsNullOrEmpty(initialValue) Then
                ' An initial value that is not in the list leaves the selection Nothing.
                _selectedValue = ItemsSource.FirstOrDefault(Function(item) item = initialValue)
            End If

            ' Unless suppressed, an unset selection falls back to the first entry: the blank
            ' placeholder for optional fields, or the first allowed value for required ones.
            If Not noDefaultValue AndAlso _selectedValue Is Nothing Then
                _selectedValue = ItemsSource.FirstOrDefault()
            End If
        End Sub

        Public Overrides Function IsInputValid() As Boolean
            ' Only required fields need a non-blank choice.
            Return If(IsRequired, Not String.IsNullOrWhiteSpace(_selectedValue), True)
        End Function

        Public Overrides ReadOnly Property ValidationDescription As String
            Get
                Return FriendlyFieldName + " - " + Messages.PowerPoint.Tombstone.InsertInDb.ConstrainedTextValidationError
            End Get
        End Property

    End Class
End Namespace
