' Lists dialog icons: None, four standard icons and seven security variants.
Namespace vDialog
Public Enum VDialogIcon
    None

    Information
    Question
    Warning
    [Error]

    SecuritySuccess
    SecurityQuestion
    SecurityWarning
    SecurityError
    SecurityShield
    SecurityShieldBlue
    SecurityShieldGray
End Enum
End Namespace
