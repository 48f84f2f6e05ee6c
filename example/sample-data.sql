-- Sample rows for the example, run by the SQL Server stand-in after db/schema.sql.
INSERT INTO LON_tDocumentType (DocCode, DocName) VALUES (1, 'Title deed'), (2, 'Valuation report');
INSERT INTO LON_tDocumentType_H (DocCode, DocName, ModifiedBy, ModifiedDt) VALUES (2, 'Valuation', 'ADMIN', '2026-01-05'), (2, 'Valuation report', 'ADMIN', '2026-03-10');
INSERT INTO LON_tInsHead_H (InspectionId, LoanNo, InspectedBy, InspectionDt, ModifiedBy, ModifiedDt) VALUES ('INS001', 'LN0001', 'S. Nair', '2026-02-14', 'ADMIN', '2026-02-15');
INSERT INTO SAM_tSplRateMst (SplRateId, RateDesc, Rate) VALUES (7, 'Staff housing', 6.5);
INSERT INTO SAM_tSplRateMst_H (SplRateId, RateDesc, Rate, ModifiedBy, ModifiedDt) VALUES (7, 'Staff housing', 6.75, 'ADMIN', '2026-01-01'), (7, 'Staff housing', 6.5, 'ADMIN', '2026-06-01');
INSERT INTO LON_tSecDetl_H (SecId, SecDesc, ValuationAmt, ValuationDt, ModifiedBy, ModifiedDt) VALUES ('SEC001', 'Flat, 2nd floor', 4500000, '2026-04-01', 'ADMIN', '2026-04-02');
INSERT INTO RptW_tReport (ReportId, ReportName, ReportFile) VALUES (1, 'Overdue loans', 'overdue.rpt'), (2, 'Disbursements', 'disbursed.rpt');
