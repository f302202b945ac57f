' Holds a font's colour, emphasis flags, size and name, read from a PowerPoint Font or from a
' table style file, and writes them back in three ways. ApplyTo keeps the target's emphasis unless
' at least one flag is set. ApplyAndForceFontEmphasis always writes all three flags, and
' ApplyIfDifferentTo writes only values that differ from the target. WithFontSize and the equality
' members treat instances as values.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
    <Serializable>
    <SerializedIn("TableStyleFileLoader", Common.Attributes.Method.Import, "In PowerPoint Table Styles files")>
    Public Class FontStyle
        Implements IFontStyle

        <Newtonsoft.Json.JsonConverter(GetType(JsonIColorStyleConverter))>
        Public Property Color As IColorStyle
        Public Property Bold As Boolean
        Public Property Italic As Boolean
        Public Property Underline As Boolean
        Public Property Size As Single Implements IFontStyle.Size
        Public Property Name As String

        ''' <summary>
        ''' The colour creator decides which IColorStyle kind represents the font colour; the three
        ''' emphasis tri-states are turned into plain Booleans.
        ''' </summary>
        Public Shared Function From(font As Microsoft.Office.Interop.PowerPoint.Font, colorStyleCreator As Creators.IColorStyleCreator) As FontStyle
            Return New FontStyle() With {
                .Color = colorStyleCreator.CreateFrom(font.Color),
                .Bold = font.Bold.ToBoolean(),
                .Italic = font.Italic.ToBoolean(),
                .Underline = font.Underline.ToBoolean(),
                .Size = font.Size,
                .Name = font.Name
            }
        End Function

        Public Sub ApplyAndForceFontEmphasis(font As Microsoft.Office.Interop.PowerPoint.Font) Implements IFontStyle.ApplyAndForceFontEmphasis
            ApplyFontEmphasisTo(font)
            Color?.ApplyTo(font.Color)
            font.Size = Size
            font.Name = Name
        End Sub

        ''' <summary>
        ''' Emphasis is all-or-nothing. With Bold=False, Italic=True and Underline=False, all three
        ''' are written, so any existing bold is switched off. With all three False, the font keeps
        ''' its current bold, italic and underline.
        ''' </summary>
        Public Sub ApplyTo(font As Microsoft.Office.Interop.PowerPoint.Font) Implements IFontStyle.ApplyTo
            If ShouldOverrideFontEmphasis() Then
                ApplyFontEmphasisTo(font)
            End If

            Color?.ApplyTo(font.Color)
            font.Size = Size
            font.Name = Name
        End Sub

        ''' <summary>
        ''' Compares each value with the font before writing, so unchanged properties are not
        ''' rewritten. Size uses AlmostEquals, and the colour is applied whenever it is present.
        ''' </summary>
        Public Sub ApplyIfDifferentTo(font As Microsoft.Office.Interop.PowerPoint.Font)
            If font.Bold <> Bold.ToMsoTriState() Then
                font.Bold = Bold.ToMsoTriState()
            End If
            If font.Italic <> Italic.ToMsoTriState Then
                font.Italic = Italic.ToMsoTriState
            End If
            If font.Underline <> Underline.ToMsoTriState Then
                font.Underline = Underline.ToMsoTriState
            End If
            Color?.ApplyTo(font.Color)
            If Not font.Size.AlmostEquals(Size) Then
                font.Size = Size
            End If
            If font.Name <> Name Then
                font.Name = Name
            End If
        End Sub

        ''' <summary>
        ''' Returns a new instance that shares the same colour object and leaves the original
        ''' unchanged.
        ''' </summary>
        Public Function WithFontSize(newSize As Single) As IFontStyle Implements IFontStyle.WithFontSize
            Return New FontStyle() With {
                .Name = Name,
                .Size = newSize,
                .Color = Color,
                .Bold = Bold,
                .Italic = Italic,
                .Underline = Underline
            }
        End Function

        ''' <summary>
        ''' Size is compared exactly here, while ApplyIfDifferentTo uses a tolerance; other is
        ''' expected to be non-Nothing, which Equals(Object) checks first.
        ''' </summary>
        Protected Overloads Function Equals(other As FontStyle) As Boolean
            Return Equals(Color, other.Color) AndAlso
                   Bold.Equals(other.Bold) AndAlso
                   Italic.Equals(other.Italic) AndAlso
                   Underline.Equals(other.Underline) AndAlso
                   Size.Equals(other.Size) AndAlso
                   String.Equals(Name, other.Name)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If IsNothing(obj) Then
                Return False
            End If
            If ReferenceEquals(Me, obj) Then
                Return True
            End If
            If Not obj.GetType Is Me.GetType Then
                Return False
            End If
            Return Equals(DirectCast(obj, FontStyle))
        End Function

        ''' <summary>
        ''' Colour and name are folded in only when present; each step multiplies by 397 in Long and
        ''' reduces Mod Integer.MaxValue before CInt to stay in range.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim hash = 0
            If Not Color Is Nothing Then
                hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor Color.GetHashCode()
            End If
            hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor Bold.GetHashCode
            hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor Italic.GetHashCode
            hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor Underline.GetHashCode
            hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor Size.GetHashCode
            If Not Name Is Nothing Then
                hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor Name.GetHashCode
            End If
            Return hash
        End Function

        Private Sub ApplyFontEmphasisTo(font As Microsoft.Office.Interop.PowerPoint.Font)
            font.Bold = Bold.ToMsoTriState()
            font.Italic = Italic.ToMsoTriState()
            font.Underline = Underline.ToMsoTriState()
        End Sub

        ''' <summary>
        ''' True when any flag is set; ApplyTo uses this to decide whether to write emphasis at all.
        ''' </summary>
        Private Function ShouldOverrideFontEmphasis() As Boolean
            Return Bold OrElse Italic OrElse Underline
        End Function
    End Class
End Namespace
