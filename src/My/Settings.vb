''' <summary>
''' The program's user settings (My.Settings), kept from one start to the next by Save.
''' </summary>
Friend NotInheritable Class Settings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Public Shared ReadOnly Property [Default] As Settings = CType(Synchronized(New Settings()), Settings)

    ''' <summary>The DevExpress theme name of the windows.</summary>
    <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("Office2019Colorful")>
    Public Property Theme() As String
        Get
            Return CType(Me("Theme"), String)
        End Get
        Set(value As String)
            Me("Theme") = value
        End Set
    End Property

    ''' <summary>The home list's choice in cbHomeSelect.</summary>
    <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("0")>
    Public Property HomeSelectAllOrPastDue() As Integer
        Get
            Return CType(Me("HomeSelectAllOrPastDue"), Integer)
        End Get
        Set(value As Integer)
            Me("HomeSelectAllOrPastDue") = value
        End Set
    End Property
End Class
