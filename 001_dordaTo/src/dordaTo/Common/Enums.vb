Namespace dordaTo.Common.Enums
    Public Enum ControlType
        TextBox
        ComboBox
        CheckBox
        DateTimePicker
        NumericUpDown
        PictureBox
        Label
        Hyperlink
        Image
    End Enum

    Public Enum ValueType
        StringType
        DoubleType
        BooleanType
        DateValue
        ListBox
        PickList
    End Enum

    Public Enum ConditionOperator
        Equals
        Contains
        StartsWith
        EndsWith
    End Enum

    ''' <summary>
    ''' In ValidatePropertyConditions, All needs every condition to match, Any needs at least one,
    ''' and None needs that none match.
    ''' </summary>
    Public Enum AllOrAny
        All
        Any
        None
    End Enum

    ''' <summary>
    ''' XmlSerializer writes this enum under the XML type name SourceApplicationEnum rather than
    ''' under its own name.
    ''' </summary>
    <Xml.Serialization.XmlType("SourceApplicationEnum")> Public Enum SourceApplication
        Inventor
    End Enum

    Public Enum FileType
        IPT
        IDW
        DWG
        DWF
        ACAD
        IGES
        ''' <summary>
        ''' The brackets let the keyword Step serve as a member name.
        ''' </summary>
        [STEP]
        JT
        PRT
        SKEX
    End Enum

    Public Enum SearchScope
        Local
    End Enum

    Public Enum BeforeOrAfter
        Before
        After
    End Enum
End Namespace
