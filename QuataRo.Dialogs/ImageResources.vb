'''<summary>
'''  Images of the dialogs' designers, drawn from the system icons.
'''</summary>
Friend Module ImageResources

    Friend ReadOnly Property Dialog_Info() As Image
        Get
            Return vDialog.VDialogSmallIcon.Information
        End Get
    End Property
End Module
