Imports System.Windows.Controls
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.SlideConverter.UI.Source.ViewModels

Namespace PowerPoint.SlideConverter.UI.Source.XAML

    ''' <summary>
    ''' Interaction logic for SlideConverterPane.xaml
    ''' </summary>
    Partial Public Class SlideConverterPane
        Inherits UserControl

#Region "Properties"

        ''' <summary>
        ''' Gets the ViewModel associated to this View.
        ''' </summary>
        Public ReadOnly Property ViewModel As SlideConverterPaneViewModel
            Get
                ' Throws if DataContext holds another type; returns Nothing while DataContext is
                ' Nothing.
                Return DirectCast(DataContext, SlideConverterPaneViewModel)
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SlideConverterPane">SlideConverterPane</see> class.
        ''' </summary>
        ''' <param name="slideConverterPaneViewModel">The slide converter pane view model.</param>
        Public Sub New(slideConverterPaneViewModel As SlideConverterPaneViewModel)
            ' The UI culture is switched only around InitializeComponent so the XAML loads its
            ' resources in the add-in's language, then restored so the host thread keeps its own
            ' culture.
            Dim tempCultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
            Threading.Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture

            InitializeComponent()
            Threading.Thread.CurrentThread.CurrentUICulture = tempCultureInfo
            DataContext = slideConverterPaneViewModel
        End Sub

#End Region

    End Class


End Namespace
