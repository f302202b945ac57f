' Keeps one on/off switch per text checker and stores the switches as XML in smartcheck.xml. A
' single shared instance is read from that file the first time Instance is used. If reading fails
' for any reason, a new instance with every switch on is written out instead. Each property setter
' writes the whole object back at once. GetCheckList turns the switches into checker objects, and
' the shared _loading flag stops the setters from saving while the file is being deserialized.
Imports System.IO
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Config
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.WordToolbox.SmartCheck.Warnings


Imports System.Xml.Serialization

Namespace WordToolbox.SmartCheck
<Serializable, SerializedInAttribute("smartcheck.xml", Common.Attributes.Method.Append)>
Public Class Options
    ''' <summary>
    ''' Set only by the shared constructor, from LangManager.IsInFrench, so it is French or English
    ''' and nothing else.
    ''' </summary>
    <XmlIgnore> Friend Shared Property Lang As SupportedLanguages

    ''' <summary>
    ''' Runs once, before the type is first used, so the language is fixed at that point and later
    ''' changes to LangManager are not seen here.
    ''' </summary>
    Shared Sub New()
        If LangManager.IsInFrench Then
            Lang = SupportedLanguages.French
        Else
            Lang = SupportedLanguages.English
        End If

    End Sub

    ''' <summary>
    ''' Every backing field starts as True, so a fresh instance has all checkers on, and a switch
    ''' whose element is absent from the XML keeps that True value.
    ''' </summary>
    Private _doubleSpaceChecker As Boolean = True
    Public Property DoubleSpaceChecker As Boolean
        Get
            Return _doubleSpaceChecker
        End Get
        Set(value As Boolean)
            _doubleSpaceChecker = value
            ' Rewrites the whole settings file on each assignment, even if the value is unchanged;
            ' while Load is deserializing, Save returns early because _loading is set.
            Save()
        End Set
    End Property

    Private _HighlightedTextCheckerDoubleSpaceChecker As Boolean = True
    Public Property HighlightedTextCheckerDoubleSpaceChecker As Boolean
        Get
            Return _HighlightedTextCheckerDoubleSpaceChecker
        End Get
        Set(value As Boolean)
            _HighlightedTextCheckerDoubleSpaceChecker = value
            Save()
        End Set
    End Property

    Private _CommaChecker As Boolean = True
    Public Property CommaChecker As Boolean
        Get
            Return _CommaChecker
        End Get
        Set(value As Boolean)
            _CommaChecker = value
            Save()
        End Set
    End Property

    Private _FullStopChecker As Boolean = True
    Public Property FullStopChecker As Boolean
        Get
            Return _FullStopChecker
        End Get
        Set(value As Boolean)
            _FullStopChecker = value
            Save()
        End Set
    End Property

    Private _SemiColonChecker As Boolean = True
    Public Property SemiColonChecker As Boolean
        Get
            Return _SemiColonChecker
        End Get
        Set(value As Boolean)
            _SemiColonChecker = value
            Save()
        End Set
    End Property

    Private _ColonChecker As Boolean = True
    Public Property ColonChecker As Boolean
        Get
            Return _ColonChecker
        End Get
        Set(value As Boolean)
            _ColonChecker = value
            Save()
        End Set
    End Property

    Private _QuestionMarkChecker As Boolean = True
    Public Property QuestionMarkChecker As Boolean
        Get
            Return _QuestionMarkChecker
        End Get
        Set(value As Boolean)
            _QuestionMarkChecker = value
            Save()
        End Set
    End Property

    Private _ExclamationMarkChecker As Boolean = True
    Public Property ExclamationMarkChecker As Boolean
        Get
            Return _ExclamationMarkChecker
        End Get
        Set(value As Boolean)
            _ExclamationMarkChecker = value
            Save()
        End Set
    End Property

    Private _LeftParenthesisChecker As Boolean = True
    Public Property LeftParenthesisChecker As Boolean
        Get
            Return _LeftParenthesisChecker
        End Get
        Set(value As Boolean)
            _LeftParenthesisChecker = value
            Save()
        End Set
    End Property

    Private _LeftSquareBracketChecker As Boolean = True
    Public Property LeftSquareBracketChecker As Boolean
        Get
            Return _LeftSquareBracketChecker
        End Get
        Set(value As Boolean)
            _LeftSquareBracketChecker = value
            Save()
        End Set
    End Property

    Private _RightParenthesisChecker As Boolean = True
    Public Property RightParenthesisChecker As Boolean
        Get
            Return _RightParenthesisChecker
        End Get
        Set(value As Boolean)
            _RightParenthesisChecker = value
            Save()
        End Set
    End Property

    Private _RightSquareBracketChecker As Boolean = True
    Public Property RightSquareBracketChecker As Boolean
        Get
            Return _RightSquareBracketChecker
        End Get
        Set(value As Boolean)
            _RightSquareBracketChecker = value
            Save()
        End Set
    End Property

    Private _OpeningQuotationMarkChecker As Boolean = True
    Public Property OpeningQuotationMarkChecker As Boolean
        Get
            Return _OpeningQuotationMarkChecker
        End Get
        Set(value As Boolean)
            _OpeningQuotationMarkChecker = value
            Save()
        End Set
    End Property

    Private _ClosingQuotationMarkChecker As Boolean = True
    Public Property ClosingQuotationMarkChecker As Boolean
        Get
            Return _ClosingQuotationMarkChecker
        End Get
        Set(value As Boolean)
            _ClosingQuotationMarkChecker = value
            Save()
        End Set
    End Property

    Private _QuotesLanguageChecker As Boolean = True
    Public Property QuotesLanguageChecker As Boolean
        Get
            Return _QuotesLanguageChecker
        End Get
        Set(value As Boolean)
            _QuotesLanguageChecker = value
            Save()
        End Set
    End Property

    Private _NumberFormatChecker As Boolean = True
    Public Property NumberFormatChecker As Boolean
        Get
            Return _NumberFormatChecker
        End Get
        Set(value As Boolean)
            _NumberFormatChecker = value
            Save()
        End Set
    End Property

    Private _ForgottenBracketChecker As Boolean = True
    Public Property ForgottenBracketChecker As Boolean
        Get
            Return _ForgottenBracketChecker
        End Get
        Set(value As Boolean)
            _ForgottenBracketChecker = value
            Save()
        End Set
    End Property

    Private _HighlightedTextChecker As Boolean = True
    Public Property HighlightedTextChecker As Boolean
        Get
            Return _HighlightedTextChecker
        End Get
        Set(value As Boolean)
            _HighlightedTextChecker = value
            Save()
        End Set
    End Property

    Private _PlaceholderChecker As Boolean = True
    Public Property PlaceholderChecker As Boolean
        Get
            Return _PlaceholderChecker
        End Get
        Set(value As Boolean)
            _PlaceholderChecker = value
            Save()
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until Instance is first read; after that, every caller shares the same object.
    ''' </summary>
    Private Shared _instance As Options
    ''' <summary>
    ''' Builds a new list with new checker objects on each call, in the fixed order of the If lines
    ''' below. For example, if only CommaChecker and PlaceholderChecker are on, the list holds two
    ''' items, the comma checker first. If every switch is off, the list is empty.
    ''' </summary>
    Friend Shared Function GetCheckList() As List(Of IChecker)
        Dim checkList As List(Of IChecker) = New List(Of IChecker)

        ' The first Instance read here may load the file, or create and save defaults.
        If Instance.DoubleSpaceChecker Then checkList.Add(New DoubleSpaceChecker())
        If Instance.CommaChecker Then checkList.Add(New CommaChecker())
        If Instance.FullStopChecker Then checkList.Add(New FullStopChecker())
        If Instance.SemiColonChecker Then checkList.Add(New SemiColonChecker())
        If Instance.ColonChecker Then checkList.Add(New ColonChecker())
        If Instance.QuestionMarkChecker Then checkList.Add(New QuestionMarkChecker())
        If Instance.ExclamationMarkChecker Then checkList.Add(New ExclamationMarkChecker())
        If Instance.LeftParenthesisChecker Then checkList.Add(New LeftParenthesisChecker())
        If Instance.LeftSquareBracketChecker Then checkList.Add(New LeftSquareBracketChecker())
        If Instance.RightParenthesisChecker Then checkList.Add(New RightParenthesisChecker())
        If Instance.RightSquareBracketChecker Then checkList.Add(New RightSquareBracketChecker())
        If Instance.OpeningQuotationMarkChecker Then checkList.Add(New OpeningQuotationMarkChecker())
        If Instance.ClosingQuotationMarkChecker Then checkList.Add(New ClosingQuotationMarkChecker())
        If Instance.QuotesLanguageChecker Then checkList.Add(New QuotesLanguageChecker())
        If Instance.NumberFormatChecker Then checkList.Add(New NumberFormatChecker())
        If Instance.ForgottenBracketChecker Then checkList.Add(New ForgottenBracketChecker())
        If Instance.HighlightedTextChecker Then checkList.Add(New HighlightedTextChecker())
        If Instance.PlaceholderChecker Then checkList.Add(New PlaceholderChecker())
        Return checkList
    End Function


    ''' <summary>
    ''' Private because Singleton
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Singleton
    ''' </summary>
    Public Shared ReadOnly Property Instance() As Options
        Get
            ' The first access pays the cost of file I/O; later accesses return the cached object.
            If _instance Is Nothing Then
                _instance = Load()

            End If
            Return _instance
        End Get
    End Property

    Private Shared ReadOnly Property StorageFilePath() As String
        Get
            ' Joins the folder returned by FileSystem.WordCustomization(True) and the file name
            ' with a backslash; Load and Save both use this path.
            Return $"{FileSystem.WordCustomization(True)}\smartcheck.xml"
        End Get
    End Property

    ''' <summary>
    ''' Shared flag that is True only while Load is deserializing; Save checks it to skip writing.
    ''' </summary>
    Private Shared _loading As Boolean
    Private Shared Function Load() As Options
        Try
            ' Must be set before Deserialize, because the serializer assigns each property through
            ' its setter, and each setter calls Save.
            _loading = True
            Dim xSer As New XmlSerializer(GetType(Options))
            ' FileMode.Open throws if the file does not exist, which sends control to the Catch.
            ' Malformed XML also lands there, so any unreadable file is replaced by defaults.
            Using file As New FileStream(StorageFilePath, FileMode.Open)
                Return DirectCast(xSer.Deserialize(file), Options)
            End Using
        Catch ex As Exception
            ' Logged as an error for every failure, not only a missing file.
            Log.Error("smartcheck settings not found, generating new default ones", ex)

            ' Starts with every switch on, as the field initializers give.
            Dim theOptions As New Options()
            ' Cleared before Save here, because Save returns at once while the flag is set; the
            ' Finally block would only clear it after this Save had already been skipped.
            _loading = False
            theOptions.Save()
            Return theOptions
        Finally
            ' Also clears the flag on the success path, which returns from inside the Using block,
            ' so later property sets do save.
            _loading = False
        End Try
    End Function

    ''' <summary>
    ''' Serializes the whole instance; StreamWriter creates the file or truncates an existing one,
    ''' so the file always holds the full current set of switches.
    ''' </summary>
    Private Sub Save()
        ' Skipped during deserialization so the file being read is not overwritten while it is
        ' still open.
        If _loading Then Return

        Try
            Dim xSer As New XmlSerializer(GetType(Options))
            Using file As New StreamWriter(StorageFilePath)
                xSer.Serialize(file, Me)
            End Using
        Catch ex As Exception
            ' Failures are logged and swallowed, so the new value stays in memory for this session
            ' even though it was not stored on disk.
            Log.Error("Couldn't save smartcheck settings", ex)
        End Try
    End Sub

End Class
End Namespace
