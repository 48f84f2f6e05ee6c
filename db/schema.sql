-- Tables and stored procedures of the loans data-access jobs, plain T-SQL.
-- Each procedure is one SELECT on its parameters, so the script runs on SQL Server and on the
-- stand-in in stubs/SqlServer alike. History tables carry the master's columns and who changed the
-- row when.
CREATE TABLE LON_tDocumentType (DocCode INT NOT NULL PRIMARY KEY, DocName NVARCHAR(100));
CREATE TABLE LON_tDocumentType_H (DocCode INT NOT NULL, DocName NVARCHAR(100), ModifiedBy NVARCHAR(20), ModifiedDt DATETIME);
CREATE TABLE LON_tInsHead_H (InspectionId NVARCHAR(20) NOT NULL, LoanNo NVARCHAR(20), InspectedBy NVARCHAR(50), InspectionDt DATETIME, ModifiedBy NVARCHAR(20), ModifiedDt DATETIME);
CREATE TABLE SAM_tSplRateMst (SplRateId INT NOT NULL PRIMARY KEY, RateDesc NVARCHAR(100), Rate DECIMAL(9, 4));
CREATE TABLE SAM_tSplRateMst_H (SplRateId INT NOT NULL, RateDesc NVARCHAR(100), Rate DECIMAL(9, 4), ModifiedBy NVARCHAR(20), ModifiedDt DATETIME);
CREATE TABLE LON_tSecDetl_H (SecId NVARCHAR(20) NOT NULL, SecDesc NVARCHAR(100), ValuationAmt DECIMAL(18, 2), ValuationDt DATETIME, ModifiedBy NVARCHAR(20), ModifiedDt DATETIME);
CREATE TABLE RptW_tReport (ReportId INT NOT NULL PRIMARY KEY, ReportName NVARCHAR(100), ReportFile NVARCHAR(200));
CREATE TABLE Lon_tSQFA (Branch NVARCHAR(10), Amt DECIMAL(18, 2), FileName NVARCHAR(100), Purpose NVARCHAR(20), Status NVARCHAR(1), ValueDt DATETIME);
CREATE TABLE Lon_tBulkUpld (Consumercode NVARCHAR(20), Branch NVARCHAR(10), Name NVARCHAR(100), Amt DECIMAL(18, 2), FileName NVARCHAR(100), Purpose NVARCHAR(20), ValueDt DATETIME);
GO
CREATE PROCEDURE LON_sDocType_HLvl AS
SELECT MAX(DocCode) AS doccode FROM LON_tDocumentType
GO
CREATE PROCEDURE LON_sDocType_H_SEL @p_DocCode INT AS
SELECT DocCode, DocName, ModifiedBy, ModifiedDt FROM LON_tDocumentType_H WHERE DocCode = @p_DocCode ORDER BY ModifiedDt
GO
CREATE PROCEDURE LON_sInspecMst_H_SEL @p_InspectionId NVARCHAR(20) AS
SELECT InspectionId, LoanNo, InspectedBy, InspectionDt, ModifiedBy, ModifiedDt FROM LON_tInsHead_H WHERE InspectionId = @p_InspectionId ORDER BY ModifiedDt
GO
CREATE PROCEDURE LON_sSplRateMst_HLvl AS
SELECT MAX(SplRateId) AS splrateid FROM SAM_tSplRateMst
GO
CREATE PROCEDURE LON_sRateMst_H_SEL @p_PkID INT AS
SELECT SplRateId, RateDesc, Rate, ModifiedBy, ModifiedDt FROM SAM_tSplRateMst_H WHERE SplRateId = @p_PkID ORDER BY ModifiedDt
GO
CREATE PROCEDURE LON_sSecDetl_H_GetHst @p_SecId NVARCHAR(20) AS
SELECT SecId, SecDesc, ValuationAmt, ValuationDt, ModifiedBy, ModifiedDt FROM LON_tSecDetl_H WHERE SecId = @p_SecId ORDER BY ModifiedDt
GO
CREATE PROCEDURE RptW_sReportAllDetails AS
SELECT ReportId, ReportName, ReportFile FROM RptW_tReport ORDER BY ReportId
GO
