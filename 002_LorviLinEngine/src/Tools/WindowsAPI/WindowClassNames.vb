' Groups window class name strings as constants. Every member is Const, so each is read as
' WindowClassNames.Word and so on without creating an instance.
Namespace Tools.WindowsAPI
Public Structure WindowClassNames
    Public Const VbEditor As String = "wndclass_desked_gsk"
    Public Const Ppt2007 As String = "PP12FrameClass"
    Public Const Ppt2010 As String = "PPTFrameClass"
    Public Const PptMainView As String = "mdiClass"
    Public Const Word As String = "OpusApp"
    Public Const Excel As String = "XLDESK"
End Structure
End Namespace
