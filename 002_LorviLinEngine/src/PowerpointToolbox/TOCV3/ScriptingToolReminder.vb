Imports LorviLin.Engine.Tools.Scripting

Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' The scripting tool of one reminder or scripted divider shape: its rules are the text
    ''' variables of that shape's script.
    ''' </summary>
    Public Class ScriptingToolReminder
        Inherits ScriptingTool

        Public Sub New(zeroBeforeSecNum As Boolean)
            MyBase.New(zeroBeforeSecNum)
        End Sub
    End Class
End Namespace
