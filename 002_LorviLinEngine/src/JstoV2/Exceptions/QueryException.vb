' Wraps any caught exception as a data-contract-serializable exception: it keeps the original
' exception's full type name and message, plus optional caller-supplied metadata, in members
' marked for serialization.
Imports System.Runtime.Serialization

Namespace JstoV2.Exceptions
<DataContract>
Public Class QueryException
    Inherits Exception

    <DataMember>
    Public ReadOnly Property TypeName As String

    <DataMember>
    Public Overrides ReadOnly Property Message As String

    <DataMember>
    Public Property Metadata As Object

    ''' <summary>
    ''' The message is written to the backing field of the overridden Message property, because the
    ''' base constructor gets no message.
    ''' </summary>
    Public Sub New(ex As Exception, Optional metadata As Object = Nothing)
        MyBase.New()

        Me.TypeName = ex.GetType().FullName
        Me._Message = ex.Message

        Me.Metadata = metadata
    End Sub
End Class
End Namespace
