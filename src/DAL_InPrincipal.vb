''' <summary>
''' Holds helper objects and per-call working fields for one data access class, and adds small
''' utilities on top of them. FuncInitComp loads connection settings and configures objDB. A dataset
''' helper appends a value as a new column on the first row. A pair of XML tag functions read and
''' rewrite the first element with a given tag, reparsing the string on every call. Two string
''' properties, caption and schema, store values without checks.
''' </summary>
Public Class DAL_InPrincipal


    Private ObjConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private cnSQL As New SqlClient.SqlConnection
    Private cnOLE As New OleDb.OleDbConnection
    Private objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Private objDB As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private drSqlRead As SqlClient.SqlDataReader
    Private droleRead As OleDb.OleDbDataReader
    Private ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objtdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objBr As New BRValidation.ClsBRValidation
    Private objunauth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim P_strType As String
    Dim P_cnStr As String
    Private StrRetValue As String
    Dim StrLclRet(2) As String
    Dim StrRet(2) As String
    Dim strunauth(2) As String
    Dim IsHistory As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private strerrmsg As String
    Dim UniqueId As String
    Dim strlang As String
    Dim mode As String 'hold mode indication
    Dim strscreen As String
    Dim strOprn As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String 'Holds the created date
    Dim strTblName As String
    Dim strxmlstring As String
    Dim strMnuId As String
    Dim Result As Integer
    Dim intResult As Integer   'holds return value
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngLoop As Long
    Dim p_Result As Integer
    Dim dss As DataSet
    Dim dsby As DataSet
    Dim objdss As DataSet
    Dim ds As New DataSet
    Dim DSobj As DataSet
    Dim dsup As New DataSet
    Dim colResult() As Collection
    Dim colDisplay As New Collection
    Private colnEntVar() As Collection


    ''' <summary>
    ''' Takes the connection string and database type from ObjWELNONO, not from ObjConfig. A
    ''' non-numeric type fails in CInt and is rethrown.
    ''' </summary>
    Public Function FuncInitComp()
        Try
            P_cnStr = ObjWELNONO.GetCnStr
            P_strType = ObjWELNONO.GetDBType
            ' objDB is replaced before its type is set, so a failed CInt leaves a fresh DataAccess
            ' with no type assigned.
            objDB = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objDB.propDBType = CInt(P_strType)
        Catch
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Needs a dataset with at least one table and one row. It adds ItmName as a string column and
    ''' stores ItmVal in row 0; for example, "MODE","A" gives a MODE column holding "A". A column
    ''' name already present makes Columns.Add throw, and a Nothing ItmVal fails at ToString.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString()
        Catch objException As Exception
            Throw
        End Try
    End Function

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property


    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the content of the first element named TagName anywhere in the document and returns
    ''' the whole document as text. For example, "&lt;R&gt;&lt;M&gt;A&lt;/M&gt;&lt;/R&gt;","M","E"
    ''' gives "&lt;R&gt;&lt;M&gt;E&lt;/M&gt;&lt;/R&gt;". The value is parsed as markup. If the tag
    ''' is missing, elem is Nothing and the assignment throws.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xmldoc As New Xml.XmlDocument
        xmldoc.LoadXml(XMLStr)
        Dim elem As Xml.XmlElement = xmldoc.GetElementsByTagName(TagName).Item(0)
        elem.InnerXml = value
        Return xmldoc.InnerXml
    End Function
    Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim xmldoc As New Xml.XmlDocument
        xmldoc.LoadXml(Str)
        Dim nodes As Xml.XmlNodeList = xmldoc.GetElementsByTagName(TagName)
        ' A missing tag yields an empty string rather than an error, unlike SetTagValue.
        If nodes.Count > 0 Then
            Return nodes.Item(0).InnerXml
        Else
            Return ""
        End If
    End Function
End Class
