' Holds the fields of a licensing request and converts between them and a <Request> XML fragment.
Imports LorviLin.Common.Attributes

Namespace Tools.Licensing
<SerializedIn("ObjRequest")>
Public Class ObjRequest
    Public MachineCode As String
    Public ClientCode As String
    Public RequestUID As String
    Public WinUserName As String
    Public Domain As String

    Public Function ToXml() As String
        Return String.Format("<Request> <MachineCode>{0}</MachineCode><ClientCode>{1}</ClientCode><RequestUID>{2}</RequestUID> <WinUserName>{3}</WinUserName><Domain>{4}</Domain></Request>", MachineCode, ClientCode, RequestUID, WinUserName, Domain)
    End Function


    Public Sub New(content As String)
        Try
            Dim doc As New Xml.XmlDocument()
            ' With XmlResolver set to Nothing, no external resources are resolved while the XML
            ' loads.
            doc.XmlResolver = Nothing
            doc.LoadXml(content)
            Dim input = doc.SelectSingleNode("Request")

            ' A missing required element makes the indexer return Nothing, so InnerText throws.
            ' The empty Catch then leaves later fields as Nothing, and malformed XML ends the same
            ' way.
            MachineCode = input("MachineCode").InnerText
            ClientCode = input("ClientCode").InnerText
            RequestUID = input("RequestUID").InnerText

            If input("WinUserName") IsNot Nothing Then
                WinUserName = input("WinUserName").InnerText
            End If

            If input("Domain") IsNot Nothing Then
                Domain = input("Domain").InnerText
            End If
        Catch
        End Try
    End Sub

    Public Sub New(machineCode As String, clientCode As String, requestUID As String, winUserName As String, domain As String)
        Try
            Me.MachineCode = machineCode
            Me.ClientCode = clientCode
            Me.RequestUID = requestUID
            Me.WinUserName = winUserName
            Me.Domain = domain
        Catch
        End Try
    End Sub

    Public Shared Function UserAndDomainEncode() As Byte()
        Dim user As String = Environment.UserName
        Dim userDomain As String = Environment.UserDomainName

        ' Domain comes first, then user, both uppercased: domain "corp" and user "ann" give the
        ' ASCII bytes of "CORPANN".
        Dim bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(userDomain.ToUpperInvariant() & user.ToUpperInvariant())
        Return bytes
    End Function
End Class
End Namespace
