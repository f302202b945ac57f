Imports LorviLin.Engine.LibraryV2.UI.Settings
Imports Xunit

Namespace Library
    Public Class LibraryRootValidatorTests
        Private Class LibraryEntry
            Implements IValidatableLibraryRoot
            Public Property FriendlyName As String Implements IValidatableLibraryRoot.FriendlyName
            Public Property Path As String Implements IValidatableLibraryRoot.Path
        End Class

        <Fact>
        Public Sub ALibraryInsideAnotherOrNamedLikeAnotherIsRefusedUntilMended()
            Dim folder = IO.Path.GetTempPath()
            Dim team As New LibraryEntry With {.FriendlyName = "Team", .Path = IO.Path.Combine(folder, "Team")}
            Dim sales As New LibraryEntry With {.FriendlyName = "Sales", .Path = IO.Path.Combine(folder, "Team", "Sales")}
            Dim validator As New LibraryRootValidator(sales, Function() {team}, Sub()
                                                                                End Sub)

            Assert.False(validator.Validate())
            Assert.True(validator.ValidationErrors.Errors.ContainsKey(NameOf(IValidatableLibraryRoot.Path)))

            sales.Path = IO.Path.Combine(folder, "Sales")
            Assert.True(validator.Validate())
            Assert.Empty(validator.ValidationErrors.Errors)

            sales.FriendlyName = " team"
            Assert.False(validator.Validate())
            Assert.True(validator.ValidationErrors.Errors.ContainsKey(NameOf(IValidatableLibraryRoot.FriendlyName)))
        End Sub
    End Class
End Namespace
