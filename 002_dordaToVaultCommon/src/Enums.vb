Namespace Enums
    ''' <summary>
    ''' The member names are sent to the server as its entity class ids (for example "FILE").
    ''' </summary>
    Public Enum VaultEntityType
        FILE
        FLDR
        ITEM
        CO
        CUSTENT
        LINK
    End Enum

    Public Enum ItemFileSyncDirection
        ItemToFile
    End Enum
End Namespace
