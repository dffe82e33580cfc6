' Wraps a SQL connection dialog as a COM-visible class that edits a connection string and related
' options, and declares the contracts between a management host and its applets. A caller sets the
' properties, calls Create to build the dialog, then ShowDialog, which copies the properties into
' the dialog, shows it and reads the user's choices back into the same properties. ShowDialog
' depends on Create having run, and Dispose releases the dialog so Create must run again before
' the next ShowDialog. The class also converts connection strings to and from ADO form, sets the
' UI culture from the registry and encrypts or decrypts a password with a passphrase.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Text
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ComClass
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports QuataRo.Dialogs.SQLConnect

#End Region

#Region "Interfaces"

''' <summary>
''' The three GUIDs given to ComClass are the same values as the ClassId, InterfaceId and EventsId
''' constants below, so COM clients see fixed class, interface and event identities.
''' </summary>
<ComClass("5f706963-f83a-494c-9170-e0c23cc8eb04", "e13689a1-4ebc-4b69-9625-133973b73e22", "41a74c4a-076f-4fce-9b1a-15241eeee14f")> _
Public Class SQLLogin

    Public Const ClassId As String = "5f706963-f83a-494c-9170-e0c23cc8eb04"
    Public Const InterfaceId As String = "e13689a1-4ebc-4b69-9625-133973b73e22"
    Public Const EventsId As String = "41a74c4a-076f-4fce-9b1a-15241eeee14f"

    Property ConnectionString() As String
        Get
            Return mConnectionString
        End Get
        Set(ByVal value As String)
            mConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Only ShowDialog writes this value; before the first dialog it is empty.
    ''' </summary>
    ReadOnly Property ConnectionStringNoPassword() As String
        Get
            Return mConnectionStringNoPassWord
        End Get
    End Property

    Property AutoConnectVisible() As Boolean
        Get
            Return mAutoconnectVisible
        End Get
        Set(ByVal value As Boolean)
            mAutoconnectVisible = value
        End Set
    End Property

    Property DriverVisible() As Boolean
        Get
            Return mDriverVisible
        End Get
        Set(ByVal value As Boolean)
            mDriverVisible = value
        End Set
    End Property

    Property SavePassword() As Boolean
        Get
            Return mSavePassword
        End Get
        Set(ByVal value As Boolean)
            mSavePassword = value
        End Set
    End Property

    Property SavePasswordVisible() As Boolean
        Get
            Return mSavePasswordVisible
        End Get
        Set(ByVal value As Boolean)
            mSavePasswordVisible = value
        End Set
    End Property

    Property AutoConnect() As Boolean
        Get
            Return mAutoConnect
        End Get
        Set(ByVal value As Boolean)
            mAutoConnect = value
        End Set
    End Property

    Property TryAutoConnect() As Boolean
        Get
            Return mTryAutoConnect
        End Get
        Set(ByVal value As Boolean)
            mTryAutoConnect = value
        End Set
    End Property

    ''' <summary>
    ''' Index into the driver list ShowDialog builds: 0 is SQLClient, 1 is ODBC, 2 is OLE DB. It is
    ''' also passed to the ADO conversion.
    ''' </summary>
    Property Driver() As Integer
        Get
            Return mDriver
        End Get
        Set(ByVal value As Integer)
            mDriver = value
        End Set
    End Property

    Property ServerName() As String
        Get
            Return mServer
        End Get
        Set(ByVal value As String)
            mServer = value
        End Set
    End Property

    ''' <summary>
    ''' Converts the current connection string to ADO form for the driver index held in Driver.
    ''' </summary>
    Function ToADO() As String
        Return ConnectionStringConverter.NetToAdo(ConnectionString, Driver)
    End Function

    ''' <summary>
    ''' Replaces ConnectionString with the converted form of the given ADO string.
    ''' </summary>
    Sub FromAdo(ByVal ADOCnString As String)
        Me.ConnectionString = ConnectionStringConverter.AdoToNet(ADOCnString)
    End Sub

    ''' <summary>
    ''' Must run before ShowDialog, which uses the dialog built here.
    ''' </summary>
    <ComVisible(True)> _
    Public Sub Create(ByVal ConnectionString As String)
        Me.ConnectionString = ConnectionString
        mVbDialog = New QuataRo.Dialogs.SQLConnect.SQLConnectDialog(ConnectionString)
    End Sub

    ''' <summary>
    ''' Sets the application's UI culture from the product's machine-wide registry key. The empty
    ''' Catch means that any failure, including a missing key or an unknown culture name, leaves the
    ''' culture unchanged.
    ''' </summary>
    Public Sub InitTariscopeLanguage()
        Try
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\QuataRo\Tariscope", False)
                ' An empty value name reads the key's default value, and "en" is used when that
                ' value is absent.
                Dim culture As String = key.GetValue(String.Empty, "en", RegistryValueOptions.None).ToString()
                My.Application.ChangeUICulture(culture)
            End Using
        Catch
        End Try
    End Sub

    Private mConnectionString As String = String.Empty
    Private mConnectionStringNoPassWord As String = String.Empty
    Private mAutoconnectVisible As Boolean = False
    Private mDriverVisible As Boolean = False
    Private mSavePassword As Boolean = False
    Private mSavePasswordVisible As Boolean = True
    Private mAutoConnect As Boolean = False
    Private mTryAutoConnect As Boolean = False
    Private mDriver As Integer = 0
    Private mServer As String = "Z-X86\SQLEXPRESS"

    Private mVbDialog As QuataRo.Dialogs.SQLConnect.SQLConnectDialog

    ''' <summary>
    ''' Encrypts the UTF-8 bytes of the password with AES and returns Base64 text. The key and IV
    ''' both come from one PBKDF2 stream over the passphrase and salt, the key bytes first and the
    ''' IV bytes next, so Decode needs the same passphrase, salt and order. Rfc2898DeriveBytes
    ''' rejects a salt shorter than 8 bytes.
    ''' </summary>
    Function Encode(ByVal ActualPassword As String, ByVal Passphrase As String, ByVal salt As Byte()) As String
        Dim aes = System.Security.Cryptography.Aes.Create()

        Dim passBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(ActualPassword)

        Dim check As Byte()
        Dim output As New System.IO.MemoryStream
        Dim derivation As New Security.Cryptography.Rfc2898DeriveBytes(Passphrase, salt)
        ' With the default AES sizes this takes 256/8 = 32 key bytes, then 128/8 = 16 IV bytes.
        ' Closing the stream on the next lines writes the final padded block before output is
        ' read.
        Dim encryptor As New System.Security.Cryptography.CryptoStream(output, aes.CreateEncryptor(derivation.GetBytes(aes.KeySize / 8), derivation.GetBytes(aes.BlockSize / 8)), Security.Cryptography.CryptoStreamMode.Write)
        encryptor.Write(passBytes, 0, passBytes.Length)
        encryptor.Close()
        check = output.ToArray
        output.Close()
        Return Convert.ToBase64String(check)
    End Function

    ''' <summary>
    ''' Reverses Encode. It reads the Base64 text back to bytes and decrypts them with the key and
    ''' IV derived in the same order.
    ''' </summary>
    Function Decode(ByVal EncryptedString As String, ByVal Passphrase As String, ByVal salt As Byte()) As String
        Dim aes = System.Security.Cryptography.Aes.Create()

        Dim cipherBytes() As Byte = Convert.FromBase64String(EncryptedString)

        Dim answer As Byte()
        Dim input As New System.IO.MemoryStream(cipherBytes)
        Dim derivation As New Security.Cryptography.Rfc2898DeriveBytes(Passphrase, salt)
        Dim decryptor As New System.Security.Cryptography.CryptoStream(input, aes.CreateDecryptor(derivation.GetBytes(aes.KeySize / 8), derivation.GetBytes(aes.BlockSize / 8)), Security.Cryptography.CryptoStreamMode.Read)
        ' Padding means the decrypted text is never longer than the ciphertext, so this buffer is
        ' large enough. count gives how many bytes hold text.
        ReDim answer(cipherBytes.Length)
        Dim count As Integer = decryptor.Read(answer, 0, cipherBytes.Length)
        decryptor.Close()
        input.Close()
        Return System.Text.Encoding.UTF8.GetString(answer, 0, count)
    End Function


    ''' <summary>
    ''' Returns the dialog's DialogResult as an Integer. The extra driver and auto-connect rows
    ''' exist only for this call.
    ''' </summary>
    Public Function ShowDialog() As Integer

        mVbDialog.SuspendLayout()

        ' Dialog changed a little. Add the extra bits to contain what we need

        Dim DriverCombo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Size = mVbDialog.cmbDatabaseName.Size}
        With DriverCombo.Items
            .AddRange(New String() {".NET (SQLClient) Driver", ".NET (ODBC) Driver", "OLE DB (ADO) Driver"})
        End With
        ' Driver must be 0 to 2 here, because the combo box rejects any other index.
        DriverCombo.SelectedIndex = Driver

        Dim DriverPanel As Panel = Nothing
        Dim label As Label = Nothing
        If DriverVisible Then
            label = New Label With {.Text = String.Empty, .Visible = True, .AutoSize = True}
            ' A fresh panel each call. The dialog grows by the panel height plus the table's top
            ' and bottom margins. With a 21-pixel combo the panel is 24 pixels, and with margins
            ' of 3 and 3 the dialog grows by 30.
            DriverPanel = New Panel With {.Visible = True, .Size = New Size(mVbDialog.Width, DriverCombo.Height + 3)}
            DriverPanel.Controls.Add(label)
            DriverPanel.Controls.Add(DriverCombo)
            mVbDialog.LayoutTable.Controls.Add(DriverPanel)
            DriverCombo.Location = mVbDialog.cmbDatabaseName.Location
            label.Location = New Point(4, 6)
            mVbDialog.Height += DriverPanel.Height + mVbDialog.LayoutTable.Margin.Top + mVbDialog.LayoutTable.Margin.Bottom
        End If

        ' The checkbox is created even when hidden, so reading AutoConnect back after the dialog
        ' just keeps its earlier value.
        Dim AutoConnectCheck As New CheckBox With {.Text = String.Empty, .Visible = True, .Checked = AutoConnect, .AutoSize = True}
        Dim AutoConnectPanel As Panel = Nothing
        If AutoConnectVisible Then
            AutoConnectPanel = New Panel With {.Visible = True, .Size = New Size(mVbDialog.Width, AutoConnectCheck.Height)}
            AutoConnectPanel.Controls.Add(AutoConnectCheck)
            AutoConnectCheck.Location = mVbDialog.cmbDatabaseName.Location
            mVbDialog.LayoutTable.Controls.Add(AutoConnectPanel)
            mVbDialog.Height += AutoConnectPanel.Height + mVbDialog.LayoutTable.Margin.Top + mVbDialog.LayoutTable.Margin.Bottom
        End If

        mVbDialog.ResumeLayout()

        mVbDialog.ConnectionInfo.ConnectionString = ConnectionString
        mVbDialog.TryAutoConnect = TryAutoConnect
        mVbDialog.DisposeConnection = True
        If mSavePasswordVisible = False Then
            mVbDialog.chkSavePassword.Enabled = False
        End If

        mVbDialog.RememberPassword = SavePassword

        ' Blocks until the user closes the dialog. The values are read back whatever the result,
        ' including Cancel.
        Dim MyResult As DialogResult = mVbDialog.ShowDialog

        AutoConnect = AutoConnectCheck.Checked
        Driver = DriverCombo.SelectedIndex
        ' Order matters here. The full string is read first, then the password is cleared, so the
        ' next read yields the same connection without its password.
        ConnectionString = mVbDialog.ConnectionInfo.ConnectionString
        mVbDialog.ConnectionInfo.Password = String.Empty
        mConnectionStringNoPassWord = mVbDialog.ConnectionInfo.ConnectionString
        mSavePassword = mVbDialog.RememberPassword

        ' The extra rows go again, so that the next call adds them to the dialog as Create made it.
        For Each extra As Panel In New Panel() {DriverPanel, AutoConnectPanel}
            If extra IsNot Nothing Then
                mVbDialog.LayoutTable.Controls.Remove(extra)
                ' Subtracts exactly what was added above, which brings the dialog back to its
                ' height from before this call.
                mVbDialog.Height -= extra.Height + mVbDialog.LayoutTable.Margin.Top + mVbDialog.LayoutTable.Margin.Bottom
            End If
        Next

        Return MyResult

    End Function

    ''' <summary>
    ''' After this, ShowDialog fails until Create builds a new dialog.
    ''' </summary>
    Public Sub Dispose()
        mVbDialog.Dispose()
        mVbDialog = Nothing
    End Sub

End Class

#End Region

#Region " INTERFACAO MANAGEMENT HOST "

''' <summary>
''' Contract an applet implements for the management host. Init passes the host in, and the other
''' calls carry the string Key of the tree item or toolbar button they concern.
''' </summary>
Public Interface IManagementApplet

    Function CanHide() As Boolean

    Function CanProcess(ByVal Key As String) As Boolean

    Function ItemClick(ByVal Key As String) As Boolean

    Sub Init(ByVal host As IManagementHost)

    Function PopupMenu(ByVal Key As String) As Boolean

    Function Show(ByVal Key As String) As Boolean

    Function ToolbarPressed(ByVal Key As String) As Boolean


    Function IsSearchSupported() As Boolean
    Function StartSearch(ByVal SearchText As String) As Boolean


End Interface

''' <summary>
''' Services the host gives its applets: toolbar buttons, options, node selection and tree items,
''' each identified by a string key.
''' </summary>
Public Interface IManagementHost

    Sub AddButton(ByVal Key As String, ByVal Text As String, Optional ByVal Buttontype As ManagementButtonTypeEnum = ManagementButtonTypeEnum.Button)

    Sub RemoveButton(ByVal Key As String)

    Function GetOption(ByVal key As String) As Object

    Sub SelectNode(ByVal key As String)

    ' Adiciona um item na árvore do management
    Sub AddTreeSubitem(ByVal Key As String, ByVal Text As String, Optional ByVal ParentKey As String = "")

End Interface

''' <summary>
''' Kinds of toolbar item AddButton can create. Button is its default.
''' </summary>
Public Enum ManagementButtonTypeEnum
    Splitter
    Button
    ButtonText
    ComboBox
End Enum

#End Region
