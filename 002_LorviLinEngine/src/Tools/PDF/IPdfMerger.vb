Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.PDF
''' <summary>
''' Combines the listed PDF files into one file written at destinationPath.
''' </summary>
Public Interface IPdfMerger

  ''' <summary>
  ''' Merge the given pdf into a single one.
  ''' </summary>
  ''' <param name="pdfsPathToMerge">Pdfs path to merge</param>
  ''' <param name="destinationPath">Destination path</param>
  Sub Merge(pdfsPathToMerge As IEnumerable(Of String), destinationPath As String)

End Interface
End Namespace
