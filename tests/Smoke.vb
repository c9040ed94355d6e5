Public Class Smoke
    <Fact> Public Sub Builds()
        Assert.True(dordaTo.Common.Misc.ValidateCondition("a", New dordaTo.Common.Settings.PropertyCondition With {.Value = "A"}))
    End Sub
End Class
