' Two identical classes each expose caption and schema string properties and three independent
' helpers. The first helper returns a status array carrying a localized process message. The
' second adds a string column and its value to the first row of a DataSet's first table. The third
' replaces the content of the first matching element in an XML string and returns the whole
' document. None of the helpers reads the properties.
Imports WELNONO.DAL_LOANS
Imports WELNONOFRW
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Reflection.Assembly
Imports System.Data.SqlDbType
Imports System.Data.OleDb
Imports System.Type
Imports System.Math
Imports System.String
Imports System.Object
Imports System.Boolean
Imports System.Convert
Imports System.Xml
Imports System.Data.DataSet

Namespace Global.WELNONO
Public Class DAL_ReceiptNoModification

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    Private _ScrXmlCaption As String
    Private _ScrXmlSchema As String


    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value


        End Set
    End Property


    ''' <summary>
    ''' StrErrMsg is ByVal, so the caller's variable is unchanged and the appended text comes back
    ''' only in slot 1. Slot 0 is always "0" and slot 2 stays Nothing.
    ''' </summary>
    Public Function FnViewSelPrdIDDet(ByVal StrErrMsg As String, ByVal StrLang As String) As String()
        '''  Working Variable Declaration

        Dim objstr As New FRW.TTDeveloper.StrManip
        Dim StrRet(2) As String
        Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage

        Try
            ' The text is looked up under code P019 in the resources for StrLang, then appended
            ' under the PROCESS category with an empty final argument.
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P019", "PROCESS", objstr.FNReadResource("P019", StrLang, "MSG"), "")

            StrRet(0) = "0"
            StrRet(1) = StrErrMsg

            Return StrRet

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Needs Tables(0) with at least one row. A column name that is already present makes
    ''' Columns.Add throw DuplicateNameException, and a Nothing ItmVal fails on ToString.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "SetTagValue "

    ''' <summary>
    ''' For example, "&lt;r&gt;&lt;a&gt;1&lt;/a&gt;&lt;/r&gt;" with tag "a" and value "2" returns
    ''' "&lt;r&gt;&lt;a&gt;2&lt;/a&gt;&lt;/r&gt;". The search covers the whole document and changes
    ''' only the first match; a missing tag leaves node Nothing, and the assignment then throws
    ''' NullReferenceException.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xmldoc As New XmlDocument
        xmldoc.LoadXml(XMLStr)
        Dim node As XmlElement = DirectCast(xmldoc.GetElementsByTagName(TagName).Item(0), XmlElement)
        ' InnerXml parses value as markup, so "<b/>" becomes a child element and a bare & throws
        ' XmlException.
        node.InnerXml = value
        Return xmldoc.InnerXml
    End Function

#End Region

End Class
''' <summary>
''' Same members as DAL_ReceiptNoModification, giving the same results for the same inputs.
''' </summary>
Public Class DAL_ReceiptNoModification_BRS

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    Private _ScrXmlCaption As String
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property


    Public Function FnViewSelPrdIDDet(ByVal StrErrMsg As String, ByVal StrLang As String) As String()
        '''  Working Variable Declaration

        Dim objstr As New FRW.TTDeveloper.StrManip
        Dim StrRet(2) As String
        Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage

        Try
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P019", "PROCESS", objstr.FNReadResource("P019", StrLang, "MSG"), "")

            StrRet(0) = "0"
            StrRet(1) = StrErrMsg

            Return StrRet

        Catch ex As Exception
            Throw
        End Try

    End Function

    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function


#Region "SetTagValue "

    ''' <summary>
    ''' LoadXml throws XmlException on input that is not well-formed, before anything is changed.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xmldoc As New XmlDocument
        xmldoc.LoadXml(XMLStr)
        Dim node As XmlElement = DirectCast(xmldoc.GetElementsByTagName(TagName).Item(0), XmlElement)
        node.InnerXml = value
        Return xmldoc.InnerXml
    End Function

#End Region

End Class

End Namespace
