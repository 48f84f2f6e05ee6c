' Holds connection settings, an operation string, result codes, dataset and parameter fields, and
' helper objects including a clsWELNONOGEN instance, all created per instance. It inherits
' MarshalByRefObject, so callers in other application domains work with it by reference.
' ScrXmlSchema is the only member with code.
Imports System.Data.SqlClient
Public Class DAL_GuarDetl
    Inherits System.MarshalByRefObject

    Private P_CnStr As String
    Private P_strType As String
    Private strOPRTN As String
    Private _ScrXmlSchema As String
    Private strerrmsg As String

    ''' <summary>
    ''' StrRet and StrLclRet have upper bound 2, giving three slots each.
    ''' </summary>
    Dim StrRet(2) As String
    Private StrLclRet(2) As String
    Private p_Result As Integer
    Private intResult As Integer
    Private intRet As Integer
    Private dataread As SqlClient.SqlDataReader
    Private DSObj As DataSet
    Private DS As New DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Dim Coln() As Collection

    Private objBSGen As New WELNONO.WELNONOGEN.clsWELNONOGEN

    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objbr As New BRValidation.ClsBRValidation

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
End Class
