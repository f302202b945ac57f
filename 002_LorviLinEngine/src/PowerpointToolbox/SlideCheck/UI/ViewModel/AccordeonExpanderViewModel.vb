' Base view model for an accordion section whose siblings collapse when it opens. Setting
' IsExpanded to True first sets IsExpanded to False on every expander in the shared sibling
' sequence, then stores the value and raises the change notification. Subclasses can override
' CanExpand to block the change.
Imports System.Collections.Generic
Imports LorviLin.Common.Wpf

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
    Public MustInherit Class AccordeonExpanderViewModel
        Inherits NotifyPropertyChangedBase

        Private _isExpanded As Boolean

        Public Property IsExpanded As Boolean
            Get
                Return _isExpanded
            End Get
            Set(value As Boolean)
                ' The CanExpand check blocks collapsing as well as expanding, so a section that
                ' cannot expand also keeps its current state when a sibling opens.
                If Not CanExpand() Then
                    Return
                End If

                If value Then
                    For Each expander As AccordeonExpanderViewModel In siblingsExpanders
                        expander.IsExpanded = False
                    Next
                End If

                _isExpanded = value
                NotifyPropertyChanged("IsExpanded")
            End Set
        End Property

        Private ReadOnly siblingsExpanders As IEnumerable(Of AccordeonExpanderViewModel)

        Public Sub New(expanders As IEnumerable(Of AccordeonExpanderViewModel))
            ' Only the reference is kept, so the loop in the setter walks whatever the sequence
            ' yields at that moment. A caller can therefore pass a collection it is still filling.
            Me.siblingsExpanders = expanders
        End Sub

        Protected Overridable Function CanExpand() As Boolean
            Return True
        End Function

    End Class
End Namespace
