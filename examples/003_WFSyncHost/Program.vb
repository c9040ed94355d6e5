''' <summary>
''' Does Vault Explorer's part for the working-folder sync plug-in: lays out a vault through the stand-in,
''' creates the plug-in's start class, calls it at start-up and log-on, and shows its commands in a menu.
''' Usage: WFSyncHost.exe [user [seconds]]: user ann, bob or admin (ann by default); with seconds, the host
''' closes its windows after them (a run with nobody at the screen).
''' </summary>
Module Program

    ''' <summary>
    ''' The application the host hands the plug-in: its connection to the vault.
    ''' </summary>
    Private Class HostApplication
        Implements IApplication
        Public Sub New(ByVal con As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection)
            Connection = con
        End Sub
        Public ReadOnly Property Connection As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.Connection Implements IApplication.Connection
    End Class

    Sub Main(ByVal args() As String)
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "WFSyncHost")

        ' The vault: users, a group, folders, files and a script.
        Dim vault As New VaultStandIn.StandInVault("localhost", "Vault")
        vault.WorkingRoot = IO.Path.Combine(folder, "Vault")
        Dim ann As Long = vault.AddUser("ann")
        vault.AddUser("bob")
        vault.AddUser("admin")
        vault.AddGroup("Design", ann)
        vault.AddPropertyDefinition("FILE", "Name", "Name", Autodesk.Connectivity.WebServices.DataType.String, True)
        vault.AddFolder("$/Designs/Parts")
        vault.AddFolder("$/Standards")
        vault.AddFolder("$/Scripts")
        vault.AddFile("$/Designs", "Bracket.ipt", Text.Encoding.UTF8.GetBytes("bracket"))
        vault.AddFile("$/Designs/Parts", "Bolt.ipt", Text.Encoding.UTF8.GetBytes("bolt"))
        vault.AddFile("$/Standards", "Template.idw", Text.Encoding.UTF8.GetBytes("template"))
        vault.AddFile("$/Scripts", "pre.sh", Text.Encoding.UTF8.GetBytes("#!/bin/sh" & vbLf & "date >> """ & IO.Path.Combine(folder, "scripts.log") & """" & vbLf))

        ' This computer's copy of the script is executable; a fetch keeps that while it updates the content.
        Dim script As String = IO.Path.Combine(vault.WorkingRoot, "Scripts", "pre.sh")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(script))
        If Not IO.File.Exists(script) Then IO.File.WriteAllText(script, String.Empty)
        Diagnostics.Process.Start("chmod", "+x """ & script & """").WaitForExit()

        Dim user As String = If(args.Length > 0, args(0), "ann")
        Dim app As New HostApplication(vault.Connect(user))
        Dim plugIn As IExplorerExtension = New dordaTo.Vault.Explorer.PlugIn.WFSync.Main

        Application.EnableVisualStyles()
        Dim frm As New Form With {.Text = "Vault Explorer (host example) - " & user, .Width = 640, .Height = 400}
        Dim lstWorkingFolder As New ListBox With {.Dock = DockStyle.Fill}
        Dim showWorkingFolder = Sub()
                                    lstWorkingFolder.Items.Clear()
                                    If IO.Directory.Exists(vault.WorkingRoot) Then lstWorkingFolder.Items.AddRange(IO.Directory.GetFiles(vault.WorkingRoot, "*", IO.SearchOption.AllDirectories))
                                    Console.WriteLine("Working folder of " & user & ": " & String.Join(", ", lstWorkingFolder.Items.Cast(Of String)))
                                End Sub
        Dim logOn = Sub()
                        plugIn.OnLogOn(app)
                        showWorkingFolder()
                    End Sub

        ' The plug-in's commands, each in a menu named after its site.
        Dim menu As New MenuStrip
        Dim mnuVault As New ToolStripMenuItem("Vault")
        mnuVault.DropDownItems.Add("Log off and on again", Nothing, Sub()
                                                                        plugIn.OnLogOff(app)
                                                                        logOn()
                                                                    End Sub)
        menu.Items.Add(mnuVault)
        For Each site As CommandSite In plugIn.CommandSites()
            Dim mnuSite As New ToolStripMenuItem(site.Label)
            For Each command As CommandItem In site.Commands
                mnuSite.DropDownItems.Add(command.Label, Nothing, Sub() command.Run())
                Console.WriteLine("Command: " & site.Label & " > " & command.Label)
            Next
            menu.Items.Add(mnuSite)
        Next
        frm.Controls.Add(lstWorkingFolder)
        frm.Controls.Add(menu)
        frm.MainMenuStrip = menu

        If args.Length > 1 Then
            Dim closer As New Timer With {.Interval = CInt(args(1)) * 1000}
            AddHandler closer.Tick, Sub()
                                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                            f.Close()
                                        Next
                                    End Sub
            closer.Start()
        End If

        plugIn.OnStartup(app)
        AddHandler frm.Shown, Sub() logOn()
        Application.Run(frm)
        plugIn.OnShutdown(app)
    End Sub

End Module
