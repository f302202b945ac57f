' Presents one workbook source found for a link: its file, sheet, last export time and details,
' copied from the source once at construction. Three commands only raise events with this entry as
' sender. A listener does the actual work and can fetch the source through GetSource. Two more
' commands track the mouse, and hover state doubles as the entry's focus.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace ImportExcel
    Public Class PotentialSourceViewModel
        Inherits PotentialSourceViewModelBase

        Public Property Worksheet As String
        Public Property LastExportDate As String
        Public Property SourceDetails As String

        ''' <summary>
        ''' Set only in the constructor, through the backing field _MoreThanOneSource.
        ''' </summary>
        Public ReadOnly Property MoreThanOneSource As Boolean

        Private _isMouseOver As Boolean
        Public Property IsMouseOver As Boolean
            Get
                Return _isMouseOver
            End Get
            Private Set(value As Boolean)
                ' Notification fires only on a real change, so repeated enter or leave calls stay
                ' silent.
                If Not value = _isMouseOver Then
                    _isMouseOver = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property IsFile As Boolean
            Get
                Return False
            End Get
        End Property

        Private ReadOnly _source As IImportSource

        Public Property DisplaySourceCommand As ICommand = New ActionCommand(AddressOf SendDisplaySource, True, $"Potential source display")
        Public Event DisplaySource As EventHandler

        Public Property UpdateCommand As ICommand = New ActionCommand(AddressOf SendUpdate, True, $"Potential source update")
        Public Event Update As EventHandler

        Public Property UpdateAndPermanentlyAssignCommand As ICommand = New ActionCommand(AddressOf SendUpdateAndPermanentlyAssign, True, $"Potential source update and permanently assign")
        Public Event UpdateAndPermanentlyAssign As EventHandler


        Public Property MouseEnterCommand As ICommand = New ActionCommand(AddressOf OnMouseEnter, True, $"Potential source mouse enter")
        Public Property MouseLeaveCommand As ICommand = New ActionCommand(AddressOf OnMouseLeave, True, $"Potential source mouse leave")

        Public Sub New(source As IImportSource, moreThanOneSource As Boolean)
            _source = source
            _MoreThanOneSource = moreThanOneSource
            ' The source must not be Nothing, because its workbook name is read straight away.
            FileName = source.Wb.Name
            Worksheet = source.SheetName
            LastExportDate = source.LastExportLocalTime
            SourceDetails = source.SourceDetails
            ' The field already starts as False, so this assignment raises no change notification.
            IsMouseOver = False
        End Sub

        Public Overrides Function HasFocus() As Boolean
            ' Hover counts as focus, so the entry under the mouse is the one that reports focus.
            Return IsMouseOver
        End Function

        Public Overrides Function GetSource() As IImportSource
            Return _source
        End Function

        Private Sub SendDisplaySource()
            ' The sender is this entry and the event args are Nothing, so handlers must not read
            ' the args.
            RaiseEvent DisplaySource(Me, Nothing)
        End Sub
        Private Sub SendUpdate()
            RaiseEvent Update(Me, Nothing)
        End Sub
        Private Sub SendUpdateAndPermanentlyAssign()
            RaiseEvent UpdateAndPermanentlyAssign(Me, Nothing)
        End Sub

        Private Sub OnMouseEnter()
            IsMouseOver = True
        End Sub
        Private Sub OnMouseLeave()
            IsMouseOver = False
        End Sub
    End Class
End Namespace
