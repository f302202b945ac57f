' Captures a PowerPoint custom layout's name, its design name and its full name as plain strings,
' so layouts can be compared and found again without holding the live object. HasSameFullNameAs
' compares two models by full name. FindCustomLayoutOrNothing turns the model back into a live
' layout in a given presentation: it looks up the design by MasterName, then scans that master's
' layouts for LayoutName.
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.Models
    Public Class LayoutModel
        Public Overridable ReadOnly Property LayoutName As String
        Public Overridable ReadOnly Property MasterName As String
        Public ReadOnly Property FullName As String
        Public ReadOnly Property DisplayFullName As String

        Public Sub New()
        End Sub

        Public Sub New(layout As Microsoft.Office.Interop.PowerPoint.CustomLayout)
            LayoutName = layout.Name
            MasterName = layout.Design.Name
            FullName = layout.FullName
            ' DisplayFullName starts as a copy of FullName taken at construction.
            DisplayFullName = FullName
        End Sub

        Public Function HasSameFullNameAs(otherLayout As LayoutModel) As Boolean
            ' A missing layout counts as a mismatch rather than throwing.
            If otherLayout Is Nothing Then
                Return False
            End If

            Return FullName = otherLayout.FullName
        End Function

        ''' <summary>
        ''' Any failure, such as Designs.Item throwing when no design has MasterName, is swallowed
        ''' and yields Nothing. DebuggerNonUserCode keeps the debugger from stepping into this
        ''' method.
        ''' </summary>
        <DebuggerNonUserCode>
        Public Function FindCustomLayoutOrNothing(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Microsoft.Office.Interop.PowerPoint.CustomLayout
            Dim designs As Microsoft.Office.Interop.PowerPoint.Designs = presentation.Designs
            Try
                Dim design As Microsoft.Office.Interop.PowerPoint.Design = designs.Item(MasterName)
                Dim PPTMaster As Microsoft.Office.Interop.PowerPoint.Master = design.SlideMaster
                Dim PPTCustomLayouts As Microsoft.Office.Interop.PowerPoint.CustomLayouts = PPTMaster.CustomLayouts
                Dim PPTCustomLayoutsCount As Integer = PPTCustomLayouts.Count
                Dim PPTCustomLayoutsCounter As Integer
                ' Office collections are 1-based, hence 1 To Count. The first layout whose Name
                ' equals LayoutName is returned.
                For PPTCustomLayoutsCounter = 1 To PPTCustomLayoutsCount
                    Dim layout As Microsoft.Office.Interop.PowerPoint.CustomLayout = PPTCustomLayouts.Item(PPTCustomLayoutsCounter)
                    Dim customLayoutName As String = layout.Name
                    If LayoutName = customLayoutName Then
                        Return layout
                    End If
                Next
            Catch
            End Try
            Return Nothing
        End Function
    End Class
End Namespace
