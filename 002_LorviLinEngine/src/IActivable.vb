''' <summary>
''' Extends the conversion tools view model contract with one activation callback, OnActivation.
''' </summary>
Public Interface IActivable
    Inherits PowerPoint.ConversionTools.IConversionToolsViewModel

    Sub OnActivation()
End Interface
