' Extends an agenda design source with a scrollable set of preview images and selection state for
' a design picker. Scrolling moves this design's preview index and then passes it to a callback
' supplied by the owner, which keeps all designs on the same preview. Selecting raises
' WasJustSelected so the owner can react. IsPresetCurrentlyInUse matches the file name against the
' preset name implied by the presentation's current TOC algorithm.
Imports System.Windows.Input
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.CustomAlgo
Imports LorviLin.Engine.Tools.UI.Preview
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.TOCV3.UI
    Public Class PreviewableAgendaDesignSourceViewModel
        Inherits AgendaDesignSourceViewModel
        Implements IPreviewableSelectable

        Friend Const ScriptedShapesDesignFilenameWithoutExtension As String = "Light"
        Friend Const StandardDesignFilenameWithoutExtension As String = "Standard"
        Private _isSelected As Boolean?

        Public Property CurrentPreviewIndex As Integer
            Get
                Return _currentPreviewIndex
            End Get
            Set(value As Integer)
                _currentPreviewIndex = value
                ' CurrentPreview and both navigation flags depend on the index, so all three are
                ' announced on every change.
                NotifyPropertiesChanged({NameOf(CurrentPreview), NameOf(HasPreviousPreview), NameOf(HasNextPreview)})
            End Set
        End Property

        Public Property IsSelected As Boolean? Implements IPreviewableSelectable.IsSelected
            Get
                Return _isSelected
            End Get
            Set(value As Boolean?)
                _isSelected = value
                ' A Nothing value counts as false here, so the event fires only when the value is
                ' set to True, and before the change notification.
                If _isSelected Then RaiseEvent WasJustSelected(Me)
                NotifyPropertyChanged(NameOf(IsSelected))
            End Set
        End Property

        Public ReadOnly Property CurrentPreview As Byte() Implements IPreviewableSelectable.CurrentPreview
            Get
                ' Indexes the preview list directly; the index is not clamped, so its range of 0
                ' to Count-1 depends on callers honoring HasPreviousPreview and HasNextPreview.
                Return _previews(CurrentPreviewIndex)
            End Get
        End Property

        Public ReadOnly Property HasPreviousPreview As Boolean Implements IPreviewableSelectable.HasPreviousPreview
            Get
                Return CurrentPreviewIndex > 0
            End Get
        End Property

        Public ReadOnly Property HasNextPreview As Boolean Implements IPreviewableSelectable.HasNextPreview
            Get
                ' With three previews, indexes 0 and 1 have a next preview and index 2 does not.
                Return CurrentPreviewIndex < _previews.Count - 1
            End Get
        End Property

        Public ReadOnly Property IsHoverable As Boolean = True Implements IPreviewableSelectable.IsHoverable

        Public ReadOnly Property PreviewWidth As Double = 224.0R Implements IPreviewableSelectable.PreviewWidth
        Public ReadOnly Property PreviewHeight As Double = 168.0R Implements IPreviewableSelectable.PreviewHeight
        Public ReadOnly Property PreviousPreviewCommand As ICommand = New ActionCommand(Sub() ScrollPreview(-1), True, "Agenda Wizard: Previous preview")
        Public ReadOnly Property NextPreviewCommand As ICommand = New ActionCommand(Sub() ScrollPreview(1), True, "Agenda Wizard: Next preview")
        Public ReadOnly Property SelectCommand As ICommand = New ActionCommand(Sub() IsSelected = True, True, "Agenda Wizard: Select Design")
        Public ReadOnly Property RefreshPreviewCommand As ICommand = Nothing

        Public Event WasJustSelected(sender As PreviewableAgendaDesignSourceViewModel)

        Private ReadOnly _previews As List(Of Byte())
        Private _currentPreviewIndex As Integer
        Private ReadOnly _setSamePreviewIndexOnAllDesignsAction As Action(Of Integer)
        Private ReadOnly _currentTocAlgorithm As PowerpointToolbox.TOCV3.TOCalgorithm

        Sub New(path As String, previews As List(Of Byte()), setSamePreviewIndexOnAllDesignsAction As Action(Of Integer),
                currentTocAlgorithm As PowerpointToolbox.TOCV3.TOCalgorithm)
            MyBase.New(path)
            _previews = previews
            _setSamePreviewIndexOnAllDesignsAction = setSamePreviewIndexOnAllDesignsAction
            _currentTocAlgorithm = currentTocAlgorithm
        End Sub

        Private Sub ScrollPreview(offset As Integer)
            CurrentPreviewIndex += offset
            ' The owner's callback receives the new index so other designs can show the same
            ' preview position.
            _setSamePreviewIndexOnAllDesignsAction.Invoke(CurrentPreviewIndex)
        End Sub

        Public ReadOnly Property IsPresetCurrentlyInUse As Boolean
            Get
                ' For example, with a TocAlgoScriptedShapes algorithm only the design whose file
                ' is named Light is reported as in use.
                Return Name = GetAgendaDesignSourceName(_currentTocAlgorithm)
            End Get
        End Property

        Private Function GetAgendaDesignSourceName(tocAlgorithm As PowerpointToolbox.TOCV3.TOCalgorithm) As String
            ' With no current algorithm no preset name is returned; any algorithm other than the
            ' scripted-shapes type maps to the Standard design.
            If tocAlgorithm Is Nothing Then Return Nothing
            If TypeOf tocAlgorithm Is PowerpointToolbox.TOCV3.CustomAlgo.TocAlgoScriptedShapes Then _
                Return ScriptedShapesDesignFilenameWithoutExtension

            Return StandardDesignFilenameWithoutExtension
        End Function
    End Class
End Namespace
