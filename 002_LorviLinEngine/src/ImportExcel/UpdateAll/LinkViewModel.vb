Imports LorviLin.Common.Wpf
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.ImportExcel.UpdateAll

Namespace ImportExcel
    ''' <summary>
    ''' One link in the update-all window: whether it is to be updated, its place in the update
    ''' order and what its last update gave.
    ''' </summary>
    Public Class LinkViewModel
        Inherits NotifyPropertyChangedBase

        Private _index As Integer
        Private _isSelected As Boolean
        Private _updateResultMessage As String = "-"
        Private _sectionNumber As String

        Public Property Link As LorviLinLinkBase
        Public Property Result As UpdateResultDetail

        Public Sub New(link As LorviLinLinkBase, index As Integer, isSelected As Boolean, associatedResults As UpdateResultDetail, modalWindowDisplayer As IModalWindowDisplayer)
            Me.Link = link
            _index = index
            _isSelected = isSelected
            If associatedResults IsNot Nothing Then DisplayResults(associatedResults, False)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Link.Name
            End Get
        End Property

        Public Property Index As Integer
            Get
                Return _index
            End Get
            Set(value As Integer)
                _index = value
                NotifyPropertyChanged()
            End Set
        End Property

        Public Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                _isSelected = value
                NotifyPropertyChanged()
            End Set
        End Property

        Public Property UpdateResultMessage As String
            Get
                Return _updateResultMessage
            End Get
            Set(value As String)
                _updateResultMessage = value
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Shows what the update gave. When only the state is asked for, a successful update keeps
        ''' its message (the source's workbook and sheet, set once all links are done).
        ''' </summary>
        Public Sub DisplayResults(result As UpdateResultDetail, onlyUpdateState As Boolean)
            Me.Result = result
            If onlyUpdateState AndAlso result.Result = UpdateResult.Ok Then Return
            UpdateResultMessage = result.UserFriendlyTextShort
        End Sub

        ''' <summary>
        ''' The page or slide that holds the link in its destination, read once the window shows.
        ''' </summary>
        Public Property SectionNumber As String
            Get
                Return _sectionNumber
            End Get
            Set(value As String)
                _sectionNumber = value
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Reads the link's page number, which Word computes slowly, yielding first so the window
        ''' stays responsive; a destination that can't be read leaves the number empty.
        ''' </summary>
        Public Async Function TrySetSectionNumberAsync() As Task
            Await Task.Yield()
            Try
                SectionNumber = Link.PageNumber
            Catch ex As Exception
                Log.Error($"Unexpected exception in {NameOf(TrySetSectionNumberAsync)}", ex)
            End Try
        End Function
    End Class
End Namespace
