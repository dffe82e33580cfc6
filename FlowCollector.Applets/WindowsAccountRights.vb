Imports System.Runtime.InteropServices

''' <summary>
''' Grants the log-on-as-a-service right through the local account policy (LSA).
''' </summary>
Friend NotInheritable Class WindowsAccountRights
    ''' <summary>
    ''' Counted Unicode string for the LSA calls: Length and MaximumLength are byte counts, not
    ''' character counts.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Private Structure LsaString
        Public Length As UShort
        Public MaximumLength As UShort
        <MarshalAs(UnmanagedType.LPWStr)> Public Buffer As String
    End Structure

    ''' <summary>
    ''' Object attributes for LsaOpenPolicy. Every field is left zeroed except Length.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Private Structure LsaObjectAttributes
        Public Length As Integer
        Public RootDirectory, ObjectName As IntPtr
        Public Attributes As Integer
        Public SecurityDescriptor, SecurityQualityOfService As IntPtr
    End Structure

    ''' <summary>
    ''' Returns an NTSTATUS, which is zero on success. The handle it gives must be released with
    ''' LsaClose.
    ''' </summary>
    Private Declare Unicode Function LsaOpenPolicy Lib "advapi32.dll" (ByRef system As LsaString, ByRef attributes As LsaObjectAttributes, ByVal access As Integer, ByRef handle As IntPtr) As UInteger
    Private Declare Unicode Function LsaAddAccountRights Lib "advapi32.dll" (ByVal handle As IntPtr, ByVal sid As Byte(), ByVal rights As LsaString(), ByVal count As Integer) As UInteger
    Private Declare Function LsaClose Lib "advapi32.dll" (ByVal handle As IntPtr) As UInteger

    ''' <summary>
    ''' False where there is no account policy (not Windows) or the account or the policy refuses.
    ''' </summary>
    Public Shared Function SetLogonAsServicePrivelege(ByVal account As String) As Boolean
        ' Only Windows NT platforms have the account policy. An empty account is refused before
        ' any lookup.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT OrElse String.IsNullOrEmpty(account) Then Return False
        Try
            ' Translate throws when the name maps to no account; the Catch below turns that into
            ' False.
            Dim sid = CType(New Security.Principal.NTAccount(account).Translate(GetType(Security.Principal.SecurityIdentifier)), Security.Principal.SecurityIdentifier)
            ' VB array bounds give the upper index, hence BinaryLength - 1 for an array of exactly
            ' BinaryLength bytes.
            Dim sidBytes(sid.BinaryLength - 1) As Byte
            sid.GetBinaryForm(sidBytes, 0)
            ' The name has 19 characters at 2 bytes each, which gives Length 38; MaximumLength 40
            ' adds the 2-byte terminator.
            Dim right As New LsaString With {.Buffer = "SeServiceLogonRight", .Length = 38, .MaximumLength = 40}
            ' An all-zero system name opens the policy of the local computer.
            Dim system As New LsaString
            Dim attributes As New LsaObjectAttributes With {.Length = Marshal.SizeOf(GetType(LsaObjectAttributes))}
            Dim policy As IntPtr
            ' POLICY_CREATE_ACCOUNT Or POLICY_LOOKUP_NAMES
            If LsaOpenPolicy(system, attributes, &H810, policy) <> 0 Then Return False
            ' The right is added to those the account already holds; existing rights remain.
            Dim status = LsaAddAccountRights(policy, sidBytes, New LsaString() {right}, 1)
            ' The policy is closed whether or not the add worked, before the status decides the
            ' result.
            LsaClose(policy)
            Return status = 0
        Catch
            Return False
        End Try
    End Function
End Class
