' Property-only classes shaped like a company search response. A wrapper holds a result with a
' success flag, a total count and an array of items. Each item has string identifiers, an integer
' siren and a nested denomination.
Namespace WordToolbox.Template
Public Class InfogreffeData
    Public Property entrepRCSStoreResponse As Entreprcsstoreresponse
End Class

Public Class Entreprcsstoreresponse
    Public Property success As Boolean
    Public Property nbTotalResultats As Integer
    Public Property items As Item()
End Class

Public Class Item
    Public Property numeroDossier As String
    Public Property etablissementChrono As String
    Public Property libelleEntreprise As Libelleentreprise
    Public Property siren As Integer
End Class

Public Class Libelleentreprise
    Public Property denomination As String
End Class
End Namespace
