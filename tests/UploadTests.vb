Imports NPOI.SS.UserModel
Imports WELNONO.DAL_LOANS

''' <summary>
''' Shares the Database collection fixture, so each upload test tags its rows with a file name to
''' find only its own rows afterwards.
''' </summary>
<Collection("Database")>
Public Class UploadTests
    Private objDb As StandInFixture
    ''' <summary>
    ''' Minimal screen XML passed as the first argument to each upload call.
    ''' </summary>
    Private Const ScreenXml As String = "<SCREEN><evUsrId>U1</evUsrId><evMnuId>M2</evMnuId><evDateTime>T3</evDateTime></SCREEN>"

    Public Sub New(ByVal objFixture As StandInFixture)
        objDb = objFixture
    End Sub

    ''' <summary>Writes Sheet1 with the header row and the rows (Nothing leaves a cell blank).</summary>
    Private Function FnWorkbook(ByVal wbBook As IWorkbook, ByVal strExt As String, ByVal ParamArray arrRows()() As Object) As String
        ' Double values become numeric cells, and any other value except Nothing becomes a text
        ' cell through CStr. Nothing creates no cell, so an all-Nothing entry yields a row with no
        ' cells.
        Dim shSheet As ISheet = wbBook.CreateSheet("Sheet1")
        For intRow As Integer = 0 To arrRows.Length - 1
            Dim rwRow As IRow = shSheet.CreateRow(intRow)
            For intCol As Integer = 0 To arrRows(intRow).Length - 1
                If TypeOf arrRows(intRow)(intCol) Is Double Then
                    rwRow.CreateCell(intCol).SetCellValue(CDbl(arrRows(intRow)(intCol)))
                ElseIf arrRows(intRow)(intCol) IsNot Nothing Then
                    rwRow.CreateCell(intCol).SetCellValue(CStr(arrRows(intRow)(intCol)))
                End If
            Next
        Next
        ' The GUID file name keeps parallel or repeated runs from overwriting each other's
        ' workbook.
        Dim strPath As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & strExt)
        Using stmFile As IO.FileStream = IO.File.Create(strPath)
            wbBook.Write(stmFile)
        End Using
        Return strPath
    End Function

    <Fact>
    Public Sub SqfaSheetLandsInLonTSqfa()
        ' An old-format .xls with a blank row between two data rows. The expected result holds
        ' only B01 and B02, so the blank row must produce no table row.
        Dim strPath As String = FnWorkbook(New NPOI.HSSF.UserModel.HSSFWorkbook(), ".xls", {"Branch", "Amount"}, {"B01", 1500.5}, {Nothing, Nothing}, {"B02", 200.0})
        ' The test expects "CYC1" in Purpose, the date in ValueDt and the last argument in
        ' FileName. The GUID in that file name limits the query to this run's rows.
        Dim arrRet() As String = New DAL_LON_SQFA().FnInsertData(ScreenXml, strPath, "1", "CYC1", "2026-12-16", "sqfa-" & IO.Path.GetFileName(strPath))
        Assert.Equal("-1", arrRet(0))
        Dim dtRows As DataTable = objDb.FnQuery("SELECT Branch, Amt, Purpose, Status, ValueDt FROM Lon_tSQFA WHERE FileName = @v1 ORDER BY Branch", "sqfa-" & IO.Path.GetFileName(strPath))
        ' Each row is joined with "|". 1500.5 comes back unchanged, 200.0 comes back as "200", and
        ' Status is expected to be 0.
        Assert.Equal({"B01|1500.5|CYC1|0|2026-12-16", "B02|200|CYC1|0|2026-12-16"}, dtRows.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Sub

    <Fact>
    Public Sub PdcSheetLandsInLonTBulkUpld()
        ' The CustomerName header is expected in the Name column. The C8 row has only a consumer
        ' code, yet it must still be stored.
        Dim strPath As String = FnWorkbook(New NPOI.XSSF.UserModel.XSSFWorkbook(), ".xlsx", {"Consumercode", "Branch", "CustomerName", "Amount"}, {"C7", "B01", "Asha Rao", 900.0}, {Nothing, Nothing, Nothing, Nothing}, {"C8", Nothing, Nothing, Nothing})
        Dim arrRet() As String = New DAL_LonBulkUpload().FnInsertPDCData(ScreenXml, strPath, "2", "CYC2", "2026-12-17", "pdc-" & IO.Path.GetFileName(strPath))
        Assert.Equal("-1", arrRet(0))
        Dim dtRows As DataTable = objDb.FnQuery("SELECT Consumercode, Branch, Name, Amt, Purpose, ValueDt FROM Lon_tBulkUpld WHERE FileName = @v1 ORDER BY Consumercode", "pdc-" & IO.Path.GetFileName(strPath))
        ' The empty cells of C8 appear as empty fields, since String.Join writes DBNull and empty
        ' strings alike as nothing.
        Assert.Equal({"C7|B01|Asha Rao|900|CYC2|2026-12-17", "C8||||CYC2|2026-12-17"}, dtRows.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Sub

    <Fact>
    Public Sub EmptyPathCopiesNothing()
        ' Comparing row counts before and after shows that an empty path returns "0" and inserts
        ' nothing.
        Dim intBefore As Integer = objDb.FnQuery("SELECT * FROM Lon_tSQFA").Rows.Count
        Assert.Equal("0", New DAL_LON_SQFA().FnInsertData(ScreenXml, "", "1", "CYC1", "2026-12-16", "none.xls")(0))
        Assert.Equal(intBefore, objDb.FnQuery("SELECT * FROM Lon_tSQFA").Rows.Count)
    End Sub

    <Fact>
    Public Sub FailedCopyAfterAGoodOneIsShownAndReturnsZero()
        Dim arrHeader() As Object = {"Consumercode", "Branch", "CustomerName", "Amount"}
        Dim strGood As String = FnWorkbook(New NPOI.XSSF.UserModel.XSSFWorkbook(), ".xlsx", arrHeader, {"C9", "B09", "N", 1.0})
        ' Same header and consumer code as the good file, but a branch value long enough to make
        ' the copy fail.
        Dim strLong As String = FnWorkbook(New NPOI.XSSF.UserModel.XSSFWorkbook(), ".xlsx", arrHeader, {"C9", "BRANCH-NAME-TOO-LONG", "N", 5.0})
        Dim objSqfa As New DAL_LON_SQFA
        Dim objPdc As New DAL_LonBulkUpload
        Dim swError As New IO.StringWriter
        Dim twOld As IO.TextWriter = Console.Error
        ' Console.Error is redirected to capture the error text from the failed uploads, and the
        ' Finally block restores it so later tests write to the real stream.
        Console.SetError(swError)
        Try
            Assert.Equal("-1", objSqfa.FnInsertData(ScreenXml, strGood, "2", "CYC3", "2026-12-18", "good.xlsx")(0))
            ' The same instance is reused after a successful upload, and the failed upload must
            ' return "0" instead of throwing.
            Assert.Equal("0", objSqfa.FnInsertData(ScreenXml, strLong, "2", "CYC3", "2026-12-18", "long.xlsx")(0))
            Assert.Equal("-1", objPdc.FnInsertPDCData(ScreenXml, strGood, "2", "CYC3", "2026-12-18", "good.xlsx")(0))
            Assert.Equal("0", objPdc.FnInsertPDCData(ScreenXml, strLong, "2", "CYC3", "2026-12-18", "long.xlsx")(0))
        Finally
            Console.SetError(twOld)
        End Try
        Assert.Contains("InvalidOperationException", swError.ToString())
        ' No rows named long.xlsx may remain in either table, so a failed copy must leave no
        ' partial rows.
        Assert.Equal(0, objDb.FnQuery("SELECT FileName FROM Lon_tSQFA WHERE FileName = 'long.xlsx' UNION ALL SELECT FileName FROM Lon_tBulkUpld WHERE FileName = 'long.xlsx'").Rows.Count)
    End Sub
End Class
