' Wraps a PowerPoint Design for slide checking and exposes its theme font names and its slide
' master as lazily built values. Each property is computed on first read through the inherited
' Dispatch call and stored in a field. Later reads return that stored value. The presentation
' adapter given to the constructor is passed on to the master adapter built here.
Imports LorviLin.Common.Style
Imports LorviLin.Engine.Tools.Extensions.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject

Namespace PowerpointToolbox.SlideCheck.Adapters
    Friend Class DesignAdapter
        Inherits OfficeDispatcher
        Implements IDesignAdapter
        Private ReadOnly _design As Microsoft.Office.Interop.PowerPoint.Design
        Private ReadOnly _presentation As IPresentationAdapter
        Private _fontNames As List(Of String)
        Private _slideMaster As IMasterAdapter

        Public Sub New(design As Microsoft.Office.Interop.PowerPoint.Design, presentation As IPresentationAdapter)
            _design = design
            _presentation = presentation
        End Sub

        Public ReadOnly Property FontNames As List(Of String) Implements IDesignAdapter.FontNames
            Get
                ' The tuple from GetMajorAndMinorFontNames becomes a two-item list in tuple order,
                ' so index 0 holds Item1 and index 1 holds Item2.
                If _fontNames Is Nothing Then
                    _fontNames = Dispatch(Of List(Of String))(
                        Function()
                            Dim t = PptDesignExtensions.GetMajorAndMinorFontNames(_design)
                            Return New List(Of String) From {t.Item1, t.Item2}
                        End Function)
                End If
                Return _fontNames
            End Get
        End Property

        Public ReadOnly Property SlideMaster As IMasterAdapter Implements IDesignAdapter.SlideMaster
            Get
                ' The MasterAdapter is built with this adapter's own presentation adapter, and the
                ' result is kept for every later read.
                If _slideMaster Is Nothing Then
                    _slideMaster = Dispatch(Of MasterAdapter)(
                    Function()
                        Return New MasterAdapter(_design.SlideMaster, _presentation)
                    End Function)
                End If
                Return _slideMaster
            End Get
        End Property
    End Class
End Namespace
