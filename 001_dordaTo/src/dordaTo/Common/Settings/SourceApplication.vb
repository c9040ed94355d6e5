' Serializable wrapper around one source-application enum value, so the value can sit as an
' element in settings XML.
Imports System.Xml.Serialization
Imports dordaTo.Common.Enums

Namespace dordaTo.Common.Settings
<Serializable()> Public Class SourceApplication
#Region "Propertys"
    Public Property Application As Enums.SourceApplication = Enums.SourceApplication.Inventor
#End Region
End Class
End Namespace
