' Wraps a PowerPoint text range together with its TextRange2 counterpart. The TextRange is used
' for text, position, paragraph alignment, font, characters and bounds. The TextRange2 is used for
' highlight and run highlighting. Most read-only values are fetched through Dispatch on first
' access and then cached. Length is the exception and is queried each time. Runs pairs the runs of
' both range types by index into RunAdapter objects. Sub-range helpers differ in their start
' convention: GetPartialRectangle and SetSubText take a 0-based start and add one, while
' GetSubTextRange passes its start through unchanged as 1-based.
Imports System.Globalization
Imports System.Drawing
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers

Namespace PowerpointToolbox.SlideCheck.Adapters

    Friend Class TextRangeAdapter
        Inherits PotentiallyInvalidTextRangeWrapper
        Implements ITextRangeAdapter


        Sub New(textRange As TextRange, textRange2 As TextRange2)
            MyBase.New(textRange, textRange2)
        End Sub

        ''' <summary>
        ''' Uses a separate flag instead of testing _text for Nothing, so a Nothing result still
        ''' counts as loaded and is not fetched again.
        ''' </summary>
        Private _textIsLoaded As Boolean
        Private _text As String

        Public ReadOnly Property Text As String Implements ITextRangeAdapter.Text
            Get
                If Not _textIsLoaded Then
                    _textIsLoaded = True
                    _text = Dispatch(Function() TextRange.Text)
                End If

                Return _text
            End Get
        End Property

        Private _start As Integer?

        ReadOnly Property Start As Integer Implements ITextRangeAdapter.Start
            Get
                If Not _start.HasValue Then _start = Dispatch(Function() TextRange.Start)
                Return _start.Value
            End Get
        End Property

        Private _highlighted As Boolean?

        ReadOnly Property Highlighted As Boolean Implements ITextRangeAdapter.Highlighted
            Get
                If Not _highlighted.HasValue Then
                    ' The range counts as highlighted only when the highlight's theme color is not
                    ' mixed and its scheme color is not -2.
                    _highlighted = Dispatch(Function()
                                                Dim color = TextRange2.Font.Highlight
                                                Return color.ObjectThemeColor <> MsoThemeColorIndex.msoThemeColorMixed AndAlso
                                                        color.SchemeColor <> -2
                                            End Function)
                End If

                Return _highlighted.Value
            End Get
        End Property


        ''' <summary>
        ''' Not cached, so it reflects edits made through SetSubText.
        ''' </summary>
        ReadOnly Property Length As Integer Implements ITextRangeAdapter.Length
            Get
                Return Dispatch(Function() TextRange.Length)
            End Get
        End Property

        Private _alignment As PpParagraphAlignment?

        ReadOnly Property Alignment As PpParagraphAlignment Implements ITextRangeAdapter.Alignment
            Get
                If Not _alignment.HasValue Then
                    _alignment = Dispatch(Function()
                                              Dim format = TextRange.ParagraphFormat
                                              Return format.Alignment
                                          End Function)
                End If

                Return _alignment.Value
            End Get
        End Property

        Private _font As LorviLin.Common.Style.FontStyle

        Public Property Font As LorviLin.Common.Style.FontStyle
            Get
                If _font Is Nothing Then
                    ' Only the name, size and RGB color are read from the range. Bold and italic
                    ' are always passed as False and underline as none, whatever the text actually
                    ' has.
                    _font = Dispatch(Function()
                                         Dim colorFormat = TextRange.Font.Color
                                         Dim colorValue = colorFormat.RGB
                                         Return New LorviLin.Common.Style.FontStyle(TextRange.Font.Name, TextRange.Font.Size, colorValue, False, False, Microsoft.Office.Interop.Excel.XlUnderlineStyle.xlUnderlineStyleNone)
                                     End Function)
                End If

                Return _font
            End Get
            Set(value As LorviLin.Common.Style.FontStyle)
                ' Only the name, size and color are written to the range. The whole value is then
                ' cached, so a later read returns it as given, including its other fields.
                Dispatch(Sub()
                             TextRange.Font.Name = value.Name
                             TextRange.Font.Size = value.Size
                             TextRange.Font.Color.RGB = value.Color
                         End Sub)
                _font = value
            End Set
        End Property

        Private _runs As IList(Of IRunAdapter)

        ReadOnly Property Runs As IList(Of IRunAdapter) Implements ITextRangeAdapter.Runs
            Get
                ' The run list is built once. Both range types are asked for their runs with the
                ' same arguments, and the run at index i from TextRange is paired with the run at
                ' index i from TextRange2. The loop runs over the count of the TextRange runs.
                If _runs Is Nothing Then
                    _runs = New List(Of IRunAdapter)
                    Dim textRanges = Dispatch(Function() TextRange.Runs(-1, -1).Cast(Of TextRange).ToList())
                    Dim textRanges2 = Dispatch(Function() TextRange2.Runs(-1, -1).Cast(Of TextRange2).ToList())

                    For i As Integer = 0 To textRanges.Count - 1
                        Dim index = i
                        _runs.Add(New RunAdapter(textRanges(index), textRanges2(index)))
                    Next
                End If

                Return _runs
            End Get
        End Property

        Private _proofingLanguageOfFirstChar As SupportedProofingLanguage?

        ReadOnly Property ProofingLanguageOfFirstCharater As SupportedProofingLanguage Implements ITextRangeAdapter.ProofingLanguageOfFirstCharater
            Get
                If Not _proofingLanguageOfFirstChar.HasValue Then

                    Dim defaultCultureinfo As CultureInfo

                    Try
                        ' The first character's LanguageID is turned into a CultureInfo. If
                        ' anything in this step throws, English ("en") is used instead.
                        defaultCultureinfo = Dispatch(Function()
                                                          Dim characters = TextRange.Characters(0, 1)
                                                          Return New CultureInfo(characters.LanguageID)
                                                      End Function)
                    Catch
                        defaultCultureinfo = New CultureInfo("en")
                    End Try

                    ' Only French is detected; every other language, including a failed lookup,
                    ' becomes English.
                    If defaultCultureinfo.TwoLetterISOLanguageName = "fr" Then
                        _proofingLanguageOfFirstChar = SupportedProofingLanguage.French
                    Else
                        _proofingLanguageOfFirstChar = SupportedProofingLanguage.English
                    End If

                End If

                Return _proofingLanguageOfFirstChar.Value
            End Get
        End Property

        Public Function GetPartialRectangle(startIndex0Based As Integer, length As Integer) As RectangleF Implements ITextRangeAdapter.GetPartialRectangle
            ' A zero length is widened to one character so there is still a range to measure. For
            ' example, start 4 with length 0 measures Characters(5, 1).
            If length = 0 Then length = 1

            Return Dispatch(Function()
                                Dim subRange = TextRange.Characters(startIndex0Based + 1, length)
                                Return GetRectangle(subRange)
                            End Function)
        End Function

        Private Shared Function GetRectangle(range As TextRange) As RectangleF
            Return Dispatch(Function()
                                Dim rectangle = New RectangleF(range.BoundLeft, range.BoundTop, range.BoundWidth, range.BoundHeight)
                                Return rectangle
                            End Function)
        End Function

        Public Sub ReleaseUnderlyingComObject() Implements ITextRangeAdapter.ReleaseUnderlyingComObject
            Release()
        End Sub

        ''' <summary>
        ''' Unlike GetPartialRectangle and SetSubText, the start here is already 1-based and is
        ''' passed to Characters as given. The new adapter has empty caches of its own.
        ''' </summary>
        Public Function GetSubTextRange(start1Based As Integer, length As Integer) As ITextRangeAdapter Implements ITextRangeAdapter.GetSubTextRange
            Return Dispatch(Function() New TextRangeAdapter(TextRange.Characters(start1Based, length), TextRange2.Characters(start1Based, length)))
        End Function

        Public Sub ClearHighlight() Implements ITextRangeAdapter.ClearHighlight
            ' The range is selected before each run clears its own highlight, and the selection is
            ' released afterwards. Runs may be built here on first use.
            Dispatch(Sub()
                         TextRange.Select()
                         For Each run In Runs
                             run.ClearHighlight()
                         Next
                         TryUnselect()
                     End Sub)
        End Sub

        ''' <summary>
        ''' A failure to unselect is logged and swallowed, so ClearHighlight still completes.
        ''' </summary>
        Private Sub TryUnselect()
            Try
                TextRange.Application.ActiveWindow.Selection.Unselect()
            Catch ex As Exception
                Log.[Error]("Cannot unselect textrange", ex)
            End Try
        End Sub

        Sub SetSubText(startIndex0Based As Integer, length As Integer, textToInsert As String) Implements ITextRangeAdapter.SetSubText
            ' After replacing the sub-range, the full text is read back into the cache so Text
            ' shows the edited content. For example, with start 0, length 3 and "abc", the first
            ' three characters are replaced through Characters(1, 3).
            Dispatch(Sub()
                         Dim subRange = TextRange.Characters(startIndex0Based + 1, length)
                         subRange.Text = textToInsert
                         _text = TextRange.Text
                     End Sub)
        End Sub
    End Class
End Namespace
