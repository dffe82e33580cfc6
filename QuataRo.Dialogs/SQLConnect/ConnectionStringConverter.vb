Namespace SQLConnect

    ''' <summary>
    ''' Converts SQL Server connection strings between the SqlClient keyword form and the provider
    ''' or ODBC form.
    ''' </summary>
    Public Class ConnectionStringConverter


#Region "Private Members"

        ''' <summary>
        ''' Splits the string on ';'. Keys compare case-insensitively; keys and values are trimmed.
        ''' A repeated key keeps its last value.
        ''' </summary>
        Private Shared Function ADOConnectionStringParser(ByVal connectionString As String) As Dictionary(Of String, String)
            Dim pairs As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

            Try

                Dim splitChars As Char() = New Char(0) {";"c}
                Dim idx As Integer

                For Each chunk As String In connectionString.Split(splitChars)
                    idx = chunk.IndexOf("=")
                    ' Chunks with no '=' or starting with '=' are skipped.
                    If chunk.Trim.Length > 0 AndAlso idx > 0 Then
                        ' The value is everything after the first '=', so "Password=a=b" gives
                        ' "a=b".
                        pairs(chunk.Substring(0, idx).Trim) = chunk.Substring(idx + 1).Trim
                    End If
                Next
            Catch
            End Try

            Return pairs
        End Function


#End Region

#Region "Public Methods"

        ' Converts A SQL 2008 ADO style Connection String to a .Net style Connection String 
        Public Shared Function AdoToNet(ByVal ConnectionString As String) As String
            Dim connstr As String
            Dim pairs As Dictionary(Of String, String) = ADOConnectionStringParser(ConnectionString)

            ' TryGetValue sets a missing key's variable to Nothing, which concatenates as
            ' empty text.
            Dim initialCatalog As String = String.Empty
            Dim dataSource As String = String.Empty
            Dim userId As String = String.Empty
            Dim password As String = String.Empty
            Dim encrypt As String = String.Empty
            Dim trustServerCertificate As String = String.Empty
            Dim integratedSecurity As String = Nothing
            pairs.TryGetValue("Data Source", dataSource)
            pairs.TryGetValue("User ID", userId)
            pairs.TryGetValue("Password", password)
            pairs.TryGetValue("Encrypt", encrypt)
            pairs.TryGetValue("Initial Catalog", initialCatalog)
            pairs.TryGetValue("TrustServerCertificate", trustServerCertificate)
            ' SSPI is Windows authentication, True in SqlClient's words; True or False stays as it is.
            If pairs.TryGetValue("Integrated Security", integratedSecurity) AndAlso String.Compare(integratedSecurity, "SSPI", True) = 0 Then integratedSecurity = "True"

            If String.IsNullOrEmpty(initialCatalog) Then
                'handle a missing Initial Catalog
                connstr = "Data Source=" & dataSource & ";User Id=" & userId & ";Password=" & password & ";"

                ' A missing value gives True only when Data Source is empty.
                If integratedSecurity Is Nothing Then
                    If String.IsNullOrEmpty(dataSource) Then
                        connstr &= "Integrated Security=True;"
                    Else
                        connstr &= "Integrated Security=False;"
                    End If
                Else
                    connstr &= "Integrated Security=" & integratedSecurity & ";"
                End If

                connstr &= "Encrypt=" & encrypt & ";TrustServerCertificate=" & trustServerCertificate & ";"
            Else
                ' For example, "Data Source=srv;Initial Catalog=db" gives "Data Source=srv;User
                ' Id=;Password=;Encrypt=;Initial Catalog=db;TrustServerCertificate=;".
                connstr = "Data Source=" & dataSource & ";User Id=" & userId & ";Password=" & password & ";Encrypt=" & encrypt & ";Initial Catalog=" & initialCatalog & ";TrustServerCertificate=" & trustServerCertificate & ";"
                ' Windows authentication stays, or SqlClient would log in with the empty user.
                If integratedSecurity IsNot Nothing Then connstr &= "Integrated Security=" & integratedSecurity & ";"
            End If
            Return connstr
        End Function


        Public Enum enumDatabaseDriver
            SQLOLEDB
            SQLNCLI
            SQLODBC
        End Enum

        ' Converts .NET style ConnectionString to an ADO Style Connection string
        Public Shared Function NetToAdo(ByVal ConnectionString As String, Optional ByVal Driver As enumDatabaseDriver = enumDatabaseDriver.SQLODBC) As String
            ' The builder throws ArgumentException on an unknown keyword, so the input must be
            ' SqlClient-style.
            Dim pairs = New Data.SqlClient.SqlConnectionStringBuilder(ConnectionString)
            ' Assigning the property puts the Asynchronous Processing key at the end of
            ' ConnectionString, where the Replace calls look for it.
            pairs.AsynchronousProcessing = False

            ' --> turn off asynchronous processing
            If Driver = enumDatabaseDriver.SQLOLEDB Then
                ' Replace is case-sensitive and runs in order on the builder text. The ODBC
                ' default renames keys, for example Data Source=srv to Server=srv.
                Return "Provider=SQLOLEDB.1;" & pairs.ConnectionString.Replace("Integrated Security=SSPI;", String.Empty).Replace("User Id=", "User ID=").Replace(";Asynchronous Processing=False", String.Empty)
            ElseIf Driver = enumDatabaseDriver.SQLNCLI Then
                Return "Provider=SQLNCLI10.1;" & pairs.ConnectionString.Replace("Integrated Security=SSPI;", String.Empty).Replace("User Id=", "User ID=").Replace(";Asynchronous Processing=False", String.Empty)
            Else : Return "Driver={SQL Server Native Client 10.0};" & pairs.ConnectionString.Replace("Data Source", "Server").Replace("Initial Catalog", "Database").Replace("Trusted Security", "Trusted_Connection").Replace("=SSPI", "=Yes").Replace("Password=", "Pwd=").Replace("Integrated Security=SSPI;", String.Empty).Replace("User ID=", "Uid=").Replace(";Asynchronous Processing=False", String.Empty)
            End If
        End Function
#End Region



    End Class
End Namespace
