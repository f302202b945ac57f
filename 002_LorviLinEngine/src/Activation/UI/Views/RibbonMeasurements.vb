Namespace Activation.UI.Views
    ''' <summary>
    ''' Where the ribbon sits inside Office's top dock ("MsoWorkPane" titled "Ribbon"), in device
    ''' independent pixels: the activation background leaves that band uncovered.
    ''' </summary>
    Public Class RibbonMeasurements
        ''' <summary>Distance from the top of the dock to the top of the ribbon's tabs.</summary>
        Public ReadOnly Property RibbonTop As Double
        ''' <summary>Height at the bottom of the dock that is not ribbon (its border line).</summary>
        Public ReadOnly Property RibbonBottomOffset As Double

        Public Sub New(ribbonTop As Double, ribbonBottomOffset As Double)
            Me.RibbonTop = ribbonTop
            Me.RibbonBottomOffset = ribbonBottomOffset
        End Sub

        ''' <summary>
        ''' The measurements of the Office versions the add-in supports (2013 onwards): the dock
        ''' starts with the tabs and ends with a one-pixel border.
        ''' </summary>
        Public Shared ReadOnly Property GetMeasurements As RibbonMeasurements = New RibbonMeasurements(0, 1)
    End Class
End Namespace
