''' <summary>
''' Carries a data access class's fields: connection objects, a dataset, result codes and helper
''' instances, all built as soon as an object of this class is created. Only ScrXmlSchema has code,
''' and it stores and returns one string with no checks.
''' </summary>
Public Class DAL_DemandCharges


        Private P_CnStr As String
        Private P_strType As String
        Private p_Result As Integer
        Private intResult As Integer
        Dim StrRet(2) As String
        Private StrLclRet(2) As String
        Private DSObj As DataSet
        Private colParam As Collection
        ''' <summary>
        ''' Coln and colnEntVar are declared without bounds and stay Nothing until a ReDim sizes
        ''' them.
        ''' </summary>
        Dim Coln() As Collection
        Private ds As New DataSet
        Dim dtreader As SqlClient.SqlDataReader
        Dim cnsql As New SqlClient.SqlConnection
        Dim cnole As New OleDb.OleDbConnection
        Dim strerrmsg As String
        Private _ScrXmlSchema As String
        Private colnEntVar() As Collection
        Private colparamname As Collection
        Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
        Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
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
