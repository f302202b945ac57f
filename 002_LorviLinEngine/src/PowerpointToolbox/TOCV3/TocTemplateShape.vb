' Represents one template shape kept on a storage custom layout and found there by a NAME tag
' equal to its ID. On first need, FillDataFromShape caches the layout shape's tags, geometry, a
' clipboard data object and a thumbnail. LoadTemplateShape, the ShapeData property and the
' geometry properties each trigger that load. PasteShape uses the cache to drop copies onto
' slides, restoring tags and position. ReplaceShape swaps the layout shape for a new one and
' reloads the cache, while UnloadTemplate clears it so the next access reads the layout again.
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports Office = Microsoft.Office
Imports LorviLin.Common.Extensions
Imports TocMessages = LorviLin.Common.Language.Messages.PowerPoint.Toc
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Helper
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common
Imports LorviLin.Common.Enums
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization

Namespace PowerpointToolbox.TOCV3
<System.Reflection.Obfuscation(Exclude:=True, Feature:="default")>
Public Class TocTemplateShape
    ''' <summary>
    ''' Tag name whose value holds the template ID; every lookup of the layout shape matches this
    ''' tag against _ID.
    ''' </summary>
    Protected Friend Const IDTagKey As String = "NAME"

#Region " Template Type"
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default")>
    Public Enum TemplateShapeType
        Table
        TextContainer
        Picture
        Any
        CannotBeDeleted
    End Enum

    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default")>
    Public Enum TemplateUseType
        Toc = 1
        SectionDivider = 2
        SubSectionDivider = 3
        Reminder = 4
        Breadcrumb = 5
        DisabledBreadcrumb = 6
    End Enum

#End Region 'TemplateType

#Region " public data : basic data and content data"

    Protected _ID As String
    Protected _Name As String
    Protected _Description As String
    Protected _parent As TocShapes
    Protected _type As TemplateUseType
    Protected _ShapeType As TemplateShapeType
    ''' <summary>
    ''' Cached serialized copy of the layout shape; while it is Nothing, ShapeData and the geometry
    ''' properties reload everything from the layout.
    ''' </summary>
    Protected _shapeData As System.Windows.Forms.IDataObject

    'Dictionary for all tags
    Private _sourceTags As Dictionary(Of String, String)

#End Region 'public data

#Region "Private data : UI"
    ''' <summary>
    ''' Bitmap taken from the cached data object; UnloadTemplate disposes and clears it.
    ''' </summary>
    Protected _thumbnail As System.Drawing.Image

    ''' <summary>
    ''' Geometry of the layout shape at load time, reapplied to each pasted copy.
    ''' </summary>
    Protected _top As Single
    Protected _left As Single
    Protected _width As Single
    Protected _height As Single

#End Region 'UI

#Region ".ctors"

    ''' <summary>
    ''' The parent set gives access to the storage layouts, and t selects which storage layout holds
    ''' this shape.
    ''' </summary>
    Public Sub New(UID As String, t As TemplateUseType, shT As TemplateShapeType, ByRef tocShapesSet As TocShapes)
        Me._ID = UID
        Me._parent = tocShapesSet
        Me._type = t
        Me._ShapeType = shT
    End Sub
#End Region '.ctors

#Region "set Get"

    Public ReadOnly Property ID As String
        Get
            Return Me._ID
        End Get
    End Property

    <System.ComponentModel.Description("Shape name")> _
    Public Property Name As String
        Get
            Return Me._Name
        End Get
        Set(value As String)
            Me._Name = value
        End Set
    End Property

    <System.ComponentModel.Description("Details how the shape is used by the algorithm")> _
    Public ReadOnly Property Description As String
        Get
            Return Me._Description
        End Get
    End Property

    Public ReadOnly Property ShapeType As TemplateShapeType
        Get
            Return Me._ShapeType
        End Get
    End Property
#End Region 'set Get

#Region "Public methods : Shape loading and unloading and clear"

    ''' <summary>
    ''' True when at least one shape on the layout carries the NAME tag equal to this ID.
    ''' </summary>
    Public Function FoundInCustomLayout(cl As MsPowerPoint.CustomLayout) As Boolean
        Dim sh = ToolsPpt.GetShapeListFromTag(cl.Shapes.ToList, TocTemplateShape.IDTagKey, Me._ID)
        Return (sh IsNot Nothing AndAlso sh.Count > 0)
    End Function

    ''' <summary>
    ''' Each dictionary key gets the slot in shs at its position in keysShList, and a layout shape
    ''' whose NAME tag matches a key fills that slot. For example, keys {"A","B"} with only a shape
    ''' tagged "A" give shs = {shape, Nothing}, so the result is False. An empty dictionary returns
    ''' True.
    ''' </summary>
    Public Shared Function FoundInCustomLayout(ByRef shList As Dictionary(Of String, TocTemplateShape), layout As MsPowerPoint.CustomLayout) As Boolean
        If shList.Count() = 0 Then Return True

        Dim shs(shList.Count() - 1) As MsPowerPoint.Shape
        Dim keysShList = New List(Of String)()
        keysShList.AddRange(shList.Keys)

        For Each sh As MsPowerPoint.Shape In layout.Shapes
            With sh.Tags
                Dim n = .Count
                ' PowerPoint tag collections are 1-based.
                For i = 1 To n
                    If (.Name(i) = TocTemplateShape.IDTagKey AndAlso keysShList.Contains(.Value(i))) Then
                        shs(keysShList.IndexOf(.Value(i))) = sh
                    End If
                Next i
            End With
        Next sh

        For i As Integer = 0 To shs.Count - 1
            If shs(i) Is Nothing Then
                Return False
            End If
        Next i
        Return True

    End Function
    ''' <summary>
    ''' Same presence check for reminder shapes. When PreLoad is set, each found shape also fills
    ''' the cache of its matching entry (slot i belongs to key i), skipping entries already loaded.
    ''' </summary>
    Public Shared Function FoundInCustomLayout(ByRef shList As Dictionary(Of String, ReminderShape), Cl As MsPowerPoint.CustomLayout, Optional PreLoad As Boolean = True) As Boolean
        If shList.Count() = 0 Then Return True

        Dim shs(shList.Count() - 1) As MsPowerPoint.Shape
        Dim keysShList = New List(Of String)()
        keysShList.AddRange(shList.Keys)
        For Each sh As MsPowerPoint.Shape In Cl.Shapes
            With sh.Tags
                Dim n = .Count
                For i = 1 To n
                    If (.Name(i) = TocTemplateShape.IDTagKey AndAlso keysShList.Contains(.Value(i))) Then
                        shs(keysShList.IndexOf(.Value(i))) = sh
                    End If
                Next i
            End With
        Next sh

        For i As Integer = 0 To shs.Count - 1
            If shs(i) Is Nothing Then
                Return False
            End If
        Next i
        ' Reached only when every slot was filled, so shs(i) is never Nothing here.
        If PreLoad Then
            For i As Integer = 0 To shList.Count - 1
                If shList(keysShList(i))._shapeData Is Nothing Then
                    shList(keysShList(i)).FillDataFromShape(shs(i))
                End If
            Next i
        End If
        Return True
    End Function

    ''' <summary>
    ''' After this, the next access to ShapeData or the geometry reloads from the layout, which
    ''' matters once the layout shape has changed.
    ''' </summary>
    Public Sub UnloadTemplate()

        If Not Me._shapeData Is Nothing Then
            Me._shapeData = Nothing
        End If

        If Not Me._thumbnail Is Nothing Then
            Me._thumbnail.Dispose()
            Me._thumbnail = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Eager load; does nothing if already cached and throws TocException when no layout shape
    ''' carries the ID.
    ''' </summary>
    Public Sub LoadTemplateShape()
        If _shapeData Is Nothing Then
            Dim cl = Me.GetCustomLayout()
            Dim sh = ToolsPpt.GetShapeListFromTag(cl.Shapes.ToList, TocTemplateShape.IDTagKey, _ID)
            If sh Is Nothing OrElse sh.Count = 0 Then
                Log.Fatal("Toc shape : toctemplateshape " & _ID & " of type " & _type & " is not found.")
                Throw New TocException(TocMessages.TocSystemUnexpectedBehavior)
            Else
                FillDataFromShape(sh(0))
            End If
        End If
    End Sub

#End Region ' Shape loading and unloading

#Region "Private methods: data processing"

    ''' <summary>
    ''' Lazy accessor with the same lookup and failure behaviour as LoadTemplateShape; callers that
    ''' paste or read geometry go through it.
    ''' </summary>
    Protected Overridable ReadOnly Property ShapeData As System.Windows.Forms.IDataObject
        Get
            If Me._shapeData Is Nothing Then
                Dim cl = Me.GetCustomLayout()
                Dim sh = ToolsPpt.GetShapeListFromTag(cl.Shapes.ToList, TocTemplateShape.IDTagKey, _ID)
                If sh Is Nothing OrElse sh.Count = 0 Then
                    Log.Fatal("Toc shape : toctemplateshape " & _ID & " of type " & _type & " is not found.")
                    Throw New TocException(TocMessages.TocSystemUnexpectedBehavior)
                Else
                    FillDataFromShape(sh(0))
                End If
            End If
            Return _shapeData
        End Get
    End Property

    ''' <summary>
    ''' Captures what PasteShape later needs: all tags, then geometry, then the optional name and
    ''' description tags, then a clipboard copy of the shape converted into a data object whose
    ''' Bitmap format supplies the thumbnail.
    ''' </summary>
    Protected Sub FillDataFromShape(sh As MsPowerPoint.Shape)
        With sh
            _sourceTags = New Dictionary(Of String, String)()
            With .Tags
                Dim n = .Count
                For i As Integer = 1 To n
                    _sourceTags.Add(.Name(i), .Value(i))
                Next i
            End With


            _top = .Top
            _left = .Left
            _width = .Width
            _height = .Height

            If TagKeys.ShapesTags.IsFoundOnShape(sh, "TOCTEMPLATESHAPEDESCRIPTION") Then
                Me._Description = sh.Tags("TOCTEMPLATESHAPEDESCRIPTION")
            End If
            If TagKeys.ShapesTags.IsFoundOnShape(sh, "TOCTEMPLATESHAPENAME") Then
                Me._Name = sh.Tags("TOCTEMPLATESHAPENAME")
            End If

            Me._shapeData = ClipboardWrapper.CopyPasteFunction(Function()
                                                                   .Copy()
                                                                   Return PptShapeSerializer.ReadAndConvertToDataObject()
                                                               End Function)
            ' The thumbnail is optional; any failure to read the bitmap leaves it Nothing.
            Try
                Me._thumbnail = CType(_shapeData.GetData(System.Windows.Forms.DataFormats.Bitmap, True), System.Drawing.Image)
            Catch
                Me._thumbnail = Nothing
            End Try


            ' The data is already captured, so clipboard-clearing errors are ignored.
            Try
                Call ClipboardWrapper.ClearClipboard()
            Catch

            End Try
        End With
    End Sub

    ''' <summary>
    ''' With no cached thumbnail, reading ShapeData forces FillDataFromShape, which sets _thumbnail
    ''' as it loads; load failures are logged and Nothing is returned.
    ''' </summary>
    Friend ReadOnly Property ThumbNail As System.Drawing.Image
        Get
            If _thumbnail Is Nothing Then
                Try
                    Dim data = CType(ShapeData, System.Windows.Forms.DataObject)
                Catch ex As Exception
                    Log.Error("Could not generate thumbnail for TocTemplateShape", ex)
                End Try
            End If
            Return _thumbnail
        End Get
    End Property

    ''' <summary>
    ''' First puts the cached data object on the clipboard and pastes it as a shape. On any
    ''' exception it falls back to copying the live layout shape. The first shape of the pasted
    ''' range is the one returned.
    ''' </summary>
    Public Function PasteShape(slide As MsPowerPoint.Slide, Optional copyTags As Boolean = True) As MsPowerPoint.Shape
        Dim presentation As MsPowerPoint.Presentation = TryCast(slide.Parent, MsPowerPoint.Presentation)
        Dim Shapes As MsPowerPoint.Shapes = slide.Shapes
        Dim rge As MsPowerPoint.ShapeRange
        Try
            rge = ClipboardWrapper.CopyPasteFunction(Function()
                                                         ClipboardWrapper.SetDataObject(ShapeData)
                                                         Return Shapes.PasteSpecial(MsPowerPoint.PpPasteDataType.ppPasteShape)
                                                     End Function)
        Catch e As Exception
            rge = PasteShapeFallBack(Shapes)
        End Try
        Dim res = rge(1)
        Dim tags = res.Tags

        ' Copies all source tags, including NAME, so the pasted shape can later be found by this
        ' ID.
        If copyTags Then
            Dim nTags = _sourceTags.Count - 1
            For i As Integer = 0 To nTags
                tags.Add(_sourceTags.Keys(i), _sourceTags.Values(i))
            Next
        End If

        ' A source without a NAME tag yields an empty uid here.
        Dim uid As String = _sourceTags.GetValueOrDefault(TocTemplateShape.IDTagKey, String.Empty)
        ' SHAPETYPE is added only for section or subsection title IDs and only when the
        ' presentation's algorithm UID is "Standard"; a slide whose parent is not a Presentation
        ' counts as not standard.
        If TagHelper.IsSectionOrSubSectionTitle(uid) AndAlso PresentationUsesStandardAlgorithm(presentation) = True Then
            tags.Add("SHAPETYPE", uid)
        End If
        ' Restores the layout geometry. Setting it can throw, for instance on a locked shape; the
        ' error is logged only when the Office major version is v2013, otherwise swallowed, and
        ' the shape is still returned.
        Try
            With res
                .Top = _top
                .Left = _left
                .Width = _width
                .Height = _height
            End With
        Catch ex As Exception
            If OfficeVersionHelper.GetMajorVersionNumber() = OfficeVersions.v2013 Then
                'no log for 14 because sometimes exception is expected for this version


                Log.Error($"Failed to set back position of toc shape (probably because shape is locked): {ex.Message}")


            End If

        End Try
        Return res
    End Function

    ''' <summary>
    ''' A Nothing presentation gives False without reading the algorithm.
    ''' </summary>
    Private Function PresentationUsesStandardAlgorithm(presentation As MsPowerPoint.Presentation) As Boolean

        If (presentation Is Nothing) Then Return False
        Dim algo As String = TOCalgorithm.GetAlgoUID(presentation)
        Return algo = "Standard"
    End Function

    ''' <summary>
    ''' Copies the live layout shape straight into the target collection when the data-object paste
    ''' fails; throws TocException if the layout shape is gone.
    ''' </summary>
    Private Function PasteShapeFallBack(shapes As MsPowerPoint.Shapes) As MsPowerPoint.ShapeRange
        Dim cl = Me.GetCustomLayout()
        Dim sh = ToolsPpt.GetShapeListFromTag(cl.Shapes.ToList, TocTemplateShape.IDTagKey, _ID)
        If sh Is Nothing OrElse sh.Count = 0 Then
            Log.Fatal("Toc shape : toctemplateshape " & _ID & " of type " & _type & " is not found.")
            Throw New TocException(TocMessages.TocSystemUnexpectedBehavior)
        End If

        Dim res As MsPowerPoint.ShapeRange
        ' Case useful for toctemplateshape as it was a dependency for addins using lorvilin (yolo)
        res = sh(0).CopyPasteFunctionToShapes(shapes)
        Return res
    End Function

    ''' <summary>
    ''' Checks that a candidate replacement matches the template kind. For TextContainer, reaching
    ''' TextFrame.TextRange throws on shapes without text, so the catch returns False. Any,
    ''' CannotBeDeleted and every other value accept any shape.
    ''' </summary>
    Public Shared Function TestShapeBeforeReplace(sh As MsPowerPoint.Shape, type As TemplateShapeType) As Boolean
        Select Case type
            Case TemplateShapeType.Picture
                Return sh.Type = Office.Core.MsoShapeType.msoPicture
            Case TemplateShapeType.Table
                Return sh.Type = Office.Core.MsoShapeType.msoTable
            Case TemplateShapeType.TextContainer
                Try
                    With sh.TextFrame
                        With .TextRange
                            Return True
                        End With
                    End With
                Catch
                    Return False
                End Try
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Copies newShape to the clipboard before deleting the old layout shape, pastes it into the
    ''' same layout, re-tags it with ID, name and description, and reloads the cache from it. A
    ''' missing old shape is tolerated only for Reminder; other types log and throw. Any failure is
    ''' logged and rethrown.
    ''' </summary>
    Friend Sub ReplaceShape(newShape As MsPowerPoint.Shape)

        Log.Info("Replace template toc shape : start")
        Try
            Call ClipboardWrapper.ObsoleteRetryAction(Sub() newShape.Copy())
            Dim old_rge As MsPowerPoint.Shapes = Me.GetCustomLayout().Shapes
            Dim sh = ToolsPpt.GetShapeListFromTag(old_rge.ToList, TocTemplateShape.IDTagKey, _ID)
            If sh Is Nothing OrElse sh.Count = 0 Then
                If Me._type <> TemplateUseType.Reminder Then
                    Log.Error("Toc shape : toctemplateshape " & _ID & " of type " & _type & " is not found.")
                    Throw New TocException(TocMessages.TocSystemUnexpectedBehavior)
                End If
                'dont delete next one, patch in case we reimport a new template.
            Else
                sh(0).Delete()
            End If


            ' Pastes into the same Shapes collection the old shape was deleted from.
            Dim rge As MsPowerPoint.ShapeRange = ClipboardWrapper.ObsoleteRetryFunction(Function() old_rge.Paste(), True)
            Dim res As MsPowerPoint.Shape = rge(1)
            With res.Tags()
                .Add(TocTemplateShape.IDTagKey, _ID)
                .Add("TOCTEMPLATESHAPENAME", Me._Name)
                .Add("TOCTEMPLATESHAPEDESCRIPTION", Me._Description)
            End With
            ' Unloading first disposes the old thumbnail, so the cached data, thumbnail and
            ' geometry then come only from the new shape.
            UnloadTemplate()
            FillDataFromShape(res)
            Log.Info("Replace template toc shape : success")
        Catch ex As Exception
            Log.Fatal("Replace template toc shape : failure ", ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes the three identifying tags so lookups by ID and the name and description reads find
    ''' this shape.
    ''' </summary>
    Public Sub TagShape(shape As MsPowerPoint.Shape)
        With shape.Tags()
            .Add(TocTemplateShape.IDTagKey, Me._ID)
            .Add("TOCTEMPLATESHAPENAME", _Name)
            .Add("TOCTEMPLATESHAPEDESCRIPTION", _Description)
        End With
    End Sub

#End Region ' Paste Shape

#Region "Public Data Stuff"

    ''' <summary>
    ''' Geometry properties force a load through ShapeData when nothing is cached; otherwise they
    ''' return values from the last load, even if the layout shape moved since.
    ''' </summary>
    Public ReadOnly Property Top As Single
        Get
            If Me._shapeData Is Nothing Then Dim o = Me.ShapeData
            Return Me._top
        End Get
    End Property

    Public ReadOnly Property Left As Single
        Get
            If Me._shapeData Is Nothing Then Dim o = Me.ShapeData
            Return Me._left
        End Get
    End Property

    Public ReadOnly Property Width As Single
        Get
            If Me._shapeData Is Nothing Then Dim o = Me.ShapeData
            Return Me._width
        End Get
    End Property

    Public ReadOnly Property Height As Single
        Get
            If Me._shapeData Is Nothing Then Dim o = Me.ShapeData
            Return Me._height
        End Get
    End Property

    ''' <summary>
    ''' Derived as top plus height, e.g. top 50 and height 20 give 70.
    ''' </summary>
    Public ReadOnly Property Bottom As Single
        Get
            If Me._shapeData Is Nothing Then Dim o = Me.ShapeData
            Return Me._height + Me._top
        End Get
    End Property

    ''' <summary>
    ''' Returns the live layout shape rather than cached data; throws TocException when absent, and
    ''' takes the first match if several carry the ID.
    ''' </summary>
    Public Function GetLayoutShape() As MsPowerPoint.Shape
        Dim rge As MsPowerPoint.Shapes = Me.GetCustomLayout().Shapes
        Dim sh = ToolsPpt.GetShapeListFromTag(rge.ToList, TocTemplateShape.IDTagKey, Me._ID)
        If sh Is Nothing OrElse Not sh.Any Then
            Log.Fatal("Toc shape : toctemplateshape " & _ID & " of type " & _type & " is not found.")
            Throw New TocException(TocMessages.TocSystemUnexpectedBehavior)
        End If

        Return sh.First
    End Function
    ''' <summary>
    ''' Storage layout chosen by this template's use type through the parent's TocLayout.
    ''' </summary>
    Private Function GetCustomLayout() As MsPowerPoint.CustomLayout
        Return Me._parent.TocLayout.GetStorageLayout(Me._type, True)
    End Function
    ''' <summary>
    ''' Removes the tags written by TagShape, ReplaceShape and PasteShape, including SHAPETYPE.
    ''' </summary>
    Public Shared Sub RemoveTocShapeTags(shape As MsPowerPoint.Shape)
        With shape.Tags()
            .Delete(TocTemplateShape.IDTagKey)
            .Delete("TOCTEMPLATESHAPENAME")
            .Delete("TOCTEMPLATESHAPEDESCRIPTION")
            .Delete("SHAPETYPE")
        End With

    End Sub

#End Region ' Public Data Stuff

End Class
End Namespace
