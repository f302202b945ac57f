' View models for the new-section dialog. The window model holds the main section's name, a
' collection of extra sections with their own names, and the numbering and appendix flags.
' Commands add or remove extra sections. Insert replaces any blank name with the default and then
' closes, while Cancel closes and leaves Canceled as it is. Closing is signalled by setting
' ShouldBeClosed, which raises a property change that the view can react to.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerpointToolbox.TOCV3.UI.NewSectionWindow.ViewModel
    Public Class NewSectionViewModel

        Property Name As String

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class NewSectionWindowViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly Property DefaultNewSectionName As String
        Public ReadOnly Property Title As String

        Property SectionName As String
        Property NewSections As ObservableCollection(Of NewSectionViewModel)
        Public Const MaxAdditionalSectionNumber As Integer = 14

        Property SectionIsNumbered As Boolean = True
        Property SectionIsAppendix As Boolean = False

        ''' <summary>
        ''' Starts as True and only Insert sets it to False, so closing through Cancel reads as
        ''' canceled.
        ''' </summary>
        Public ReadOnly Property Canceled As Boolean = True

        ''' <summary>
        ''' The setter raises a change notification on every assignment, including when the value
        ''' does not change.
        ''' </summary>
        Public Property ShouldBeClosed As Boolean
            Set(value As Boolean)
                _shouldBeClosed = value
                NotifyPropertyChanged("ShouldBeClosed")
            End Set
            Get
                Return _shouldBeClosed
            End Get
        End Property

        Public Property AddSectionCommand As ICommand
        Public Property DeleteCommand As ICommand
        Public Property CancelCommand As ICommand
        Public Property InsertCommand As ICommand

        Private _shouldBeClosed As Boolean

        Sub New(title As String, defaultNewSectionName As String)
            AddSectionCommand = New ActionCommand(AddressOf AddSection, True, "Agenda Action - Insert Section Add Section")
            ' The command parameter is cast to NewSectionViewModel. A Nothing parameter casts to
            ' Nothing, and Remove then finds nothing to remove.
            DeleteCommand = New ActionCommand(Sub(obj) DeleteSection(CType(obj, NewSectionViewModel)), True, "Delete Section")
            CancelCommand = New ActionCommand(AddressOf CloseWindow, True, "Agenda Action - Cancel Insert Section")
            InsertCommand = New ActionCommand(AddressOf Insert, True, "Agenda Action - Confirm Insert Section")

            ' Title and DefaultNewSectionName are read-only auto-properties, so their backing
            ' fields are assigned directly.
            Me._Title = title
            _DefaultNewSectionName = defaultNewSectionName
            Me.SectionName = DefaultNewSectionName
            NewSections = New ObservableCollection(Of NewSectionViewModel)
        End Sub

        Private Sub AddSection()
            NewSections.Add(New NewSectionViewModel(DefaultNewSectionName))
        End Sub

        Private Sub DeleteSection(newSectionViewModel As NewSectionViewModel)
            NewSections.Remove(newSectionViewModel)
        End Sub

        Private Sub Insert()
            ' Set before the names are normalized, so the result reads as confirmed once the
            ' window closes.
            _Canceled = False
            ' A Nothing name is handled by the ?. operator, and a whitespace-only name such as "
            ' " trims to empty; both are replaced with the default name.
            If String.IsNullOrEmpty(SectionName?.Trim()) Then
                SectionName = DefaultNewSectionName
            End If
            For Each newSection As NewSectionViewModel In NewSections
                If String.IsNullOrEmpty(newSection.Name?.Trim()) Then
                    newSection.Name = DefaultNewSectionName
                End If
            Next

            CloseWindow()
        End Sub

        Private Sub CloseWindow()
            ShouldBeClosed = True
        End Sub
    End Class

End Namespace
