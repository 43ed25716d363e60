Imports DevExpress.Data.Filtering
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Dialogs
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.Xpf.Editors.Settings
Imports System.Windows.Controls
Imports DevExpress.XtraSpreadsheet.Import.OpenDocument
Imports System.Data.SqlClient
Imports DevExpress.DXperience.Demos


Namespace Equipment_Service
Partial Public Class MainWindow
    Inherits DevExpress.Xpf.Core.ThemedWindow

End Class
End Namespace
