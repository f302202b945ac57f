' Base for slide text checkers: it holds the warning list a checker shares with its warnings and
' builds the short context shown with a warning. GetContext splits the shape text at the location
' and lets the two side helpers widen the location to whole words through a ByRef argument. It
' then trims each side, joins the parts and collapses whitespace.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Checkers
Friend Class TextChecker

    Const MaxPartialContextLength As Integer = 20

    ''' <summary>
    ''' Only the plain space ends a word when widening; a tab or line break does not.
    ''' </summary>
    Const Space = " "c

    Private Shared ReadOnly WhiteSpaceRegex As System.Text.RegularExpressions.Regex = new System.Text.RegularExpressions.Regex("\s+")
    Public Property WarningList As List(Of Warnings.IWarning(Of ITextLocation)) = New List(Of Warnings.IWarning(Of ITextLocation))

    Private Shared Function GetContextSecondPart(afterLocation As String,
                                         locationCanBeInsideaWord As Boolean,
                                         ByRef location As String) As String
        ' With location "qui" and after text "ck brown", the first space is at 2, so location
        ' becomes "quick" and the after text becomes " brown". If there is no space at all,
        ' nothing moves.
        If locationCanBeInsideaWord Then
            Dim firstCharIsSpace As Boolean = afterLocation.Length > 0 AndAlso afterLocation.First() = Space
            If Not firstCharIsSpace Then
                Dim positionOfFirstSpace = afterLocation.IndexOf(Space)
                If Not positionOfFirstSpace = -1 Then
                    location = location & afterLocation.Substring(0, positionOfFirstSpace)
                    afterLocation = afterLocation.Substring(positionOfFirstSpace)
                End If
            End If
        End If
        Return afterLocation.GetFirstTwoWordsOrLess(MaxPartialContextLength)
    End Function

    Private Shared Function GetContextBefore(beforeLocation As String,
                                             locationCanBeInsideaWord As Boolean,
                                             ByRef location As String) As String

        ' For before text "the q" and location "ui", the last space is at 3, giving location "qui"
        ' and before text "the ".
        If locationCanBeInsideaWord Then
            Dim lastCharIsSpace As Boolean = beforeLocation.Length > 0 AndAlso beforeLocation.Last() = Space
            If Not lastCharIsSpace Then
                Dim positionOfLastSpace = beforeLocation.LastIndexOf(Space)
                If Not positionOfLastSpace = -1 Then
                    location = beforeLocation.Substring(positionOfLastSpace + 1) & location
                    beforeLocation = beforeLocation.Substring(0, positionOfLastSpace + 1)
                End If
            End If
        End If
        Return beforeLocation.GetLastTwoWordsOrLess(MaxPartialContextLength)
    End Function

    Protected Function GetContext(location As ITextLocation, locationCanBeInsideaWord As Boolean) As String
        Dim locationText As String = GetLocationText(location)
        Dim parentText = location.ShapeLocation.Shape.TextRange.Text

        Dim textBeforeLocation As String = parentText.Substring(0, location.StartIndexInShapeText0Based)
        Dim contextFirstPart As String = GetContextBefore(textBeforeLocation, locationCanBeInsideaWord, locationText)
        Dim textAfterAfterLocation As String = parentText.Substring(location.LastCharIndex + 1)
        Dim contextSecondPart As String = GetContextSecondPart(textAfterAfterLocation, locationCanBeInsideaWord, locationText)
        Dim preContext As String = JoinContextParts(locationText, contextFirstPart, contextSecondPart)

        ' Collapsing after the join also turns line breaks inside the location into single spaces.
        Dim context As String = GetContextWithoutNewLines(preContext)
        Return context
    End Function

    Protected Function GetLocationText(location As ITextLocation) As String
        Dim shapeText As String = location.ShapeLocation.Shape.TextRange.Text
        Return shapeText.Substring(location.StartIndexInShapeText0Based, location.Length)
    End Function

    Protected Function GetContextWithoutNewLines(text As String) As String
        Return WhiteSpaceRegex.Replace(text, " ")
    End Function

    Protected Overridable Function JoinContextParts(text As String, contextFirstPart As String, contextSecondPart As String) As String
        ' Using the location as the separator of two items yields first part, location, second
        ' part.
        Return String.Join(text, {contextFirstPart, contextSecondPart})
    End Function
End Class
End Namespace
