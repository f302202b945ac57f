' Exposes the solid fill of a text run through the shared solid-fill wrapper interface. Run
' colours can then be read like other wrapped elements.
Imports DocumentFormat.OpenXml.Drawing

Namespace PowerPoint.Helpers.OpenXml.OpenXmlWrappers

    Public Class OpenXmlRunWrapper
        Implements ISolidFillOpenXmlElementWrapper

#Region "Variables"

        Private ReadOnly _run As DocumentFormat.OpenXml.Drawing.Run

#End Region

#Region "Constructor"

        Public Sub New(run As DocumentFormat.OpenXml.Drawing.Run)
            _run = run
        End Sub

#End Region

#Region "Public properties"

        Public ReadOnly Property SolidFill As SolidFill Implements ISolidFillOpenXmlElementWrapper.SolidFill
            Get
                ' Looks only at the direct children of the run properties. It returns the first
                ' SolidFill found, or Nothing if the run has no fill of its own.
                Return _run.RunProperties.GetFirstChild(Of SolidFill)()
            End Get
        End Property

#End Region

    End Class

End Namespace
