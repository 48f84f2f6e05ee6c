' Reads special rate data through objTxn, which both methods address with a unique-id string
' instead of a connection they open. FuncFetchHlvl returns the splrateid of the first row the
' level query gives back. FnGetHist returns a fresh three-slot array holding "-1" and the XML form
' of the rows when the history query finds any, or "1" otherwise.
Imports WELNONOFRW
Imports System
Imports System.Data
Imports System.Xml.XPath
Imports System.DateTime
Imports System.Math
Imports Microsoft.VisualBasic
Imports WELNONOFRW.FRW

Public Class DAL_SplRateEnt

    Private P_CnStr As String
    Private P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Private intResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Dim intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Private cnSQL As New SqlClient.SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet
    Private _ScrXmlSchema As String
    Private strerrmsg As String

    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objbr As New BRValidation.ClsBRValidation
    Public Function FuncFetchHlvl(ByVal strunqid As String) As String
        Dim dss As DataSet
        Try
            With objTxn
                dss = .FuncSPRtnDS(strunqid, "LON_sSplRateMst_HLvl")
                ' At least one table with one row is required, and CStr raises
                ' InvalidCastException if splrateid is DBNull; either failure is rethrown to the
                ' caller.
                FuncFetchHlvl = CStr(dss.Tables(0).Rows(0).Item("splrateid"))
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnGetHist(ByVal strunqid As String, ByVal pkid As String) As String()
        intResult = -1
        ReDim StrLclRet(2)
        DSObj = New DataSet
        Try
            colParam = New Collection
            colparamName = New Collection
            colParam.Add(pkid)
            colparamName.Add("@p_PkID")
            With objTxn
                DSObj = .FuncSPRtnDS(strunqid, "LON_sRateMst_H_SEL", colParam)
                DSObj.DataSetName = "DETAIL"
                ' The fixed names DETAIL and SAM_tSplRateMst replace whatever the procedure called
                ' the set and table before it is passed on.
                DSObj.Tables(0).TableName = "SAM_tSplRateMst"
            End With
            If (DSObj.Tables.Count > 0) Then
                If (DSObj.Tables(0).Rows.Count > 0) Then
                    p_Result = -1
                Else
                    p_Result = 0
                End If
            Else
                p_Result = 0
            End If
            If p_Result <> -1 Then
                ' Slot 1 is left Nothing here, since the ReDim above cleared every slot.
                StrLclRet(0) = "1"
            Else
                StrLclRet(0) = "-1"
                StrLclRet(1) = objTheDll.FnDSToXML(DSObj)
            End If
            FnGetHist = StrLclRet
        Catch ex As Exception
            Throw
        Finally
            ' Runs on success and failure alike; the returned array holds its own strings and is
            ' not affected by clearing DSObj.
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
