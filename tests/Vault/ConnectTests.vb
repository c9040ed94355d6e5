Namespace Global.dordaTo.Vault.Common.Tests
    <Collection("Vault")>
    Public Class ConnectTests
        Inherits EntityVaultSeed

        ''' <summary>
        ''' A minimal explorer application, carrying only the connection that the Utils constructor
        ''' reads from it.
        ''' </summary>
        Private Class ExplorerApp
            Implements Autodesk.Connectivity.Explorer.Extensibility.IApplication
            Public Property Connection As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection Implements Autodesk.Connectivity.Explorer.Extensibility.IApplication.Connection
        End Class

        ''' <summary>Each constructor gives a Utils that reads and writes the vault as its user.</summary>
        <Fact> Public Sub EveryConstructorGivesAWorkingConnection()
            Dim f = NewFile("$/D/A.ipt")
            ' The parameterless constructor takes the login set here. ClearLogin runs in Finally,
            ' so the login does not remain if the constructor throws.
            V.SetLogin("anna")
            Dim interactive As Utils
            Try
                interactive = New Utils()
            Finally
                VaultStandIn.StandInVault.ClearLogin()
            End Try
            ' Five Utils are built five ways, including the seed's own U, and each must connect as
            ' anna.
            Dim all = {interactive, New Utils(V.Connect("anna")), New Utils(New ExplorerApp With {.Connection = V.Connect("anna")}), U,
                       New Utils(New Settings.LogInInfo With {.Vault = V.Name, .UserName = "anna", .Password = "pw"})}
            For i = 0 To all.Length - 1
                Assert.Equal("anna", all(i).Connection.UserName)
                ' The file is fetched again by master ID on each pass, so it reflects the versions
                ' made by earlier writes.
                Dim e As New Entitys.VaultEntity(all(i), all(i).Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(f.MasterId))
                all(i).SetPropertyValues(e, New Dictionary(Of String, Object) From {{"Title", "by " & i}})
                ' The file starts at version 1 and each property write checks in one new version.
                ' The first pass (i = 0) therefore expects version 2 and the last expects 6.
                Assert.Equal(i + 2, e.Ent.VerNum)
                Assert.Equal("by " & i, all(i).GetPropertyValue(e, "Title"))
            Next
        End Sub

        <Fact> Public Sub LogInInfoOnlyReadGivesTheReadOnlyFlag()
            ' OnlyRead is left unset here, and the connection comes out read-only. The user name
            ' is given in capitals and still connects.
            Dim info As New Settings.LogInInfo With {.Vault = V.Name, .UserName = "ANNA", .Password = "pw"}
            Assert.Equal(Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.AuthenticationFlags.ReadOnly, New Utils(info).Connection.AuthenticationFlags)
            info.OnlyRead = False
            Assert.Equal(Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.AuthenticationFlags.Standard, New Utils(info).Connection.AuthenticationFlags)
            ' The five-argument constructor passes the given flags through to the connection.
            Assert.Equal(Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.AuthenticationFlags.ReadOnly,
                         New Utils("localhost", V.Name, "anna", "pw", Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.AuthenticationFlags.ReadOnly).Connection.AuthenticationFlags)
        End Sub

        <Fact> Public Sub AnUnknownUserOrNoLogInGivesNoConnection()
            Assert.ThrowsAny(Of Exception)(Function() New Utils("localhost", V.Name, "nobody", "pw"))
            ' A LogInInfo for an unknown user, with no password set, also throws.
            Assert.ThrowsAny(Of Exception)(Function() New Utils(New Settings.LogInInfo With {.Vault = V.Name, .UserName = "nobody"}))
            VaultStandIn.StandInVault.ClearLogin()
            ' With no login set, the parameterless constructor gives a Utils whose Connection is
            ' Nothing rather than throwing.
            Assert.Null(New Utils().Connection)
        End Sub
    End Class
End Namespace
