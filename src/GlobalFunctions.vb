' Shared helpers: one works out and caches the machine-wide application data folder where the
' settings file lives. The other builds a SQL Server connection string from a server, a database
' and either Windows or SQL login details.
Imports System.IO
Imports System.Data.SqlClient

Module GlobalFunctions

    Friend Function GetLocal_App_Data_folder() As String
        ' A Static local keeps its value across calls, so the path is built once per process and
        ' later calls return the cached string.
        Static pApp_Data_Fldr As String = Nothing

        If pApp_Data_Fldr Is Nothing Then
            pApp_Data_Fldr = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)

            ' Trim removes invalid path characters only at the start and end of the company and
            ' product names, not inside them.
            pApp_Data_Fldr = IO.Path.Combine(pApp_Data_Fldr, My.Application.Info.CompanyName.Trim(Path.GetInvalidPathChars))

            pApp_Data_Fldr = IO.Path.Combine(pApp_Data_Fldr, My.Application.Info.ProductName.Trim(Path.GetInvalidPathChars))

        End If

        Return pApp_Data_Fldr
    End Function


    Private Function ConnectionStringNew(ByVal SqlServerInstance As String, ByVal InitialDatabase As String,
                                     ByVal UseIntegratedSecurity As Boolean,
                                     ByVal userName As String, ByVal password As String) As String
        ' The five-second connect timeout makes an unreachable server fail quickly.
        Dim sqlConBldr As New SqlConnectionStringBuilder With {
            .ApplicationName = My.Application.Info.ProductName,
            .ConnectTimeout = 5,
            .DataSource = SqlServerInstance,
            .InitialCatalog = InitialDatabase
        }

        ' With integrated security, the user name and password are ignored and never placed in the
        ' string.
        If (UseIntegratedSecurity = True) Then
            sqlConBldr.IntegratedSecurity = True
        Else
            sqlConBldr.IntegratedSecurity = False

            sqlConBldr.UserID = userName
            sqlConBldr.Password = password
        End If

        Return sqlConBldr.ConnectionString
    End Function


End Module
