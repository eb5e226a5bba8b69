-- The Report Center's system reports of the master data (Activity.cdb, attached as m) into a company
-- file, as the new company's gp_ImportReportList takes them: run by ./start.sh for its company file
-- and by the build for the sample company file.
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup, Industry, Description, LastUpdated)
SELECT ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup, Industry, Description, datetime('now') FROM m.ReportList;
