Imports System.ComponentModel
Imports System.Linq
Imports LorviLin.Common.Language
Imports LorviLin.Engine.WordToolbox.SmartCheck

Namespace WordToolbox.SmartCheck.UI
    ''' <summary>
    ''' View model for the Settings from SmartCheck
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default")>
    Public Class SettingsViewModel
        Implements INotifyPropertyChanged

#Region "Constructor"
        ''' <summary>
        ''' Reference to the smart check controller
        ''' </summary>
        Private ReadOnly _controller As SmartCheckController

        ''' <summary>
        ''' The display names are read once when the type is first used. Later changes to the
        ''' message language are not reflected in this dictionary.
        ''' </summary>
        Shared Sub New()
            AvailableLanguages = New Dictionary(Of SupportedLanguages, String) From {
                    {SupportedLanguages.English, Messages.Instance.SmartCheck.UI.Language.English},
                    {SupportedLanguages.French, Messages.Instance.SmartCheck.UI.Language.French}
                    }
        End Sub

        ''' <summary>
        ''' Create the view model and pass it the Checkers and the Fixers
        ''' </summary>
        ''' <param name="controller">Smart check controller (that will then be instanciated)</param>
        Public Sub New(ByRef controller As SmartCheckController)
            ' Only a reference is kept, and the categories are read from the controller on each
            ' access.
            _controller = controller
        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' Available languages (ID and displayed name)
        ''' </summary>
        Public Shared Property AvailableLanguages As Dictionary(Of SupportedLanguages, String)

        ''' <summary>
        ''' A caption for the view, not an action.
        ''' </summary>
        Public ReadOnly Property Refresh As String
            Get
                Return Messages.Instance.SmartCheck.UI.Analyse
            End Get
        End Property

        Public ReadOnly Property FixAll As String
            Get
                Return Messages.Instance.SmartCheck.UI.FixAll
            End Get
        End Property


        Public ReadOnly Property IsFixButtonEnabled As Boolean
            Get
                ' True if any category implementing IFixable has its button enabled. Other
                ' categories are ignored, and an empty list gives False.
                Return _controller.Categories.OfType(Of IFixable).Any(Function(c As IFixable) c.IsFixButtonEnabled)
            End Get
        End Property

        ''' <summary>
        ''' The language is stored in the shared Options, so every checker reading Options.Lang sees
        ''' the change. QuotesLanguageChecker keeps the characters it captured at construction.
        ''' </summary>
        Public Overloads Property SelectedLanguage As SupportedLanguages
            Get
                Return Options.Lang
            End Get

            Set(value As SupportedLanguages)
                Options.Lang = value
                ' Only this property is announced, and AvailableLanguages is not refreshed.
                OnPropertyChanged("SelectedLanguage")
            End Set
        End Property
#End Region
#Region "Event"
        '' <inheritdoc />
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Raise the property changed event
        ''' </summary>
        ''' <param name="propertyName">Property name</param>
        Public Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
#End Region

    End Class
End Namespace
