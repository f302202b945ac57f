' Backs a survey form with one flag per reason checkbox, a free-text comment, and cancel and
' submit commands. The checkbox setters only announce AtLeastOneCheckBoxChecked, which is
' recomputed from the flags on each read. Submit turns the checked reasons and the comment into
' AnswerSurveyMetadata, sends it as a single tracked action and then raises WindowShouldBeClosed.
' Cancel raises the same flag without tracking anything.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace ExcelExport.ExcelLinkManager.SwitchBackSurvey
    Friend Class SwitchBackSurveyViewModel
        Inherits NotifyPropertyChangedBase

        Private _windowShouldBeClosed As Boolean

        Private _notWorking As Boolean
        Private _functionMissing As Boolean
        Private _tooSlow As Boolean
        Private _lookAndFeel As Boolean
        Private _compare As Boolean
        Private _other As Boolean
        Public Property Comment As String

        Public Sub New()
            ' Cancel only sets the close flag, so dismissing the form sends no tracking data.
            _CancelCommand = New ActionCommand(Sub() WindowShouldBeClosed = True, True, "[Switch back to Update all survey] cancel")
            _SubmitCommand = New ActionCommand(AddressOf Submit, True, "[Switch back to Update All] submit form")
        End Sub

        ''' <summary>
        ''' Tracking runs before the close flag is set, so the metadata is built while the
        ''' properties still hold the user's choices; if tracking throws, the close flag is never
        ''' set.
        ''' </summary>
        Private Sub Submit()
            StatsTracker.TrackSingleAction(LorviLinActions.AnswerSurveyXLLinkManager, CollectMetadataValues)
            WindowShouldBeClosed = True
        End Sub

        ''' <summary>
        ''' Entries follow the fixed order of the checks below, not the order in which the user
        ''' ticked them, and the comment always comes last. Example: with NotWorking and TooSlow
        ''' checked and the comment "  slow export ", the result holds three entries: the
        ''' not-working reason, the too-slow reason, then "Comment: slow export". With nothing
        ''' checked and no comment, the array is empty.
        ''' </summary>
        Private Function CollectMetadataValues() As AnswerSurveyMetadata
            Dim metadata As List(Of String) = New List(Of String)

            If NotWorking Then metadata.Add(AnswerSurveyMetadata.SomethingNotWorking)
            If FunctionMissing Then metadata.Add(AnswerSurveyMetadata.FeatureMissing)
            If TooSlow Then metadata.Add(AnswerSurveyMetadata.TooSlow)
            If LookAndFeel Then metadata.Add(AnswerSurveyMetadata.LookAndFeel)
            If Other Then metadata.Add(AnswerSurveyMetadata.Other)

            ' A null, empty or whitespace-only comment adds no entry; otherwise surrounding
            ' whitespace is trimmed before the prefix is joined on.
            If Not String.IsNullOrWhiteSpace(Comment) Then metadata.Add(AnswerSurveyMetadata.CommentPrefix & Comment.Trim())

            Return New AnswerSurveyMetadata(metadata.ToArray)
        End Function

        ''' <summary>
        ''' Unlike the checkbox properties, this setter raises a change for its own name, so
        ''' bindings on it see every assignment.
        ''' </summary>
        Public Property WindowShouldBeClosed As Boolean
            Get
                Return _windowShouldBeClosed
            End Get
            Set(value As Boolean)
                _windowShouldBeClosed = value
                NotifyPropertyChanged("WindowShouldBeClosed")
            End Set
        End Property

        ''' <summary>
        ''' Each checkbox setter notifies only AtLeastOneCheckBoxChecked and not its own name, so a
        ''' binding on the checkbox itself is not told about changes made in code.
        ''' </summary>
        Public Property NotWorking As Boolean
            Get
                Return _notWorking
            End Get
            Set(value As Boolean)
                _notWorking = value
                NotifyPropertyChanged("AtLeastOneCheckBoxChecked")
            End Set
        End Property

        Public Property FunctionMissing As Boolean
            Get
                Return _functionMissing
            End Get
            Set(value As Boolean)
                _functionMissing = value
                NotifyPropertyChanged("AtLeastOneCheckBoxChecked")
            End Set
        End Property

        Public Property TooSlow As Boolean
            Get
                Return _tooSlow
            End Get
            Set(value As Boolean)
                _tooSlow = value
                NotifyPropertyChanged("AtLeastOneCheckBoxChecked")
            End Set
        End Property

        Public Property LookAndFeel As Boolean
            Get
                Return _lookAndFeel
            End Get
            Set(value As Boolean)
                _lookAndFeel = value
                NotifyPropertyChanged("AtLeastOneCheckBoxChecked")
            End Set
        End Property

        Public Property Compare As Boolean
            Get
                Return _compare
            End Get
            Set(value As Boolean)
                _compare = value
                NotifyPropertyChanged("AtLeastOneCheckBoxChecked")
            End Set
        End Property

        Public Property Other As Boolean
            Get
                Return _other
            End Get
            Set(value As Boolean)
                _other = value
                NotifyPropertyChanged("AtLeastOneCheckBoxChecked")
            End Set
        End Property

        ''' <summary>
        ''' It has no backing field, so there is nothing to keep in sync with the six flags.
        ''' </summary>
        Public ReadOnly Property AtLeastOneCheckBoxChecked As Boolean
            Get
                Return NotWorking OrElse
                       FunctionMissing OrElse
                       TooSlow OrElse
                       LookAndFeel OrElse
                       Compare OrElse
                       Other
            End Get
        End Property

        Public ReadOnly Property CancelCommand As ICommand

        Public ReadOnly Property SubmitCommand As ICommand
    End Class
End Namespace
