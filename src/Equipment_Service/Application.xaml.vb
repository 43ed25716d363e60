' Holds the application class App, which declares no members here, in the Equipment_Service
' namespace.
Namespace Equipment_Service
Public Class App

End Class
End Namespace
