Namespace Global.dordaTo.Vault.Common.Tests
    ''' <summary>
    ''' What every vault test seed shares: a stand-in vault with user "anna", its working folder under a
    ''' fresh temp folder, a Utils signed in as a caller signs in (server, vault, user, password), and
    ''' files laid out by vault path. Utils reads the property definitions when first asked, so a seed
    ''' adds its own after this.
    ''' </summary>
    Public Class VaultSeed
        Public ReadOnly Root As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "vault", Guid.NewGuid().ToString("N"))).FullName
        Public ReadOnly V As New VaultStandIn.StandInVault("localhost", "V" & Guid.NewGuid().ToString("N"))
        Public ReadOnly U As Utils

        Sub New()
            V.WorkingRoot = Local("work")
            V.AddUser("anna", "pw")
            U = New Utils("localhost", V.Name, "anna", "pw")
        End Sub

        Function Local(ParamArray parts() As String) As String
            Return IO.Path.Combine({Root}.Concat(parts).ToArray())
        End Function

        ''' <summary>Adds text properties, each with its display name less spaces as system name.</summary>
        Protected Sub AddTextProperties(classes As String(), ParamArray names() As String)
            For Each name In names
                V.AddPropertyDefinition(classes, name, name.Replace(" ", ""), isSystem:=True)
            Next
        End Sub

        Function Latest(masterId As Long) As Autodesk.Connectivity.WebServices.File
            Return U.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(masterId)
        End Function

        ''' <summary>The condition lists of one condition "name equals value".</summary>
        Shared Function Condition(name As String, value As String) As List(Of dordaTo.Common.Settings.PropertyConditionList)
            Dim list As New dordaTo.Common.Settings.PropertyConditionList
            list.PropertyConditions.Add(New dordaTo.Common.Settings.PropertyCondition With {.Name = name, .Value = value})
            Return New List(Of dordaTo.Common.Settings.PropertyConditionList) From {list}
        End Function

        ''' <summary>Adds a file by vault path ("$/D/A.ipt") with its folders.</summary>
        Function AddFile(vaultPath As String, content As Byte(), Optional cls As Autodesk.Connectivity.WebServices.FileClassification = 0) As Autodesk.Connectivity.WebServices.File
            Dim cut = vaultPath.LastIndexOf("/")
            V.AddFolder(vaultPath.Substring(0, cut))
            Return V.AddFile(vaultPath.Substring(0, cut), vaultPath.Substring(cut + 1), content, cls)
        End Function
    End Class
End Namespace
