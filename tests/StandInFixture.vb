Imports System.Data.SqlClient

''' <summary>
''' Starts the SQL Server stand-in with db/schema.sql on the port the shipped settings name, once
''' for every test of the Database collection.
''' </summary>
Public Class StandInFixture
    Implements IDisposable

    Public ReadOnly strCnStr As String = New WELNONOFRW.FRW.CBS_Config.CBS_Config().GetCnStr()
    Private objServer As SqlServerStandIn

    Public Sub New()
        objServer = New SqlServerStandIn(New SqlConnectionStringBuilder(strCnStr).DataSource.Split(","c)(1), IO.Path.Combine(AppContext.BaseDirectory, "schema.sql"))
    End Sub

    ''' <summary>Runs strSql with arrValues bound to @v1, @v2, …, and gives back its rows.</summary>
    Public Function FnQuery(ByVal strSql As String, ByVal ParamArray arrValues() As Object) As DataTable
        Using cn As New SqlConnection(strCnStr), cmd As New SqlCommand(strSql, cn)
            For intValue As Integer = 1 To arrValues.Length
                cmd.Parameters.AddWithValue("@v" & intValue, arrValues(intValue - 1))
            Next
            Dim dtRows As New DataTable
            Call New SqlDataAdapter(cmd).Fill(dtRows)
            Return dtRows
        End Using
    End Function

    Public Sub SubRun(ByVal strSql As String, ByVal ParamArray arrValues() As Object)
        FnQuery(strSql, arrValues)
    End Sub

    ''' <summary>Opens a connection for a new unique id, as the business layer does.</summary>
    Public Function FnConnect() As String
        Dim strUniqueId As String = Guid.NewGuid().ToString()
        Call New TTDataAccess.FRW.TTDataAccess.DAComCon().FuncCreateConnection(strUniqueId, strCnStr)
        Return strUniqueId
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        objServer.Dispose()
    End Sub
End Class

<CollectionDefinition("Database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of StandInFixture)
End Class
