' Stand-in for System.Data.OleDb and the Jet/ACE Excel providers, which run on Windows only.
' It opens the workbook named by Data Source with ExcelDataReader (.xls or .xlsx, whichever
' provider the connection string names) and answers the one query shape the uploads build:
'   SELECT *, 'v' As Name, … FROM [Sheet1$] where [Col] Is Not Null OR [Col] Is Not Null …
' The sheet's first row is the header, the literal columns are added to every row, and a row is
' kept when any column named with Is Not Null has a value. As in Jet SQL, [Col]<>Null is Null
' whatever the cell holds, so it keeps no row.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Namespace System.Data.OleDb
    Public Class OleDbConnection
        Public Property ConnectionString As String
        Friend strDataSource As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal strConnectionString As String)
            ConnectionString = strConnectionString
        End Sub

        Public Sub Open()
            Dim objBuilder As New DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            strDataSource = objBuilder("Data Source")
            If Not IO.File.Exists(strDataSource) Then Throw New IO.FileNotFoundException("The workbook " & strDataSource & " is not there.", strDataSource)
        End Sub

        Public Sub Close()
            strDataSource = Nothing
        End Sub
    End Class

    Public Class OleDbCommand
        Private strSql As String
        Private objConn As OleDbConnection

        Public Sub New(ByVal strCommandText As String, ByVal cn As OleDbConnection)
            strSql = strCommandText
            objConn = cn
        End Sub

        Public Function ExecuteReader() As DbDataReader
            Dim mtSheet As Match = Regex.Match(strSql, "^\s*SELECT\s+\*(.*)\sFROM\s+\[([^\]]+)\$\]\s*(?:where\s+(.*))?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not mtSheet.Success Then Throw New NotSupportedException("The OLE DB stand-in answers only SELECT *, 'v' As Name, … FROM [Sheet$] where [Col] Is Not Null OR …: " & strSql)
            If objConn.strDataSource Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            Dim dtSheet As New DataTable(mtSheet.Groups(2).Value)
            Text.Encoding.RegisterProvider(Text.CodePagesEncodingProvider.Instance)
            Using stmBook As IO.Stream = IO.File.OpenRead(objConn.strDataSource), rdBook As IExcelDataReader = ExcelReaderFactory.CreateReader(stmBook)
                While rdBook.Name <> dtSheet.TableName
                    If Not rdBook.NextResult() Then Throw New ArgumentException("The workbook has no sheet " & dtSheet.TableName & ".")
                End While
                If rdBook.Read() Then
                    For intCol As Integer = 0 To rdBook.FieldCount - 1
                        dtSheet.Columns.Add(If(rdBook.GetValue(intCol)?.ToString(), "F" & (intCol + 1)), GetType(Object))
                    Next
                End If
                Dim intSheetCols As Integer = dtSheet.Columns.Count
                For Each mtLiteral As Match In Regex.Matches(mtSheet.Groups(1).Value, "'((?:[^']|'')*)'\s+As\s+(\w+)", RegexOptions.IgnoreCase)
                    dtSheet.Columns.Add(mtLiteral.Groups(2).Value, GetType(String)).DefaultValue = mtLiteral.Groups(1).Value.Replace("''", "'")
                Next
                Dim arrWhere = Regex.Matches(mtSheet.Groups(3).Value, "\[([^\]]+)\]\s*Is\s+Not\s+Null", RegexOptions.IgnoreCase).Select(Function(m) m.Groups(1).Value).ToArray()
                While rdBook.Read()
                    Dim drRow As DataRow = dtSheet.NewRow()
                    For intCol As Integer = 0 To Math.Min(rdBook.FieldCount, intSheetCols) - 1
                        drRow(intCol) = If(rdBook.GetValue(intCol), DBNull.Value)
                    Next
                    If arrWhere.Any(Function(strCol) drRow(strCol) IsNot DBNull.Value AndAlso drRow(strCol).ToString() <> "") Then dtSheet.Rows.Add(drRow)
                End While
            End Using
            Return dtSheet.CreateDataReader()
        End Function
    End Class

    ''' <summary>The reader type that fields are declared with; ExecuteReader hands back a DataTableReader.</summary>
    Public MustInherit Class OleDbDataReader
        Inherits DbDataReader
    End Class
End Namespace
