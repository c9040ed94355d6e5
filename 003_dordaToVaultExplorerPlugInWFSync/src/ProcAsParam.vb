''' <summary>
''' A procedure that takes one argument, e.g. UserAndGroups' "check users in group" with True or False.
''' </summary>
Public Delegate Sub ProcAsParam(Of T)(ByVal param As T)
