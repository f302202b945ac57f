' Hosts the AutoFill panel for one template: a tree of option fillers, toolbar buttons and a
' preview document kept in step with the user's edits. The tree raises two events that drive
' everything else. OptionFillerSelected jumps the preview to an option's first occurrence.
' OptionFillerUpdated queues the filler in a buffer sorted by option independency. The preview
' button then applies the buffer to the Word document in that order, inside an undo record and
' behind a wait form. If that fails, the document is regenerated from the template.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports Microsoft.Office.Interop


Namespace WordToolbox.Template

''' <summary>
''' Interaction logic for UserPanel.xaml 
''' </summary>
Public Class UserPanel : Implements INotifyPropertyChanged
    Private ReadOnly _AutoFillOptionSet As AutoFillOptionSet
    ''' <summary>
    ''' Built in the constructor from the preview document; every update and selection of
    ''' occurrences goes through it.
    ''' </summary>
    Private ReadOnly _previewer As DocumentPreviewer
    ''' <summary>
    ''' Not ReadOnly because it is created in GenerateOptionFillers, after InitializeComponent has
    ''' produced the comment text blocks it needs.
    ''' </summary>
    Private _treeView As AutoFillTreeListView

    ''' <summary>
    ''' Kept only so a failed refresh can be passed to RegenerateAutodocFromTemplate.
    ''' </summary>
    Private ReadOnly autoDocPaneManager As Tools.UI.WordPanePerWindowWrapper(Of AutoFillUserForm)

#Region "Bindings elements"
    ''' <summary>
    ''' Compares the AutoFillOptions by Independency Status
    ''' </summary>
    Public Class SortOptionByIndependency : Implements IComparer(Of AutoFillOption)
        Private ReadOnly AutoFillOptionSet As AutoFillOptionSet

        Public Sub New(AutoFillOptionSet As AutoFillOptionSet)
            Me.AutoFillOptionSet = AutoFillOptionSet
        End Sub

        ''' <summary>
        ''' An independent option compares greater than a dependent one, so an ascending sort puts
        ''' dependent options first and independent ones last; two options of the same status
        ''' compare equal.
        ''' </summary>
        Public Function Compare(x As AutoFillOption, y As AutoFillOption) As Integer Implements IComparer(Of AutoFillOption).Compare
            Dim xIndependent = AutoFillOptionSet.VerifyOptionIndependancy(x)
            Dim yIndependent = AutoFillOptionSet.VerifyOptionIndependancy(y)

            If xIndependent = yIndependent Then
                Return 0
            ElseIf xIndependent Then
                Return 1
            Else
                Return -1
            End If
        End Function
    End Class

    Public Class SortOptionFillerByIndependency : Implements IComparer(Of AutoFillTreeViewItem)
        Private ReadOnly AutoFillOptionSet As AutoFillOptionSet

        Public Sub New(AutoFillOptionSet As AutoFillOptionSet)
            Me.AutoFillOptionSet = AutoFillOptionSet
        End Sub

        Public Function Compare(x As AutoFillTreeViewItem, y As AutoFillTreeViewItem) As Integer Implements IComparer(Of AutoFillTreeViewItem).Compare
            ' Compares the fillers by their AssociatedOption, using the same rule as
            ' SortOptionByIndependency.
            Return New SortOptionByIndependency(AutoFillOptionSet).Compare(x.AssociatedOption, y.AssociatedOption)
        End Function
    End Class

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public ReadOnly Property TemplateName As String
        Get
            ' Only the file name without folder or extension is shown, so "Report.dotx" gives
            ' "Report".
            Return IO.Path.GetFileNameWithoutExtension(_AutoFillOptionSet.TemplatePath)
        End Get
    End Property
#End Region

    Public Sub New(AutoFillOptionSet As AutoFillOptionSet, previewDocument As Microsoft.Office.Interop.Word.Document, autoDocPaneManager As LorviLin.Engine.Tools.UI.WordPanePerWindowWrapper(Of AutoFillUserForm))

        Me._AutoFillOptionSet = AutoFillOptionSet
        ' The previewer must exist before GenerateOptionFillers, whose event handlers call into
        ' it.
        Me._previewer = New DocumentPreviewer(previewDocument, AutoFillOptionSet)
        Me.autoDocPaneManager = autoDocPaneManager

        ' This call is required by the designer.
        Dim culture = System.Threading.Thread.CurrentThread.CurrentUICulture
        ' The UI culture is switched only while InitializeComponent runs, so the XAML loads in the
        ' LorviLin language. The thread's own culture is then put back.
        System.Threading.Thread.CurrentThread.CurrentUICulture = LorviLin.Common.Language.LangManager.LorviLinUICulture
        InitializeComponent()
        System.Threading.Thread.CurrentThread.CurrentUICulture = culture

        ' Add any initialization after the InitializeComponent() call.
        GenerateOptionFillers()
        ' Raised once the bindings from InitializeComponent exist, so the template name is read
        ' and shown.
        NotifyPropertyChanged("TemplateName")
    End Sub
    Private Sub GenerateOptionFillers()
        _treeView = New AutoFillTreeListView(_AutoFillOptionSet, CommentHeaderTextBlock, CommentRichTextBlock) With {.HorizontalAlignment = HorizontalAlignment.Stretch}
        ' The tree's events are hooked before the tree is added to the panel.
        SetupPreviewer()
        'builds main treeview
        AFUOptionPanel.Children.Add(_treeView)
    End Sub


    Private Sub ToNextButton_Click(sender As Object, e As RoutedEventArgs)
        If _treeView.SelectNextIncompleteFiller() = False Then
            Common.UserDialog.ShowMessageBox(Messages.Instance.Word.Template.AutoDoc.AllOptionsFilled,
                                             Messages.Instance.Word.Template.AutoDoc.FindNextIncompleteButton,
                                             MessageBoxButtons.OK,
                                             MessageBoxIcon.Information)
        End If
    End Sub

    Public Property ButtonInExpandMode As Boolean = True
    Private Sub ExpandCollapseButton_Click(sender As Object, e As RoutedEventArgs)
        ' The current mode is passed before it is toggled. Since it starts as True, the first
        ' click expands every group and the next one collapses them.
        _treeView.ExpandOrCollaspseAllGroups(ButtonInExpandMode)
        ButtonInExpandMode = Not ButtonInExpandMode
        ' Notifying lets the button's binding swap its look to the next action.
        NotifyPropertyChanged("ButtonInExpandMode")
    End Sub

    Private Sub FilterButton_Click(sender As Object, e As RoutedEventArgs)
        _treeView.FilterIncompleteFillers(FilterButton.IsChecked.Value)
    End Sub

    Private Sub ScrollViewer_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs)
        Dim scroller = DirectCast(sender, ScrollViewer)
        ' The wheel delta is used directly as a pixel offset: a notch up with Delta 120 moves the
        ' view 120 up. Marking the event handled stops inner controls from scrolling as well.
        scroller.ScrollToVerticalOffset(scroller.VerticalOffset - e.Delta)
        e.Handled = True
    End Sub

#Region "previewer"
    Private Sub SetupPreviewer()
        SetupOnClickPreviewer()
    End Sub

    ''' <summary>
    ''' Fillers edited since the last refresh. It stays Nothing until SetupOnClickPreviewer runs.
    ''' </summary>
    Private fillerBuffer As List(Of AutoFillTreeViewItem)

    Private Sub SetupOnClickPreviewer()
        fillerBuffer = New List(Of AutoFillTreeViewItem)
        AddHandler _treeView.OptionFillerUpdated, AddressOf QueueFiller
        AddHandler _treeView.OptionFillerSelected, AddressOf SelectFirstOccurrence
    End Sub

    Private Sub SelectFirstOccurrence(filler As AutoFillTreeViewItem)
        Try
            _previewer.SelectFirstOccurrence(filler.AssociatedOption)
            ' Takes focus back to the panel once the previewer has made its selection.
            MyBase.Focus()
        Catch ex As Exception
            ' Any failure is only logged, so a click on a filler never raises to the caller.
            Common.Logging.Log.Error("autodoc couldn't select first occurrence. deleted ?", ex)
        End Try
    End Sub

    Private Function SetupWaitForm() As Tools.UI.WaitForm

        Dim waitForm = Tools.UI.WaitForm.GetInstance(True, True)
        waitForm.SetTitle("AutoDoc")
        waitForm.SetLabel(Messages.Instance.Word.Template.AutoDoc.UpdatingOptions)

        Return waitForm
    End Function

    Private Sub QueueFiller(filler As AutoFillTreeViewItem)
        Dim bufferedFiller = fillerBuffer.Find(Function(f) f.AssociatedOption.Id = filler.AssociatedOption.Id)
        If bufferedFiller IsNot Nothing Then
            fillerBuffer.Remove(filler)
        End If
        fillerBuffer.Add(filler)

        'order is important 
        fillerBuffer.Sort(New SortOptionFillerByIndependency(_AutoFillOptionSet))

        NotifyPropertyChanged("PreviewButtonEnabled")
    End Sub

    Public ReadOnly Property PreviewButtonEnabled As Boolean
        Get
            ' False both before setup and once a refresh has emptied the buffer.
            Return fillerBuffer IsNot Nothing AndAlso fillerBuffer.Any
        End Get
    End Property

    Private Sub RefreshDocument(waitForm As Tools.UI.WaitForm)
        For f = 0 To fillerBuffer.Count - 1
            ' Progress counts completed items, so four fillers report 25, 50, 75 and 100.
            waitForm.SetProgress((f + 1) / fillerBuffer.Count * 100)
            waitForm.SetLabel(String.Format(Messages.Instance.Word.Template.AutoDoc.UpdatingOption, fillerBuffer(f).AssociatedOption.Name))

            _previewer.UpdateOccurrences(fillerBuffer(f).AssociatedOption)
        Next

        ' Reached only if every update succeeded. A throw leaves the buffer intact, so the
        ' remaining fillers stay queued.
        fillerBuffer.Clear()
        NotifyPropertyChanged("PreviewButtonEnabled")
    End Sub
#End Region


    Private Sub AFUPreviewDoc_Click(sender As Object, e As RoutedEventArgs)
        ' RefreshAutodoc runs through CustomRecordWrapper under the AutodocRefresh undo-record
        ' label.
        Tools.ToolsWord.CustomRecordWrapper(Common.Language.Messages.Instance.Word.UndoRecord.AutodocRefresh, AddressOf RefreshAutodoc)
    End Sub

    Private Sub RefreshAutodoc()
        Dim refreshFailed As Boolean
        Dim waitForm = SetupWaitForm()

        Try
            ' Screen updating is off during the bulk edits. The Finally block turns it back on
            ' whether or not the refresh threw.
            Engine.Word.Application.ScreenUpdating = False
            waitForm.ShowM(1000)
            waitForm.SetProgress(0)
            RefreshDocument(waitForm)
        Catch ex As Exception
            Common.Logging.Log.Error("autodoc couldn't refresh document entirely. doc corrupted ?", ex)
            refreshFailed = True
        Finally
            Engine.Word.Application.ScreenUpdating = True
            waitForm.Terminate()

            If refreshFailed = True Then
                ' A failed partial refresh falls back to rebuilding the document from the template
                ' with the current option set.
                Engine.Word.RegenerateAutodocFromTemplate(autoDocPaneManager, _AutoFillOptionSet, False)
            End If
        End Try
    End Sub

End Class
End Namespace
