' Serializable e-mail description with subject, body and a recipient list, plus attachments that
' are kept only in memory.
Imports System.Xml.Serialization
Namespace dordaTo.Common.Settings
<Serializable()> Public Class Email
#Region "Properties"
    Property Subject As String = "My EmailSubject"
    Property Body As String = "My EmailBody"
    Property Adresses As New List(Of EmailAdress)
    ''' <summary>
    ''' Attachments are skipped by the XML serializer, so a loaded Email always begins with an empty
    ''' list and attachments must be added at run time.
    ''' </summary>
    <XmlIgnore()> Property Attachements As New List(Of String)
#End Region
#Region "Methods"
#End Region
End Class
End Namespace
