' Adds shared behaviour for links whose destination is a shape. The name falls back to the shape's
' own name when no source name is stored. Selection jumps to the shape; on failure it logs the
' error, calls onError if one is given and returns False.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ImportExcel.ExportedData

Namespace ImportExcel.LorviLinLink
    Public MustInherit Class LorviLinLinkBaseShape
        Inherits LorviLinLinkBase

        Public Overrides ReadOnly Property Name As String
            Get
                If StoredSourceInformation.SourceName = "" Then
                    Return CType(ExportedData, IExportedShape).Name
                Else
                    Return StoredSourceInformation.SourceName
                End If
            End Get
        End Property
        Public Overrides Function SelectLinkInPresentation(onError As Action) As Boolean
            Try
                DirectCast(ExportedData, IExportedShape).Goto()
                Return True
            Catch ex As Exception
                Log.Error("Could not reach destination", ex)
                If onError IsNot Nothing Then onError()
                Return False
            End Try
        End Function

    End Class
End Namespace
