' Stands in for the commercial FlexCell grid control: the enums its callers name, with both
' spellings that they use.

''' <summary>
''' How a cell edits and paints. A cell's own type overrides its column's.
''' </summary>
Public Enum CellTypeEnum
    Normal
    TextBox
    ComboBox
    CheckBox
    Button
    Combo
    ControlTypeComboBox
    ControlTypeCheckBox
End Enum

Public Enum AlignmentEnum
    AlignLeftTop
    AlignLeftCenter
    AlignRightCenter
    CenterMiddle
    RightCenter
    RightBottom
End Enum

Public Enum BorderStyleEnum
    None
    FixedSingle
    BorderStyleNone
End Enum

Public Enum DrawModeEnum
    DrawModeDisplay
End Enum
