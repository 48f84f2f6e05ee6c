' The one short example: it does the business layer's part, opening a connection for a unique id,
' calling each job of the loans data-access layer once and printing what each returns.
Imports WELNONO.DAL_LOANS

Module Example
    Private Const Usage As String = "usage: Example <doc-type code> <inspection id> <special-rate id> <security id> <SQFA workbook> <PDC workbook> <language>"

    Sub Main(ByVal args() As String)
        ' The seven arguments are used by position: args(0) to args(2) go to the history calls,
        ' args(3) to the security valuation, args(4) and args(5) are workbook paths and args(6) is
        ' the language; any other count prints the usage and exits with code 2 before a connection
        ' is opened.
        If args.Length <> 7 Then
            Console.Error.WriteLine(Usage)
            Environment.Exit(2)
        End If
        ' The new id keys the connection that DAComCon keeps in a map shared by all its instances,
        ' and the Finally closes it under the same id even when a job throws.
        Dim strUniqueId As String = Guid.NewGuid().ToString()
        Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
        ' The connection string is the ConnectionString line of WELNONO.ini beside the program; a
        ' missing setting or a failed open throws here, before the Try, so there is nothing to
        ' close.
        objTxn.FuncCreateConnection(strUniqueId, New WELNONOFRW.FRW.CBS_Config.CBS_Config().GetCnStr())
        Try
            SubShow("Highest document-type code", New DAL_DocType().FuncFetchHlvl(strUniqueId))
            SubShow("Highest document-type code (inspection master)", New DAL_InsMst().FuncFetchHlvl(strUniqueId))
            SubShow("Document-type history", New DAL_DocType().FnGetHist(strUniqueId, args(0)))
            SubShow("Inspection-master history", New DAL_InsMst().FnGetHist(strUniqueId, args(1)))
            SubShow("Special-rate id", New DAL_SplRateEnt().FuncFetchHlvl(strUniqueId))
            SubShow("Special-rate history", New DAL_SplRateEnt().FnGetHist(strUniqueId, args(2)))
            SubShow("Security-valuation history", New DAL_SecurityValuation().FnGetHist(args(3)))
            SubShow("Report list", New WELNONO.DAL_Reports.DAL_ViewReport().FnGetAllData(strUniqueId))
            Dim strScreenXml As String = "<SCREEN><evUsrId>EXAMPLE</evUsrId><evMnuId>LON</evMnuId><evDateTime>" & Now.ToString("yyyyMMddHHmmss") & "</evDateTime></SCREEN>"
            Dim objSqfa As New DAL_LON_SQFA
            objSqfa.FnInitComp()
            ' Each upload gets its workbook path, its own second argument, cycle CYCLE1, today's
            ' date as yyyy-MM-dd and the bare file name, so C:\in\book.xls gives book.xls.
            SubShow("SQFA sheet upload", objSqfa.FnInsertData(strScreenXml, args(4), "1", "CYCLE1", Today.ToString("yyyy-MM-dd"), IO.Path.GetFileName(args(4))))
            Dim objBulk As New DAL_LonBulkUpload
            objBulk.FnInitComp()
            SubShow("PDC bulk sheet upload", objBulk.FnInsertPDCData(strScreenXml, args(5), "2", "CYCLE1", Today.ToString("yyyy-MM-dd"), IO.Path.GetFileName(args(5))))
            SubShow("Receipt-no. product message", New WELNONO.DAL_ReceiptNoModification().FnViewSelPrdIDDet("<ERRMSG></ERRMSG>", args(6)))
            Dim objInPrincipal As New DAL_InPrincipal
            objInPrincipal.FuncInitComp()
            SubShow("XML tag set then get", objInPrincipal.GetTagValue(objInPrincipal.SetTagValue(strScreenXml, "evMnuId", "LOANS"), "evMnuId"))
        Finally
            objTxn.FuncCloseConnection(strUniqueId)
        End Try
    End Sub

    ''' <summary>
    ''' Each job's one result arrives as a one-element array, so the printed line is just the label,
    ''' a colon and that value.
    ''' </summary>
    Private Sub SubShow(ByVal strJob As String, ByVal ParamArray arrValues() As String)
        Console.WriteLine(strJob & ": " & String.Join(" | ", arrValues))
    End Sub
End Module
