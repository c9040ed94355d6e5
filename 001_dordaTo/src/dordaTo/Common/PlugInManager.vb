Option Compare Text

Imports System.IO
Imports System.Reflection
Imports System.Diagnostics

Namespace dordaTo.Common
    Public Class PlugInManager

        ''' <summary>
        ''' Gets a list of PlugIns matching the Interface Namespace and Name
        ''' </summary>
        ''' <param name="Path"></param>
        ''' <param name="InterfaceName"></param>
        ''' <param name="NameSpaceName"></param>
        ''' <returns></returns>
        ''' <remarks>Validates interface NameSpace and Name and returns a List(of object). The returned objects 
        ''' will be instantiated and can be cast to the interface NameSpace.InterfaceName </remarks>
        Public Shared Function GetPlugIns(Path As String, InterfaceName As String, NameSpaceName As String) As List(Of Object)
            Try
                Dim plugIn As Object
                Dim plugIns As New List(Of Object)

                If Not Path Like "*:\*" Then Return plugIns

                Dim fileNames As String() = Directory.GetFiles(Path, "*.dll")

                For Each filename As String In fileNames

                    Try

                        Dim asm As Assembly = Assembly.LoadFrom(filename)
                        Dim types As Type() = asm.GetTypes()

                        For Each t As Type In types

                            Dim interfaces As Type() = t.GetInterfaces()

                            For Each implementedInterface As Type In interfaces

                                If implementedInterface.Name = InterfaceName Then
                                    ' An abstract class or a derived interface cannot be created.
                                    If implementedInterface.Namespace = NameSpaceName AndAlso Not t.IsAbstract Then

                                        plugIn = asm.CreateInstance(t.FullName)
                                        plugIns.Add(plugIn)

                                    End If
                                End If

                            Next

                        Next

                    Catch ex As Exception
                        Debug.Print(ex.Message)
                        If ex.InnerException IsNot Nothing Then
                            Debug.Print(ex.InnerException.ToString)
                        End If
                    End Try
                Next
                Return plugIns
            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Shared Sub UpdatePlugIns(PlugInLocalPath As String, PlugInCentralPath As String, Optional RemoveLocallyIfRemovedCentrally As Boolean = True, Optional IgnoreDlls As String() = Nothing)
            Dim centralFiles As String() = Nothing
            Dim localFiles As String()

            If PlugInCentralPath.ToUpper = PlugInLocalPath.ToUpper Then Return
            If Not Directory.Exists(PlugInLocalPath) Then Directory.CreateDirectory(PlugInLocalPath)
            Try
                centralFiles = Directory.GetFiles(PlugInCentralPath)
            Catch ex As Exception
                MsgBox("Unable to access PlugIn central location " & PlugInCentralPath & " for update checking, any new PlugIns and/or uppdates will not be applied", MsgBoxStyle.Information)
                Return
            End Try

            For Each Dll As String In centralFiles
                Dim TargetLocalDLL As String = PlugInLocalPath & "\" & Path.GetFileName(Dll)

                Dim IgnoreLocalDLL As Boolean = False
                If IgnoreDlls IsNot Nothing Then
                    If IgnoreDlls.Count <> 0 Then
                        For Each ignoredll As String In IgnoreDlls
                            If TargetLocalDLL.Contains(ignoredll) Then
                                IgnoreLocalDLL = True
                                Exit For
                            End If
                        Next
                    End If
                End If

                If IgnoreLocalDLL = False Then
                    If File.Exists(TargetLocalDLL) Then
                        File.Delete(TargetLocalDLL)
                        File.Copy(Dll, TargetLocalDLL)
                    End If

                    If Not File.Exists(TargetLocalDLL) Then
                        File.Copy(Dll, TargetLocalDLL)
                    End If
                End If
            Next

            localFiles = Directory.GetFiles(PlugInLocalPath)

            For Each Dll As String In localFiles

                Dim isCentralDll As Boolean = False
                For Each CentralDll As String In centralFiles
                    If Path.GetFileName(CentralDll) = Path.GetFileName(Dll) Then
                        isCentralDll = True
                        Exit For
                    End If
                Next

                If Not isCentralDll AndAlso RemoveLocallyIfRemovedCentrally Then
                    File.Delete(Dll)
                End If

            Next

        End Sub

        Public Shared Function IsSameFile(File1 As String, File2 As String) As Boolean
            If File1 = File2 Then Return True

            Dim First, Second As Integer
            Using FirstFile As New System.IO.FileStream(File1, IO.FileMode.Open, IO.FileAccess.Read),
                  SecondFile As New System.IO.FileStream(File2, IO.FileMode.Open, IO.FileAccess.Read)

                'first check to see if the files are the same length
                If FirstFile.Length <> SecondFile.Length Then
                    'if they aren't files aren't equal, then move on
                    Return False
                End If

                'Check to see if the actual contents of the files
                Do
                    'read a byte out of both files
                    First = FirstFile.ReadByte
                    Second = SecondFile.ReadByte
                    'compare, but once a difference has been found, we don't need to continue comparing
                Loop While First = Second And First <> -1
            End Using
            'if first and Second are equal, we reached the end of the files - they are the same
            Return (First - Second) = 0
        End Function

    End Class
End Namespace
