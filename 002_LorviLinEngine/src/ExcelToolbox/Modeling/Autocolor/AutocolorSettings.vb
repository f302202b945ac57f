Imports System.ComponentModel
Imports System.Drawing
Imports LorviLin.Engine.ExcelToolbox.Modeling.Autocolor

Namespace ExcelToolbox.Modeling.Autocolor
    ''' <summary>
    ''' XmlSerializer writes only the public fields and read/write instance properties to
    ''' autocolor.xml. Shared members such as Autocolor and Instance are never written to that file.
    ''' </summary>
    <Serializable()>
    <Common.Attributes.SerializedInAttribute("autocolor.xml in Excel configuration")>
    Public Class AutocolorSettings

        '''<summary> Global toggle for automatically coloring </summary>
        Public Shared Property Autocolor As Boolean
            Get
                ' The global switch is kept in the user settings, not in autocolor.xml.
                Return Config.LocalSettings.UserSettings.Instance.Autocolor
            End Get
            Set(ByVal value As Boolean)
                Config.LocalSettings.UserSettings.Instance.Autocolor = value
            End Set
        End Property

        ''' <summary>
        ''' None returns Nothing, so callers must check for it. [Default] cannot be reached through
        ''' this method.
        ''' </summary>
        Public Function GetStyle(style As AutocolorStyleEnum) As AutocolorStyle
            Select Case style
                Case AutocolorStyleEnum.None
                    Return Nothing
                Case AutocolorStyleEnum.Numeric
                    Return Numeric
                Case AutocolorStyleEnum.DateOrTime
                    Return DateOrTime
                Case AutocolorStyleEnum.FormulaOffBook
                    Return FormulaOffBook
                Case AutocolorStyleEnum.FormulaOffSheet
                    Return FormulaOffSheet
                Case AutocolorStyleEnum.Formula
                    Return Formula
                Case AutocolorStyleEnum.FormulaLinkOffBook
                    Return FormulaLinkOffBook
                Case AutocolorStyleEnum.FormulaLinkOffSheet
                    Return FormulaLinkOffSheet
                Case AutocolorStyleEnum.FormulaLink
                    Return FormulaLink
                Case AutocolorStyleEnum.FormulaPlugOffBook
                    Return FormulaPlugOffBook
                Case AutocolorStyleEnum.FormulaPlugOffSheet
                    Return FormulaPlugOffSheet
                Case AutocolorStyleEnum.FormulaPlug
                    Return FormulaPlug
                Case Else
                    ' Any value not listed above, including an undefined cast integer, throws
                    ' instead of falling back to [Default].
                    Throw New InvalidEnumArgumentException("style")
            End Select
        End Function

        '''<summary> Autocolor rules </summary>
        Public colorFormula As Boolean = True 'global toggle, contains all other "formula" bools
        Public specificFormulaPlug As Boolean = True 'global toggle for autocolor "formula closest sheet" 
        Public specificFormulaPlugOffSheet As Boolean = True 'individual toggle for autocolor "formula other sheets" 
        Public specificFormulaPlugOffBook As Boolean = True 'individual toggle for autocolor "formula other books" 
        Public specificFormulaLink As Boolean = True 'global toggle for autocolor "formula link closest"
        Public specificFormulaLinkOffSheet As Boolean = True 'global toggle for autocolor "formula link same sheet"
        Public specificFormulaLinkOffBook As Boolean = True 'global toggle for autocolor "formula link same book"
        Public specificFormulaOffSheet As Boolean = True 'toggle for autocolor "formula" on other sheets (not a "plug" or a "link")
        Public specificFormulaOffBook As Boolean = True 'toggle for autocolor "formula" on other books (not a "plug" or a "link")

        Public colorNumeric As Boolean = True 'toggle for autocolor "numerics"
        Public colorDateOrTime As Boolean = True 'toggle for autocolor "date or time"
        ''' <summary>
        ''' When False, links are not identified by having only one precedent.
        ''' </summary>
        Public aLinkIsAFormulaWithOnlyOnePrecedent As Boolean = False 'toggle for links as formula with one precedent

        '''<summary> relative reference (hard-coded) </summary>
        Public Property Formula As AutocolorStyle = New AutocolorStyle()
        '''<summary> the precedent of a formula is a hard-coded number </summary>
        Public Property FormulaPlug As AutocolorStyle = New AutocolorStyle(Color.Crimson)
        '''<summary> the precedent of a formula is a hard-coded number (closest cell on another sheet) </summary>
        Public Property FormulaPlugOffSheet As AutocolorStyle = New AutocolorStyle(Color.Crimson, Color.FromArgb(255, 235, 235, 235))
        '''<summary> the precedent of a formula is a hard-coded number (closest cell on another book) </summary>
        Public Property FormulaPlugOffBook As AutocolorStyle = New AutocolorStyle(Color.Crimson, Color.Gainsboro)
        '''<summary> the precedent of a formula is a link (closest cell on current sheet) </summary>
        Public Property FormulaLink As AutocolorStyle = New AutocolorStyle(Color.Green)
        '''<summary> the precedent of a formula is a link on another sheet </summary>
        Public Property FormulaLinkOffSheet As AutocolorStyle = New AutocolorStyle(Color.Green, Color.FromArgb(255, 235, 235, 235))
        '''<summary> the precedent of a formula is a link on another book </summary>
        Public Property FormulaLinkOffBook As AutocolorStyle = New AutocolorStyle(Color.Green, Color.Gainsboro)
        '''<summary> formula on another sheet </summary>
        Public Property FormulaOffSheet As AutocolorStyle = New AutocolorStyle(background:=Color.FromArgb(255, 235, 235, 235))
        '''<summary> formula on another book </summary>
        Public Property FormulaOffBook As AutocolorStyle = New AutocolorStyle(background:=Color.Gainsboro)
        '''<summary> Constant number </summary>
        Public Property Numeric As AutocolorStyle = New AutocolorStyle(Color.DodgerBlue)
        '''<summary> Date or time cells </summary>
        Public Property DateOrTime As AutocolorStyle = New AutocolorStyle(Color.Indigo)
        '''<summary> Dummy catch-all + untouched cells </summary>
        Public Property [Default] As AutocolorStyle = New AutocolorStyle

        <Xml.Serialization.XmlIgnore()>
        Private _allStyles As List(Of AutocolorStyle)
        Friend Function GetAllStyles() As IEnumerable(Of AutocolorStyle)
            ' The list is built once from the style objects current at the first call. A style
            ' property reassigned later, or replaced when settings reload, is not reflected here.
            If _allStyles Is Nothing Then _allStyles = New List(Of AutocolorStyle) From {Formula, FormulaPlug, FormulaPlugOffBook, FormulaPlugOffSheet, FormulaLink, FormulaLinkOffBook, FormulaLinkOffSheet, FormulaOffBook, FormulaOffSheet, Numeric, DateOrTime, [Default]}
            Return _allStyles
        End Function

        Private Shared _instance As AutocolorSettings
        Public Shared ReadOnly Property Instance As AutocolorSettings
            Get
                If _instance Is Nothing Then
                    _instance = Load()
                    ' This runs only on the access that creates the instance. Later changes to
                    ' Autocolor do not pass through here.
                    If Engine.IsExcel Then Engine.Excel.ToggleAutocolor(Autocolor)
                End If
                Return _instance
            End Get
        End Property

        Private Shared ReadOnly Property StorageFilePath As String
            Get
                Return String.Format("{0}\autocolor.xml", Common.Config.FileSystem.ExcelCustomization(True))
            End Get
        End Property

        '''<remarks> Loading settings from Xml file. If the settings file is inexistant or corrupted, keep default settings and try to re-create it</remarks>
        Private Shared Function Load() As AutocolorSettings
            Try
                ' XmlSerializer runs the parameterless constructor first, so any field or style
                ' missing from the file keeps its initializer default.
                Dim serializer As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(GetType(AutocolorSettings))
                ' FileMode.Open throws if the file is absent. That exception, like unreadable XML,
                ' goes to the Catch below.
                Using fs As New IO.FileStream(StorageFilePath, IO.FileMode.Open)
                    Return DirectCast(serializer.Deserialize(fs), AutocolorSettings)
                End Using
            Catch ex As Exception
                Common.Logging.Log.Error("autocolor settings not found, generating new default ones", ex)
                Dim Settings As AutocolorSettings = New AutocolorSettings
                ' A failed load overwrites the existing file with defaults, so the contents of a
                ' corrupted file are lost. Save logs its own errors, so defaults are still
                ' returned when writing fails.
                Settings.Save()
                Return Settings
            End Try
        End Function

        '''<summary> Updates the settings file </summary>
        Private Sub Save()
            Try
                Dim serializer As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(GetType(AutocolorSettings))
                ' StreamWriter creates the file or truncates an existing one before writing.
                Using writer As IO.StreamWriter = New IO.StreamWriter(StorageFilePath)
                    serializer.Serialize(writer, Me)
                End Using
            Catch ex As Exception
                Common.Logging.Log.Error("Couldn't save autocolor settings", ex)
            End Try
        End Sub

    End Class

End Namespace
