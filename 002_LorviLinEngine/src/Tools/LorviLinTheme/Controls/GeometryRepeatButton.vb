' Extends RepeatButton with a Geometry dependency property that a style or template can bind to.
' The property is registered with empty metadata, so it defaults to Nothing and has no change
' callback. Its CLR wrapper only forwards to GetValue and SetValue.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media

Namespace Tools.LorviLinTheme.Controls
    Public Class GeometryRepeatButton
        Inherits RepeatButton


        Public Shared ReadOnly GeometryProperty As DependencyProperty =
                                   DependencyProperty.
                                   Register("Geometry",
                                            GetType(Geometry),
                                            GetType(GeometryRepeatButton),
                                            New UIPropertyMetadata())

        Public Property Geometry As Geometry
            Get
                Return GetValue(GeometryProperty)
            End Get
            Set(ByVal value As Geometry)
                SetValue(GeometryProperty, value)
            End Set
        End Property
    End Class
End Namespace
