' Base class that gives settings types generic XML load and save. Loading builds an XmlSerializer
' for T, reads the file as UTF-8 and returns a new T. Saving writes obj with a serializer for T
' and replaces any existing file.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text.Encoding

Namespace dordaTo.Common.Settings
<Serializable()> Public MustInherit Class SettingsBase
#Region "Propertys"

#End Region
#Region "Methods"
    ''' <summary>
    ''' Returns a fresh object rather than filling Me, so callers must keep the result; a missing
    ''' file or malformed XML raises an exception from the reader or the serializer.
    ''' </summary>
    Public Function DeserializeFromXML(Of T)(ByRef strFileNameAndPath As String) As T
        Dim serializer As New XmlSerializer(GetType(T))
        Using Stream As New StreamReader(strFileNameAndPath, UTF8)
            Dim Obj As T : Obj = CType(serializer.Deserialize(Stream), T)
            Return Obj
        End Using
    End Function
    ''' <summary>
    ''' obj should be a T, or a type the serializer knows, because the serializer is built for T;
    ''' FileMode.Create truncates an existing file before writing.
    ''' </summary>
    Public Sub SerializeToXML(Of T)(obj As Object, ByRef strFileNameAndPath As String)
        Dim serializer As New XmlSerializer(GetType(T))
        Using Stream As New FileStream(strFileNameAndPath, FileMode.Create)
            serializer.Serialize(Stream, obj)
        End Using
    End Sub
#End Region
End Class
End Namespace
