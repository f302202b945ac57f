Imports LorviLin.Common.Logging

Namespace Tools.Excel

    ''' <summary>
    ''' The running Excel application, or a new one when it may be created. An application this
    ''' wrapper created is quit when it is disposed, unless KeepCreatedApplication is set.
    ''' </summary>
    Friend Class ApplicationLifetimeWrapper
        Implements IDisposable

        Private ReadOnly _created As Boolean

        Public ReadOnly Property Application As Microsoft.Office.Interop.Excel.Application
        Public Property KeepCreatedApplication As Boolean

        Public Sub New(createAppIfNeeded As Boolean, Optional keepCreatedApplication As Boolean = False)
            Me.KeepCreatedApplication = keepCreatedApplication
            Try
                Application = ExcelToolbox.Helpers.ExcelHelper.GetApplication()
            Catch ex As Exception
                If Not createAppIfNeeded Then Throw
                Log.Info("No running Excel: a new instance is started")
                Application = New Microsoft.Office.Interop.Excel.Application()
                _created = True
            End Try
        End Sub

        ''' <summary>Keeps the user's input and the screen out while the application is worked on.</summary>
        Public Sub DeactivateApp()
            Application.ScreenUpdating = False
            Application.Interactive = False
        End Sub

        Public Sub ReactivateApp()
            Application.Interactive = True
            Application.ScreenUpdating = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _created AndAlso Not KeepCreatedApplication Then
                Try
                    Application.Quit()
                Catch ex As Exception
                    Log.Error("Could not quit the Excel instance that was started", ex)
                End Try
            End If
        End Sub
    End Class
End Namespace
