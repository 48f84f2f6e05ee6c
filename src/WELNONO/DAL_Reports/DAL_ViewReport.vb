' Fetches every report detail row for a caller's unique id and returns a two-slot string result.
' The Namespace Global statement puts the class in WELNONO.DAL_Reports no matter what root
' namespace the project sets.
Imports WELNONO.DAL_LOANS
Imports WELNONOFRW
Imports System
Imports System.Data
Imports System.Xml.XPath
Imports System.DateTime
Imports System.Math
Imports Microsoft.VisualBasic
Imports WELNONOFRW.FRW
Namespace Global.WELNONO.DAL_Reports
Public Class DAL_ViewReport
    Inherits MarshalByRefObject
    Private P_CnStr As String
    Private P_strType As String
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private DSObj As New DataSet
    Private colParam As Collection
    Private colParamName As Collection
    Private strerrmsg As String = "<ERRMSG></ERRMSG>"
    Private p_Result As Integer
    Private intResult As Integer
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip
    Private objDB As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    ''' <summary>
    ''' StrLclRet is not re-created here, so each call returns the same field array, and a later
    ''' call overwrites the slots an earlier caller holds.
    ''' </summary>
    Public Function FnGetAllData(ByVal strUniqueId As String) As String()
        Try
            With objTxn
                DSObj = .FuncSPRtnDS(strUniqueId, "RptW_sReportAllDetails")
                ' No table counts as no rows.
                p_Result = 0
                If (DSObj.Tables.Count > 0) Then
                    If (DSObj.Tables(0).Rows.Count > 0) Then
                        p_Result = -1
                    Else
                        p_Result = 0
                    End If
                End If
                If p_Result <> -1 Then
                    ' With no rows, slot 0 is "0" and slot 1 is set to an empty string, so nothing
                    ' from an earlier call remains in it.
                    StrLclRet(0) = "0"
                    StrLclRet(1) = ""
                Else
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = objTheDll.FnDSToXML(DSObj)
                End If
                FnGetAllData = StrLclRet
            End With
        Catch ex As Exception
            ' Only the failure path closes the connection kept for strUniqueId; the original
            ' exception is then rethrown.
            objTxn.FuncCloseConnection(strUniqueId)
            Throw
        Finally
            DSObj = Nothing
        End Try
    End Function


End Class
End Namespace
