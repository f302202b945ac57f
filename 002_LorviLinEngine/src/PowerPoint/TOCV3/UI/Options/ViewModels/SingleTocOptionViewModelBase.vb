' Base for options that hold a Single, adding optional lower and upper bounds that a view can
' read.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands

Namespace PowerPoint.TOCV3.UI.Options.ViewModels
Public MustInherit Class SingleTocOptionViewModelBase
    Inherits TocOptionViewModelBase(Of Single)

    ''' <summary>
    ''' Nothing means no bound is set. The inherited Value setter does not enforce either bound.
    ''' </summary>
    Public Overridable Property MinValue As Single?
    Public Overridable Property MaxValue As Single?

    Public MustOverride Overrides ReadOnly Property Description As String

    Public Sub New(updateCommand As IValueUpdateCommand(Of Single),
                      tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
        MyBase.New(updateCommand, tocOptions)
    End Sub

    Protected Overrides MustOverride Sub InnerSetValue(newValue As Single)
    Protected Overrides MustOverride Function InnerGetValue() As Single
End Class
End Namespace
