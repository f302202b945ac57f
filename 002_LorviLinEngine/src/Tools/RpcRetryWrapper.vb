' Specializes RetryWrapper for COMException, passing one fixed error code to the base constructor.
Imports System.Runtime.InteropServices
Imports LorviLin.Common.Helpers.Tools

Namespace Tools

Public Class RpcRetryWrapper
	Inherits RetryWrapper(Of COMException)

	Public Sub New()
		MyBase.New(&H80010001)
	End Sub
End Class

End Namespace
