' A plain stand-in for DevExpress WPF v22.2 (not served by any registry): the window and the theme
' calls that src/ makes. It has no themes; it only holds the theme names it is given.
Imports System.Windows
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/core", "DevExpress.Xpf.Core")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/bars", "DevExpress.Xpf.Bars")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/ribbon", "DevExpress.Xpf.Ribbon")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/editors", "DevExpress.Xpf.Editors")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/editors", "DevExpress.Xpf.Editors.Settings")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/layoutcontrol", "DevExpress.Xpf.LayoutControl")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/grid", "DevExpress.Xpf.Grid")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/printing", "DevExpress.Xpf.Printing")>

Namespace DevExpress.Xpf.Core

    Public Class ThemedWindow
        Inherits Window
    End Class

    Public NotInheritable Class ThemeManager
        Public Shared ReadOnly ThemeNameProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("ThemeName", GetType(String), GetType(ThemeManager))

        Public Shared Sub SetThemeName(element As DependencyObject, value As String)
            element.SetValue(ThemeNameProperty, value)
        End Sub
    End Class

    Public NotInheritable Class ApplicationThemeHelper
        Public Shared Property ApplicationThemeName As String
    End Class

End Namespace
