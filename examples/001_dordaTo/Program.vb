''' <summary>
''' A caller of dordaTo.Common: keeps its settings in an XML file, checks property values against
''' a condition and packs the settings file into a zip package.
''' </summary>
Module Program
    Sub Main()
        Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "dordaTo-example")).FullName

        Dim file = IO.Path.Combine(folder, "global.xml")
        Dim settings As New GlobalSettings With {.Paths = New Paths With {.PlugIns = "/srv/central:\PlugIns"}}
        settings.SerializeToXML(Of GlobalSettings)(settings, file)
        Dim reloaded = settings.DeserializeFromXML(Of GlobalSettings)(file)
        Console.WriteLine("Settings saved to and reloaded from " & file)
        Console.WriteLine("  plug-ins: " & reloaded.Paths.PlugIns)
        Console.WriteLine("  config files: " & reloaded.Paths.ConfigFiles)

        Dim steel As New PropertyCondition With {.Name = "Material", .Value = "steel", .ConditionOperator = ConditionOperator.StartsWith}
        For Each material In {"Steel S235", "Aluminium 6061"}
            Console.WriteLine("Material " & material & " starts with steel: " & steel.CheckPropertyCondition(material))
        Next

        Dim zip = IO.Path.Combine(folder, "settings.zip")
        Misc.ZipFiles(New List(Of String) From {file}, zip, False)
        Console.WriteLine("Packed " & IO.Path.GetFileName(file) & " into " & zip & " (" & New IO.FileInfo(zip).Length & " bytes)")
    End Sub
End Module
