' Holds a link count and its display style for a counter, and raises a change notification only
' when a value actually changes. A shared helper maps an update status, plus selection and hover
' state, to a style.
Namespace ExcelExport.ExcelLinkManager.LinkCount
Public Class LinksCounterViewModel
    Inherits Common.Wpf.NotifyPropertyChangedBase

    Public Sub New()
        ' The parameterless form defaults to the Normal style.
        Me.New(LinksCounterDisplayStyle.Normal)
    End Sub

    ''' <summary>
    ''' Assigns the backing field directly, which bypasses the Display setter and its notification.
    ''' </summary>
    Public Sub New(displayStyle As LinksCounterDisplayStyle)
        _display = displayStyle
    End Sub

    Private _display As LinksCounterDisplayStyle
    Public Property Display As LinksCounterDisplayStyle
        Get
            Return _display
        End Get
        Set(value As LinksCounterDisplayStyle)
            If value = _display Then Return
            _display = value
            NotifyPropertyChanged(NameOf(Display))
        End Set
    End Property

    Private _numberOfLinks As Integer

    Public Property NumberOfLinks As Integer
        Get
            Return _numberOfLinks
        End Get
        Set(value As Integer)
            If value = _numberOfLinks Then Return
            _numberOfLinks = value
            NotifyPropertyChanged(NameOf(NumberOfLinks))
        End Set
    End Property

    Public Shared Function GetDisplayStyleFrom(updateStatus As UpdateStatusContainer, isSelected As Boolean,
                                               isHovered As Boolean,
                                               Optional issuesShouldBeDisplayedInRed As Boolean = False) _
        As LinksCounterDisplayStyle

        ' Checks run in priority order: success wins, then issues (only when red is requested),
        ' then selection, then hover. For example, UpdatedWithIssues, not selected, hovered and
        ' red off gives GreyedDark.
        If updateStatus = UpdateStatusContainer.UpdatedSuccessfully Then
            Return LinksCounterDisplayStyle.Green
        ElseIf issuesShouldBeDisplayedInRed AndAlso updateStatus = UpdateStatusContainer.UpdatedWithIssues Then
            Return LinksCounterDisplayStyle.Red

        ElseIf isSelected Then
            Return LinksCounterDisplayStyle.Normal
        ElseIf isHovered Then
            Return LinksCounterDisplayStyle.GreyedDark
        Else
            Return LinksCounterDisplayStyle.Greyed
        End If
    End Function
End Class
End Namespace
