' Marks pictures, linked pictures and groups as shape types that should not be distorted. An
' extension method answers the question by looking the value up in a fixed three-element array.
Imports Microsoft.Office.Core

Namespace Tools.Extensions
Public Module MsoShapeTypeExtensions

    Private ReadOnly ShouldNotBeDistortedTypes As MsoShapeType() = New MsoShapeType() {
                                                                            MsoShapeType.msoPicture, 
                                                                            MsoShapeType.msoLinkedPicture, 
                                                                            MsoShapeType.msoGroup
                                                                        }

    ''' <summary>
    ''' Indicate an MsoShapeType value which should not be distorted
    ''' </summary>
    ''' <param name="value">The MsoShapeType to evaluate</param>
    ''' <returns>The reponse</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ShouldNotBeDistorted(ByVal value As MsoShapeType) As Boolean
        ' Contains is the LINQ extension over the array, so any other shape type, including mixed
        ' or unset values, returns False.
        Return ShouldNotBeDistortedTypes.Contains(value)
    End Function
End Module
End Namespace
