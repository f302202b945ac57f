Option Explicit On
Option Strict On
Option Infer Off

Imports LorviLin.Common.Attributes
Imports Microsoft.Office.Interop
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Namespace Tools.Powerpoint

Public Interface IPresentationHelper
  ''' <summary>
  ''' Applies the action on an opened readonly version of the given presentation.
  ''' </summary>
  ''' <param name="presentationPath">Presentation path</param>
  ''' <param name="action">Action to apply, taking presentation as parameter</param>
  Sub WithOpenedReadOnlyPresentation(presentationPath As String, action As Action(Of Microsoft.Office.Interop.PowerPoint.Presentation))

  ''' <summary>
  ''' Returns the presentation at presentationPath, opening it first if it is not already open.
  ''' </summary>
  Function EnsurePresentationIsOpen(presentationPath As String) As Microsoft.Office.Interop.PowerPoint.Presentation

  ''' <summary>
  ''' Counterpart of WithOpenedReadOnlyPresentation without the read-only restriction.
  ''' </summary>
  Sub WithOpenedPresentation(presentationPath As String, action As Action(Of Microsoft.Office.Interop.PowerPoint.Presentation))

End Interface

End Namespace
