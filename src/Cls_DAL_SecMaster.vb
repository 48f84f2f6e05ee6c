' Keeps per-instance state for the security master and exposes one read-write string,
' ScrXmlSchema. Its getter returns exactly what the setter last stored, with no parsing or
' checking. Every As New field builds its helper or connection object when an instance is created,
' so no two instances share them.
Imports WELNONOFRW
Imports System
Imports System.Data
Imports System.Xml.XPath
Imports System.DateTime
Imports System.Math
Imports Microsoft.VisualBasic
Imports WELNONOFRW.FRW


''' <summary>
''' The security master class holds only connection fields, helper objects and the screen schema
''' string.
''' </summary>
Public Class Cls_DAL_SecMaster
    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    Private intResult As Integer
    ''' <summary>
    ''' VB array declarations give upper bounds, so StrRet(2) and StrLclRet(2) each have three
    ''' slots, indexes 0 to 2.
    ''' </summary>
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamname As Collection
    ''' <summary>
    ''' Declared without a size, so Coln stays Nothing until a ReDim sizes it.
    ''' </summary>
    Private Coln() As Collection
    Private ds As New DataSet
    Private dtreader As SqlClient.SqlDataReader
    Private cnsql As New SqlClient.SqlConnection
    Private cnole As New OleDb.OleDbConnection
    Private strerrmsg As String = "<ERRMSG></ERRMSG>"
    Private _ScrXmlSchema As String
    '******************************************************************
    Private colnEntVar() As Collection
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip
    '******************************************************************
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objtll As New FRW.TTDeveloper.StrManip
    Dim objclas As New FRW.TTDeveloper.StrManip
    Dim objBr As New BRValidation.ClsBRValidation
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

End Class
