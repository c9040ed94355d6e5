' Gives custom-object conditions their own type, which carries only the members of the base class.
Namespace Settings.PP
    <Serializable> _
    Public Class CustomObjectPreProcessCondition
        Inherits PreProcessConditionBase

    End Class
End Namespace
