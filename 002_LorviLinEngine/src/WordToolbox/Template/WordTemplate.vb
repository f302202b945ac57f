Imports System.Reflection
Imports LorviLin.Engine.Word.AutoDoc
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.CommonTools
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions.Word

Namespace WordToolbox.Template
    ''' <summary>
    ''' Class holding a word template and its settings
    ''' </summary>
    <Common.Attributes.SerializedIn("WordTemplateListPersistence", Common.Attributes.Method.Binary, "WordTemplateList.bin file")>
    <Common.Attributes.SerializedIn("WordTemplateListPersistence", Common.Attributes.Method.Json, "WordTemplateList.json file")>
    <Serializable>
    Public Class WordTemplate
        <Obsolete, NonSerialized()> _
        Private _AutoFillOptionSet As AutoFillOptionSet = New AutoFillOptionSet

        ''' <summary>
        ''' A value of 0 means not read yet, so a file that reports 0 pages is read again on every
        ''' access.
        ''' </summary>
        Friend _numberOfPages As Integer = 0
        Friend ReadOnly Property numberOfPages As Integer
            Get
                If _numberOfPages = 0 Then
                    Try
                        _numberOfPages = Tools.CommonTools.ExtendedFileAttributes.GetFileInfo(TemplatePath).Pages
                    Catch ex As Exception
                        ' On failure the count is fixed at 1, so the file is not queried again and
                        ' the error is logged only once.
                        Log.[Error]("Failed to retrieve number of pages for file " & TemplatePath & ". Number of pages set to 1", ex)
                        _numberOfPages = 1
                    End Try

                End If
                Return _numberOfPages
            End Get
        End Property

        Public ReadOnly FileName As String

        ''' <summary>
        ''' FileName is a name inside the configured template folder; TemplatePath adds that folder.
        ''' </summary>
        Sub New(fileName As String)
            Me.FileName = fileName
        End Sub

        Public Sub NewDocFromTemplate(AutoDocPaneManager As Tools.UI.WordPanePerWindowWrapper(Of AutoFillUserForm))
            Try
                Dim optionSet As AutoFillOptionSet = Nothing
                ' When an autofill option set loads for this template, the new document goes to
                ' the autofill form. The file is not checked for existence here and no stats are
                ' tracked.
                If AutoFillOptionSet.TryLoad(TemplatePath, optionSet) Then
                    AutoFillUserForm.Launch(AutoDocPaneManager, optionSet, Application.Documents.Add(Template:=TemplatePath, NewTemplate:=Missing.Value, DocumentType:=Missing.Value, Visible:=True))
                Else
                    Stats.Tracking.StatsTracker.TrackSingleAction(Stats.Tracking.LorviLinActions.WRDInsertTemplate)
                    ' A missing template file creates nothing and shows no message.
                    If IO.File.Exists(TemplatePath) Then
                        With Application.Documents.Add(Template:=TemplatePath, NewTemplate:=False, DocumentType:=Microsoft.Office.Interop.Word.WdDocumentType.wdTypeDocument, Visible:=Missing.Value)
                            Try
                                ' A failure to set the author is ignored, and the document already
                                ' created is kept.
                                .BuiltInDocumentProperties("Author").value = .Application.UserName
                            Catch
                                'For some reason it is hard blocked in a specific laptop
                            End Try
                        End With
                    End If
                End If

            Catch ex As Exception
                ' Errors are logged and shown to the user; they are never rethrown to the caller.
                Log.[Error](String.Format("{0} {1}", NameOf(WordTemplate), NameOf(NewDocFromTemplate)), ex)
                UserDialog.ShowMsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, Language.Messages.Instance.Common.TitleWarning)
            End Try
        End Sub

        Friend ReadOnly Property TemplatePath As String
            Get
                Return Common.Config.FileSystem.WordTemplates(True) & "\" & FileName
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                ' For example, "Report.dotx" gives "Report".
                Return IO.Path.GetFileNameWithoutExtension(FileName)
            End Get
        End Property

        Friend ReadOnly Property ThumbNailPath() As String
            Get
                ' The PNG sits beside the template, so "Report.dotx" gives "Report.dotx.png".
                Return TemplatePath & ".png"
            End Get
        End Property


        ''' <summary>
        ''' Serialized to JSON through JsonImageConverter.
        ''' </summary>
        <Newtonsoft.Json.JsonConverter(GetType(Common.Serialization.JsonImageConverter))>
        Public Property ThumbNail As Image
            Get
                ' Any failure, including the ErrorMessageException thrown below, ends in the outer
                ' Catch. Callers get Nothing rather than an exception.
                Try
                    If _thumbNailIm Is Nothing Then
                        ' A saved PNG is preferred. The template is opened in Word only when no
                        ' PNG exists.
                        If IO.File.Exists(ThumbNailPath) Then
                            Using s As IO.Stream = IO.File.OpenRead(ThumbNailPath)
                                _thumbNailIm = Image.FromStream(s)
                            End Using
                        Else
                            ' The thread culture is switched to Word's UI language while the
                            ' thumbnail is made, and restored in Finally.
                            Dim oldCultInfo As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
                            Dim newCulInfo As Globalization.CultureInfo = New Globalization.CultureInfo(Word.Application.LanguageSettings(Microsoft.Office.Core.MsoAppLanguageID.msoLanguageIDUI))
                            System.Threading.Thread.CurrentThread.CurrentCulture = newCulInfo
                            Word.Application.ScreenUpdating = False
                            Dim LibIsActive As Boolean = False, theDoc As Microsoft.Office.Interop.Word.Document = Nothing
                            Try
                                ' A template that is already the active document is reused and
                                ' left open; only a document opened here is closed.
                                If Word.Application.ActiveDocumentOrNothing IsNot Nothing AndAlso Word.Application.ActiveDocument.FullName = TemplatePath Then
                                    LibIsActive = True
                                    theDoc = Word.Application.ActiveDocument
                                End If
                                If Not LibIsActive Then theDoc = Word.Application.Documents.Open(FileName:=TemplatePath, ReadOnly:=False, Visible:=True, Revert:=False)
                                _thumbNailIm = ThumbnailCreation.ThumbnailAndScreenShotCreator.CreateThumbnailFromDocInLibv1(theDoc)
                                ' Saved next to the template so later calls load the PNG instead
                                ' of opening Word. If saving fails, the built image is still
                                ' cached and is returned on the next access.
                                _thumbNailIm.Save(ThumbNailPath, Imaging.ImageFormat.Png)
                            Catch ex As Exception
                                Log.Debug(Language.Messages.Instance.Common.LorviLinCustomizationCorrupted, ex)
                                Throw New ErrorMessageException(Language.Messages.Instance.Common.LorviLinCustomizationCorrupted, ex)
                            Finally
                                If theDoc IsNot Nothing AndAlso Not LibIsActive Then
                                    ' Closed without saving, so generating the thumbnail never
                                    ' changes the template.
                                    theDoc.Close(Microsoft.Office.Interop.Word.WdSaveOptions.wdDoNotSaveChanges)
                                End If
                                System.Threading.Thread.CurrentThread.CurrentCulture = oldCultInfo
                                Word.Application.ScreenUpdating = True
                            End Try
                        End If
                    End If
                    Return _thumbNailIm
                Catch
                    Return Nothing
                End Try
            End Get
            Set(value As Image)
                ' Replaces only the cached image; the PNG on disk is not written.
                _thumbNailIm = value
            End Set
        End Property


        Dim _thumbNailIm As Image = Nothing

    End Class
End Namespace
