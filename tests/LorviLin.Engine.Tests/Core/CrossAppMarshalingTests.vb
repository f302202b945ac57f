Imports LorviLin.Common.Exceptions
Imports LorviLin.Engine.CrossAppMarshaling
Imports Xunit

Namespace Core
    Public Class CrossAppMarshalingTests
        Private Class ExposedMethods
            Inherits LorviLinOleMarshalObject
            Public Shared Function Run(Of T)(func As Func(Of T)) As T
                Return InvokeExposedMethod(func)
            End Function
        End Class

        ''' <summary>Job: a message for the user, raised in one application, reaches the calling application as text that unpacks to it.</summary>
        <Fact>
        Public Sub AMessageForTheUserCrossesToTheCallingApplication()
            Dim thrown = Assert.Throws(Of Exception)(Sub() ExposedMethods.Run(Of Integer)(Function()
                                                                                               Throw New ErrorMessageException("The workbook is closed.")
                                                                                           End Function))
            Assert.True(MessagePropertiesSerializer.IsMessage(thrown.Message))
            Assert.Equal("The workbook is closed.", MessagePropertiesSerializer.Deserialize(thrown.Message).Message)
        End Sub

        <Fact>
        Public Sub OtherErrorsCrossUnchangedAndPlainTextIsNoMessage()
            Assert.Throws(Of InvalidOperationException)(Sub() ExposedMethods.Run(Of Integer)(Function()
                                                                                                  Throw New InvalidOperationException("{""not"":1}")
                                                                                              End Function))
            Assert.False(MessagePropertiesSerializer.IsMessage("{""not"":1}"))
            Assert.False(MessagePropertiesSerializer.IsMessage("Object reference not set"))
            Assert.Equal(42, ExposedMethods.Run(Function() 42))
        End Sub
    End Class
End Namespace
