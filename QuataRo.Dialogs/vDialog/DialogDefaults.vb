Namespace vDialog
''' <summary>
''' The 16x16 images behind VDialogSmallIcon, scaled from the system icons; the shield variants share
''' the one shield the system has.
''' </summary>
Friend Module DialogDefaults

    ''' <summary>
    ''' Draws the icon's bitmap into a new 16x16 Bitmap, so each call returns a separate image
    ''' scaled to the small size, whatever the size of the system icon.
    ''' </summary>
    Private Function Small(ByVal icon As Icon) As Image
        Return New Bitmap(icon.ToBitmap(), 16, 16)
    End Function

    Public Function SmallQuestion() As Image
        Return Small(SystemIcons.Question)
    End Function

    Public Function SmallInformation() As Image
        Return Small(SystemIcons.Information)
    End Function

    Public Function SmallWarning() As Image
        Return Small(SystemIcons.Warning)
    End Function

    Public Function SmallError() As Image
        Return Small(SystemIcons.Error)
    End Function

    Public Function SmallShield() As Image
        Return Small(SystemIcons.Shield)
    End Function

    ''' <summary>
    ''' The success, question, warning and error shield variants all return the plain shield from
    ''' SmallShield, so they differ by name only and each call still builds a new 16x16 image.
    ''' </summary>
    Public Function SmallShieldSuccess() As Image
        Return SmallShield()
    End Function

    Public Function SmallShieldQuestion() As Image
        Return SmallShield()
    End Function

    Public Function SmallShieldWarning() As Image
        Return SmallShield()
    End Function

    Public Function SmallShieldError() As Image
        Return SmallShield()
    End Function
End Module
End Namespace
