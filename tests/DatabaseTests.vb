Imports WELNONO.DAL_LOANS

''' <summary>
''' Tests in the Database collection share one StandInFixture instance, and nothing here deletes
''' rows, so rows inserted by one test stay visible to the others.
''' </summary>
<Collection("Database")>
Public Class DatabaseTests
    ''' <summary>
    ''' xUnit passes in the shared fixture through the constructor; every test inserts its rows and
    ''' opens its connections through it.
    ''' </summary>
    Private objDb As StandInFixture

    Public Sub New(ByVal objFixture As StandInFixture)
        objDb = objFixture
    End Sub

    ''' <summary>
    ''' Parses the XML text a DAL method returns in element 1 and picks the per-row elements under
    ''' the DETAIL root. For example, a history result for LON_tDocumentType gives one node per
    ''' history row. LoadXml throws if the text is not well-formed XML.
    ''' </summary>
    Private Function FnRows(ByVal strXml As String, ByVal strTable As String) As Xml.XmlNodeList
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.LoadXml(strXml)
        Return xmlDoc.SelectNodes("/DETAIL/" & strTable)
    End Function

    <Fact>
    Public Sub HighestDocumentTypeCode()
        ' Two codes go in, 3 and 17. The test expects both DAL_DocType and DAL_InsMst to return
        ' the larger one, "17", as a string from this table.
        objDb.SubRun("INSERT INTO LON_tDocumentType (DocCode, DocName) VALUES (3, @v1), (17, @v2)", "Title deed", "Valuation report")
        ' FnConnect registers a connection under a fresh GUID, and the DAL methods receive that id
        ' rather than a connection string.
        Dim strUniqueId As String = objDb.FnConnect()
        Assert.Equal("17", New DAL_DocType().FuncFetchHlvl(strUniqueId))
        Assert.Equal("17", New DAL_InsMst().FuncFetchHlvl(strUniqueId))
    End Sub

    <Fact>
    Public Sub DocumentTypeHistory()
        ' Code 5 gets two history rows and code 6 gets one. The lookup for "5" must return only
        ' the two rows for 5, and Assert.Equal on sequences also checks their order: Deed before
        ' Title deed.
        objDb.SubRun("INSERT INTO LON_tDocumentType_H VALUES (5, @v1, 'U1', '2026-01-02'), (5, @v2, 'U2', '2026-03-04'), (6, 'Other', 'U1', '2026-01-02')", "Deed", "Title deed")
        Dim arrRet() As String = New DAL_DocType().FnGetHist(objDb.FnConnect(), "5")
        ' "-1" in element 0 is the status expected when rows are found; the rows themselves come
        ' back as XML in element 1.
        Assert.Equal("-1", arrRet(0))
        Assert.Equal({"Deed", "Title deed"}, FnRows(arrRet(1), "LON_tDocumentType").Cast(Of Xml.XmlNode).Select(Function(n) n("DocName").InnerText))
    End Sub

    <Fact>
    Public Sub InspectionMasterHistory()
        objDb.SubRun("INSERT INTO LON_tInsHead_H VALUES (@v1, 'LN1', 'Inspector A', '2026-02-01', 'U1', '2026-02-02')", "INS-9")
        Dim arrRet() As String = New DAL_InsMst().FnGetHist(objDb.FnConnect(), "INS-9")
        Assert.Equal("-1", arrRet(0))
        Assert.Equal("Inspector A", FnRows(arrRet(1), "LON_tInsHead").Item(0)("InspectedBy").InnerText)
    End Sub

    <Fact>
    Public Sub SpecialRateIdAndHistory()
        ' A single batch runs both statements: master row 42 and two history rows for it, with
        ' rates 7.25 and 7.5.
        objDb.SubRun("INSERT INTO SAM_tSplRateMst VALUES (42, 'Staff', 7.5); INSERT INTO SAM_tSplRateMst_H VALUES (42, 'Staff', 7.25, 'U1', '2026-01-01'), (42, 'Staff', 7.5, 'U2', '2026-02-01')")
        Dim strUniqueId As String = objDb.FnConnect()
        Dim objSplRate As New DAL_SplRateEnt
        Assert.Equal("42", objSplRate.FuncFetchHlvl(strUniqueId))
        Dim arrRet() As String = objSplRate.FnGetHist(strUniqueId, "42")
        Assert.Equal("-1", arrRet(0))
        ' The rates come back as the text "7.25" and "7.5", with no padded decimals.
        Assert.Equal({"7.25", "7.5"}, FnRows(arrRet(1), "SAM_tSplRateMst").Cast(Of Xml.XmlNode).Select(Function(n) n("Rate").InnerText))
    End Sub

    <Fact>
    Public Sub SecurityValuationHistoryOnItsOwnConnection()
        objDb.SubRun("INSERT INTO LON_tSecDetl_H VALUES (@v1, 'House', 2500000, '2026-04-01', 'U1', '2026-04-02')", "SEC-1")
        Dim objSecVal As New DAL_SecurityValuation
        ' This FnGetHist takes no connection id, so DAL_SecurityValuation must reach the database
        ' without a FnConnect call.
        Dim arrRet() As String = objSecVal.FnGetHist("SEC-1")
        Assert.Equal("-1", arrRet(0))
        Assert.Equal("House", FnRows(arrRet(1), "LON_tSecDetl").Item(0)("SecDesc").InnerText)
        ' A key with no history rows gives status "1" instead of "-1".
        Assert.Equal("1", objSecVal.FnGetHist("SEC-404")(0))
    End Sub

    <Fact>
    Public Sub ReportList()
        objDb.SubRun("INSERT INTO RptW_tReport VALUES (1, @v1, 'dues.rpt')", "Overdue loans")
        Dim arrRet() As String = New WELNONO.DAL_Reports.DAL_ViewReport().FnGetAllData(objDb.FnConnect())
        Assert.Equal("-1", arrRet(0))
        Assert.Contains("<ReportName>Overdue loans</ReportName>", arrRet(1))
    End Sub

    <Fact>
    Public Sub KeyWithoutHistoryGivesNoHistoryStatus()
        Dim strUniqueId As String = objDb.FnConnect()
        ' "1" is the no-history status the test expects from all three classes, through a
        ' connection where the key "404" has no history rows.
        Assert.Equal("1", New DAL_DocType().FnGetHist(strUniqueId, "404")(0))
        Assert.Equal("1", New DAL_InsMst().FnGetHist(strUniqueId, "404")(0))
        Assert.Equal("1", New DAL_SplRateEnt().FnGetHist(strUniqueId, "404")(0))
    End Sub

    <Fact>
    Public Sub ReusedInstanceReportsAKeyWithoutHistory()
        ' A key that has history is queried first and then a key that has none, on the same
        ' instance. This checks that the earlier hit does not leak into the later miss.
        objDb.SubRun("INSERT INTO LON_tDocumentType_H VALUES (8, 'Deed', 'U1', '2026-01-02'); INSERT INTO LON_tInsHead_H VALUES ('INS-8', 'LN8', 'Inspector B', '2026-02-01', 'U1', '2026-02-02')")
        Dim strUniqueId As String = objDb.FnConnect()
        Dim objDocType As New DAL_DocType
        Assert.Equal("-1", objDocType.FnGetHist(strUniqueId, "8")(0))
        Assert.Equal("1", objDocType.FnGetHist(strUniqueId, "404")(0))
        Dim objInsMst As New DAL_InsMst
        Assert.Equal("-1", objInsMst.FnGetHist(strUniqueId, "INS-8")(0))
        Assert.Equal("1", objInsMst.FnGetHist(strUniqueId, "404")(0))
    End Sub

    <Fact>
    Public Sub FailingReportProcedureReachesTheCallerAndClosesTheConnection()
        Dim strUniqueId As String = objDb.FnConnect()
        ' The table is renamed only after the connection is opened, so the report procedure fails
        ' while it runs. The Finally block restores the name so later tests in the shared
        ' collection still find the table.
        objDb.SubRun("ALTER TABLE RptW_tReport RENAME TO RptW_tReport_Away")
        Try
            ' The SqlException must reach the caller unwrapped, and its message must name the
            ' missing table.
            Dim exFail = Assert.Throws(Of SqlClient.SqlException)(Function() New WELNONO.DAL_Reports.DAL_ViewReport().FnGetAllData(strUniqueId))
            Assert.Contains("RptW_tReport", exFail.Message)
        Finally
            objDb.SubRun("ALTER TABLE RptW_tReport_Away RENAME TO RptW_tReport")
        End Try
        ' Using the same unique id again through DAComCon must throw ApplicationException, which
        ' the test takes as evidence that the failed call released the connection registered under
        ' that id.
        Assert.Throws(Of ApplicationException)(Function() New TTDataAccess.FRW.TTDataAccess.DAComCon().FuncSPRtnDS(strUniqueId, "RptW_sReportAllDetails"))
    End Sub
End Class
