' Holds settings fields, SQL and OLE DB connection objects, a dataset and helper instances,
' including three separate StrManip objects, all created per instance. Its code is two string
' properties, ScrXmlSchema and ScrXmlCaption, which store and return values without checks.
Imports System.Data.SqlClient
Public Class DAL_InterestMaster
    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    Private intResult As Integer
    Dim StrRet(2) As String
    Private StrLclRet(2) As String
    Private DSObj As DataSet
    Private colParam As Collection
    Dim Coln() As Collection
    Private ds As New DataSet
    Dim dtreader As SqlClient.SqlDataReader
    Dim cnsql As New SqlClient.SqlConnection
    Dim cnole As New OleDb.OleDbConnection
    ''' <summary>
    ''' strerrmsg starts as an empty ERRMSG element, not Nothing, so reading it before any
    ''' assignment gives that markup.
    ''' </summary>
    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Private _ScrXmlSchema As String
    Private colnEntVar() As Collection
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon

    Private objtll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objclas As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private colparamname As Collection
    Private _ScrXmlCaption As String

    Private objBr As New BRValidation.ClsBRValidation


    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' ScrXmlCaption is kept separately from ScrXmlSchema; setting one never changes the other.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

End Class
