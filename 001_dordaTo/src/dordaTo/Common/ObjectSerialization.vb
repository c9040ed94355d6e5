Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

Namespace dordaTo.Common
    Public Class ObjectSerialization
        ''' <summary>
        ''' Writes the whole object graph with BinaryFormatter into a file that FileMode.Create
        ''' creates or truncates. Serialize throws if any object in the graph is not marked
        ''' serializable.
        ''' </summary>
        Public Shared Sub SerializeObject(obj As Object, fname As String)
            Using fs As New FileStream(fname, FileMode.Create)
                Dim formatter As New BinaryFormatter

                formatter.Serialize(fs, obj)
            End Using
        End Sub

        ''' <summary>
        ''' Reads back one graph written by SerializeObject and returns it as Object for the caller
        ''' to cast.
        ''' </summary>
        Public Shared Function DeSerializeObject(fname As String) As Object
            Dim formatter As New BinaryFormatter
            Using fs As New FileStream(fname, FileMode.Open)
                Dim obj As Object

                obj = formatter.Deserialize(fs)

                Return obj
            End Using
        End Function

    End Class
End Namespace
