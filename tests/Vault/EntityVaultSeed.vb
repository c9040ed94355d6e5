Namespace Global.dordaTo.Vault.Common.Tests
    ''' <summary>
    ''' What the connection, lookup, entity, property, condition, scan and pre-process tests share:
    ''' the vault seed with the text properties every entity holds (Description, Project, Title,
    ''' Thumbnail, Category Name). Each test class inherits it, so every test gets its own vault.
    ''' </summary>
    Public MustInherit Class EntityVaultSeed
        Inherits VaultSeed
        ''' <summary>
        ''' The type names' ToString values ("FILE", "FLDR", ...) are the same class names as
        ''' AllClasses. Prop and SetProp pass them to the vault that way.
        ''' </summary>
        Protected Const FILE As Enums.VaultEntityType = 0, FLDR As Enums.VaultEntityType = 1, ITEM As Enums.VaultEntityType = 2, CO As Enums.VaultEntityType = 3, CUSTENT As Enums.VaultEntityType = 4
        Protected Shared ReadOnly AllClasses As String() = {"FILE", "FLDR", "ITEM", "CO", "CUSTENT"}

        Sub New()
            ' xUnit builds a new test class instance for each test, so each test's vault gets
            ' these five text properties on every class.
            AddTextProperties(AllClasses, "Description", "Project", "Title", "Thumbnail", "Category Name")
        End Sub

        ''' <summary>Adds a file by vault path ("$/D/A.ipt") with its folders.</summary>
        Protected Function NewFile(vaultPath As String, Optional cls As Autodesk.Connectivity.WebServices.FileClassification = 0) As Autodesk.Connectivity.WebServices.File
            ' The content is a single byte because these tests never read it.
            Return AddFile(vaultPath, {1}, cls)
        End Function

        Protected Function Ent(type As Enums.VaultEntityType, id As Long) As Entitys.VaultEntity
            Return New Entitys.VaultEntity(U, type, id)
        End Function

        ''' <summary>One entity of each type, in the order FILE, FLDR, ITEM, CO, CUSTENT.</summary>
        Protected Function OneOfEach() As Entitys.VaultEntity()
            ' The folder entity is $/D, the folder holding A.ipt.
            Dim f = NewFile("$/D/A.ipt")
            Return {Ent(FILE, f.Id), Ent(FLDR, f.FolderId), Ent(ITEM, V.AddItem("I-1").Id),
                    Ent(CO, V.AddChangeOrder("CO-1").Id), Ent(CUSTENT, NewCustEnt("Office", "Room 1").Id)}
        End Function

        Protected Function NewCustEnt(definition As String, name As String) As Autodesk.Connectivity.WebServices.CustEnt
            ' The definition is added to the vault first. The entity is then created through the
            ' Utils' own connection.
            Return U.Connection.WebServiceManager.CustomEntityService.AddCustomEntity(V.AddCustomEntityDefinition(definition), name)
        End Function

        Protected Function Prop(e As Entitys.VaultEntity, name As String) As Object
            ' Prop and SetProp go to the vault directly by class name and ID, without Utils. A
            ' test can then set up or check values apart from the code it tests.
            Return V.GetProperty(e.Type.ToString, e.ID, name)
        End Function

        Protected Sub SetProp(e As Entitys.VaultEntity, name As String, value As Object)
            V.SetProperty(e.Type.ToString, e.ID, name, value)
        End Sub

        ''' <summary>
        ''' With the default operator, the value must match as a whole (ignoring case), as
        ''' ConditionTests shows.
        ''' </summary>
        Protected Shared Function Cond(name As String, value As String, Optional op As dordaTo.Common.Enums.ConditionOperator = 0) As dordaTo.Common.Settings.PropertyCondition
            Return New dordaTo.Common.Settings.PropertyCondition With {.Name = name, .Value = value, .ConditionOperator = op}
        End Function

        Protected Shared Function CondList(mode As dordaTo.Common.Enums.AllOrAny, ParamArray conds() As dordaTo.Common.Settings.PropertyCondition) As dordaTo.Common.Settings.PropertyConditionList
            Return New dordaTo.Common.Settings.PropertyConditionList With {.AllOrAny = mode, .PropertyConditions = conds.ToList()}
        End Function

        ''' <summary>
        ''' The parameters are read as name/value pairs. An odd count such as three reaches
        ''' params(3) at i = 2 and throws IndexOutOfRangeException.
        ''' </summary>
        Protected Shared Function Job(name As String, ParamArray params() As String) As Settings.Job
            Dim j As New Settings.Job With {.Name = name}
            For i = 0 To params.Length - 1 Step 2
                j.JobParameters.Add(New Settings.JobParameter With {.Name = params(i), .Value = params(i + 1)})
            Next
            Return j
        End Function

        Protected Shared Function Mapping(fromProp As String, toProp As String, Optional overwrite As Boolean = True, Optional staticValue As String = Nothing) As dordaTo.Common.Settings.PropertyMapping
            ' SetStaticValue is True exactly when a static value is given. Nothing means the value
            ' comes from FromProperty.
            Return New dordaTo.Common.Settings.PropertyMapping With {.FromProperty = fromProp, .ToProperty = toProp, .OverwriteExistingValue = overwrite, .SetStaticValue = staticValue IsNot Nothing, .StaticValue = staticValue}
        End Function
    End Class
End Namespace
