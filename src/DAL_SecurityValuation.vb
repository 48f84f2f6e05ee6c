' Reads security detail history and returns it as a string array. FnGetHist calls FnInitComp
' itself, so P_CnStr and P_strType are refreshed from objBConfg before it opens its own
' SqlConnection through objdb. It then runs the history procedure with the key as its only
' parameter and checks the first table for rows. DSObj, ds and StrLclRet are fields, so
' overlapping calls on one instance overwrite each other's state.
Imports WELNONOFRW
Imports System
Imports System.Data
Imports System.Xml.XPath
Imports System.DateTime
Imports System.Math
Imports Microsoft.VisualBasic
Imports WELNONOFRW.FRW
Public Class DAL_SecurityValuation
    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    Private intResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private DSObj As DataSet
    Private colParam As Collection
    Private Coln() As Collection
    Private ds As New DataSet
    Private dtreader As SqlClient.SqlDataReader
    Private cnsql As New SqlClient.SqlConnection
    Private cnole As New OleDb.OleDbConnection
    Private strerrmsg As String
    Private _ScrXmlSchema As String
    '******************************************************************
    Private colnEntVar() As Collection
    Private strConn As String
    Private objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip
    '******************************************************************
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objtll As New FRW.TTDeveloper.StrManip
    Dim objclas As New FRW.TTDeveloper.StrManip
    Public Function FnInitComp() As Object
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            ' Replacing objdb here means propDBType is set on a new object every time FnGetHist
            ' runs.
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = P_strType
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Loads the history of one security detail key. When rows are found, slot 0 is "-1" and slot 1
    ''' holds the rows as XML; otherwise slot 0 is "1".
    ''' </summary>
    Public Function FnGetHist(ByVal strpkid As String) As String()
        intResult = -1
        ' ReDim without Preserve builds a new three-slot array, so an array handed back by an
        ' earlier call is not changed by this one.
        ReDim StrLclRet(2)
        DSObj = New DataSet
        Dim cn As New SqlClient.SqlConnection
        Try
            FnInitComp()
            With objdb
                colParam = New Collection
                colParam.Add(strpkid)
                ' If this returns False, DSObj stays the empty DataSet made above, Tables.Count is
                ' 0, and slot 0 becomes "1".
                If .FuncOpenConnection(P_CnStr, cn) = True Then
                    DSObj = .FuncSPRtnDS(cn, "LON_sSecDetl_H_GetHst", colParam)
                    DSObj.DataSetName = "DETAIL"
                    ' The procedure must return at least one table, or Tables(0) raises an
                    ' exception that is rethrown once the Finally block has run.
                    DSObj.Tables(0).TableName = "LON_tSecDetl"
                End If
            End With
            p_Result = 0
            If (DSObj.Tables.Count > 0) Then
                If (DSObj.Tables(0).Rows.Count > 0) Then
                    p_Result = -1
                End If
            End If
            If p_Result <> -1 Then
                intResult = 0
                StrLclRet(0) = "1"
                ' ds is replaced by a one-row MsgTable whose BR_Exceptions column holds 1002; it
                ' stays in the field, and slot 1 of the returned array is left Nothing.
                ds = New DataSet
                ds.Tables.Add("MsgTable").Rows.Add()
                ds.Tables("MsgTable").Columns.Add("BR_Exceptions", System.Type.GetType("System.String"))
                ds.Tables("MsgTable").Rows(0).Item("BR_Exceptions") = "1002"
            Else
                StrLclRet(0) = "-1"
                StrLclRet(1) = objTheDll.FnDSToXML(DSObj)
            End If
            FnGetHist = StrLclRet
        Catch ex As Exception
            Throw
        Finally
            ' Closes the connection opened above and clears the field after every call. The
            ' returned array does not depend on DSObj.
            cn.Close()
            DSObj = Nothing
        End Try
    End Function
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
End Class
