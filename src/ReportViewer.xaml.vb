' Imports the DevExpress printing namespace and declares a class with no members.
Imports DevExpress.XtraPrinting

Public Class ReportViewer

End Class
