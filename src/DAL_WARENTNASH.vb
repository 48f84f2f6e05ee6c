' Holds per-instance state for a data layer class and exposes two members. FnInitComp loads
' connection text and database type from objBConfg into P_CnStr and P_strType and gives a new
' objdb that type. ScrXmlSchema stores a string unchanged. P_CnStr and P_strType stay Nothing
' until FnInitComp has run.
Imports System.Data.SqlClient
Imports WELNONOFRW
Imports System
Imports System.Data
Imports System.Xml.XPath
Imports System.DateTime
Imports System.Math
Imports Microsoft.VisualBasic
Imports WELNONOFRW.FRW

''' <summary>
''' As a MarshalByRefObject, an instance used from another application domain is reached through a
''' proxy instead of being copied.
''' </summary>
Public Class DAL_WARENTNASH
    Inherits MarshalByRefObject

    Private P_CnStr As String
    Private P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Private intResult As Integer
    ''' <summary>
    ''' Both arrays have three slots, indexes 0 to 2.
    ''' </summary>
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
    Private strmsgparam1 As String
    Private strmsgparam2 As String
    Private strerrmsg1 As String
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objbr As New BRValidation.ClsBRValidation
    Public Function FnInitComp() As Object
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = P_strType
        Catch ex As Exception
            Throw
        Finally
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
