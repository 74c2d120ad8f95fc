''' <summary>
''' Enumerations of rendering layouts and of input kinds; InputMode starts at 1 and selects the
''' control GetInputControl builds.
''' </summary>
Public Enum RenderMode
    Panel
    Input
    Item
    List
    Grid
End Enum

Public Enum InputMode
    SingleLineText = 1
    MultiLineText
    PhoneNumber
    EmailAddress
    WebsiteAddress
    DropDownList
    AutoComplete
    ListBox
    DateSelect
    TimeSelect
    DateTimeSelect
    Numeric
    Float
    Currency
    Checkbox
    YesNo
    TrueFalse
    Picture
    FileUpload
    Custom
End Enum
