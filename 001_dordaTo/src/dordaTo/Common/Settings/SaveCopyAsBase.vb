' Abstract save-copy settings: the target folder and the folder-duplication flag are written to
' XML. The current file name and the application, file type and extension supplied by derived
' classes are left out of XML.
Imports System.Xml.Serialization
Imports dordaTo.Common.Enums

Namespace dordaTo.Common.Settings
<Serializable()> Public MustInherit Class SaveCopyAsBase
#Region "Propertys"
    Property TargetFolder As String = "C:\"
    Property DuplicateFolderStructure As Boolean = False
    ''' <summary>
    ''' Per-run value left out of XML, so it is Nothing after loading until code assigns it.
    ''' </summary>
    <XmlIgnore()> Property FileFullName As String
    <XmlIgnore()> MustOverride ReadOnly Property SourceApplication As Enums.SourceApplication
    <XmlIgnore()> MustOverride ReadOnly Property FileType As FileType
    <XmlIgnore()> MustOverride ReadOnly Property FileExtention As String
#End Region
#Region "Methods"
#End Region
End Class
End Namespace
