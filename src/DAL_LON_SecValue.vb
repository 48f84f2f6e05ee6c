' Builds the configuration and database helpers for a remotable data-access class when an instance
' is created. The connection string and database type are loaded only by FnInitComp, which also
' puts the type on a fresh DataAccess object, so that call must precede any use of them.
Imports System.Data.SqlClient
Imports WELNONOFRW
#Region " Namespace Summary "
#End Region

#Region " Class / Enum Summary "
#End Region
Public Class DAL_LON_SecValue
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
       Private strerrmsg As String
       Private strmsgparam1 As String
       Private strmsgparam2 As String
       Private strerrmsg1 As String
       Private objBConfg As New FRW.CBS_Config.CBS_Config
       Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
       Private objTheDll As New FRW.TTDeveloper.StrManip
       Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
       Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
       Private objbr As New BRValidation.ClsBRValidation
#End Region

       Public Function FnInitComp()
           Try
               P_CnStr = objBConfg.GetCnStr
               P_strType = objBConfg.GetDBType
               ' This replaces the DataAccess instance made by the field initialiser, and the type
               ' from configuration is set only on this new one.
               objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
               ' CInt throws when the configured type is not numeric. The Catch rethrows it with
               ' its original stack trace.
               objdb.propDBType = CInt(P_strType)
           Catch ex As Exception
               Throw
           Finally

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

   End Class
