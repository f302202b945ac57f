' Holds breadcrumb display settings and rebuilds them from a JSON string. LoadOptions checks the
' version, deserializes, narrows DisplayMode to one of two modes, and returns default options
' whenever parsing fails or yields nothing.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Serialization
Imports Newtonsoft.Json

Namespace PowerpointToolbox.TOCV3.Breadcrumb
    <Serializable>
    <SerializedIn("BreadcrumbShape", Method.SlideMasterView, "stored in Breadcrumb SectionShape's AlternativeText in Powerpoint presentations SlideMasterView")>
    Public Class BreadcrumbOptions
        Inherits ConfigurationVersionDTO
        Public Property DisplayMode As BreadcrumbDisplayMode
        Public Property TrimTitles As Boolean

        Public Sub New()
            ' Json.NET runs this constructor before setting properties, so JSON without
            ' DisplayMode keeps SubSectionsOnly.
            DisplayMode = BreadcrumbDisplayMode.SubSectionsOnly
        End Sub

        Public Shared Function LoadOptions(json As String) As BreadcrumbOptions
            Try
                ' Runs before deserializing; any exception it raises is logged below and defaults
                ' are returned.
                JsonVersionningHelper.AssertJsonVersionIsCompatible(json, "This Toc configuration needs a more recent LorviLin version (at least {0}, current version is {1})")

                Dim breadcrumbOptions As BreadcrumbOptions = JsonConvert.DeserializeObject(Of BreadcrumbOptions)(json)

                If breadcrumbOptions IsNot Nothing Then
                    ' Any value other than SectionsOnly, including an integer that is not a defined
                    ' member, becomes SubSectionsOnly.
                    breadcrumbOptions.DisplayMode = If(breadcrumbOptions.DisplayMode = BreadcrumbDisplayMode.SectionsOnly, BreadcrumbDisplayMode.SectionsOnly, BreadcrumbDisplayMode.SubSectionsOnly)

                    Return breadcrumbOptions
                End If
            Catch ex As MessageException
                ' Only the message is logged here, without the exception itself.
                Log.Error(ex.Message)
            Catch ex As Exception
                Log.Error("Error while parsing JSON", ex)
            End Try
            ' Reached after any caught exception or when deserialization gives Nothing (for
            ' example the JSON "null"), so callers never receive Nothing.
            Return New BreadcrumbOptions()
        End Function
    End Class
End Namespace
