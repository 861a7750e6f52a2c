''' <summary>
''' Plain settings holder whose fields are filled at construction; both connection strings point at
''' files in Application.StartupPath, so the databases must sit beside the executable.
''' </summary>
Public Class Class_Var

    Public Db_Path As String = ""
    Public Db_Conn As String = "Provider=Microsoft.Jet.OLEDB.4.0; " & _
                               "Jet OLEDB:Database Password='<DB_PASSWORD>'; " & _
                               "Data Source=" & Application.StartupPath & "\db_velritec.mdb"

    Public Db_Stampe As String = "Provider=Microsoft.Jet.OLEDB.4.0; " & _
                                "Jet OLEDB:Database Password='<DB_PASSWORD>'; " & _
                                "Data Source=" & Application.StartupPath & "\db_stampe.mdb"

    Public Stampa_Testo As String = ""

    ''' <summary>
    ''' Shown by the about dialog as its heading and window title.
    ''' </summary>
    Public InterTitolo As String = "Monitor Stampe - powered by Obleza S.r.l"

End Class
