' A plain stand-in for DevExpress WPF v22.2 (not served by any registry): bar items as a button that
' raises ItemClick and a combo box whose choices come from its EditSettings.
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Editors.Settings

Namespace DevExpress.Xpf.Bars

    Public Class ItemClickEventArgs
        Inherits RoutedEventArgs

        Public Sub New(item As Object)
            MyBase.New(Nothing, item)
        End Sub
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public Class BarButtonItem
        Inherits Button

        Public Event ItemClick As ItemClickEventHandler

        Protected Overrides Sub OnClick()
            MyBase.OnClick()
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me))
        End Sub
    End Class

    Public Class BarEditItem
        Inherits ComboBox

        Private Settings As ComboBoxEditSettings

        Public Event EditValueChanged As RoutedEventHandler

        ''' <summary>The item's caption, shown as its tool tip.</summary>
        Public Property Content As Object
            Get
                Return ToolTip
            End Get
            Set(value As Object)
                ToolTip = value
            End Set
        End Property

        Public Property EditSettings As ComboBoxEditSettings
            Get
                Return Settings
            End Get
            Set(value As ComboBoxEditSettings)
                Settings = value
                ItemsSource = value.Items
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return SelectedItem
            End Get
            Set(value As Object)
                SelectedItem = value
            End Set
        End Property

        Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
            MyBase.OnSelectionChanged(e)
            RaiseEvent EditValueChanged(Me, New RoutedEventArgs())
        End Sub
    End Class

End Namespace
