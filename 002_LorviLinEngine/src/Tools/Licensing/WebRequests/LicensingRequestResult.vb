Imports System.Reflection
Imports LorviLin.Common.Attributes


Namespace Tools.Licensing.WebRequests
    ''' <summary>
    ''' Result of a request made to the licensing server
    ''' </summary>
    <SerializedIn("SystemState", Method.CustomSerialize)>
    <Serializable>
    <Obfuscation(Exclude:=True, Feature:="default")>
    Public Class LicensingRequestResult


        ''' <summary>
        ''' Default constructor for serializer & LINQ
        ''' </summary>
        Public Sub New()
            ' Default constructor is explicitly defined for serialization, do not remove.
        End Sub

        ''' <summary>
        ''' Sets all three values, so IsSuccess depends only on the status given here.
        ''' </summary>
        Public Sub New(licenseCode As String, message As String, updateLicenseStatus As UpdateLicenseStatus)
            Me.LicenseCode = licenseCode
            Me.Message = message
            Me.UpdateLicenseStatus = updateLicenseStatus
        End Sub

        Public Property LicenseCode As String

        Public Property Message As String

        ''' <summary>
        ''' Only Modified and Unchanged count as success; every other UpdateLicenseStatus value
        ''' makes IsSuccess False. It is computed on each read and is not stored when serialized.
        ''' </summary>
        Public ReadOnly Property IsSuccess As Boolean
            Get
                Return Me.UpdateLicenseStatus = UpdateLicenseStatus.Modified OrElse Me.UpdateLicenseStatus = UpdateLicenseStatus.Unchanged
            End Get
        End Property

        Public Property UpdateLicenseStatus As UpdateLicenseStatus
    End Class
End Namespace
