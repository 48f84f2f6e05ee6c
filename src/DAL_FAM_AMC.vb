' Keeps database settings and helper objects for a data access class that is used by reference
' across application domains, since it inherits MarshalByRefObject. Its one routine, FnInitComp,
' loads settings from objBConfg into P_CnStr and P_strType and prepares objdb. It is therefore
' meant to run before any use of those fields.
Imports System.Data.SqlClient
Public Class DAL_FAM_AMC
    Inherits System.MarshalByRefObject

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
    Private strmsgparam1 As String
    Private strmsgparam2 As String
    Private strerrmsg1 As String


    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon

    Private objbr As New BRValidation.ClsBRValidation

    ''' <summary>
    ''' The DataAccess built at field initialization is replaced here before its type is set. If
    ''' CInt cannot convert the database type, the exception is passed on unchanged and objdb is
    ''' left as the new instance with propDBType never assigned.
    ''' </summary>
    Public Function FnInitComp()
        Try

            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType

            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = CInt(P_strType)
        Catch objException As Exception
            Throw
        Finally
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
