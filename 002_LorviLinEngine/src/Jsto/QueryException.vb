Imports System.Runtime.Serialization

Namespace Jsto
''' <summary> Encapsulates informations on an exception. </summary>
<DataContract>
Public Class QueryException
    Inherits Exception

    ''' <summary> Creates a new instance of the <see cref="QueryException"/> class. </summary>
    ''' <param name="ex"> The exception </param>
    ''' <param name="metadata"> The client metadata </param>
    Sub New(ex As Exception, Optional metadata As Object = Nothing)
        ' Only the type name and message are copied, not ex itself, so its stack trace and inner
        ' exceptions are dropped; a null ex fails here.
        _TypeName = ex.[GetType]().FullName
        ' This value overrides the base Exception message.
        _Message = ex.Message

        Me.Metadata = metadata
    End Sub

    ''' <summary> Gets the type name of the exception. </summary>
    <DataMember>
    Public ReadOnly Property TypeName As String

    ''' <summary> Gets the message of the exception. </summary>
    <DataMember>
    Public Overrides ReadOnly Property Message As String

    ''' <summary> Gets or sets an metadata of the exception. </summary>
    <DataMember()>
    Public Property Metadata As Object

End Class
End Namespace
