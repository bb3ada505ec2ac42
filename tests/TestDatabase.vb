Imports System.Reflection
Imports FastFinderCommons
Imports FastFinderCommons.Configuration
Imports FastFinderCommons.DLM

''' <summary>
''' DLM_SE on the SQL Server stand-in that build-and-test.sh starts (port SQLSTUB_PORT, else 1433).
''' </summary>
Friend Module TestDatabase

    ''' <summary>
    ''' Points the programs' server name at the stand-in and gives a DLM on it. DLM_SE is made with
    ''' FFprep's own steps when it is missing, and always anew when asked.
    ''' </summary>
    Friend Function Verbinden(Optional ByVal anew As Boolean = False) As DLM
        Dim port As String = Environment.GetEnvironmentVariable("SQLSTUB_PORT")
        SQLServerNameOfRegistry = Environment.MachineName & If(String.IsNullOrEmpty(port) OrElse port = "1433", "", "," & port)
        Dim dlm As New DLM(SQLServerNameOfRegistry)
        Dim exists As Boolean = dlm.SQLExecute("SELECT * FROM MASTER.DBO.SYSDATABASES WHERE NAME='DLM_SE'", DBCmd.Scalar, "master", Nothing) IsNot Nothing
        If exists AndAlso Not anew Then Return dlm
        If exists Then
            ' As FFprep's delete button does.
            dlm.SQLExecute("ALTER DATABASE DLM_SE SET SINGLE_USER WITH ROLLBACK IMMEDIATE", DBCmd.NonQuery, "master", Nothing)
            dlm.SQLExecute("DROP DATABASE DLM_SE", DBCmd.NonQuery, "master", Nothing)
            SqlClient.SqlConnection.ClearAllPools()
        End If
        dlm.SQLExecute("CREATE DATABASE DLM_SE", DBCmd.NonQuery, "master", Nothing)
        ' The progress page's steps after CREATE DATABASE, without showing the wizard.
        Const Bf As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Using form As New FFprep.CreateDatabaseForm
            GetType(FFprep.CreateDatabaseForm).GetField("theDLM", Bf).SetValue(form, dlm)
            For Each stepName As String In {"CreateTables", "CreateIndexes", "CreateRoles"}
                GetType(FFprep.CreateDatabaseForm).GetMethod(stepName, Bf).Invoke(form, Nothing)
            Next
        End Using
        Return dlm
    End Function
End Module
