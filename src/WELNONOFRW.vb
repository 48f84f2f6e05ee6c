''' <summary>
''' The framework classes that the DAL classes create from WELNONOFRW: settings, screen XML and
''' messages, and the helpers that turn DataSets and message resources into strings.
''' </summary>
Namespace Global.WELNONOFRW.FRW.CBS_Config
    ''' <summary>
    ''' Reads the plain settings file WELNONO.ini that ships beside the library: one Name=Value a
    ''' line, ';' starts a comment.
    ''' </summary>
    Public Class CBS_Config
        Public Const SettingsFile As String = "WELNONO.ini"

        Public Function GetCnStr() As String
            Return FnReadSetting("ConnectionString")
        End Function

        ''' <summary>The database type as a numeric string; callers CInt it.</summary>
        Public Function GetDBType() As String
            Return FnReadSetting("DBType")
        End Function

        Private Function FnReadSetting(ByVal strName As String) As String
            Try
                For Each strLine As String In IO.File.ReadAllLines(IO.Path.Combine(AppContext.BaseDirectory, SettingsFile))
                    Dim intPos As Integer = strLine.IndexOf("="c)
                    If Not strLine.TrimStart.StartsWith(";") AndAlso intPos > 0 AndAlso strLine.Substring(0, intPos).Trim = strName Then
                        Return strLine.Substring(intPos + 1).Trim
                    End If
                Next
                Throw New ApplicationException("Setting " & strName & " is missing from " & SettingsFile)
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace

Namespace Global.WELNONOFRW.FRW.TTXMLMessage
    ''' <summary>
    ''' Screen XML: a root element whose plain child elements are the entity values (evUsrId,
    ''' evMnuId, evDateTime …) and whose child elements with children of their own are table rows.
    ''' </summary>
    Public Class clsXMLMessage

        ''' <summary>
        ''' Fills Coln(0) with the entity values as {name, value}, keyed by name, and DS with the
        ''' rows, named after the root. A schema, when given, types DS before the rows are read.
        ''' </summary>
        Public Function FuncGetXMLString(ByVal strXml As String, ByRef Coln() As Collection, ByRef DS As DataSet, ByRef strerrmsg As String, ByVal strSchema As String) As Boolean
            Try
                Dim xmlDoc As New Xml.XmlDocument
                xmlDoc.LoadXml(strXml)
                Dim xmlRows As New Xml.XmlDocument
                xmlRows.AppendChild(xmlRows.CreateElement(xmlDoc.DocumentElement.Name))
                ReDim Coln(0)
                Coln(0) = New Collection
                DS = New DataSet(xmlDoc.DocumentElement.Name)
                If strSchema <> "" Then DS.ReadXmlSchema(New IO.StringReader(strSchema))
                For Each xmlNode As Xml.XmlNode In xmlDoc.DocumentElement.ChildNodes
                    If TypeOf xmlNode IsNot Xml.XmlElement Then Continue For
                    If xmlNode.SelectSingleNode("*") Is Nothing Then
                        Coln(0).Add(New String() {xmlNode.Name, xmlNode.InnerText}, xmlNode.Name)
                    Else
                        xmlRows.DocumentElement.AppendChild(xmlRows.ImportNode(xmlNode, True))
                    End If
                Next
                If xmlRows.DocumentElement.HasChildNodes Then DS.ReadXml(New Xml.XmlNodeReader(xmlRows))
                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Gives back the screen XML of Coln(0) and DS.</summary>
        Public Function FuncSetXMLString(ByVal Coln() As Collection, ByVal DS As DataSet, ByRef strerrmsg As String) As String
            Try
                Dim xmlDoc As New Xml.XmlDocument
                xmlDoc.LoadXml(DS.GetXml)
                Dim xmlFirst As Xml.XmlNode = xmlDoc.DocumentElement.FirstChild
                For Each arrEnt As String() In Coln(0)
                    xmlDoc.DocumentElement.InsertBefore(xmlDoc.CreateElement(arrEnt(0)), xmlFirst).InnerText = arrEnt(1)
                Next
                Return xmlDoc.OuterXml
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Appends one MESSAGE (CODE, TYPE, TEXT, PARAM) to the ERRMSG document strErrXml, which may
        ''' be Nothing or empty, and returns the document.
        ''' </summary>
        Public Function FuncAppendMessage(ByVal strErrXml As String, ByVal strCode As String, ByVal strType As String, ByVal strText As String, ByVal strParam As String) As String
            Try
                Dim xmlDoc As New Xml.XmlDocument
                xmlDoc.LoadXml(If(String.IsNullOrEmpty(strErrXml), "<ERRMSG></ERRMSG>", strErrXml))
                Dim xmlMsg As Xml.XmlElement = xmlDoc.DocumentElement.AppendChild(xmlDoc.CreateElement("MESSAGE"))
                xmlMsg.AppendChild(xmlDoc.CreateElement("CODE")).InnerText = strCode
                xmlMsg.AppendChild(xmlDoc.CreateElement("TYPE")).InnerText = strType
                xmlMsg.AppendChild(xmlDoc.CreateElement("TEXT")).InnerText = strText
                xmlMsg.AppendChild(xmlDoc.CreateElement("PARAM")).InnerText = strParam
                Return xmlDoc.OuterXml
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace

Namespace Global.WELNONOFRW.FRW.TTDeveloper
    Public Class StrManip
        ''' <summary>The DataSet's own XML: its name as the root, one element per row.</summary>
        Public Function FnDSToXML(ByVal DS As DataSet) As String
            Try
                Return DS.GetXml
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Reads the text of message strCode in language strLang from the plain resource
        ''' strResType.txt that ships beside the library: code, language and text a line, split by
        ''' tabs; '#' starts a comment.
        ''' </summary>
        Public Function FNReadResource(ByVal strCode As String, ByVal strLang As String, ByVal strResType As String) As String
            Try
                For Each strLine As String In IO.File.ReadAllLines(IO.Path.Combine(AppContext.BaseDirectory, strResType & ".txt"))
                    Dim arrPart() As String = strLine.Split(ControlChars.Tab)
                    If arrPart.Length = 3 AndAlso arrPart(0) = strCode AndAlso arrPart(1) = strLang Then Return arrPart(2)
                Next
                Throw New ApplicationException("Message " & strCode & " in language " & strLang & " is missing from " & strResType & ".txt")
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace

Namespace Global.WELNONOFRW.FRW.TTErrorHandler
    Public Class ErrorHandler
    End Class
End Namespace

Namespace Global.WELNONOFRW.FRW.TTUnAuthorized
    Public Class TTUnAuthorized
    End Class
End Namespace

Namespace Global.BRValidation
    Public Class ClsBRValidation
    End Class
End Namespace
