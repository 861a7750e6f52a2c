' Exercises the database layer against a new SQLite-backed .mdb. NewDatabase makes the file,
' builds its connection string and creates the tables, and each test then works through db_stampe,
' sub_db and Funz_Db, passing records between calls by id. Several calls take either an already
' open connection or Nothing, and the tests pass both kinds, expecting both to see the same rows.
' One test builds an older schema by hand, expects each failing call to show one message box, and
' then lets Test_Tabelle_OleDb_Stp add the missing columns.
Imports Mono.Data.Sqlite

Public Class DataTests

    ''' <summary>
    ''' Test_Database_OleDb must report success before the connection string is built, and the table
    ''' step runs on that same string.
    ''' </summary>
    Private Shared Function NewDatabase() As String
        Dim folder As String = NewFolder()
        Assert.True(Funz_Db.Test_Database_OleDb(folder, "db_stampe.mdb", "pwd"))
        Dim conn As String = Funz_Db.ConnectionString_OleDb(folder, "db_stampe.mdb", "pwd")
        Funz_Db.Test_Tabelle_OleDb_Stp(conn)
        Return conn
    End Function

    <Fact>
    Public Sub Records_AddedFoundChangedCountedListedSearchedDeleted()
        Dim conn As String = NewDatabase()
        Dim aperta As Object = Funz_Db.Apri_Connessione(conn)
        ' The first add goes through the open connection and the second through Nothing; the ids
        ' are expected to be consecutive, so both land in one table sequence.
        Dim id As Integer = Row("PDF", 7, "2", "/tmp/a.png", 0).Rec_Add(conn, True, aperta)
        Dim id2 As Integer = Row("PDF", 8, "1", "/tmp/b.png", 0).Rec_Add(conn, True, Nothing)
        Assert.True(id > 0)
        Assert.Equal(id + 1, id2)

        Dim found As New db_stampe(conn, id, aperta)
        Assert.Equal(7, found.Id_Cliente)
        Assert.Equal("/tmp/a.png", found.Stampa_byte)
        found.Stampa_Stato = "C"
        found.Rec_Mod(conn, aperta)
        aperta.Close()
        ' This runs after the open connection is closed, so it must open its own; only the row
        ' just set to C matches.
        Assert.Equal(id, New db_stampe(conn, "WHERE stampa_stato = 'C'", Nothing).Id)
        ' The update is given as a raw SET fragment for the row id2.
        sub_db.Rec_Mod_funz_html(conn, Nothing, Nothing, "db_stampe", id2, Nothing, "nometxt = 'anna'")
        Assert.Equal("anna", New db_stampe(conn, id2, Nothing).Nometxt)

        Assert.Equal(1, sub_db.Rec_Num(conn, "db_stampe", "WHERE stampa_stato = 'C'", Nothing))
        ' The ids come in the requested order followed by one empty string: three entries for two
        ' rows.
        Assert.Equal({CStr(id), CStr(id2), ""}, sub_db.Rec_Array(conn, "db_stampe", "ORDER BY id", Nothing))
        Dim ds As New DataSet
        sub_db.Ricerca(conn, ds, "SELECT * FROM db_stampe WHERE nometxt = 'anna'", Nothing)
        Assert.Equal(id2, CInt(ds.Tables(0).Rows(0)("id")))
        sub_db.Rec_Delete(conn, "db_stampe", id, Nothing)
        ' An empty WHERE counts every row, leaving one after the delete.
        Assert.Equal(1, sub_db.Rec_Num(conn, "db_stampe", "", Nothing))
    End Sub

    <Fact>
    Public Sub OlderTable_FailuresShown_ThenTestTabelleAddsMissingColumns()
        Dim folder As String = NewFolder()
        ' The database is written straight through SQLite: db_stampe has only id and a printer
        ' name, and db_aspetto has no key.
        Using older As New SqliteConnection("Data Source=" & folder & "/db_stampe.mdb")
            older.Open()
            Call New SqliteCommand("CREATE TABLE db_stampe (id INTEGER PRIMARY KEY, Nome_Stampante NVARCHAR(100)); INSERT INTO db_stampe VALUES (4, 'PDF');" &
                                   "CREATE TABLE db_aspetto (id INTEGER, nome TEXT); INSERT INTO db_aspetto VALUES (1, 'a')", older).ExecuteNonQuery()
        End Using
        Dim conn As String = Funz_Db.ConnectionString_OleDb(folder, "db_stampe.mdb", "")
        ' Columns that the table lacks, and a table without a key, fail; each failure is shown.
        Assert.Equal(1, Messages(Sub() Assert.Equal("", New db_stampe(conn, 4, Nothing).Nome_Stampante)))
        ' A load by WHERE clause fails the same way and leaves Id at 0.
        Assert.Equal(1, Messages(Sub() Assert.Equal(0, New db_stampe(conn, "WHERE id = 4", Nothing).Id)))
        Assert.Equal(1, Messages(Sub() sub_db.Rec_Mod(conn, New ArrayList From {"id", "nome_pc"}, New ArrayList From {4, "pc"}, "db_stampe", 4, Nothing)))
        Assert.Equal(1, Messages(Sub() sub_db.Rec_Mod(conn, New ArrayList From {"nome"}, New ArrayList From {"b"}, "db_aspetto", 1, Nothing)))

        ' After the columns are added, the old row keeps its printer name and a new column can be
        ' written and read back.
        Funz_Db.Test_Tabelle_OleDb_Stp(conn)
        Dim kept As New db_stampe(conn, 4, Nothing)
        Assert.Equal("PDF", kept.Nome_Stampante)
        kept.Nometxt = "luigi"
        kept.Rec_Mod(conn, Nothing)
        Assert.Equal("luigi", New db_stampe(conn, 4, Nothing).Nometxt)
    End Sub

    <Fact>
    Public Sub Storico_PrefixesActionTimeUser_CutsAt240()
        ' Expected shape: action letter, twelve digits of time, the user id padded to three
        ' digits, then the text, cut to 240; with 300 x's that keeps 240 − 1 − 12 − 3 = 224 of
        ' them.
        Dim voce As String = Funz_Db.Storico(New String("x"c, 300), Funz_Db.EnumStorico.Modifica, 7)
        Assert.Equal(240, voce.Length)
        Assert.Matches("^M\d{12}007x+$", voce)
        Assert.StartsWith("I", Funz_Db.Storico("t", Funz_Db.EnumStorico.Importato, 1))
    End Sub

    <Fact>
    Public Sub ConnectionString_EmptyPathIsProgramFolder_EmptyPasswordLeftOut()
        ' An empty path gives the program's folder joined by a backslash, and an empty password
        ' adds no password setting.
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & Folder & "\x.mdb", Funz_Db.ConnectionString_OleDb("", "x.mdb", ""))
    End Sub

End Class
