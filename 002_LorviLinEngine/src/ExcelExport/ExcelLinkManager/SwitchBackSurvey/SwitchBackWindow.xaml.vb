Namespace ExcelExport.ExcelLinkManager.SwitchBackSurvey

Public Class SwitchBackWindow
    ''' <summary>
    ''' Friend because the Friend view model type cannot appear in a public signature.
    ''' </summary>
    Friend Sub New(viewModel As SwitchBackSurveyViewModel)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DataContext = viewModel
    End Sub

End Class

End Namespace
