' Backs the window for adding a dynamic template from a folder. It holds the name, the description
' and the chosen path. It also exposes commands that close the window with a dialog result or pick
' a path through the injected browser.
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.Templates.DynamicTemplates.TemplateList.ViewModels
    Public Class DynamicTemplateFromFolderViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _singleFileBrowser As ISingleFileBrowser

        Private _configurationFilePath As String

        Public Sub New(singleFileBrowser As ISingleFileBrowser)
            AddCommand = New ActionCommand(Sub(obj)
                                               ' The command parameter must be the hosting Window.
                                               ' Setting DialogResult lets the caller of ShowDialog
                                               ' read true for add and false for cancel.
                                               Dim window = CType(obj, Window)
                                               window.DialogResult = True
                                               window.Close()
                                           End Sub, True, "New Dynamic Template add")

            CancelCommand = New ActionCommand(Sub(obj)
                                                  Dim window = CType(obj, Window)
                                                  window.DialogResult = False
                                                  window.Close()
                                              End Sub, True, "New Dynamic Template delete")

            _Browse = New ActionCommand(
                Sub(obj)
                    Dim initialPath As String = CommonTools.GetCleanFolderName(ConfigurationFilePath)
                    ' The browser field is assigned after this command is built, which works
                    ' because the lambda reads it only when the command runs.
                    Dim fileToOpen As String = _singleFileBrowser.BrowseSinglePath(initialPath)
                    ' Nothing means the browse was cancelled, so the current path is kept.
                    If fileToOpen IsNot Nothing Then
                        ConfigurationFilePath = fileToOpen
                    End If
                End Sub, True, "New Dynamic Template browse")

            _singleFileBrowser = singleFileBrowser
        End Sub

        'Name & Description
        Public Property Name As String

        Public Property Description As String

        'Configuration File Location
        Public Property ConfigurationFilePath As String
            Get
                Return _configurationFilePath
            End Get
            Set(ByVal value As String)
                ' Notifies only on a real change. Name and Description raise no notifications, so
                ' code that changes them won't refresh the view.
                If _configurationFilePath <> value Then
                    _configurationFilePath = value
                    NotifyPropertyChanged("ConfigurationFilePath")
                End If
            End Set
        End Property

        'Buttons
        Public Property AddCommand As ICommand

        Public Property CancelCommand As ICommand

        Public ReadOnly Property Browse As ICommand
    End Class
End Namespace
