' Names the default button by position, Button1 through Button11, or None.
Namespace vDialog
Public Enum VDialogDefaultButton
    None
    Button1
    Button2
    Button3
    Button4
    Button5
    Button6
    Button7
    Button8
    Button9
    Button10
    Button11
End Enum
End Namespace
