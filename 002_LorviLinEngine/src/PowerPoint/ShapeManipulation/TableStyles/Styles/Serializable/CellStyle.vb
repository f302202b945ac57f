' Bundles the fill, per-side borders, font, margins and alignment of one table cell and applies
' them to a PowerPoint cell in a fixed order. ApplyTo first merges caller border instructions over
' a copy of the stored borders. It then writes fill, borders, font, margins and alignment, and
' turns any failure into one localized error message.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
    <Serializable>
    <SerializedIn("TableStyleFileLoader", Common.Attributes.Method.Import, "In PowerPoint Table Styles files")>
    Public Class CellStyle
        Implements ICellStyle

        <Newtonsoft.Json.JsonConverter(GetType(JsonTypeConverter(Of FillStyle)))>
        Public Property FillStyle As IFillStyle

        ''' <summary>
        ''' Reading returns the fill's colour. Writing creates a FillStyle from the value, with 0 as
        ''' its second argument, only when no fill exists yet, so an existing fill is kept and the
        ''' value is ignored.
        ''' </summary>
        <Obsolete>
        <Newtonsoft.Json.JsonConverter(GetType(JsonIColorStyleConverter))>
        Public Property BackgroundColor As IColorStyle
            Get
                Return FillStyle?.ColorStyle
            End Get
            Set(value As IColorStyle)
                If IsNothing(FillStyle) Then
                    FillStyle = New FillStyle(value, 0F)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Keyed by border side; a Nothing value means that side is left untouched when the style
        ''' is applied.
        ''' </summary>
        Public Property BordersStyle As Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle) Implements ICellStyle.BordersStyle

        Public Property FontStyle As IFontStyle Implements ICellStyle.FontStyle

        Public Property AlignmentStyle As IAlignmentStyle
        Public Property MarginStyle As IMarginStyle

        ''' <summary>
        ''' All steps share one Try, so a failure in any step skips the remaining steps and surfaces
        ''' as ErrorMessageException carrying the inner exception's message. FontStyle must be set,
        ''' because the font step calls it without a null check.
        ''' </summary>
        Public Sub ApplyTo(cell As Microsoft.Office.Interop.PowerPoint.Cell, borderInstructions As IList(Of BorderInstruction)) Implements ICellStyle.ApplyTo
            Try
                ApplyFillToCell(cell, FillStyle)
                Dim resultBordersStyle = FollowBorderInstructions(borderInstructions)
                ApplyBordersStyleToCell(cell, resultBordersStyle)
                ApplyFontStyleToCell(cell, FontStyle)
                ApplyMarginStyleToCell(cell, MarginStyle)
                ApplyAlignmentStyleToCell(cell, AlignmentStyle)
            Catch ex As Exception
                Throw New Common.Exceptions.ErrorMessageException(
                    String.Format(
                        Common.Language.Messages.PowerPoint.ShapeManipulation.ShapeStyles.CouldNotApplyTableStyle, ex.Message))
            End Try
        End Sub

        Private Shared Sub ApplyAlignmentStyleToCell(cell As Microsoft.Office.Interop.PowerPoint.Cell, alignmentStyle As IAlignmentStyle)
            If alignmentStyle Is Nothing Then Return
            alignmentStyle.ApplyTo(cell.Shape.TextFrame)
        End Sub

        Private Shared Sub ApplyMarginStyleToCell(cell As Microsoft.Office.Interop.PowerPoint.Cell, marginStyle As IMarginStyle)
            If marginStyle Is Nothing Then Return
            marginStyle.ApplyTo(cell.Shape.TextFrame)
        End Sub

        ''' <summary>
        ''' The copy carries over only the fill and the border dictionary, as the same instances
        ''' rather than copies, together with the new font; alignment and margin stay Nothing.
        ''' </summary>
        Public Function CopyAndUpdateFontStyle(newFont As IFontStyle) As ICellStyle Implements ICellStyle.CopyAndUpdateFontStyle
            Return New CellStyle With {
                .FillStyle = FillStyle,
                .BordersStyle = BordersStyle,
                .FontStyle = newFont
            }
        End Function

        ''' <summary>
        ''' Works on a new dictionary copied from BordersStyle, so instructions never change the
        ''' stored style. Each instruction replaces or adds its border type, so a later instruction
        ''' for the same side wins. A Nothing instruction list yields just the copy, while a Nothing
        ''' BordersStyle makes the dictionary constructor throw.
        ''' </summary>
        Private Function FollowBorderInstructions(borderInstructions As IList(Of BorderInstruction)) As Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)
            Dim resultBordersStyle As New Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)(BordersStyle)
            borderInstructions?.ForEach(Sub(i) resultBordersStyle(i.BorderType) = i.BorderStyle)
            Return resultBordersStyle
        End Function

        Private Shared Sub ApplyFillToCell(cell As Microsoft.Office.Interop.PowerPoint.Cell, fillStyle As IFillStyle)
            If fillStyle Is Nothing Then Return
            fillStyle.ApplyTo(cell.Shape.Fill)
        End Sub

        Private Shared Sub ApplyBordersStyleToCell(cell As Microsoft.Office.Interop.PowerPoint.Cell, bordersStyle As Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle))
            For Each types In bordersStyle
                Dim borderType = types.Key
                Dim borderStyle = types.Value
                ' Skipping Nothing entries keeps whatever border the cell already has on that
                ' side.
                If borderStyle Is Nothing Then Continue For

                Dim border = cell.Borders(borderType)
                borderStyle.ApplyTo(border)
            Next
        End Sub

        Private Shared Sub ApplyFontStyleToCell(cell As Microsoft.Office.Interop.PowerPoint.Cell, fontStyle As IFontStyle)
            fontStyle.ApplyTo(cell.Shape.TextFrame.TextRange.Font)
        End Sub

        ''' <summary>
        ''' Called from Equals(Object) after the null and type checks. Borders are compared with
        ''' SequenceEqual, meaning key/value pairs in enumeration order, with each value compared by
        ''' its own Equals.
        ''' </summary>
        Protected Overloads Function Equals(other As CellStyle) As Boolean
            If BordersStyle Is Nothing Then
                If Not other.BordersStyle Is Nothing Then
                    Return False
                End If
            ElseIf Not BordersStyle?.SequenceEqual(other.BordersStyle) Then
                Return False
            End If

            Return Equals(FillStyle, other.FillStyle) AndAlso
                   Equals(FontStyle, other.FontStyle) AndAlso
                   Equals(AlignmentStyle, other.AlignmentStyle) AndAlso
                   Equals(MarginStyle, other.MarginStyle)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If IsNothing(obj) Then
                Return False
            End If

            If ReferenceEquals(Me, obj) Then
                Return True
            End If

            ' Requires an exact type match, so an instance of a derived type never equals a plain
            ' CellStyle.
            If Not obj.GetType Is Me.GetType Then
                Return False
            End If

            Return Equals(DirectCast(obj, CellStyle))
        End Function

        ''' <summary>
        ''' Alignment and margin are left out of the hash, so styles differing only there share a
        ''' hash, and Equals still tells them apart.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim hash = 0
            If Not FillStyle Is Nothing Then
                hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor FillStyle.GetHashCode()
            End If
            If Not BordersStyle Is Nothing Then
                hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor BordersStyle.GetHashCode()
            End If
            If Not FontStyle Is Nothing Then
                hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor FontStyle.GetHashCode()
            End If
            Return hash
        End Function
    End Class
End Namespace
