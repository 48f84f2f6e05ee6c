Imports System.Reflection
Imports WELNONO.DAL_LOANS

Public Class FrameworkTests

    <Fact>
    Public Sub SetThenGetTagOnEachFamily()
        ' Each SetTagValue call returns a new XML string with the tag's text replaced, and
        ' GetTagValue reads that text back. The check is repeated on classes from three separate
        ' namespaces.
        Dim objInPrincipal As New DAL_InPrincipal
        Dim strXml As String = objInPrincipal.SetTagValue("<SCREEN><evUsrId>U1</evUsrId><Amt>1</Amt></SCREEN>", "Amt", "250")
        Assert.Equal("250", objInPrincipal.GetTagValue(strXml, "Amt"))
        Assert.Equal("U1", New DAL_RiskAssessment().GetTagValue(New DAL_RiskAssessment().SetTagValue(strXml, "evUsrId", "U1"), "evUsrId"))
        ' Comparing the exact string shows that SetTagValue returns the bare element markup, with
        ' no XML declaration or added whitespace.
        Assert.Equal("<a><b>2</b></a>", New WELNONO.DAL_ReceiptNoModification_BRS().SetTagValue("<a><b>1</b></a>", "b", "2"))
    End Sub

    <Fact>
    Public Sub MissingTagReadsEmptyAndCannotBeSet()
        ' A tag that is absent reads as an empty string. Setting that same absent tag throws
        ' NullReferenceException instead of adding the tag.
        Assert.Equal("", New DAL_RiskAssessment().GetTagValue("<a><b>1</b></a>", "c"))
        Assert.Throws(Of NullReferenceException)(Function() New WELNONO.DAL_ReceiptNoModification().SetTagValue("<a><b>1</b></a>", "c", "2"))
    End Sub

    <Fact>
    Public Sub ProductMessageIsAppendedFromTheResource()
        ' The given ERRMSG element comes back with a MESSAGE child holding CODE, TYPE and TEXT
        ' taken from the "en" resource, together with status "0".
        Dim arrRet() As String = New WELNONO.DAL_ReceiptNoModification().FnViewSelPrdIDDet("<ERRMSG></ERRMSG>", "en")
        Assert.Equal("0", arrRet(0))
        Dim xmlMsg As New Xml.XmlDocument
        xmlMsg.LoadXml(arrRet(1))
        Assert.Equal("P019", xmlMsg.SelectSingleNode("/ERRMSG/MESSAGE/CODE").InnerText)
        Assert.Equal("PROCESS", xmlMsg.SelectSingleNode("/ERRMSG/MESSAGE/TYPE").InnerText)
        Assert.Equal("Select a product to view its receipt number details.", xmlMsg.SelectSingleNode("/ERRMSG/MESSAGE/TEXT").InnerText)
    End Sub

    <Fact>
    Public Sub ProductMessageInAnUnknownLanguageFails()
        ' An unknown language code makes the message lookup throw ApplicationException, even when
        ' the XML argument is Nothing.
        Assert.Throws(Of ApplicationException)(Function() New WELNONO.DAL_ReceiptNoModification_BRS().FnViewSelPrdIDDet(Nothing, "xx"))
    End Sub

    <Fact>
    Public Sub EveryClassIsCreatedAndSetUpFromTheSettings()
        ' Matches every public type whose name contains "DAL_". The count is fixed at 33, so
        ' adding, removing or renaming such a class fails this test until the number is updated.
        Dim arrClasses = GetType(DAL_DocType).Assembly.GetTypes().Where(Function(t) t.IsPublic AndAlso t.Name Like "*DAL_*").ToArray()
        Assert.Equal(33, arrClasses.Length)
        For Each tpClass As Type In arrClasses
            Dim objDal As Object = Activator.CreateInstance(tpClass)
            ' FnInitComp is tried first and FuncInitComp second; a class with neither is only
            ' constructed and then skipped.
            Dim miInit As MethodInfo = If(tpClass.GetMethod("FnInitComp"), tpClass.GetMethod("FuncInitComp"))
            If miInit Is Nothing Then Continue For
            miInit.Invoke(objDal, Nothing)
            ' The objdb field is found without regard to case. If an initialised class has no such
            ' field, fiDb is Nothing and the next line throws. The test expects propDBType to be 1
            ' after setup from the settings.
            Dim fiDb As FieldInfo = tpClass.GetField("objdb", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            Assert.Equal(1, CType(fiDb.GetValue(objDal), TTDataAccess.FRW.TTDataAccess.DataAccess).propDBType)
        Next
    End Sub
End Class
