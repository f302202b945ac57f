' Result of reading a visual screenshot: it holds either a value, a "next version" marker, or a
' parsing-error marker. Each case is a nested subclass built through From, FromNextVersion or
' ParsingError. The protected constructor keeps new instances to these subclasses. Bind converts
' the value while passing either marker through unchanged. The Has/Is tests compare the exact
' runtime type, so a further subclass of a nested class would match none of them.
Namespace PowerBi.Model

    Friend MustInherit Class MaybeVisual(Of T As VisualScreenshotDataBase)
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Only this case carries data. GetVisualScreenshot returns the instance given to the
        ''' constructor.
        ''' </summary>
        Public Class WithVisual
            Inherits MaybeVisual(Of T)

            Private ReadOnly _visualScreenshot As T
            Public Sub New(visualScreenshot As T)
                _visualScreenshot = visualScreenshot
            End Sub

            Public Function GetVisualScreenshot() As T
                Return _visualScreenshot
            End Function

        End Class

        Public Class NextVersionVisualScreenshot
            Inherits MaybeVisual(Of T)
        End Class

        Public Class ParsingErrorVisualScreenshot
            Inherits MaybeVisual(Of T)
        End Class

        Public Shared Function From(visualScreenshot As T) As WithVisual
            Return New WithVisual(visualScreenshot)
        End Function

        Public Shared Function FromNextVersion() As NextVersionVisualScreenshot
            Return New NextVersionVisualScreenshot()
        End Function

        Public Shared Function ParsingError() As ParsingErrorVisualScreenshot
            Return New ParsingErrorVisualScreenshot()
        End Function

        ''' <summary>
        ''' Maps to MaybeVisual(Of TU): both marker states are rebuilt for TU without calling
        ''' converter. For example, ParsingError().Bind(f) returns a TU ParsingErrorVisualScreenshot
        ''' and f never runs. Only WithVisual invokes converter, on its stored screenshot. Any other
        ''' subclass reaches the exception.
        ''' </summary>
        Public Function Bind(Of TU As VisualScreenshotDataBase)(converter As Func(Of T, TU)) As MaybeVisual(Of TU)
            If HasParsingErrors() = True Then
                Return MaybeVisual(Of TU).ParsingError()
            End If

            If IsNextVersion() = True Then
                Return MaybeVisual(Of TU).FromNextVersion()
            End If

            If IsWithValue() = True Then
                ' The cast cannot fail here, because IsWithValue has just confirmed the exact
                ' type.
                Return MaybeVisual(Of TU).From(converter.Invoke(CType(Me, WithVisual).GetVisualScreenshot()))
            End If

            Throw New ArgumentException(String.Format("couldn't bind type {0}", Me.GetType()))
        End Function

        Public Function HasParsingErrors() As Boolean
            Return Me.GetType() Is GetType(ParsingErrorVisualScreenshot)
        End Function

        Public Function IsNextVersion() As Boolean
            Return Me.GetType() Is GetType(NextVersionVisualScreenshot)
        End Function

        Public Function IsWithValue() As Boolean
            Return Me.GetType() Is GetType(WithVisual)
        End Function

    End Class
End Namespace
