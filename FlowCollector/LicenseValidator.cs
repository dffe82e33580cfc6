using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Xml;
using System.Security.Cryptography;
using System.Security.Cryptography.Xml;
using Microsoft.Win32;
using System.Windows.Forms;
using System.Diagnostics;
using System.Data.SqlClient;

/// <summary>
/// Contains methods to deal with FlowCollector product activation.
/// </summary>
sealed class LicenseValidator
{
    private RSAParameters publicKey;
    private Settings activation = new Settings();

    /// <summary>
    /// Constructor for use when a new public key and a new activation
    /// data are to be imported from files.
    /// </summary>
    public LicenseValidator()
    {
    }

    /// <summary>
    /// Constructor for use to set the initial public key for decryption
    /// of the stored activation data.
    /// </summary>
    public LicenseValidator( string publicKeyXMLString )
        : this()
    {
        this.LoadPublicKeyXml( publicKeyXMLString );
    }

    /// <summary>
    /// Constructor for use with an initial RSAParameters instance.
    /// </summary>
    public LicenseValidator( RSAParameters publicKey )
        : this()
    {
        this.SetPublicKey( publicKey );
    }

    /// <summary>
    /// The global salt to be used in all symmetric encryption/decryption operations
    /// </summary>
    static byte[] salt = { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 };

    /// <summary>
    /// Returns the Settings object holding the activation details.
    /// </summary>
    public Settings GetLicenseData()
    {
        return activation;
    }

    /// <summary>
    /// imports the public key and stores it.
    /// </summary>
    public bool SetPublicKey( RSAParameters publicKey )
    {
        this.publicKey = publicKey;
        return true;
    }

    /// <summary>
    /// imports the public key and stores it.
    /// </summary>
    public bool LoadPublicKeyXml( string publicKeyXML )
    {
        RSACryptoServiceProvider rsaTemp = new RSACryptoServiceProvider();
        rsaTemp.FromXmlString( publicKeyXML );
        this.publicKey = rsaTemp.ExportParameters( false );
        return true;
    }

    /// <summary>
    /// Returns the values stored under the product's registry key, or the default
    /// activation file path if the key cannot be read
    /// </summary>
    public List<string> ReadRegistryValues( string productId, RegistryKey registryHive )
    {
        List<string> activationFilePaths = new List<string>();

        if ( registryHive == null ) registryHive = Registry.LocalMachine;
        RegistryKey registryKey = registryHive.OpenSubKey( string.Format( @"Software\{0}\QuataRo", productId ), RegistryKeyPermissionCheck.ReadSubTree );

        try
        {
            foreach ( string valueName in registryKey.GetValueNames() )
                activationFilePaths.Add( registryKey.GetValue( valueName ).ToString() );
        }
        catch
        {
            activationFilePaths.Add( Path.Combine( AppDomain.CurrentDomain.BaseDirectory, "QuataRoActivation.xml" ) );
        }

        return activationFilePaths;
    }
    /// <summary>
    /// Saves the license file path in the registry so it can be read by the
    /// target application.
    /// </summary>
    public static bool SetValueElevated( string productId, RegistryKey registryHive, string fileName )
    {
        bool saved = false;
        string regkeyname = string.Format( @"{0}\Software\{1}\QuataRo", registryHive.Name, productId );
        try
        {
            Registry.SetValue( regkeyname, "ActivationPath", fileName, RegistryValueKind.String );
            saved = true;
        }
        catch ( Exception ex )
        {
            ProcessStartInfo proc = new ProcessStartInfo();
            proc.UseShellExecute = true;
            proc.WorkingDirectory = Environment.CurrentDirectory;
            proc.FileName = Path.Combine( Application.StartupPath, "QuataRo.Dialogs.CustomActionHelper.exe" );
            proc.Arguments = string.Format( "WriteStringValue {0} {1}", QuoteArgument( regkeyname ), QuoteArgument( fileName ) );
            proc.Verb = "runas";
            try
            {
                Process p = Process.Start( proc );

                p.WaitForExit();

                if ( p.ExitCode == 1 )
                    throw new Exception( "Access Denied" );

                saved = true;
            }
            catch
            {
                saved = false;
            }
        }
        return saved;
    }

    /// <summary>
    /// Wraps a value in quotes for use as a single command line argument
    /// </summary>
    private static string QuoteArgument( string value )
    {
        if ( value == null )
            return "\"\"";

        StringBuilder quoted = new StringBuilder( "\"" );
        int backslashes = 0;
        foreach ( char c in value )
        {
            if ( c == '\\' )
            {
                backslashes++;
                continue;
            }
            if ( c == '"' )
                quoted.Append( '\\', backslashes * 2 + 1 );
            else
                quoted.Append( '\\', backslashes );
            backslashes = 0;
            quoted.Append( c );
        }
        quoted.Append( '\\', backslashes * 2 );
        quoted.Append( '"' );
        return quoted.ToString();
    }

    /// <summary>
    /// Reads the license file path saved in the registry and replaces the data
    /// currently stored in this instance
    /// </summary>
    public bool LoadLicenseFromRegistry( string productId, RegistryKey registryHive )
    {
        lock ( this )
        {
            try
            {
                RegistryKey registryKey = registryHive.OpenSubKey( string.Format( @"Software\{0}\QuataRo", productId ) );

                string fileName = registryKey.GetValue( "ActivationPath" ).ToString();
                return VerifyLicenseFile( fileName );
            }
            catch
            {
                try
                {
                    return VerifyLicenseFile( Path.Combine( AppDomain.CurrentDomain.BaseDirectory, "QuataRoActivation.xml" ) );
                }
                catch
                {
                    return false;
                }
            }
        }
    }

    /// <summary>
    /// Imports an XML file and assigns it to the activation field
    /// This method is intented for use when you want to programmatically manipulate
    /// the data contained in the activation data
    /// </summary>
    public bool VerifyLicenseFile( string activationFile )
    {
        lock ( this )
        {
            try
            {
                XmlDocument doc = new XmlDocument();

                RSACryptoServiceProvider RSA = new RSACryptoServiceProvider();
                RSA.ImportParameters( publicKey );

                RijndaelManaged cryptoProvider = new RijndaelManaged();

                FileStream inStream = new FileStream( activationFile, FileMode.Open );
                using ( inStream )
                {
                    // Set up the encryption objects.
                    cryptoProvider.KeySize = 256;
                    cryptoProvider.BlockSize = 256;
                    cryptoProvider.Mode = CipherMode.ECB;

                    Rfc2898DeriveBytes pwdGen = new Rfc2898DeriveBytes( BitConverter.ToString( publicKey.Modulus ).Replace( "-", string.Empty ), salt );
                    byte[] key = pwdGen.GetBytes( cryptoProvider.KeySize >> 3 );
                    CryptoStream decStream = new CryptoStream( inStream, cryptoProvider.CreateDecryptor( key, salt ), CryptoStreamMode.Read );
                    StreamReader docStream = new StreamReader( decStream );

                    // Convert the decrypted bytes to a string and load the XML template.
                    doc.LoadXml( docStream.ReadToEnd() );
                    docStream.Close();
                    inStream.Close();
                }

                SignedXml signedXml = new SignedXml( doc );

                // Loading Signature node
                signedXml.LoadXml( (XmlElement)doc.GetElementsByTagName( "Signature", "http://www.w3.org/2000/09/xmldsig#" )[0] );

                // Check Signature
                if ( signedXml.CheckSignature( RSA ) )
                {
                    activation = Settings.FromXml( doc );
                    return true;
                }
                else
                    return false;
            }
            catch
            {
                return false;
            }
        }
    }

    private DateTime GetInitialInstallRegistryDate()
    {
        RegistryKey registryKey = null;
        DateTime initialInstallDate = new DateTime( 2000, 1, 1 );
        try
        {
            registryKey = Registry.LocalMachine.OpenSubKey( string.Format( DecryptString( @"jl8D/Wm8Pn8Yh6evh9sVn7oB4c7J/W+7JGdkb259LGQ=" ), EncryptString( activation.host ) ) );
            initialInstallDate = Settings.ParseDate( DecryptString( registryKey.GetValue( EncryptString( activation.host ) ).ToString() ) );
        }
        catch
        {
        }
        return initialInstallDate;
    }
    /// <summary>
    /// Saves the initial install date in the Registry in case this is missing
    /// </summary>
    public static void SetInstallDate( DateTime installDate, string productId )
    {
        RegistryKey registryKey = Registry.LocalMachine.OpenSubKey( string.Format( DecryptString( @"jl8D/Wm8Pn8Yh6evh9sVn7oB4c7J/W+7JGdkb259LGQ=" ), EncryptString( productId ) ), true );
        registryKey.SetValue( EncryptString( productId ), EncryptString( Settings.FormatDate( installDate ) ) );
    }

    /// <summary>
    /// Calculates the license expiry date based on the available data
    /// </summary>
    public DateTime? GetExpiryDate()
    {
        DateTime? tempExpiryDate = null;
        if ( !string.IsNullOrEmpty( this.activation.region ) )
        {
            DateTime initialInstallDate = this.GetInitialInstallRegistryDate();
            tempExpiryDate = initialInstallDate.AddDays( int.Parse( this.activation.region ) );
        }
        if ( !string.IsNullOrEmpty( this.activation.password ) )
            if ( tempExpiryDate != null && tempExpiryDate > Settings.ParseDate( this.activation.password ) )
                tempExpiryDate = Settings.ParseDate( this.activation.password );

        return tempExpiryDate;
    }

    /// <summary>
    /// Encrypts a string into a Base64 string using the global salt
    /// </summary>
    public static string EncryptString( string str )
    {
        try
        {
            RijndaelManaged cryptoProvider = new RijndaelManaged();
            MemoryStream outMemoryStream;
            using ( outMemoryStream = new MemoryStream() )
            {
                // Set up the encryption objects.
                cryptoProvider.KeySize = 256;
                cryptoProvider.BlockSize = 256;
                cryptoProvider.Mode = CipherMode.ECB;

                Rfc2898DeriveBytes pwdGen = new Rfc2898DeriveBytes( Convert.ToBase64String( salt ), salt );
                byte[] key = pwdGen.GetBytes( cryptoProvider.KeySize >> 3 );
                CryptoStream myRijndaelStream = new CryptoStream( outMemoryStream, cryptoProvider.CreateEncryptor( key, salt ), CryptoStreamMode.Write );
                StreamWriter swEncrypt = new StreamWriter( myRijndaelStream );
                swEncrypt.Write( str );
                swEncrypt.Flush();
                swEncrypt.Close();
                myRijndaelStream.Close();
                outMemoryStream.Close();
                return Convert.ToBase64String( outMemoryStream.ToArray() );
            }
        }
        catch
        {
            return null;
        }
    }

    /// <summary>
    /// Decrypts a Base64 string into a string using the global salt
    /// </summary>
    public static string DecryptString( string str )
    {
        try
        {
            RijndaelManaged cryptoProvider = new RijndaelManaged();
            MemoryStream inMemoryStream;
            using ( inMemoryStream = new MemoryStream( Convert.FromBase64String( str ) ) )
            {
                // Set up the encryption objects.
                cryptoProvider.KeySize = 256;
                cryptoProvider.BlockSize = 256;
                cryptoProvider.Mode = CipherMode.ECB;

                Rfc2898DeriveBytes pwdGen = new Rfc2898DeriveBytes( Convert.ToBase64String( salt ), salt );
                byte[] key = pwdGen.GetBytes( cryptoProvider.KeySize >> 3 );
                CryptoStream myRijndaelStream = new CryptoStream( inMemoryStream, cryptoProvider.CreateDecryptor( key, salt ), CryptoStreamMode.Read );
                StreamReader srDecrypt = new StreamReader( myRijndaelStream );
                string sReturnString = srDecrypt.ReadToEnd();
                srDecrypt.Close();
                inMemoryStream.Close();
                return sReturnString;
            }
        }
        catch
        {
            return null;
        }
    }

    /// <summary>
    /// Performs the check for all the possible activation data validation issues
    /// without considering the last use date
    /// </summary>
    public LicenseStatus GetStatus()
    {
        return ValidateLicense( null );
    }

    /// <summary>
    /// Performs the check for all the possible activation data validation issues
    /// using the given last use date
    /// </summary>
    public LicenseStatus GetStatusFromConnection( DateTime? lastUseDate, SqlConnection connection )
    {
        return ValidateLicense( lastUseDate );
    }

    /// <summary>
    /// Performs the check for all the possible activation data validation issues
    /// and takes as an argument the last use date, which is compared against the
    /// maximum allowed date of use.
    /// </summary>
    public LicenseStatus ValidateLicense( DateTime? lastUseDate )
    {
        if ( activation == null )
            throw new Exception( "Activation info loading should be called first" );

        // test whether the product ids don't match
        if ( !string.IsNullOrEmpty( activation.mode ) && string.Compare( activation.mode, HardwareInfo.GetMachineUuid() ) != 0 )
            return LicenseStatus.ProductsDontMatch;

        // test for license starting date validity
        if ( activation.userName.Length > 0 && Settings.ParseDate( activation.userName ) > DateTime.Now )
            return LicenseStatus.InvalidExpiryDate;

        // test for license expiry date validity
        if ( activation.password.Length > 0 && Settings.ParseDate( activation.password ) < DateTime.Now )
            return LicenseStatus.InvalidExpiryDate;

        // test for days of use validity
        if ( activation.region != null && activation.region.Length > 0 )
            if ( GetInitialInstallRegistryDate().AddDays( Convert.ToInt32( activation.region ) ) < DateTime.Now )
                return LicenseStatus.InvalidDaysOfUse;

        if ( lastUseDate != null && lastUseDate.HasValue )
            if ( !string.IsNullOrEmpty( activation.timeout ) )
                if ( lastUseDate > Settings.ParseDate( activation.timeout ) )
                    return LicenseStatus.InvalidIntervalOfUse;

        return LicenseStatus.OK;
    }
}
