' Finds a presentation's storage custom layouts by matching their names, which come from the
' template use type. The instance lookup gets the layout collection from the presentation item
' given to the constructor, then searches it by name through the shared overload. ChangeType
' renames a layout so that the same lookup later finds it under the new type. Missing layouts are
' logged, and then either yield Nothing or raise a TocException, depending on the caller's flag.
Imports LorviLin.Common.Language.Messages.PowerPoint
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' This component is intended to help managing the creation of layouts that can have different version (TOC/LOD, etc...) that have distincts properties 
    ''' </summary>
    Public Class TocLayoutHelper
        Private ReadOnly _presentationTocItem As IPresentationAsTocItem

        Public Sub New(presentationTocItem As IPresentationAsTocItem)
            _presentationTocItem = presentationTocItem
        End Sub

        ''' <summary>
        ''' Asks for the layout without throwing, so a missing layout gives False rather than an
        ''' exception.
        ''' </summary>
        Public Function HasBreadcrumbShapes(layoutType As TocTemplateShape.TemplateUseType) As Boolean
            Dim storageLayout = GetStorageLayout(layoutType, False)
            Return storageLayout IsNot Nothing AndAlso BreadcrumbShape.FoundInCustomLayout(storageLayout)
        End Function

        ''' <summary>
        ''' The layout's type is carried only by its name, so renaming it is enough to retype it.
        ''' </summary>
        Public Shared Sub ChangeType(ByVal layout As Microsoft.Office.Interop.PowerPoint.CustomLayout, ByVal newType As TocTemplateShape.TemplateUseType)
            layout.Name = GetLayoutName(newType)
        End Sub
        Public Shared Function GetStorageLayout(ByVal layoutType As TocTemplateShape.TemplateUseType, ByVal layouts As Microsoft.Office.Interop.PowerPoint.CustomLayouts) As Microsoft.Office.Interop.PowerPoint.CustomLayout
            Dim layoutName As String = GetLayoutName(layoutType)
            For Each layout As Microsoft.Office.Interop.PowerPoint.CustomLayout In layouts
                ' The first layout whose name matches exactly is returned, and any later
                ' duplicates are ignored.
                If layout.Name = layoutName Then Return layout
            Next
            Common.Logging.Log.Info(String.Format("Could not find storage layout ""{0}""", layoutName))
            Return Nothing
        End Function
        ''' <summary>
        ''' Each known type maps to a fixed name. An unlisted enum value is logged as fatal and
        ''' raises a TocException.
        ''' </summary>
        Friend Shared Function GetLayoutName(layoutType As TocTemplateShape.TemplateUseType) As String

            Select Case layoutType
                Case TocTemplateShape.TemplateUseType.Toc
                    Return "Table of content Storage Layout"
                Case TocTemplateShape.TemplateUseType.SectionDivider
                    Return "Section Divider Storage Layout"
                Case TocTemplateShape.TemplateUseType.SubSectionDivider
                    Return "SubSection Divider Storage Layout"
                Case TocTemplateShape.TemplateUseType.Reminder
                    Return "Reminder shapes Storage Layout"
                Case TocTemplateShape.TemplateUseType.Breadcrumb
                    Return "LorviLin Breadcrumb"
                Case TocTemplateShape.TemplateUseType.DisabledBreadcrumb

                    Return "LorviLin Breadcrumb (Disabled)"
                Case Else
                    Common.Logging.Log.Fatal("The template type is not recognized:" & CInt(layoutType))
                    Throw New TocException(Toc.TocSystemUnexpectedBehavior)
            End Select
        End Function

        ''' <summary>
        ''' Any exception from fetching or searching the layouts is caught, logged and, when the
        ''' flag is set, rethrown wrapped in a new TocException. This includes the not-found
        ''' TocException thrown inside the Try. With the flag False, every failure returns Nothing.
        ''' </summary>
        Friend Function GetStorageLayout(ByVal layoutType As TocTemplateShape.TemplateUseType, Optional ByVal shouldThrowIfNotFound As Boolean = True) As Microsoft.Office.Interop.PowerPoint.CustomLayout
            Try
                Dim layouts = _presentationTocItem.Pres.GetTocLayouts()

                Dim layout = GetStorageLayout(layoutType, layouts)
                If layout Is Nothing AndAlso shouldThrowIfNotFound Then
                    Common.Logging.Log.Fatal("Failure accessing storage layout of type " & CInt(layoutType) & " . Custom layout not found")
                    Throw New TocException(Toc.TocSystemUnexpectedBehavior)
                End If
                Return layout
            Catch e As Exception
                Common.Logging.Log.Fatal("Failure accessing storage layout of type " & CInt(layoutType) & " . Custom layout not found", e)
                If shouldThrowIfNotFound Then Throw New TocException(Toc.TocSystemUnexpectedBehavior, e)
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
