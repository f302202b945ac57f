Namespace Tools.Excel.FormulaAnalysis
    ''' <summary>
    ''' Wraps the dependents search of several cells: Save keeps Excel's screen updating and events
    ''' and turns off those asked for, Restore puts back what Save kept.
    ''' </summary>
    Public Class SeveralCellsDependentsWrapper
        Private ReadOnly _disableScreenUpdating As Boolean
        Private ReadOnly _disableEvents As Boolean
        Private _savedScreenUpdating As Boolean
        Private _savedEnableEvents As Boolean

        Public Sub New(disableScreenUpdating As Boolean, disableEvents As Boolean)
            _disableScreenUpdating = disableScreenUpdating
            _disableEvents = disableEvents
        End Sub

        Public Sub Save()
            Dim application = Engine.Excel.Application
            _savedScreenUpdating = application.ScreenUpdating
            _savedEnableEvents = application.EnableEvents
            If _disableScreenUpdating Then application.ScreenUpdating = False
            If _disableEvents Then application.EnableEvents = False
        End Sub

        Public Sub Restore()
            Dim application = Engine.Excel.Application
            application.ScreenUpdating = _savedScreenUpdating
            application.EnableEvents = _savedEnableEvents
        End Sub
    End Class
End Namespace
