' Chooses whether breadcrumbs list sections only or subsections only. StringEnumConverter makes
' JSON store the member names, so renaming a member changes stored data.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports LorviLin.Common.Attributes

Namespace PowerpointToolbox.TOCV3.Breadcrumb
<JsonConverter(GetType(StringEnumConverter))>
<Serializable>
<SerializedIn("BreadcrumbOptions", Common.Attributes.Method.EnumNames, "Stored in Breadcrumb SectionShape's Alternative text, using the enum names")>
Public Enum BreadcrumbDisplayMode
    SectionsOnly
    SubSectionsOnly
End Enum
End Namespace
