Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace Global.TTDataAccess.FRW.TTDataAccess
    ''' <summary>Runs stored procedures on a connection that the caller holds.</summary>
    Public Class DataAccess
        Public Property propDBType As Integer

        ''' <summary>Opens cn on strCnStr; False when it does not open.</summary>
        Public Function FuncOpenConnection(ByVal strCnStr As String, ByRef cn As SqlConnection) As Boolean
            Try
                cn.ConnectionString = strCnStr
                cn.Open()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Runs strProcName with the values of colParam in order, as EXEC strProcName @p1, @p2, …
        ''' with the values bound to @p1, @p2, …, and returns its result sets.
        ''' </summary>
        Public Function FuncSPRtnDS(ByVal cn As SqlConnection, ByVal strProcName As String, Optional ByVal colParam As Collection = Nothing) As DataSet
            Try
                Dim cmd As New SqlCommand("EXEC " & strProcName, cn)
                If colParam IsNot Nothing Then
                    For intParam As Integer = 1 To colParam.Count
                        cmd.CommandText &= If(intParam = 1, " ", ", ") & "@p" & intParam
                        cmd.Parameters.AddWithValue("@p" & intParam, If(colParam(intParam), DBNull.Value))
                    Next
                End If
                Dim DS As New DataSet
                Dim da As New SqlDataAdapter(cmd)
                da.Fill(DS)
                Return DS
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Keeps open connections by unique id, shared by every instance, so one instance can open a
    ''' connection and another run on it.
    ''' </summary>
    Public Class DAComCon
        Private Shared colConn As New ConcurrentDictionary(Of String, SqlConnection)
        Private Shared strConnString As String
        Private objDA As New DataAccess

        Public Function FuncCreateConnection(ByVal strUniqueId As String, ByVal strCnStr As String) As Boolean
            Try
                Dim cn As New SqlConnection(strCnStr)
                cn.Open()
                FuncCloseConnection(strUniqueId)
                colConn(strUniqueId) = cn
                strConnString = strCnStr
                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The connection string of the last connection created.</summary>
        Public Function FuncGetConnString() As String
            Return strConnString
        End Function

        Public Function FuncSPRtnDS(ByVal strUniqueId As String, ByVal strProcName As String, Optional ByVal colParam As Collection = Nothing) As DataSet
            Try
                Dim cn As SqlConnection = Nothing
                If Not colConn.TryGetValue(strUniqueId, cn) Then Throw New ApplicationException("No connection is open for unique id " & strUniqueId)
                Return objDA.FuncSPRtnDS(cn, strProcName, colParam)
            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Function FuncCloseConnection(ByVal strUniqueId As String) As Boolean
            Try
                Dim cn As SqlConnection = Nothing
                If colConn.TryRemove(strUniqueId, cn) Then cn.Close()
                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
