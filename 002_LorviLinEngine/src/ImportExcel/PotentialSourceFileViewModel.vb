' Defines the common shape of an entry in the potential-source list, plus a plain file entry. A
' file entry reports itself as a file, never has focus and carries no import source.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ImportExcel.Source

Namespace ImportExcel
    Public MustInherit Class PotentialSourceViewModelBase
        Inherits NotifyPropertyChangedBase

        Protected Sub New()
        End Sub

        Public Property FileName As String

        Public MustOverride ReadOnly Property IsFile As Boolean
        Public MustOverride Function HasFocus() As Boolean
        Public MustOverride Function GetSource() As IImportSource
    End Class

    Public Class PotentialSourceFileViewModel
        Inherits PotentialSourceViewModelBase

        Public Sub New(fileName As String)
            Me.FileName = fileName
        End Sub

        Public Overrides ReadOnly Property IsFile As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Function HasFocus() As Boolean
            Return False
        End Function
        Public Overrides Function GetSource() As IImportSource
            ' Callers get Nothing here, so they need a null check before using the source.
            Return Nothing
        End Function
    End Class
End Namespace
