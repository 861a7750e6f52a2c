Imports System.Data.OleDb
Imports System.Collections
Imports System.Data.SqlClient

''' <summary>
''' Shared helpers that turn field descriptors into column definitions, create the Access file and
''' its table, add missing columns and build history strings. Test_Database_OleDb has to run before
''' Test_Tabelle_OleDb_Stp, because the latter opens a connection to that file.
''' </summary>
Public Class Funz_Db
    Dim ogg_sql As SqlConnection = Nothing

#Region "FUNZIONI TABELLE"
    ''' <summary>
    ''' Action codes for Storico, which maps them to the letters A, M, D and I.
    ''' </summary>
    Public Enum EnumStorico
        Aggiungi = 1
        Modifica = 2
        Elimina = 3
        Importato = 4
    End Enum
    ''' <summary>
    ''' Index i here pairs with index i in Elenco_Campi_Stp, so both lists must grow together.
    ''' </summary>
    Public Shared Function Elenco_Nomi_Stp() As ArrayList
        Dim ogg_arr As New ArrayList
        ogg_arr.Add(db_stampe.dbNome)
        Return ogg_arr
    End Function
    ''' <summary>
    ''' Each element is itself an ArrayList of descriptors for the table at the same index, and it
    ''' is passed whole to Struttura.
    ''' </summary>
    Public Shared Function Elenco_Campi_Stp() As ArrayList
        Dim ogg_arr As New ArrayList
        ogg_arr.Add(db_stampe.dbCampi(True))
        Return ogg_arr
    End Function
    ''' <summary>
    ''' Turns descriptors such as "nva 100 Nome_Stampante" into a comma-separated column list for
    ''' CREATE TABLE. The first two characters choose the type, characters 5 to 7 give a length, and
    ''' the name starts at character 9, so every descriptor needs that fixed layout.
    ''' </summary>
    Public Shared Function Struttura(ByVal campi As ArrayList) As String
        Dim cmd As New System.Text.StringBuilder("", 1000)
        Dim tx As String
        For i = 0 To campi.Count - 1
            If i > 0 Then
                cmd.Append(", ")
            End If
            tx = Mid(campi(i), 1, 2)
            If tx = "id" Then
                ' "id      id" becomes "id INT IDENTITY(1, 1) NOT NULL", and Tabella_OleDb_Crea
                ' later puts the primary key on this column.
                cmd.Append(Mid(campi(i), 9) & " INT IDENTITY(1, 1) NOT NULL")
            ElseIf tx = "in" Then
                cmd.Append(Mid(campi(i), 9) & " INT NULL")
            ElseIf tx = "fl" Then
                cmd.Append(Mid(campi(i), 9) & " FLOAT NULL")
            ElseIf tx = "si" OrElse tx = "re" Then
                cmd.Append(Mid(campi(i), 9) & " REAL NULL")
            ElseIf tx = "nv" Then
                ' Example: "nva 5   Stampa_Stato" takes "5  ", which CDbl reads as 5, giving
                ' "Stampa_Stato NVARCHAR(5) NULL".
                cmd.Append(Mid(campi(i), 9) & " NVARCHAR(" & CDbl(Mid(campi(i), 5, 3)) & ") NULL")
            ElseIf tx = "nt" Then
                ' "ntx" descriptors start with "nt", so Stampa_Byte becomes NTEXT.
                cmd.Append(Mid(campi(i), 9) & " NTEXT NULL")
            End If
        Next

        Return cmd.ToString
    End Function
#End Region

#Region "ACCESS"
    ''' <summary>
    ''' An empty path falls back to the startup folder. The test pwd &gt; "" holds for any non-empty
    ''' password, which is then wrapped in single quotes.
    ''' </summary>
    Public Shared Function ConnectionString_OleDb(ByVal dbpath As String, ByVal dbname As String, ByVal pwd As String) As String
        If dbpath = "" Then dbpath = System.Windows.Forms.Application.StartupPath
        If pwd > "" Then
            ConnectionString_OleDb = "Provider=Microsoft.Jet.OLEDB.4.0; Jet OLEDB:Database Password='" & pwd & "'; Data Source=" & dbpath & "\" & dbname
        Else
            ConnectionString_OleDb = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dbpath & "\" & dbname
        End If
    End Function
    ''' <summary>
    ''' Creates an empty password-protected file through ADOX only when it is missing, and both
    ''' branches return True. Unlike ConnectionString_OleDb, it does not replace an empty path with
    ''' the startup folder.
    ''' </summary>
    Public Shared Function Test_Database_OleDb(ByVal path As String, ByVal nomedb As String, ByVal pwd As String) As Boolean
        If IO.File.Exists(path & "\" & nomedb) = False Then
            Dim catalog As New ADOX.Catalog
            catalog.Create("Provider=Microsoft.Jet.OLEDB.4.0; Jet OLEDB:Database Password='" & pwd & "';Data Source=" & path & "\" & nomedb & ";Jet OLEDB:Engine Type=5")
            catalog = Nothing
            Test_Database_OleDb = True
        Else
            Test_Database_OleDb = True
        End If
    End Function
    ''' <summary>
    ''' One connection serves every table: each table is made to exist, its missing columns are
    ''' added, and the connection is closed after the loop.
    ''' </summary>
    Public Shared Sub Test_Tabelle_OleDb_Stp(ByVal conn As String)
        Dim ogg_mdb As OleDbConnection
        Dim Nomi As ArrayList = Elenco_Nomi_Stp()
        Dim campi As ArrayList = Elenco_Campi_Stp()
        Dim ogg_dt_adapt As OleDbDataAdapter
        Dim ogg_cmd_bl As OleDbCommandBuilder
        Dim ogg_ds As DataSet
        Dim strutt_tab As String
        ogg_mdb = New OleDb.OleDbConnection(conn)
        ogg_mdb.Open()
        For i = 0 To Nomi.Count - 1
            strutt_tab = Struttura(campi(i))
            Try
                ' Filling from a SELECT on a missing table throws, and the Catch treats that as
                ' the signal to create the table.
                ogg_dt_adapt = New OleDbDataAdapter("SELECT * FROM " & Nomi(i), ogg_mdb)
                ogg_cmd_bl = New OleDbCommandBuilder(ogg_dt_adapt)
                ogg_ds = New DataSet
                ogg_dt_adapt.Fill(ogg_ds)
                If ogg_ds.Tables.Count = 0 Then
                    Tabella_OleDb_Crea(Nomi(i), strutt_tab, ogg_mdb)
                End If
            Catch ex As Exception
                Tabella_OleDb_Crea(Nomi(i), strutt_tab, ogg_mdb)
            End Try
            ' Runs for freshly created tables too, where every column already exists and nothing
            ' is added.
            Tabella_OleDb_CheckCampi(Nomi(i), strutt_tab, campi(i), ogg_mdb)
        Next
        ogg_mdb.Close()
    End Sub
    ''' <summary>
    ''' The structure string must contain a column named id, because the second statement makes it
    ''' the primary key under the name id_ plus the table name.
    ''' </summary>
    Private Shared Sub Tabella_OleDb_Crea(ByVal tabella As String, ByVal struttura As String, ByVal ogg_mdb As OleDbConnection)
        'formatto i campi
        Dim ogg_ole_Cmd As OleDbCommand = New OleDbCommand("CREATE TABLE " & tabella & " (" & struttura & ")", ogg_mdb)
        ogg_ole_Cmd.ExecuteNonQuery()
        ogg_ole_Cmd = New OleDbCommand("ALTER TABLE " & tabella & " ADD CONSTRAINT id_" & tabella & " PRIMARY KEY (id)", ogg_mdb)
        ogg_ole_Cmd.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' Compares the live column names with the descriptor names, ignoring case, and adds each
    ''' absent column using its definition cut out of the structure string.
    ''' </summary>
    Private Shared Sub Tabella_OleDb_CheckCampi(ByVal tabella As String, ByVal struttura As String, ByVal campi As ArrayList, ByVal ogg_mdb As OleDbConnection)
        Dim ogg_dt_adapt As New OleDbDataAdapter("SELECT * FROM " & tabella, ogg_mdb)
        Dim ogg_cmd_bl As New OleDbCommandBuilder(ogg_dt_adapt)
        Dim ogg_ds As New DataSet
        ogg_dt_adapt.Fill(ogg_ds)
        Dim trovato As Boolean
        Dim ogg_ole_cmd As OleDbCommand
        Dim x As Integer
        Dim strutt_uno As String
        For i = 0 To campi.Count - 1
            trovato = False
            For x = 0 To ogg_ds.Tables(0).Columns.Count - 1
                If LCase(ogg_ds.Tables(0).Columns(x).Caption) = LCase(Mid(campi(i), 9)) Then
                    trovato = True
                    Exit For
                End If
            Next
            If trovato = False Then
                ' Takes the structure text from the first case-insensitive match of the name. For
                ' example, a missing Nometxt yields "Nometxt NVARCHAR(250) NULL" once it is cut at
                ' the next comma. Because the first match wins, the name must not occur earlier in
                ' the string.
                strutt_uno = Mid(struttura, InStr(struttura, LCase(Mid(campi(i), 9)), CompareMethod.Text))
                If InStr(strutt_uno, ",", CompareMethod.Text) > 0 Then strutt_uno = Mid(strutt_uno, 1, InStr(strutt_uno, ",", CompareMethod.Text) - 1)
                ogg_ole_cmd = New OleDbCommand("ALTER TABLE " & tabella & " ADD " & strutt_uno, ogg_mdb)
                ogg_ole_cmd.ExecuteNonQuery()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns an already opened connection typed as Object, and the caller has to close it.
    ''' </summary>
    Public Shared Function Apri_Connessione(ByVal conn As String)
        Dim conn_nuova As New OleDb.OleDbConnection(conn)
        conn_nuova.Open()
        Return conn_nuova
    End Function
#End Region

    ''' <summary>
    ''' Builds a history entry from an action letter, a 12-digit timestamp, a 3-digit user id and
    ''' then the text.
    ''' </summary>
    Public Shared Function Storico(ByVal txt As String, ByVal codice As EnumStorico, ByVal idutente As Integer) As String
        ' Keeps only the first digit of the code, so values 1 to 4 pass through unchanged.
        codice = Mid(CInt(codice), 1, 1)
        Dim azione As String
        If codice = EnumStorico.Aggiungi Then
            azione = "A"
        ElseIf codice = EnumStorico.Modifica Then
            azione = "M"
        ElseIf codice = EnumStorico.Elimina Then
            azione = "D"
        ElseIf codice = EnumStorico.Importato Then
            azione = "I"
        Else
            azione = "?"
        End If
        ' Example: Modifica by user 7 gives "M", then yyMMddHHmmss, then "007", a 16-character
        ' prefix before txt. Ids above 999 print more digits and lengthen the prefix.
        azione = azione & Format(Now, "yyMMddHHmmss") & Format(idutente, "000")
        txt = azione & txt
        ' The 240 limit counts the prefix, so long text loses its tail while the header survives.
        If Len(txt) > 240 Then
            txt = Mid(txt, 1, 240)
        End If
        Return txt
    End Function

    Public Shared Sub Record_Base(ByVal conn As String)
    End Sub
End Class
''' <summary>
''' Public fields are read and written by reflection, paired by index with the names from
''' dbCampiInt. Fields and descriptors must therefore keep the same order and count.
''' </summary>
Public Class db_stampe
    Public Id As Integer
    Public Nome_Stampante As String
    Public Nome_PC As String
    Public Stampa_Stato As String
    Public Stampa_Copie As String
    Public Stampa_byte As String
    Public Stampa_Data As String
    Public Id_Cliente As Integer
    Public Stampa_pag As Integer
    Public Nometxt As String
    Public Id_sessione As Integer

    ''' <summary>
    ''' Every constructor first sets numeric fields to 0 and strings to "".
    ''' </summary>
    Sub New()
        dbInizializza()
    End Sub
    ''' <summary>
    ''' A recid of 0 or less leaves a blank record and never touches the database.
    ''' </summary>
    Sub New(ByVal conn As String, ByVal recid As Integer, ByVal ogg_ole As OleDb.OleDbConnection)
        dbInizializza()
        If recid > 0 Then
            Me.Id = recid
            Me.Rec_Find(conn, ogg_ole)
        End If
    End Sub
    ''' <summary>
    ''' An empty filter leaves the record at its defaults.
    ''' </summary>
    Sub New(ByVal conn As String, ByVal filtro As String, ByVal ogg_ole As OleDb.OleDbConnection)
        dbInizializza()
        If filtro > "" Then
            Me.Rec_FindFirst(conn, filtro, ogg_ole)
        End If
    End Sub
    Public Function dbNomeInt() As String
        Return "db_stampe"
    End Function
    Public Shared Function dbNome() As String
        Return "db_stampe"
    End Function
    Public Shared Function dbCampi(ByVal struttura As Boolean) As ArrayList
        Dim tempstp As New db_stampe
        Return tempstp.dbCampiInt(struttura)
    End Function
    ''' <summary>
    ''' With True the full descriptors feed Struttura. With False the first 8 characters are
    ''' stripped, so "nva 100 Nome_PC" becomes "Nome_PC".
    ''' </summary>
    Public Function dbCampiInt(ByVal struttura As Boolean) As ArrayList
        Dim arr As New ArrayList
        arr.Add("id      id")
        arr.Add("nva 100 Nome_Stampante")
        arr.Add("nva 100 Nome_PC")
        arr.Add("nva 5   Stampa_Stato")
        arr.Add("nva 10  Stampa_Copie")
        arr.Add("ntx     Stampa_Byte")
        arr.Add("nva 100 Stampa_Data")
        arr.Add("int     Id_Cliente")
        arr.Add("int     Stampa_pag")
        arr.Add("nva 250 Nometxt")
        arr.Add("int     Id_sessione")
        Dim temp As String
        If struttura = False Then
            For i = 0 To arr.Count - 1
                temp = arr(i)
                arr(i) = Mid(temp, 9)
            Next
        End If
        Return arr
    End Function
    ''' <summary>
    ''' Collects field values in reflection order, matching dbCampiInt(False) by index.
    ''' </summary>
    Public Function dbValori() As ArrayList
        Dim arr As New ArrayList
        Dim fldI As System.Reflection.FieldInfo
        Dim t As System.Type = GetType(db_stampe)
        For Each fldI In t.GetFields

            arr.Add(fldI.GetValue(Me))
        Next
        Return arr
    End Function
    ''' <summary>
    ''' Resets to defaults first, so DBNull columns keep 0 or "" and an empty list leaves the record
    ''' blank. A non-empty arr needs at least one item per public field.
    ''' </summary>
    Private Sub dbAssegna(ByVal arr As ArrayList)
        Dim fldI As System.Reflection.FieldInfo
        Dim t As System.Type = GetType(db_stampe)
        Dim i As Integer
        dbInizializza()
        If arr.Count > 0 Then
            i = 0
            For Each fldI In t.GetFields
                If IsDBNull(arr(i)) = False Then
                    fldI.SetValue(Me, arr(i))
                End If
                i = i + 1
            Next
        End If
    End Sub
    ''' <summary>
    ''' A field type outside these numeric types and String gets no default and shows its type name
    ''' in a message box.
    ''' </summary>
    Private Sub dbInizializza()
        Dim fldI As System.Reflection.FieldInfo
        Dim t As System.Type = GetType(db_stampe)
        Dim tipo As String
        For Each fldI In t.GetFields
            tipo = fldI.FieldType.Name.ToLower
            If tipo = "int16" OrElse tipo = "int32" OrElse tipo = "int64" OrElse tipo = "single" OrElse tipo = "double" Then
                fldI.SetValue(Me, 0)
            ElseIf tipo = "string" Then
                fldI.SetValue(Me, "")
            Else
                MsgBox(fldI.FieldType.Name.ToLower)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Stores the integer from sub_db.Rec_Add in Id, so a later Rec_Mod passes that value.
    ''' </summary>
    Public Function Rec_Add(ByVal conn As String, ByVal risposta As Boolean, ByVal ogg_ole As OleDb.OleDbConnection) As Integer
        Id = sub_db.Rec_Add(conn, dbCampiInt(False), dbValori, dbNomeInt, risposta, ogg_ole)
        Return Id
    End Function
    Public Sub Rec_Mod(ByVal conn As String, ByVal ogg_ole As OleDb.OleDbConnection)
        sub_db.Rec_Mod(conn, dbCampiInt(False), dbValori, dbNomeInt, Id, ogg_ole)
    End Sub
    ''' <summary>
    ''' Passes the current Id to sub_db.Rec_Find and copies the returned values into the fields
    ''' through dbAssegna.
    ''' </summary>
    Public Sub Rec_Find(ByVal conn As String, ByVal ogg_ole As OleDb.OleDbConnection)
        Dim camp As ArrayList = sub_db.Rec_Find(conn, dbCampiInt(False), dbNomeInt, Id, ogg_ole)
        dbAssegna(camp)
    End Sub
    ''' <summary>
    ''' Same as Rec_Find, but it passes the filter text instead of Id.
    ''' </summary>
    Public Sub Rec_FindFirst(ByVal conn As String, ByVal filtro As String, ByVal ogg_ole As OleDb.OleDbConnection)
        Dim camp As ArrayList = sub_db.Rec_FindFirst(conn, dbCampiInt(False), dbNomeInt, filtro, ogg_ole)
        dbAssegna(camp)
    End Sub
End Class
