' A plain stand-in for DevExpress WPF v22.2 (not served by any registry): the ribbon as tabs of
' captioned groups that show their items in a row. A disabled group disables its items.
Imports System.Windows.Controls
Imports System.Windows.Markup

Namespace DevExpress.Xpf.Ribbon

    Public Class RibbonControl
        Inherits TabControl
    End Class

    <ContentProperty("Groups")>
    Public Class RibbonPage
        Inherits TabItem

        Private ReadOnly Row As New StackPanel With {.Orientation = Orientation.Horizontal}

        Public Sub New()
            Content = Row
        End Sub

        Public Property Caption As Object
            Get
                Return Header
            End Get
            Set(value As Object)
                Header = value
            End Set
        End Property

        Public ReadOnly Property Groups As UIElementCollection
            Get
                Return Row.Children
            End Get
        End Property
    End Class

    <ContentProperty("Items")>
    Public Class RibbonPageGroup
        Inherits GroupBox

        Private ReadOnly Row As New StackPanel With {.Orientation = Orientation.Horizontal}

        Public Sub New()
            Content = Row
        End Sub

        Public Property Caption As Object
            Get
                Return Header
            End Get
            Set(value As Object)
                Header = value
            End Set
        End Property

        Public ReadOnly Property Items As UIElementCollection
            Get
                Return Row.Children
            End Get
        End Property
    End Class

End Namespace
