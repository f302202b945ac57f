' Fixers that describe themselves by a font, plus a grouping that applies many such fixers as one
' action. A GroupedFontFixer holds a list of FontFixer instances for the same font type and runs
' them together, while exposing one context string and a focuser supplied by whoever builds it.
Imports LorviLin.Common.Style
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Fixers
    ''' <summary>
    ''' Pairs a text location, handed to TextFixer, with the font whose short description serves as
    ''' the context.
    ''' </summary>
    Public MustInherit Class FontFixer(Of T As IFontWithDescription)
        Inherits TextFixer
        Implements IGroupableFontFixer(Of T)

        Sub New(textLocation As ITextLocation, font As T)
            MyBase.New(textLocation)
            Me.Font = font
        End Sub

        Public Overrides ReadOnly Property Context As String
            Get
                Return Font.GetShortFontDescription()
            End Get
        End Property

        Public ReadOnly Property Font As T Implements IGroupableFontFixer(Of T).Font
    End Class

    Public Class GroupedFontFixer(Of T As IFontWithDescription)
        Implements IFontFixer(Of T)
        Private ReadOnly _fixers As List(Of FontFixer(Of T))

        Friend Sub New(font As T, fixers As List(Of FontFixer(Of T)), focuser As IFocuser)
            Me.Font = font
            Me._fixers = fixers
            Me._Focuser = focuser
        End Sub

        Public Property Font As T Implements IFontFixer(Of T).Font
        Public Sub Fix() Implements IFixer.Fix
            ' Runs the fixers in list order; an empty list does nothing.
            _fixers.ForEach(Sub(fixer) fixer.Fix())
        End Sub

        Public ReadOnly Property Context As String Implements IFixer.Context
            Get
                Return Font.GetShortFontDescription()
            End Get
        End Property

        Private _Focuser As IFocuser
        Public ReadOnly Property Focuser As IFocuser Implements IFixer.Focuser
            Get
                Return _Focuser
            End Get
        End Property
    End Class
End Namespace
