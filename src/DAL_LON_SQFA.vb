' Copies rows from the first worksheet of an uploaded Excel workbook into Lon_tSQFA with
' SqlBulkCopy, tagging every row with the file name, cycle id, value date and a status of '0'.
' FnInsertData parses the request XML into Coln and DS and uses the user, menu and event time from
' it to create a connection through objDATxn. It then reads the sheet through OLE DB and streams
' that reader straight into SQL Server. The result goes back in the shared StrLclRet array.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports WELNONOFRW
#Region " Namespace Summary "
#End Region

#Region " Class / Enum Summary "
#End Region
Public Class DAL_LON_SQFA
       Inherits MarshalByRefObject
#Region " Data Member Declarations "
       Private P_CnStr, P_strType As String
       Private p_Result As Integer
       Private dataread As SqlDataReader
       Private intResult As Integer
       Private StrRet(2), StrLclRet(2) As String
       Private intRet As Integer
       Private DSObj As DataSet
       Private colParam, colparamName As Collection
       Private cnSQL As New SqlConnection
       Private Coln() As Collection
       Private DS As New DataSet
       Private _ScrXmlSchema As String
       Private _ScrXmlCaption As String
       Private strerrmsg As String = "<ERRMSG></ERRMSG>"
       Private objBConfg As New FRW.CBS_Config.CBS_Config
       Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
       Private objTheDll As New FRW.TTDeveloper.StrManip
       Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
       Private objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
       Private objbr As New BRValidation.ClsBRValidation
       Private objBnkSysGen As New WELNONOGEN.clsWELNONOGEN
       Private ObjDb1 As New TTDataAccess.FRW.TTDataAccess.DAComCon
       Private strConn As String
       Private datast As DataSet
       Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
#End Region

       Public Function FnInitComp()
           Try
               P_CnStr = objBConfg.GetCnStr
               P_strType = objBConfg.GetDBType
               objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
               objdb.propDBType = CInt(P_strType)
           Catch ex As Exception
               Throw
           Finally

           End Try
       End Function

       ''' <summary>
       ''' Returns the StrLclRet field itself, so each call on the same instance overwrites element
       ''' 0 of the array an earlier caller received, and elements 1 and 2 keep whatever they held.
       ''' </summary>
       Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal CycleId As String, ByVal valuedt As String, ByVal filename As String) As String()
           Dim Oledbcn As New OleDbConnection
           Try

               If filepath <> "" Then
                   Dim qurystr As String
                   Dim oledbcmd As OleDbCommand

                   objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                   strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)

                   Dim strMnuId As String
                   Dim strUsrId As String
                   Dim evDateTime As String
                   With objBnkSysGen
                       strUsrId = .FnRtnEntColValue(Coln, "evUsrId")
                       strMnuId = .FnRtnEntColValue(Coln, "evMnuId")
                       evDateTime = .FnRtnEntColValue(Coln, "evDateTime")
                   End With
                   ' The three values are joined without separators into the key passed to
                   ' FuncCreateConnection. For example, "U1", "M7" and "T9" give "U1M7T9".
                   Dim strUniqueId As String = strUsrId & strMnuId & evDateTime
                   strConn = objBConfg.GetCnStr()
                   objDATxn.FuncCreateConnection(strUniqueId, strConn)
                   ' A flag of "1" selects the Jet provider with Excel 8.0 settings. Any other
                   ' value uses the ACE provider with Excel 12.0 settings and HDR=Yes, so the
                   ' first row supplies the column names.
                   If flag = "1" Then
                       Oledbcn = New Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=2""")
                   Else
                       Oledbcn = New Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")
                   End If

                   ''''''CONVERT EXCEL TO DATATBALE SET
                   Oledbcn.Open()

                   ' Each literal has its embedded quotes doubled, so a file named O'Hara.xls
                   ' becomes 'O''Hara.xls' in the query. Rows whose Amount and Branch are both
                   ' null are skipped, which drops blank rows at the end of the sheet.
                   qurystr = "SELECT *,'" & Replace(filename, "'", "''") & "' As FileName ,'" & Replace(CycleId, "'", "''") & "' as CycleId,'" & Replace(valuedt, "'", "''") & "' as ValueDt ,'0' as Status   FROM [Sheet1$]  where [Amount] Is Not Null OR   [Branch] Is Not Null "

                   oledbcmd = New Data.OleDb.OleDbCommand(qurystr, Oledbcn)
                   Using dr As Data.Common.DbDataReader = oledbcmd.ExecuteReader

                       ' SqlBulkCopy opens its own connection from this string rather than the one
                       ' created above under strUniqueId.
                       Dim connectionString As String = ObjDb1.FuncGetConnString

                       Using bulkcp As SqlBulkCopy = New SqlBulkCopy(connectionString)
                           ' Source names must match the sheet headers and the query aliases,
                           ' because a mapped column the reader lacks makes WriteToServer fail.
                           ' CycleId is written to Purpose and Amount to Amt.
                           bulkcp.ColumnMappings.Add("Branch", "Branch")
                           bulkcp.ColumnMappings.Add("Amount", "Amt")
                           bulkcp.ColumnMappings.Add("FileName", "FileName")
                           bulkcp.ColumnMappings.Add("CycleId", "Purpose")
                           bulkcp.ColumnMappings.Add("Status", "Status")
                           bulkcp.ColumnMappings.Add("ValueDt", "ValueDt")
                           bulkcp.DestinationTableName = "Lon_tSQFA"


                           ' If WriteToServer throws, p_Result stays 0. The exception is only
                           ' shown through MsgBox and not rethrown, so the caller just receives
                           ' "0".
                           p_Result = 0
                           Try
                               bulkcp.WriteToServer(dr)
                               dr.Close()
                               p_Result = -1
                           Catch ex As Exception

                               MsgBox(ex.ToString)
                           End Try
                       End Using

                   End Using
                   Oledbcn.Close()

                   ' p_Result can only be 0 or -1 here, so a completed copy yields "-1" and a
                   ' failed one "0".
                   If p_Result >= 1 Or p_Result = -1 Then
                       StrLclRet(0) = "-1"

                   Else
                       StrLclRet(0) = "0"
                       intResult = 0
                   End If
                   Return StrLclRet
               Else
                   ' An empty path skips the XML parsing and all database work and reports "0".
                   StrLclRet(0) = "0"
                   Return StrLclRet
               End If
           Catch
               Throw
           Finally
               ' Closed here too, so a failing query does not leave the workbook open.
               Oledbcn.Close()
           End Try
       End Function

#Region " Property Procedure Summary "
#End Region

       Public Property ScrXmlSchema() As String
           Get
               Return _ScrXmlSchema
           End Get
           Set(ByVal Value As String)
               _ScrXmlSchema = Value
           End Set
       End Property

       Public Property ScrXmlCaption() As String
           Get
               Return _ScrXmlCaption
           End Get
           Set(ByVal Value As String)
               _ScrXmlCaption = Value
           End Set
       End Property

#Region " Constructor "

#End Region

#Region " Destructor "

#End Region

   End Class
