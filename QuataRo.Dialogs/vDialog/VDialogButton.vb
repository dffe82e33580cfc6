' Describes one dialog button by its result value, optional custom text, optional click handler
' and an elevation-icon flag. Each constructor sets a different mix of these, and the properties
' let callers change any of them afterwards. Constructors that take text also set UseCustomText to
' True. Constructors that take a handler give the result None and attach that handler to Click.
' Click is raised only through the Friend RaiseClick method, so only code in the same assembly can
' fire it.
Namespace vDialog
''' <summary>
''' Represents the VDialog Button class.
''' </summary>
''' <remarks>
''' These VDialog Buttons are used for overriding the default button initialisation.
''' </remarks>
Public Class VDialogButton
    ''' <summary>
    ''' Stays False for the result-only constructors, so textField is left as Nothing there.
    ''' </summary>
    Private useCustomTextField As Boolean
    Private textField As String

    Private buttonResultField As VDialogResult

    Private showElevationIconField As Boolean

    Public Sub New(ByVal vDialogResult As VDialogResult)
        Me.buttonResultField = vDialogResult

        ' We're using the default text for this button - do nothing about it.
    End Sub

    Public Sub New(ByVal vDialogResult As VDialogResult, showElevationIcon As Boolean)
        Me.buttonResultField = vDialogResult
        Me.showElevationIconField = showElevationIcon

        ' We're using the default text for this button - do nothing about it.
    End Sub

    ''' <summary>
    ''' A handler button gets the result None, so the attached Click handler is the only per-button
    ''' behaviour it carries.
    ''' </summary>
    Public Sub New(ByVal text As String, ByVal click As EventHandler)
        Me.useCustomTextField = True
        Me.textField = text

        Me.buttonResultField = QuataRo.Dialogs.vDialog.VDialogResult.None

        AddHandler Me.Click, click
    End Sub

    Public Sub New(ByVal text As String, ByVal click As EventHandler, showElevationIcon As Boolean)
        Me.useCustomTextField = True
        Me.textField = text

        Me.buttonResultField = QuataRo.Dialogs.vDialog.VDialogResult.None

        AddHandler Me.Click, click

        Me.showElevationIconField = showElevationIcon
    End Sub

    ''' <summary>
    ''' Gives custom text with an explicit result and attaches no click handler.
    ''' </summary>
    Public Sub New(ByVal vDialogResult As VDialogResult, ByVal text As String)
        Me.useCustomTextField = True
        Me.textField = text

        Me.buttonResultField = vDialogResult
    End Sub

    Public Sub New(ByVal vDialogResult As VDialogResult, ByVal text As String, showElevationIcon As Boolean)
        Me.useCustomTextField = True
        Me.textField = text

        Me.buttonResultField = vDialogResult
        Me.showElevationIconField = showElevationIcon
    End Sub

    Public Property UseCustomText As Boolean
        Get
            Return Me.useCustomTextField
        End Get
        Set(value As Boolean)
            Me.useCustomTextField = value
        End Set
    End Property

    Public Property Text As String
        Get
            Return Me.textField
        End Get
        Set(value As String)
            Me.textField = value
        End Set
    End Property

    Public Property VDialogResult As VDialogResult
        Get
            Return Me.buttonResultField
        End Get
        Set(value As VDialogResult)
            Me.buttonResultField = value
        End Set
    End Property

    Public Property ShowElevationIcon As Boolean
        Get
            Return showElevationIconField
        End Get
        Set(value As Boolean)
            Me.showElevationIconField = value
        End Set
    End Property

    Public Event Click As EventHandler

    ''' <summary>
    ''' Passes sender and e through unchanged. With no handler attached, RaiseEvent does nothing.
    ''' </summary>
    Friend Sub RaiseClick(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Click(sender, e)
    End Sub
End Class
End Namespace
