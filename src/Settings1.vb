''' <summary>
''' Shared connection string and the schema version that new databases record.
''' </summary>
Friend Module Settings1
    Public SQLDataPath As String = ""
    Public SQL_DatabaseVersion As Integer = 2
End Module
