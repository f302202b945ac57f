' Builds one row of the auto-fill tree. A row is either a group header that expands and collapses,
' or an option row with a label and an input control bound two-way to its AutoFillOption. Header
' visuals bind to computed properties on the item itself, and they update only when Refresh raises
' PropertyChanged. Edits are reported through FillerContentChanged, with text input debounced by a
' timer. SelectMe clears other highlights through the owning tree view, fills the shared comment
' controls, expands the parent and focuses the input. Tab and Shift+Tab move between rows using
' the index captured at construction.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.WordToolbox.Template
Imports LorviLin.Engine.WordToolbox.Template.SirenFinderExceptions

Namespace WordToolbox.Template
    <Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Class AutoFillTreeViewItem
        Inherits TreeViewItem
        Implements INotifyPropertyChanged

#Region "Constructors, members"
        ''' <summary>
        ''' Owning tree view. It supplies the filler index at construction, moves selection on Tab,
        ''' and clears other highlights when this item is selected.
        ''' </summary>
        Private ReadOnly treeview As AutoFillTreeListView
        ''' <summary>
        ''' Set only for option items and Nothing for group items; IsCompleted relies on that
        ''' difference.
        ''' </summary>
        Private ReadOnly AutoFillOption As AutoFillOption
        ''' <summary>
        ''' Set only for group items. For option items it stays Nothing, which VB string comparison
        ''' treats as an empty string in the mouse handler.
        ''' </summary>
        Private ReadOnly groupName As String
        Private optionFillerPanel As DockPanel
        Private optionNameTextBlock As TextBlock
        ''' <summary>
        ''' Input control matching the option type. SelectMe focuses it, and its GotFocus calls back
        ''' into SelectMe.
        ''' </summary>
        Private editControl As Control
        ''' <summary>
        ''' Position among fillers used for Tab navigation. It is read from the tree view's
        ''' CurrentFillerIndex when the item is built.
        ''' </summary>
        Private ReadOnly index As Integer

        Private Const FONTSIZE_BIG As Integer = 14
        Private Const FONTSIZE_DEFAULT As Integer = 12

        Private Const URI_ARROWUP As String = "pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/arrowBlueUp.png"
        Private Const URI_ARROWDOWN As String = "pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/arrowBlueDown.png"
        Private Const URI_LOUPE As String = "pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/Loupe.png"

        Private Shared ReadOnly BRUSH_OFFICE_BLUE As Brush = New SolidColorBrush(Color.FromRgb(43, 87, 154))
        Private Shared ReadOnly BRUSH_OFFICE_LIGHTBLUE As Brush = New SolidColorBrush(Color.FromRgb(194, 213, 242))
        Private Shared ReadOnly BRUSH_OFFICE_GRAY As Brush = New SolidColorBrush(Color.FromRgb(68, 68, 68))
        Private Shared ReadOnly BRUSH_OFFICE_WHITE As Brush = New SolidColorBrush(Colors.White)

        Private Shared ReadOnly MARGIN_DENSE As Thickness = New Thickness(0, 0, 0, 0)
        Private Shared ReadOnly MARGIN_LOOSE As Thickness = New Thickness(0, 2, 0, 0)


        ''' <summary>
        ''' Shared setup for both kinds of item. Because it reads CurrentFillerIndex, the tree view
        ''' must set that value before creating each item.
        ''' </summary>
        Private Sub New(treeview As AutoFillTreeListView)
            Me.FontSize = 14
            Me.treeview = treeview
            index = treeview.CurrentFillerIndex
        End Sub

        ''' <summary>
        ''' Option item: the header shows a colored bar, a gray label, an optional search button and
        ''' an edit control chosen by option type.
        ''' </summary>
        Public Sub New(AutoFillOption As AutoFillOption, treeview As AutoFillTreeListView)
            Me.New(treeview)
            Me.AutoFillOption = AutoFillOption
            SetupFillerPanel()
            SetupTreeViewItem()
        End Sub

        ''' <summary>
        ''' Group item: the header shows a colored bar, a larger blue label and an arrow image that
        ''' follows IsExpanded.
        ''' </summary>
        Public Sub New(groupName As String, treeview As AutoFillTreeListView)
            Me.New(treeview)
            Me.groupName = groupName
            SetupGroupPanel()
            SetupTreeViewItem()
        End Sub
#End Region
#Region "Properties for two-way binding"
        ''' <summary>
        ''' Computed on every read, so bindings see a change only after Refresh. A child item gets a
        ''' light-blue bar and a parent with children a dark-blue one. An item that is neither child
        ''' nor parent gets a transparent bar.
        ''' </summary>
        Public ReadOnly Property BorderColor As Brush
            Get
                If IsChild Then Return BRUSH_OFFICE_LIGHTBLUE
                Return If(Me.HasItems, BRUSH_OFFICE_BLUE, Brushes.Transparent)
            End Get
        End Property

        ''' <summary>
        ''' Child rows use no margin, while other rows get a 2-pixel top offset that separates them.
        ''' </summary>
        Public ReadOnly Property BorderMargin As Thickness
            Get
                If IsChild Then Return MARGIN_DENSE
                Return MARGIN_LOOSE
            End Get
        End Property

        ''' <summary>
        ''' Loads the up arrow when the item is expanded and the down arrow when it is collapsed. A
        ''' new image is loaded on each read.
        ''' </summary>
        Public ReadOnly Property CollapseExpandImageSource As ImageSource
            Get
                Dim imS = ImagesHelper.LoadBitmapImage(If(IsExpanded, URI_ARROWUP, URI_ARROWDOWN))
                Return imS
            End Get
        End Property
#End Region
#Region "Visual reference from usercontrol"
        Public ReadOnly Property AssociatedOption As AutoFillOption
            Get
                Return AutoFillOption
            End Get
        End Property

        ''' <summary>
        ''' The getter reads the rendered width, but the setter sets the requested width, so a newly
        ''' set value appears in the getter only after layout.
        ''' </summary>
        Public Property TextBlockWidth As Double
            Get
                Return optionNameTextBlock.ActualWidth
            End Get
            Set(value As Double)
                optionNameTextBlock.Width = value
            End Set
        End Property
#End Region
#Region "Info reference"
        Public ReadOnly Property Group As String
            Get
                Return groupName
            End Get
        End Property

        ''' <summary>
        ''' Set from outside. It changes BorderColor and BorderMargin once Refresh is called.
        ''' </summary>
        Public Property IsChild As Boolean

        ''' <summary>
        ''' Comment, CommentTextBlock and CommentRTB are assigned from outside. SelectMe writes into
        ''' both controls, so they must be set before any item is selected.
        ''' </summary>
        Public Property Comment As String
        Public Property CommentTextBlock As TextBlock
        Public Property CommentRTB As RichTextBox

        ''' <summary>
        ''' Group items have no option and therefore always count as completed.
        ''' </summary>
        Public ReadOnly Property IsCompleted As Boolean
            Get
                Return AutoFillOption Is Nothing OrElse AutoFillOption.IsCompleted
            End Get
        End Property
#End Region
#Region "Panel and label setups"
        Private Sub SetupFillerPanel()
            SetupDockPanel()
            SetupBorder()
            SetupLabel(AutoFillOption.Name, BRUSH_OFFICE_GRAY, FONTSIZE_DEFAULT)
            SetupEditControl()
        End Sub

        Private Sub SetupGroupPanel()
            SetupDockPanel()
            SetupBorder()
            SetupLabel(groupName, BRUSH_OFFICE_BLUE, FONTSIZE_BIG)
            setupEndingImage()
        End Sub

        ''' <summary>
        ''' LastChildFill makes the last child added take the remaining width: the edit control for
        ''' options, or the arrow grid for groups.
        ''' </summary>
        Private Sub SetupDockPanel()
            optionFillerPanel = New DockPanel With {.Margin = New Thickness(0, 0, 0, 0),
                                                    .LastChildFill = True,
                                                    .Background = Brushes.Transparent}
        End Sub

        Private Sub SetupTreeViewItem()
            Me.HorizontalAlignment = HorizontalAlignment.Stretch
            Me.Header = optionFillerPanel
        End Sub

        ''' <summary>
        ''' The bar is 10 wide and 30 high, and binds its margin and color to this item. Refresh can
        ''' therefore restyle it without rebuilding the header.
        ''' </summary>
        Private Sub SetupBorder()
            Dim customBorder As New Border With {.Width = 10, .Height = 30}
            Dim bindingFirst = New Binding With {.Source = Me,
                                            .Path = New PropertyPath("BorderMargin")}
            customBorder.SetBinding(MarginProperty, bindingFirst)
            Dim bindingSecond = New Binding With {.Source = Me,
                                            .Path = New PropertyPath("BorderColor")}
            customBorder.SetBinding(Border.BackgroundProperty, bindingSecond)
            optionFillerPanel.Children.Add(customBorder)
        End Sub

        ''' <summary>
        ''' Two-column grid: a white border stretches across the first column, and the arrow sits in
        ''' an auto-sized second column at the right edge.
        ''' </summary>
        Private Sub setupEndingImage()
            Dim grid As New Grid()
            grid.ColumnDefinitions.Add(New ColumnDefinition)
            Dim col2 As New ColumnDefinition With {.Width = GridLength.Auto}
            grid.ColumnDefinitions.Add(col2)

            Dim border As New Border With {.Background = Brushes.White,
                                           .HorizontalAlignment = HorizontalAlignment.Stretch,
                                           .VerticalAlignment = VerticalAlignment.Stretch}
            grid.Children.Add(border)
            border.SetValue(Grid.ColumnProperty, 0)

            Dim im As New Image With {.Width = 10, .Height = 10, .HorizontalAlignment = HorizontalAlignment.Right}
            grid.Children.Add(im)
            im.SetValue(Grid.ColumnProperty, 1)
            Dim binding = New Binding With {.Source = Me,
                                            .Path = New PropertyPath("CollapseExpandImageSource")}
            im.SetBinding(Image.SourceProperty, binding)
            optionFillerPanel.Children.Add(grid)
        End Sub

        ''' <summary>
        ''' Long names are cut with an ellipsis. The text block is kept in a field for
        ''' TextBlockWidth and for the comment title set by SelectMe.
        ''' </summary>
        Private Sub SetupLabel(label As String, brush As Brush, fontSize As Integer)
            optionNameTextBlock = New TextBlock With {.TextTrimming = TextTrimming.CharacterEllipsis,
                                                      .Margin = New Thickness(5, 0, 0, 0),
                                                      .VerticalAlignment = VerticalAlignment.Center,
                                                      .Text = label,
                                                      .FontSize = fontSize,
                                                      .Foreground = brush}
            optionFillerPanel.Children.Add(optionNameTextBlock)
        End Sub
#End Region
#Region "Child controls setups"
        ''' <summary>
        ''' Each option type maps to one control. Routing GotFocus to SelectMe means clicking
        ''' straight into the input also highlights the row.
        ''' </summary>
        Private Sub SetupEditControl()
            Select Case AutoFillOption.Type
                Case AutoFillOptionType.Text
                    editControl = CreateTextBox()
                Case AutoFillOptionType.SingleChoice
                    editControl = CreateComboBox()
                Case AutoFillOptionType.Bool
                    editControl = CreateCheckBox()
            End Select
            editControl.VerticalAlignment = VerticalAlignment.Center
            editControl.Margin = New Thickness(0, 0, 10, 0)
            editControl.FontSize = 12
            AddHandler editControl.GotFocus, AddressOf SelectMe

            ' The search button is added before the edit control, so the edit control stays the
            ' last child and fills the row.
            If AutoFillOption.Siren Then optionFillerPanel.Children.Add(CreateSirenButton())
            If editControl IsNot Nothing Then optionFillerPanel.Children.Add(editControl)
        End Sub
#End Region
#Region "Controls"
        ''' <summary>
        ''' The PropertyChanged trigger writes CustomText on every keystroke. The TextChanged
        ''' handler only starts the debounce for FillerContentChanged.
        ''' </summary>
        Private Function CreateTextBox() As Control
            Dim tb = New TextBox With {.TextWrapping = TextWrapping.Wrap}
            Dim binding = New Binding With {
                .Source = AutoFillOption,
                .Path = New PropertyPath("CustomText"),
                .Mode = BindingMode.TwoWay,
                .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
            }
            tb.SetBinding(TextBox.TextProperty, binding)
            AddHandler tb.TextChanged, Sub(s As Object, e As TextChangedEventArgs) TextBoxContentChanged()
            Return tb
        End Function

        ''' <summary>
        ''' Debounce timer. It is Nothing whenever no text change is pending.
        ''' </summary>
        Private _bufferTimer As Timers.Timer
        Private Const BUFFER_COUNT_DOWN As Double = 700
        ''' <summary>
        ''' Each change restarts the 700 ms countdown. Example: keys pressed at 0, 200 and 400 ms
        ''' produce a single event at about 1100 ms.
        ''' </summary>
        Private Sub TextBoxContentChanged()
            If _bufferTimer Is Nothing Then
                _bufferTimer = New Timers.Timer(BUFFER_COUNT_DOWN)
                AddHandler _bufferTimer.Elapsed, Sub(s As Object, e As Timers.ElapsedEventArgs) RaiseTextChange()
            Else
                _bufferTimer.Stop()
            End If
            _bufferTimer.Start()
        End Sub

        ''' <summary>
        ''' System.Timers.Timer raises Elapsed on a thread-pool thread, so FillerContentChanged
        ''' arrives here off the UI thread. Stopping and dropping the timer prevents repeat firing
        ''' and lets the next keystroke start a fresh countdown.
        ''' </summary>
        Private Sub RaiseTextChange()
            _bufferTimer.Stop()
            _bufferTimer = Nothing
            RaiseEvent FillerContentChanged(Me)
        End Sub

        ''' <summary>
        ''' SelectedValuePath "Content" makes SelectedValue the chosen item's name string. The
        ''' converter maps that string to and from the SelectedChoices list, and the items are built
        ''' from Choices by name only.
        ''' </summary>
        Private Function CreateComboBox() As Control
            Dim cb = New ComboBox
            Dim binding = New Binding With {
                .Source = AutoFillOption,
                .Path = New PropertyPath("SelectedChoices"),
                .Converter = New AFUSelectedChoicesCBConvertor,
                .Mode = BindingMode.TwoWay
            }
            cb.SelectedValuePath = "Content"
            cb.SetBinding(Selector.SelectedValueProperty, binding)
            For Each choice In AutoFillOption.Choices
                Dim item = New ComboBoxItem
                item.Content = choice.Name
                cb.Items.Add(item)
            Next
            ' Unlike text input, a selection change raises FillerContentChanged at once, without
            ' debouncing.
            AddHandler cb.SelectionChanged, Sub(s As Object, e As SelectionChangedEventArgs) RaiseEvent FillerContentChanged(Me)
            Return cb
        End Function

        Private Function CreateCheckBox() As Control
            ' Three-state mode lets SelectedBoolean be Nothing, shown as indeterminate, as well as
            ' True or False.
            Dim cb = New CheckBox() With {.IsThreeState = True, .HorizontalAlignment = HorizontalAlignment.Left}
            Dim binding = New Binding With {
                .Source = AutoFillOption,
                .Path = New PropertyPath("SelectedBoolean"),
                .Mode = BindingMode.TwoWay
            }
            cb.SetBinding(ToggleButton.IsCheckedProperty, binding)
            ' The handler uses Click, so values pushed in through the binding do not raise
            ' FillerContentChanged.
            AddHandler cb.Click, Sub(sender, routedEventArgs) CheckBoxContentChanged()
            Return cb
        End Function

        Private Sub CheckBoxContentChanged()
            RaiseEvent FillerContentChanged(Me)
        End Sub

        Private Function CreateSirenButton() As Control
            Dim bt = New Button With {.Height = 18,
                .Margin = New Thickness(0, 0, 5, 0),
                .Content = New Image With {.Source = New BitmapImage(New Uri(URI_LOUPE))}}
            AddHandler bt.Click, Sub() SirenButtonClick()
            Return bt
        End Function

        ''' <summary>
        ''' Searches with the option's current text. The task is not awaited, and any failure goes
        ''' to HandleError.
        ''' </summary>
        Private Sub SirenButtonClick()
            Dim finder = New SirenFinder(AutoFillOption.CustomText)
            finder.FindAsync().FireAndForget(AddressOf HandleError)
        End Sub

        ''' <summary>
        ''' Expected finder errors are logged as info and show their own message. Any other
        ''' exception is logged as fatal and shows only the generic error title.
        ''' </summary>
        Private Shared Sub HandleError(ex As Exception)
            Dim msg As String
            If TypeOf ex Is SirenFinderException Then
                Log.Info("expected exception in SirenFinder", ex)
                msg = ex.Message
            Else
                Log.Fatal("unexpected exception in SirenFinder", ex)
                msg = Messages.Instance.Common.TitleError
            End If
            UserDialog.ShowMsgBox(msg, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleError)
        End Sub

#End Region
#Region "INPC"
        ''' <summary>
        ''' Raised only from Refresh, for the computed properties the header binds to.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private Sub NotifyPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Raised after a debounced text edit, a combo selection change or a checkbox click, and
        ''' carries the item that changed.
        ''' </summary>
        Public Event FillerContentChanged As Action(Of AutoFillTreeViewItem)
#End Region
#Region "UI events"
        ''' <summary>
        ''' Because Nothing equals String.Empty in VB comparison, option rows skip the toggle and
        ''' are selected, while group rows toggle expansion. Both paths mark the event handled
        ''' before the base call.
        ''' </summary>
        Protected Overrides Sub OnMouseLeftButtonDown(e As MouseButtonEventArgs)
            If Not e.Handled AndAlso IsEnabled AndAlso groupName <> String.Empty Then
                IsExpanded = Not IsExpanded
                e.Handled = True
            End If
            If groupName = String.Empty Then
                SelectMe()
                e.Handled = True
            End If
            MyBase.OnMouseLeftButtonDown(e)
        End Sub

        ''' <summary>
        ''' Tab moves to the next filler and Shift+Tab to the previous one, by index, through the
        ''' tree view. Only Tab on a selected item is acted on.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If Not e.Handled AndAlso e.Key = Key.Tab AndAlso IsSelected Then
                If (Keyboard.Modifiers And ModifierKeys.Shift) > 0 Then
                    treeview.GetPreviousFiller(index).SelectMe()
                Else
                    treeview.GetNextFiller(index).SelectMe()
                End If
                e.Handled = True
                MyBase.OnKeyDown(e)
            End If
        End Sub

        Private Sub SelectMe(s As Object, e As RoutedEventArgs)
            SelectMe()
        End Sub

        ''' <summary>
        ''' The IsSelected guard stops re-entry: focusing the edit control raises GotFocus, which
        ''' calls back here but returns at once because HighlightPanel has already set IsSelected.
        ''' </summary>
        Public Sub SelectMe()
            If Not IsSelected Then
                treeview.UnhighlightAllFillers()
                HighlightPanel()
                ' Shows this row's name as the comment title. The rich text box gets the comment,
                ' or is cleared when there is none.
                CommentTextBlock.Text = optionNameTextBlock.Text
                If Comment IsNot Nothing Then
                    RichTextBoxHelper.SetText(CommentRTB, Comment)
                Else
                    CommentRTB.Document.Blocks.Clear()
                End If
                ' This is an exact type check. A collapsed parent group is expanded so the row
                ' becomes visible when reached by Tab.
                If Parent.GetType() = GetType(AutoFillTreeViewItem) Then
                    Dim parentItem = CType(Parent, AutoFillTreeViewItem)
                    If parentItem IsNot Nothing AndAlso Not parentItem.IsExpanded Then parentItem.IsExpanded = True
                End If

                If Not editControl.IsFocused Then
                    If editControl.IsVisible Then
                        editControl.Focus()
                    Else ' This branch makes sure that control is focused, even though it is not visible at this point
                        AddHandler editControl.IsVisibleChanged, AddressOf FocusWhenVisible
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The bound properties are computed, so callers must call this after changing IsChild, the
        ''' children or IsExpanded, or the header will not update.
        ''' </summary>
        Public Sub Refresh()
            NotifyPropertyChanged("BorderColor")
            NotifyPropertyChanged("BorderMargin")
            NotifyPropertyChanged("CollapseExpandImageSource")
        End Sub

        ''' <summary>
        ''' One-shot handler: it removes itself after the first visibility change, so later show and
        ''' hide cycles do not move focus.
        ''' </summary>
        Private Sub FocusWhenVisible(sender As Object, e As DependencyPropertyChangedEventArgs)
            editControl.Focus()
            RemoveHandler editControl.IsVisibleChanged, AddressOf FocusWhenVisible
        End Sub

        ''' <summary>
        ''' Setting IsSelected here is the state that the guard in SelectMe checks.
        ''' </summary>
        Private Sub HighlightPanel()
            optionFillerPanel.Background = BRUSH_OFFICE_LIGHTBLUE
            IsSelected = True
        End Sub

        ''' <summary>
        ''' Restores the white background and clears IsSelected, so a later SelectMe runs fully
        ''' again.
        ''' </summary>
        Public Sub UnhighlightPanel()
            optionFillerPanel.Background = BRUSH_OFFICE_WHITE
            IsSelected = False
        End Sub
#End Region
    End Class
End Namespace
