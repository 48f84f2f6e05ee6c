' Wraps two stored procedure reads through objTxn: a single code lookup, and a history fetch for
' one key whose rows are handed to objTheDll for XML. The history method keeps its dataset,
' parameters and result array in class fields, so every call replaces what the last call left
' there.
Imports System.Data.SqlClient
Public Class DAL_InsMst

    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    Private dataread As SqlClient.SqlDataReader
    Private intResult As Integer
    Dim StrRet(2) As String
    Private StrLclRet(2) As String 'string locally
    Private intRet As Integer 'It should Hold return Value
    Private DSObj As DataSet 'It holds the dataset passed by the user
    Private colParam As Collection 'It holds the collection of values
    Private colparamName As Collection
    Private cnSQL As New SqlClient.SqlConnection
    Dim Coln() As Collection
    Private DS As New DataSet
    Private _ScrXmlSchema As String
    Private strerrmsg As String
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objclas As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objbr As New BRValidation.ClsBRValidation



    ''' <summary>
    ''' Runs the same LON_sDocType_HLvl procedure as DAL_DocType.FuncFetchHlvl and returns doccode
    ''' from the first row of the first table. An empty result throws on indexing and is rethrown.
    ''' </summary>
    Public Function FuncFetchHlvl(ByVal strunqid As String) As String
        Try
            Dim DS As DataSet = objTxn.FuncSPRtnDS(strunqid, "LON_sDocType_HLvl")
            Return DS.Tables(0).Rows(0)("doccode")
        Catch objException As Exception
            Throw
        End Try
    End Function
    Public Function FnGetHist(ByVal strunqid As String, ByVal strPKID As String) As String()
        intResult = -1
        ReDim StrLclRet(2)
        DSObj = New DataSet
        Try

            colParam = New Collection
            colParam.Add(strPKID)
            ' strPKID is the only parameter passed. The first table returned is renamed
            ' LON_tInsHead, and the dataset DETAIL, before FnDSToXML receives it.
            DSObj = objTxn.FuncSPRtnDS(strunqid, "LON_sInspecMst_H_SEL", colParam)
            DSObj.DataSetName = "DETAIL"
            DSObj.Tables.Item(0).TableName = "LON_tInsHead"
            p_Result = 0
            If DSObj.Tables.Count > 0 Then
                If DSObj.Tables(0).Rows.Count > 0 Then
                    p_Result = -1
                Else
                    StrLclRet(0) = "1" '/*There is no History for the record
                End If
            Else
                StrLclRet(0) = "1" '/*There is no History for the record
            End If
            ' p_Result is -1 only when the first table has at least one row; then element 0 is
            ' "-1" and element 1 holds the XML. Otherwise element 0 is "1"; for example, zero rows
            ' give {"1", Nothing, Nothing}.
            If p_Result = -1 Then
                StrLclRet(0) = "-1"
                StrLclRet(1) = objTheDll.FnDSToXML(DSObj)
            Else
                StrLclRet(0) = "1" '/*There is no History for the record
            End If

            Return StrLclRet
        Catch objException As Exception
            Throw
        Finally
            DSObj = Nothing
        End Try
    End Function


    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
End Class
