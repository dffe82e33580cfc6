' Enumerates the results a dialog button can report; None is zero.
Namespace vDialog
Public Enum VDialogResult
    None

    'Default
    OK
    Cancel
    Close

    'Yes/No
    Yes
    No
    YesToAll
    NoToAll

    Abort
    Retry
    Ignore
    [Continue]
End Enum

End Namespace
