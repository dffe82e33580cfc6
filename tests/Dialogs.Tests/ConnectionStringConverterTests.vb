Imports QuataRo.Dialogs.SQLConnect

''' <summary>
''' Each test pins the exact output string, so the order of keys and the empty values in the
''' expected text are part of what is checked, not only which keys appear.
''' </summary>
Public Class ConnectionStringConverterTests
    <Fact>
    Public Sub AdoToNetKeepsInitialCatalog()
        ' Provider is dropped and User ID becomes User Id. Encrypt and TrustServerCertificate come
        ' out with empty values when the input lacks them. With an Initial Catalog present, no
        ' Integrated Security key is written.
        Assert.Equal("Data Source=srv;User Id=u;Password=p;Encrypt=;Initial Catalog=db;TrustServerCertificate=;",
                     ConnectionStringConverter.AdoToNet("Provider=SQLOLEDB.1;Data Source=srv;Initial Catalog=db;User ID=u;Password=p"))
    End Sub

    <Fact>
    Public Sub AdoToNetWithoutInitialCatalogSetsIntegratedSecurity()
        ' With no Initial Catalog, Integrated Security=False goes between Password and Encrypt,
        ' and Encrypt and TrustServerCertificate carry over the input's values.
        Assert.Equal("Data Source=srv;User Id=u;Password=p;Integrated Security=False;Encrypt=False;TrustServerCertificate=True;",
                     ConnectionStringConverter.AdoToNet("Data Source=srv;User ID=u;Password=p;Encrypt=False;TrustServerCertificate=True"))
    End Sub

    <Fact>
    Public Sub AdoToNetKeepsWindowsAuthentication()
        ' SSPI in the input comes out as Integrated Security=True, with User Id and Password
        ' present but empty.
        Assert.Equal("Data Source=srv;User Id=;Password=;Integrated Security=True;Encrypt=;TrustServerCertificate=;",
                     ConnectionStringConverter.AdoToNet("Provider=SQLOLEDB.1;Data Source=srv;Integrated Security=SSPI"))
        ' An explicit False passes through, and the credentials are kept.
        Assert.Equal("Data Source=srv;User Id=u;Password=p;Integrated Security=False;Encrypt=;TrustServerCertificate=;",
                     ConnectionStringConverter.AdoToNet("Data Source=srv;Integrated Security=False;User ID=u;Password=p"))
        ' With both SSPI and Initial Catalog, Integrated Security=True is written last, after
        ' TrustServerCertificate, not before Encrypt as in the cases with no catalog.
        Assert.Equal("Data Source=srv;User Id=;Password=;Encrypt=;Initial Catalog=db;TrustServerCertificate=;Integrated Security=True;",
                     ConnectionStringConverter.AdoToNet("Provider=SQLOLEDB.1;Integrated Security=SSPI;Data Source=srv;Initial Catalog=db"))
    End Sub

    <Fact>
    Public Sub AdoToNetTakesSpacesAroundKeysAndValues()
        ' Spaces around keys and values are trimmed, so "Data Source = srv" and "User ID= u" give
        ' the same result as the unspaced input above.
        Assert.Equal("Data Source=srv;User Id=u;Password=p;Encrypt=;Initial Catalog=db;TrustServerCertificate=;",
                     ConnectionStringConverter.AdoToNet("Provider=SQLOLEDB.1; Data Source = srv; Initial Catalog=db; User ID= u; Password =p"))
    End Sub

    <Fact>
    Public Sub NetToAdoOdbcRenamesKeys()
        ' With no driver argument the output is the ODBC form, and the keys are renamed: Data
        ' Source to Server, Initial Catalog to Database, User ID to Uid, Password to Pwd.
        Assert.Equal("Driver={SQL Server Native Client 10.0};Server=srv;Database=db;Uid=u;Pwd=p",
                     ConnectionStringConverter.NetToAdo("Data Source=srv;Initial Catalog=db;User ID=u;Password=p"))
    End Sub

    <Fact>
    Public Sub NetToAdoOleDbWithoutInitialCatalog()
        ' With enumDatabaseDriver.SQLOLEDB the keys keep their names behind a leading Provider
        ' part, and an input with no catalog gives no catalog key.
        Assert.Equal("Provider=SQLOLEDB.1;Data Source=srv;User ID=u;Password=p",
                     ConnectionStringConverter.NetToAdo("Data Source=srv;User ID=u;Password=p", ConnectionStringConverter.enumDatabaseDriver.SQLOLEDB))
    End Sub
End Class
