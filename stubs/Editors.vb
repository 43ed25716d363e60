' A plain stand-in for DevExpress WPF v22.2 (not served by any registry): the editors and edit
' settings that src/ uses, each built on the nearest WPF control.
Imports System.Windows.Controls

Namespace DevExpress.Xpf.Editors

    Public Class TextEdit
        Inherits TextBox
    End Class

    ''' <summary>A password box whose Text is the password.</summary>
    Public Class PasswordBoxEdit
        Inherits ContentControl

        Private ReadOnly Box As New PasswordBox

        Public Sub New()
            Focusable = False
            Content = Box
        End Sub

        Public Property Text As String
            Get
                Return Box.Password
            End Get
            Set(value As String)
                Box.Password = value
            End Set
        End Property
    End Class

    ''' <summary>A date picker whose EditValue is its Date, or Nothing.</summary>
    Public Class DateEdit
        Inherits DatePicker

        Public Property EditValue As Object
            Get
                Return SelectedDate
            End Get
            Set(value As Object)
                SelectedDate = CType(value, Date?)
            End Set
        End Property

        Public Property DateTime As Date
            Get
                Return SelectedDate.GetValueOrDefault()
            End Get
            Set(value As Date)
                SelectedDate = value
            End Set
        End Property
    End Class

    Public Class ImageEdit
        Inherits Image

        Public Property ShowMenu As Boolean
    End Class

End Namespace

Namespace DevExpress.Xpf.Editors.Settings

    Public MustInherit Class BaseEditSettings
    End Class

    Public Class TextEditSettings
        Inherits BaseEditSettings

        ''' <summary>A .NET format string for the shown value, such as "p" for a percent.</summary>
        Public Property DisplayFormat As String
    End Class

    Public Class ComboBoxEditSettings
        Inherits BaseEditSettings

        Public ReadOnly Property Items As New List(Of Object)
    End Class

End Namespace

Namespace DevExpress.Xpf.LayoutControl

    Public Class GroupBox
        Inherits System.Windows.Controls.GroupBox
    End Class

End Namespace
