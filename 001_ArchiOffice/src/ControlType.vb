''' <summary>
''' Names the two control kinds used here: a text box and a hidden field.
''' </summary>
Public Enum ControlType
    TextBox
    HiddenField
End Enum
