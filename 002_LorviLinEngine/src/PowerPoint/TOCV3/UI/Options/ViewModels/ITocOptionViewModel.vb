Namespace PowerPoint.TOCV3.UI.Options.ViewModels
''' <summary>
''' This part is in charge of managing the Table fof Content checkboxes mostly for the Advanced Options
''' </summary>
Public Interface ITocOptionViewModel(Of T)
    ReadOnly Property Description As String
    ReadOnly Property ToolTip As String
    Property Value As T

    ''' <summary>
    ''' ValueChanged carries no arguments, so handlers read Value again to get the new value.
    ''' </summary>
    Event ValueChanged()
End Interface
End Namespace
