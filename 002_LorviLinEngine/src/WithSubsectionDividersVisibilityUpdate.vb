Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

''' <inheritdoc />
''' <summary>
''' This class is a decorator that will add a subSectionDividerVisibilityDeg to a valueUpdateCommand, if  .SubSectionsCanHaveSlide
''' parameter is modified
''' </summary>
Public Class WithSubsectionDividersVisibilityUpdate(Of T)
    Inherits UpdateValueCommandDecoratorBase(Of T)
    Private ReadOnly _tocController As TocController

    Public Sub New(wrappedCommand As IValueUpdateCommand(Of T), tocController As TocController)
        MyBase.New(wrappedCommand)
        _tocController = tocController
    End Sub

    ''' <summary>
    ''' The value is read back from the TOC options instead of from newValue, so this works for
    ''' whichever option T the wrapped command sets. It runs only after the wrapped command has
    ''' stored the new value.
    ''' </summary>
    Protected Overrides Sub AfterWrappedCommandExecuted(newValue As T)
        Dim newSubSectionsCanHaveSlideValue = _tocController.Toc.tocOptions.SubSectionsCanHaveSlide
        _tocController.UpdateSubSectionDividersVisibility(newSubSectionsCanHaveSlideValue, False)
    End Sub
End Class
