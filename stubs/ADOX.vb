' Stand-in for ADOX, the COM library that creates Jet databases; there is no COM here. Compiled into
' the program only off Windows (MonitorStampe.vbproj). Catalog.Create makes the empty database file,
' which the OLE DB stand-in (OleDb.vb) opens as an empty SQLite database.
Namespace Global.ADOX

    Public Class Catalog
        Public Sub Create(ByVal connectionString As String)
            System.IO.File.Create(System.Data.OleDb.OleDbConnection.DataFile(connectionString)).Close()
        End Sub
    End Class

End Namespace
