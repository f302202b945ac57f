' Adapts a PowerPoint interop Hyperlink to the IHyperlink interface. SubAddress and ScreenTip are
' passed straight through to the COM object, and the other members are derived from it. The owning
' TextRange is found through two Parent hops, and Text is empty unless the link sits on a text
' range. A link is classed by its screen tip. ScreenTipHelper marks cross-reference tips as
' non-void, and a link whose text starts with a fixed leading character but lacks such a tip
' counts as void, so the two flags can never both be true.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Insertion


Namespace PowerPoint.CrossReferencing.Common.Wrappers
    Public Class HyperlinkWrapper
        Implements IHyperlink

        ''' <summary>
        ''' Text written over a reference that can no longer resolve; both cross-reference wrappers
        ''' pass it to HyperlinkCreator.CreateInvalid.
        ''' </summary>
        Public Const InvalidReferenceMarker As String = "#REF"

        Private ReadOnly _hyperlink As Microsoft.Office.Interop.PowerPoint.Hyperlink


        Public Sub New(hyperlink As Microsoft.Office.Interop.PowerPoint.Hyperlink)
            _hyperlink = hyperlink
        End Sub

        Public Property SubAddress As String Implements IHyperlink.SubAddress
            Get
                Return _hyperlink.SubAddress
            End Get
            Set(value As String)
                _hyperlink.SubAddress = value
            End Set
        End Property

        Public Property ScreenTip As String Implements IHyperlink.ScreenTip
            Get
                Return _hyperlink.ScreenTip
            End Get
            Set(value As String)
                _hyperlink.ScreenTip = value
            End Set
        End Property

        Public ReadOnly Property TextRange As Microsoft.Office.Interop.PowerPoint.TextRange Implements IHyperlink.TextRange
            Get
                ' Walks from Hyperlink to ActionSetting to TextRange through two Parent hops; each
                ' hop returns Object and is converted implicitly.
                Dim parentActionSetting As Microsoft.Office.Interop.PowerPoint.ActionSetting = _hyperlink.Parent
                Return parentActionSetting.Parent
            End Get
        End Property

        Public ReadOnly Property Text As String Implements IHyperlink.Text
            Get
                ' Only range hyperlinks carry display text. Any other type yields an empty string,
                ' which also keeps IsVoidCrossReference false.
                If Not _hyperlink.Type = Microsoft.Office.Core.MsoHyperlinkType.msoHyperlinkRange Then _
                        Return String.Empty
                Return _hyperlink.TextToDisplay
            End Get
        End Property

        Public ReadOnly Property IsNonVoidCrossReference As Boolean Implements IHyperlink.IsNonVoidCrossReference
            Get
                Return ScreenTipHelper.IsCrossReferenceScreenTip(ScreenTip)
            End Get
        End Property

        Public ReadOnly Property IsVoidCrossReference As Boolean Implements IHyperlink.IsVoidCrossReference
            Get
                ' The length check comes first so Text(0) is never read on an empty string. Text
                ' is evaluated twice, repeating its COM reads.
                Return Text.Length > 0 AndAlso Text(0) = ChrW(&H200E) AndAlso
                       Not ScreenTipHelper.IsCrossReferenceScreenTip(ScreenTip)
            End Get
        End Property
    End Class
End Namespace
