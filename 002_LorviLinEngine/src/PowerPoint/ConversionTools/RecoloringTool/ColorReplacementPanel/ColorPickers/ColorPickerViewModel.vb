' Keeps a color picker's chosen color and the selectable child items shown in its popup. The
' constructor subscribes to each provider's update event. When any provider reports new data,
' SetChildrenAndHandlers rebuilds every child from all providers, pushes the current color into
' them and listens for their picks. A pick from a child flows back through SetPickedColor into
' PickedColor, which announces the change for itself and both derived flags. RefreshContent acts
' on popup state: while the popup is open it asks providers to reload, and while it is closed it
' only re-syncs the existing children.
Imports System.Drawing
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelecteds.ViewModels
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelectedProviders
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Common.Language

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers

  Public Class ColorPickerViewModel
    Inherits NotifyPropertyChangedBase
    Implements IColorPickerViewModel

#Region "members"

    ''' <summary>
    ''' Read on every rebuild, so the provider order fixed here is also the order of Children.
    ''' </summary>
    Private ReadOnly _childProviders As List(Of INotifyColorSelectedProvider)
    ''' <summary>
    ''' Starts as an empty list and is replaced as a whole by SetChildrenAndHandlers, so bindings
    ''' never see Nothing.
    ''' </summary>
    Private _children As List(Of INotifyColorSelected)
    Private _popupIsOpen As Boolean = False
    Private _pickedColor As Color

#End Region

#Region "properties"

    Public ReadOnly Property Children As List(Of INotifyColorSelected)
      Get
        Return _children
      End Get
    End Property

    Public Property PopupIsOpen As Boolean
      Set(value As Boolean)
        _popupIsOpen = value
        NotifyPropertiesChanged(NameOf(PopupIsOpen))
      End Set
      Get
        Return _popupIsOpen
      End Get
    End Property

    Public Property PickedColor As Color Implements IColorPickerViewModel.PickedColor
      Set(value As Color)
        _pickedColor = value
        ' ColorPicked and ColorNotPicked have no setters of their own, so their change must be
        ' announced from here.
        NotifyPropertiesChanged("ColorPicked")
        NotifyPropertiesChanged("ColorNotPicked")
        NotifyPropertiesChanged(NameOf(PickedColor))
      End Set
      Get
        Return _pickedColor
      End Get
    End Property

    Public ReadOnly Property ColorPicked As Boolean
      Get
        ' Color.Empty stands for "nothing picked yet", so exactly one of these two flags is true
        ' at any time.
        Return PickedColor <> Color.Empty
      End Get
    End Property

    Public ReadOnly Property ColorNotPicked As Boolean
      Get
        Return PickedColor = Color.Empty
      End Get
    End Property

#End Region

#Region "Commands"

    Public ReadOnly Property RefreshContentCommand As ICommand = New ActionCommand(AddressOf RefreshContent, True, "Recoloring Tool - Close pop up")
    ''' <summary>
    ''' While the popup is open, providers only start a reload here; new children arrive later
    ''' through their update events. While it is closed, the current children are re-synced to
    ''' PickedColor.
    ''' </summary>
    Private Sub RefreshContent()
      If PopupIsOpen Then
        _childProviders.ForEach(Sub(child) child.Invalidate())
      Else
        Children.ForEach(Sub(child) child.SelectColor(PickedColor))
        NotifyPropertiesChanged(NameOf(Children))
      End If

    End Sub
#End Region

    Public Sub SetChildrenAndHandlers()
      ' Each provider contributes exactly one child, so three providers give three children.
      Dim newChildren = _childProviders.Select(Function(p) p.GetNotifyColorSelected()).ToList()
      _children = newChildren
      ' The current color is pushed before Addhandlers runs, so the view model is not yet
      ' listening to the new children during this sync.
      Children.ForEach(Sub(child) child.SelectColor(PickedColor))
      Addhandlers()
      NotifyPropertiesChanged(NameOf(Children))
    End Sub

    Public ReadOnly Property ClosePopupCommand As ICommand = New ActionCommand(AddressOf ClosePopup, True, "Recoloring Tool - Close pop up")
    Private Sub ClosePopup()
      PopupIsOpen = False
    End Sub

    Public Sub New(childProviders As IEnumerable(Of INotifyColorSelectedProvider))
      _childProviders = childProviders.ToList()
      ' SetChildrenAndHandlers takes no arguments, which matches the parameterless update event it
      ' handles.
      _childProviders.ForEach(Sub(childProvider) AddHandler childProvider.UpdatedNotifyColorSelectedAvailable, AddressOf SetChildrenAndHandlers)
      _children = New List(Of INotifyColorSelected)
    End Sub

    Private Sub Addhandlers()
      _children?.ForEach(Sub(child) AddHandler child.ColorSelected, AddressOf SetPickedColor)
    End Sub

    ''' <summary>
    ''' Target of every child's ColorSelected event. Going through the property raises the change
    ''' notifications.
    ''' </summary>
    Private Sub SetPickedColor(color As Color)
      PickedColor = color
    End Sub

  End Class

End Namespace
