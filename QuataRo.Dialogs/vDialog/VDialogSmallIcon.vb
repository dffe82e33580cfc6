' Exposes small icon images as shared read-only fields, each taken from DialogDefaults once, when
' the module is first used.
Namespace vDialog
Public Module VDialogSmallIcon

    ''' <summary>
    ''' ReadOnly fixes only the reference. Every caller shares the same Image object, so disposing
    ''' it affects all users.
    ''' </summary>
    Public ReadOnly Question As Image = DialogDefaults.SmallQuestion()
    Public ReadOnly Information As Image = DialogDefaults.SmallInformation()
    Public ReadOnly Warning As Image = DialogDefaults.SmallWarning()
    Public ReadOnly [Error] As Image = DialogDefaults.SmallError()

    Public ReadOnly Security As Image = DialogDefaults.SmallShield()
    Public ReadOnly SecuritySuccess As Image = DialogDefaults.SmallShieldSuccess()
    Public ReadOnly SecurityQuestion As Image = DialogDefaults.SmallShieldQuestion()
    Public ReadOnly SecurityWarning As Image = DialogDefaults.SmallShieldWarning()
    Public ReadOnly SecurityError As Image = DialogDefaults.SmallShieldError()

End Module
End Namespace
