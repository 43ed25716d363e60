Imports System.Windows
Imports System.Data.SqlClient
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Themes
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpf.Core.Native
Imports DevExpress.Xpf.Core.ThemeKeys
Imports DevExpress.Xpf.DXBinding
Imports System.Data.Common
Imports DevExpress.Xpf.Charts
Imports Microsoft.Win32
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Grid
Imports DevExpress.Export
Namespace Equipment_Service
Partial Public Class MainWindow
    Inherits ThemedWindow

End Class
End Namespace
