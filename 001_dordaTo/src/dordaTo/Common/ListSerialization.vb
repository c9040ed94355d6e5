Imports System.IO
Imports System.Xml.Serialization

Namespace dordaTo.Common
    Public Class ListSerialization
        ''' <summary>
        ''' Uses an empty List(Of T) only for its runtime type when building the XmlSerializer. The
        ''' whole file is read back as one list. FileMode.Open throws when the file is missing.
        ''' </summary>
        Public Shared Function DeSerializeList(Of T)(ByVal xmlPath As String) As List(Of T)

            Dim list As List(Of T) = New List(Of T)()

            Dim Serializer As XmlSerializer = New XmlSerializer(list.GetType())

            Using fs As New FileStream(xmlPath, FileMode.Open)

                list = CType(Serializer.Deserialize(fs), List(Of T))
            End Using

            Return list

        End Function

        ''' <summary>
        ''' FileMode.Create truncates an existing file, so the new XML fully replaces what was there
        ''' before.
        ''' </summary>
        Public Shared Sub SerializeList(Of T)(ByVal xmlPath As String, ByVal saveList As List(Of T))

            Dim Serializer As XmlSerializer = New XmlSerializer(saveList.GetType())

            Using fs As New FileStream(xmlPath, FileMode.Create)

                ' Writes the list with the serializer built for its runtime type, which
                ' DeSerializeList can read back for the same T.
                Serializer.Serialize(fs, saveList)
            End Using

        End Sub


    End Class
End Namespace
