' Gives a risk assessment data layer its startup step and some XML helpers. FuncInitComp takes the
' connection text and database type from ObjWELNONO and gives objDB that type. FnAssignToDS writes
' one named string value into the first row of a DataSet. SetTagValue and GetTagValue read or
' replace the first element with a given tag in an XML string; they parse their input afresh on
' each call and share no state with the rest of the class.
Option Explicit On
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Collections.ObjectModel
Imports WELNONOFRW

Public Class DAL_RiskAssessment
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private cnSQL As New SqlConnection
    Private cnOLE As New OleDbConnection
    Private objErr As New FRW.TTErrorHandler.ErrorHandler
    Private objDB As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objxml As New FRW.TTXMLMessage.clsXMLMessage
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    Private ObjTTdll As New FRW.TTDeveloper.StrManip
    Private objtdll As New FRW.TTDeveloper.StrManip
    Private P_strType As String
    Private P_cnStr As String
    Private StrRetValue As String
    Private StrLclRet(2) As String
    Private StrRet(2) As String
    Private IsHistory As String
    Private _ScrXmlSchema As String
    Dim strunauth(2) As String
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim objBr As New BRValidation.ClsBRValidation
    Dim objunauth As New FRW.TTUnAuthorized.TTUnAuthorized

    Dim UniqueId As String
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Dim strlang As String
    Private _ScrXmlCaption As String
    Dim mode As String
    Dim strscreen As String
    Dim strOprn As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim strMnuId As String
    Dim Result As Integer
    Dim intResult As Integer
   
    Dim dss, dsby, objdss As DataSet, ds As New DataSet, DSobj As DataSet, dsup As New DataSet

 
    Public Function FuncInitComp() As Object
        Try
            P_cnStr = ObjWELNONO.GetCnStr
            P_strType = ObjWELNONO.GetDBType
            ' A fresh DataAccess replaces the one built at construction, so each call starts from
            ' a new object carrying only the type just read.
            objDB = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objDB.propDBType = P_strType
        Catch
            Throw
        Finally
        End Try

    End Function
    'Function FnAssignToDS() To Assign Columns at dataset to tables
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String) As Object
        Try
            ' DSet needs a first table with at least one row, and ItmName must not already be a
            ' column there, since Columns.Add rejects a duplicate name.
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString

       
        Catch ex As Exception
            Throw
        End Try
    End Function

    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngLoop As Long

    Private colnEntVar() As Collection
    Private colResult() As Collection
    Private colDisplay As New Collection
    Private p_Result As Integer

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property


    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim ObjXmlDoc As New Xml.XmlDocument
        ObjXmlDoc.LoadXml(XMLStr)
        Dim ObjXmlEle As System.Xml.XmlElement
        ' Only the first element named TagName, in document order, is changed; if there is none,
        ' the element is Nothing and the next line raises an exception.
        ObjXmlEle = ObjXmlDoc.GetElementsByTagName(TagName).Item(0)
        ' InnerXml parses value as markup, so SetTagValue("<R><A>1</A></R>", "A", "2") returns
        ' "<R><A>2</A></R>", while text with a bare < or & is rejected as malformed.
        ObjXmlEle.InnerXml = value
        SetTagValue = ObjXmlDoc.InnerXml
    End Function

    Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim ObjXmlDoc As New Xml.XmlDocument
        ObjXmlDoc.LoadXml(Str)
        Dim ObjXmlNodeList As Xml.XmlNodeList
        ObjXmlNodeList = ObjXmlDoc.GetElementsByTagName(TagName)
        If ObjXmlNodeList.Count > 0 Then
            ' InnerXml keeps child markup and escaping, so <A>x &amp; y</A> yields "x &amp; y"; a
            ' missing tag falls through to the empty string.
            GetTagValue = ObjXmlNodeList(0).InnerXml
            Exit Function
        End If
        GetTagValue = ""
    End Function
End Class
