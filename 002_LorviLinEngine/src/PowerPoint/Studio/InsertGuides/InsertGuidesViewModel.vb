' View model behind the guide-insertion dialog, which keeps every grid setting as text bound to
' the window and restores those settings from presentation tags when built. On the InsertGuides
' command it parses them into two GridDimensions, one for columns with the left and right margins
' and one for rows with the top and bottom margins, before GuidesFacade inserts the guides. After
' a successful insertion the same text values and the chosen unit are written back as tags, so the
' next dialog opened on that presentation starts from them. Changing the unit rewrites all lengths
' in the new unit.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.Studio.InsertGuides

    Public Class InsertGuidesViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Defaults are strings because they replace missing tag values, which are text like the
        ''' bound inputs; DefaultMargin also seeds both gutters.
        ''' </summary>
        Private Const DefaultMargin As String = "28"
        Private Const DefaultColumns As String = "3"
        Private Const DefaultRows As String = "1"
        Private Const DefaultSameMargins As String = "True"

        ''' <summary>
        ''' Only used when MarginSizeUnit has no saved value, in which case the stored lengths are
        ''' read as points.
        ''' </summary>
        Private Const DefaultSizeUnit As SizeUnits = SizeUnits.pt

        Private _columnsNumberInput As String

        Public Property ColumnsNumberInput As String
            Get
                Return _columnsNumberInput
            End Get
            Set(value As String)
                _columnsNumberInput = value
                NotifyPropertyChanged("ColumnsNumberInput")
            End Set
        End Property

        Private _columnsGutterInput As String

        Public Property ColumnsGutterInput As String
            Get
                Return _columnsGutterInput
            End Get
            Set(value As String)
                _columnsGutterInput = value
                NotifyPropertyChanged("ColumnsGutterInput")
            End Set
        End Property

        Private _rowsNumberInput As String

        Public Property RowsNumberInput As String
            Get
                Return _rowsNumberInput
            End Get
            Set(value As String)
                _rowsNumberInput = value
                NotifyPropertyChanged("RowsNumberInput")
            End Set
        End Property

        Private _rowsGutterInput As String

        Public Property RowsGutterInput As String
            Get
                Return _rowsGutterInput
            End Get
            Set(value As String)
                _rowsGutterInput = value
                NotifyPropertyChanged("RowsGutterInput")
            End Set
        End Property

        ''' <summary>
        ''' Switching this on does not align the four margins; they are only made equal when one of
        ''' them is next set.
        ''' </summary>
        Private _sameMargin As Boolean

        Public Property SameMargin As Boolean
            Get
                Return _sameMargin
            End Get
            Set(value As Boolean)
                _sameMargin = value
                NotifyPropertiesChanged(New String() {"SameMargin"})
            End Set
        End Property

        Private _topMarginInput As String

        Private _leftMarginInput As String

        Private _bottomMarginInput As String

        Private _rightMarginInput As String

        ''' <summary>
        ''' Writes the backing fields directly so the same-margin setters are not re-entered, then
        ''' raises one change notification per margin.
        ''' </summary>
        Private Sub SetAllMargin(value As String)
            _topMarginInput = value
            _leftMarginInput = value
            _bottomMarginInput = value
            _rightMarginInput = value
            NotifyAllMarginsChanged()
        End Sub

        Private Sub NotifyAllMarginsChanged()
            NotifyPropertyChanged("TopMarginInput")
            NotifyPropertyChanged("LeftMarginInput")
            NotifyPropertyChanged("BottomMarginInput")
            NotifyPropertyChanged("RightMarginInput")
        End Sub

        Public Property TopMarginInput As String
            Get
                Return _topMarginInput
            End Get
            Set(value As String)
                ' With SameMargin on, editing any one margin overwrites all four, e.g. typing 20
                ' in the top box sets top, left, bottom and right to 20.
                If _sameMargin Then
                    SetAllMargin(value)
                Else
                    _topMarginInput = value
                    NotifyPropertyChanged("TopMarginInput")
                End If
            End Set
        End Property

        Public Property LeftMarginInput As String
            Get
                Return _leftMarginInput
            End Get
            Set(value As String)
                If _sameMargin Then
                    SetAllMargin(value)
                Else
                    _leftMarginInput = value
                    NotifyPropertyChanged("LeftMarginInput")
                End If
            End Set
        End Property

        Public Property BottomMarginInput As String
            Get
                Return _bottomMarginInput
            End Get
            Set(value As String)
                If _sameMargin Then
                    SetAllMargin(value)
                Else
                    _bottomMarginInput = value
                    NotifyPropertyChanged("BottomMarginInput")
                End If
            End Set
        End Property

        Public Property RightMarginInput As String
            Get
                Return _rightMarginInput
            End Get
            Set(value As String)
                If _sameMargin Then
                    SetAllMargin(value)
                Else
                    _rightMarginInput = value
                    NotifyPropertyChanged("RightMarginInput")
                End If
            End Set
        End Property

        Private _sizeUnit As SizeUnits

        Public Property SizeUnitInput As SizeUnits
            Get
                Return _sizeUnit
            End Get
            Set(value As SizeUnits)
                ' Values are converted before _sizeUnit changes because UpdateSizeValues needs the
                ' old unit; if any value is not a number, Double.Parse throws and the unit stays
                ' unchanged.
                UpdateSizeValues(_sizeUnit, value)
                _sizeUnit = value
                NotifyPropertiesChanged(New String() {"SizeUnitInput"})
            End Set
        End Property

        ''' <summary>
        ''' Only lengths are converted; column and row counts are not. Gutters go through their
        ''' setters for notification, while margins are written to the fields so SameMargin does not
        ''' copy one margin over the others. For example, switching from pt to mm turns 28 into
        ''' about 9.878.
        ''' </summary>
        Private Sub UpdateSizeValues(fromUnit As SizeUnits, toUnit As SizeUnits)
            If fromUnit <> toUnit Then
                ColumnsGutterInput = GridDimensions.ConvertSizeUnit(ColumnsGutterInput, fromUnit, toUnit)
                RowsGutterInput = GridDimensions.ConvertSizeUnit(RowsGutterInput, fromUnit, toUnit)
                _topMarginInput = GridDimensions.ConvertSizeUnit(_topMarginInput, fromUnit, toUnit)
                _leftMarginInput = GridDimensions.ConvertSizeUnit(_leftMarginInput, fromUnit, toUnit)
                _bottomMarginInput = GridDimensions.ConvertSizeUnit(_bottomMarginInput, fromUnit, toUnit)
                _rightMarginInput = GridDimensions.ConvertSizeUnit(_rightMarginInput, fromUnit, toUnit)
                NotifyAllMarginsChanged()
            End If
        End Sub

        ''' <summary>
        ''' Fields are set directly rather than through the setters, so neither margin syncing nor
        ''' unit conversion runs on values just read from tags; a single notification refresh
        ''' follows.
        ''' </summary>
        Public Sub New()

            Dim presentation = Engine.PowerPoint.Application.ActivePresentation

            Dim parsedSizeUnit As SizeUnits
            ' An unreadable unit tag falls back to the enum's zero value instead of failing.
            _sizeUnit = If(
                    [Enum].TryParse(
                        GetTagFromPresOrDefault(presentation, "MarginSizeUnit", DefaultSizeUnit.ToString()),
                        parsedSizeUnit),
                    parsedSizeUnit,
                    0
                )

            _columnsNumberInput = GetTagFromPresOrDefault(presentation, "ColumnsNumber", DefaultColumns)
            _columnsGutterInput = GetTagFromPresOrDefault(presentation, "ColumnsGutter", DefaultMargin)
            _rowsNumberInput = GetTagFromPresOrDefault(presentation, "RowsNumber", DefaultRows)
            _rowsGutterInput = GetTagFromPresOrDefault(presentation, "RowsGutter", DefaultMargin)

            ' Boolean.Parse accepts only True or False in any letter case, so any other stored
            ' text makes the constructor throw.
            _sameMargin = Boolean.Parse(GetTagFromPresOrDefault(presentation, "UniqueMargin", DefaultSameMargins))
            _topMarginInput = GetTagFromPresOrDefault(presentation, "TopMargin", DefaultMargin)
            _leftMarginInput = GetTagFromPresOrDefault(presentation, "LeftMargin", DefaultMargin)
            _bottomMarginInput = GetTagFromPresOrDefault(presentation, "BottomMargin", DefaultMargin)
            _rightMarginInput = GetTagFromPresOrDefault(presentation, "RightMargin", DefaultMargin)

            NotifyAllPropertiesChanged()
        End Sub

        ''' <summary>
        ''' Each read builds a new command whose action runs TryGenerateGuides.
        ''' </summary>
        Public ReadOnly Property InsertGuides As ICommand
            Get
                Return New EngineActionCommand(
                    Sub() TryGenerateGuides(),
                    Messages.Instance.Studio.InsertGuides,
                    New PowerpointEngineCheckList(True, False), False)
            End Get
        End Property

        Private Sub TryGenerateGuides()
            ' Any exception, from parsing or from the guide insertion itself, ends in the same
            ' invalid-input message, and tags are only saved when insertion completes.
            Try

                Dim columnsNumberIn = Int32.Parse(ColumnsNumberInput)
                Dim columnsGutterSize = Double.Parse(ColumnsGutterInput)

                Dim rowsNumberIn = Int32.Parse(RowsNumberInput)
                Dim rowsGutterSize = Double.Parse(RowsGutterInput)

                Dim leftMargin = Double.Parse(LeftMarginInput)
                Dim topMargin = Double.Parse(TopMarginInput)
                Dim bottomMargin = Double.Parse(BottomMarginInput)
                Dim rightMargin = Double.Parse(RightMarginInput)

                ' Columns split the width, so their grid uses the left and right margins, while
                ' rows below use top and bottom. Both take lengths in the current unit, and
                ' GridDimensions converts them to points.
                Dim verticalDimensions As New GridDimensions(
                    columnsNumberIn,
                    columnsGutterSize,
                    leftMargin,
                    rightMargin,
                    SizeUnitInput
                )

                Dim horizontalDimensions As New GridDimensions(
                    rowsNumberIn,
                    rowsGutterSize,
                    topMargin,
                    bottomMargin,
                    SizeUnitInput
                )

                Dim guidesFacade As New GuidesFacade(verticalDimensions, horizontalDimensions)
                guidesFacade.InsertGuides()
                UpdateTagsInPresentation()
            Catch
                UserDialog.ShowMsgBox(Messages.Instance.Studio.InvalidInputs, Messages.Instance.Studio.ErrorTitle)
            End Try
        End Sub

        Private Shared Function GetTagFromPresOrDefault(presentation As Microsoft.Office.Interop.PowerPoint.Presentation,
                                                        key As String, defaultValue As String) As String
            Dim tag As String = PowerpointToolbox.TagKeys.PresentationTags.GetFromPres(presentation, key)
            ' The = comparison in Visual Basic treats Nothing like an empty string, so either
            ' result from GetFromPres returns the default.
            Return If(tag = "", defaultValue, tag)
        End Function

        ''' <summary>
        ''' Values are stored as typed, in the unit then selected, and MarginSizeUnit is stored
        ''' alongside them so the constructor reads the lengths back in the right unit.
        ''' </summary>
        Private Sub UpdateTagsInPresentation()
            Dim presentation = Engine.PowerPoint.Application.ActivePresentation
            presentation.Tags.Add("ColumnsNumber", ColumnsNumberInput)
            presentation.Tags.Add("ColumnsGutter", ColumnsGutterInput)
            presentation.Tags.Add("RowsNumber", RowsNumberInput)
            presentation.Tags.Add("RowsGutter", RowsGutterInput)
            presentation.Tags.Add("UniqueMargin", SameMargin.ToString())
            presentation.Tags.Add("TopMargin", TopMarginInput)
            presentation.Tags.Add("LeftMargin", LeftMarginInput)
            presentation.Tags.Add("BottomMargin", BottomMarginInput)
            presentation.Tags.Add("RightMargin", RightMarginInput)
            presentation.Tags.Add("MarginSizeUnit", SizeUnitInput.ToString())
        End Sub
    End Class
End Namespace
