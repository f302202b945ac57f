' View-model contract with shift-up and shift-down commands for a template, plus flags marking the
' first and last positions.
Imports System.Windows.Input

Namespace PowerPoint.Templates.UI
    Friend Interface IShiftableTemplateViewModel
        ReadOnly Property ShiftUpCommand As ICommand
        ReadOnly Property ShiftDownCommand As ICommand
        ReadOnly Property IsFirst As Boolean
        ReadOnly Property IsLast As Boolean
    End Interface
End Namespace
