' Orders table styles by name in the current culture, and for users without the admin or
' integrator flag puts all non-team styles before all team styles.
Imports System.Collections.Generic
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles

Namespace PowerPoint.ShapeManipulation.TableStyles

Public Class TableStyleComparer
    Implements IComparer(Of TableStyle)

    Private ReadOnly _isAdminOrIntegrator As Boolean

    Public Sub New(isAdminOrIntegrator As Boolean)
        _isAdminOrIntegrator = isAdminOrIntegrator
    End Sub

    Public Function Compare(lhs As TableStyle, rhs As TableStyle) As Integer Implements IComparer(Of TableStyle).Compare
        ' With the flag set, team status is ignored and only names decide.
        If _isAdminOrIntegrator OrElse lhs.IsTeamStyle = rhs.IsTeamStyle Then
            Return String.Compare(lhs.Name, rhs.Name, StringComparison.CurrentCulture)
        Else
            If lhs.IsTeamStyle Then
                ' Any positive result puts a team-style lhs after a non-team rhs; the extreme
                ' values only mark the sign.
                Return Integer.MaxValue
            Else
                Return Integer.MinValue
            End If
        End If
    End Function
End Class

End Namespace
