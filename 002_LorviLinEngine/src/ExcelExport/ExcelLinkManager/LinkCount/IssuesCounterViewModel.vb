' Holds an issue count and a display style for an issues counter, and raises change notifications
' through the base class so bound views refresh. Visibility depends on both a flag and the count,
' so changing the count also notifies IsVisible.
Namespace ExcelExport.ExcelLinkManager.LinkCount
Public Class IssuesCounterViewModel
    Inherits Common.Wpf.NotifyPropertyChangedBase

    Public Sub New()
    End Sub

    Private _isVisible As Boolean
    Public Property IsVisible As Boolean
        Get
            ' Reports visible only when the flag is set and at least one issue exists; for
            ' example, flag True with a count of 0 yields False.
            Return _isVisible AndAlso _numberOfIssues > 0
        End Get
        Set(value As Boolean)
            If value = _isVisible Then Return
            _isVisible = value
            NotifyPropertyChanged(NameOf(IsVisible))
        End Set
    End Property

    Private _display As IssuesCounterDisplayStyle
    Public Property Display As IssuesCounterDisplayStyle
        Get
            Return _display
        End Get
        Set(value As IssuesCounterDisplayStyle)
            If value = _display Then Return
            _display = value
            NotifyPropertyChanged(NameOf(Display))
        End Set
    End Property

    Private _numberOfIssues As Integer
    Public Property NumberOfIssues As Integer
        Get
            Return _numberOfIssues
        End Get
        Set(value As Integer)
            If value = _numberOfIssues Then Return
            _numberOfIssues = value
            NotifyPropertiesChanged(NameOf(NumberOfIssues), NameOf(IsVisible))
        End Set
    End Property
End Class
End Namespace
