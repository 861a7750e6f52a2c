Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports ADOX

''' <summary>
''' Hidden tray form that owns the whole cycle: Load sets up the timer and connection strings, each
''' Tick lists pending jobs, prints one batch and marks it done, and PrintPage draws the page image
''' that Tick staged.
''' </summary>
Public Class FrmSpool
    ''' <summary>
    ''' Shared state: Db_Stampe is the connection string every tick uses, and Stampa_Testo carries
    ''' the current page image from the Tick loop into pDoc_PrintPage.
    ''' </summary>
    Public var As New Class_Var

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub FrmSpool_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Visible = False
        Dim PpDb As String = ""
        If System.IO.File.Exists(Application.StartupPath & "\tempo_stampa.inav") = True Then
            Dim myPathFile As System.IO.StreamReader = System.IO.File.OpenText(Application.StartupPath & "\tempo_stampa.inav")
            ' Only the first line of tempo_stampa.inav is read as the interval in milliseconds;
            ' without the file, or without a number above 0 there, the designer value of 8000 stays.
            Dim Tempo As Double = Val(myPathFile.ReadLine())
            If Tempo > 0 Then Me.Tim_Spool.Interval = Tempo
            myPathFile.Close()
        End If
        If System.IO.File.Exists(Application.StartupPath & "\pathdb.inav") = True Then
            Dim myPathFile As System.IO.StreamReader = System.IO.File.OpenText(Application.StartupPath & "\pathdb.inav")
            PpDb = myPathFile.ReadLine()
            myPathFile.Close()
            ' A path whose directory does not exist is discarded, so the Else branch below runs as
            ' if no file were present.
            If System.IO.Directory.Exists(PpDb) = False Then
                PpDb = ""
            End If
        End If
        If PpDb > "" Then
            var.Db_Path = PpDb
            var.Db_Conn = "Provider=Microsoft.Jet.OLEDB.4.0; Jet OLEDB:Database Password='<db-password>'; Data Source=" & PpDb & "\db_velritec.mdb"
            var.Db_Stampe = "Provider=Microsoft.Jet.OLEDB.4.0; Jet OLEDB:Database Password='<db-password>'; Data Source=" & PpDb & "\db_stampe.mdb"
        Else
            ' In this branch the two connection strings are not assigned here, so ticks use
            ' whatever Class_Var already holds.
            var.Db_Path = Application.StartupPath
        End If
        ' The print-job database and its table are made, or their missing columns added.
        Funz_Db.Test_Database_OleDb(var.Db_Path, "db_stampe.mdb", "<DB_PASSWORD>")
        Funz_Db.Test_Tabelle_OleDb_Stp(var.Db_Stampe)
        ' The timer starts only after the paths are set, so the first tick already sees the
        ' configured connection strings.
        Me.Tim_Spool.Enabled = True
    End Sub
    Private Sub Tim_Spool_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tim_Spool.Tick
        'Apertura connessione al database
        Dim MyConn As New OleDb.OleDbConnection(var.Db_Stampe)
        ' One connection is opened per tick and shared by both queries and every record update
        ' until it is closed at the end.
        MyConn.Open()
        Dim x, y As Integer
        Dim j As Integer
        Dim Stampa As New db_stampe
        Dim DLista As New DataSet
        Dim Dbytes As New DataSet
        Dim LByte As New ArrayList()
        ' Newest-first query that only refreshes the on-screen list; the stampa_pag=0 filter
        ' applies to the display and not to printing.
        sub_db.Ricerca(var.Db_Stampe, DLista, "SELECT * FROM db_stampe WHERE stampa_stato='A' AND stampa_pag=0 ORDER BY id desc", MyConn)
        Me.Lista.Items.Clear()
        For i As Integer = 0 To DLista.Tables(0).Rows.Count - 1
            Dim item1 As New ListViewItem
            item1.Tag = DLista.Tables(0).Rows(i).Item("id")
            item1.Text = DLista.Tables(0).Rows(i).Item("id")
            item1.SubItems.Add(DLista.Tables(0).Rows(i).Item("Nome_Stampante"))
            item1.SubItems.Add(DLista.Tables(0).Rows(i).Item("nometxt"))
            ' Reads stampa_data as a digit string laid out year, month, day, hour, minute, second
            ' (4+2+2+2+2+2 characters) and reorders it to dd/mm/yyyy - hh:mm:ss; Mid is 1-based
            ' and returns shorter pieces instead of failing on a short value.
            item1.SubItems.Add(Mid(DLista.Tables(0).Rows(i).Item("stampa_data"), 7, 2) & "/" & Mid(DLista.Tables(0).Rows(i).Item("stampa_data"), 5, 2) & "/" & Mid(DLista.Tables(0).Rows(i).Item("stampa_data"), 1, 4) & " - " & Mid(DLista.Tables(0).Rows(i).Item("stampa_data"), 9, 2) & ":" & Mid(DLista.Tables(0).Rows(i).Item("stampa_data"), 11, 2) & ":" & Mid(DLista.Tables(0).Rows(i).Item("stampa_data"), 13, 2))
            item1.SubItems.Add(DLista.Tables(0).Rows(i).Item("stampa_copie"))
            Me.Lista.Items.Add(item1)
        Next
        ' Printing uses its own query in ascending id order, covering every pending row regardless
        ' of stampa_pag.
        sub_db.Ricerca(var.Db_Stampe, Dbytes, "SELECT * FROM db_stampe WHERE stampa_stato='A' ORDER BY id", MyConn)
        Dim Pid As Integer = -1
        Dim PId2 As Integer = -1
        Dim Pid_Client As Integer = -1
        Dim Pcopie As Integer = 0
        Dim PNomeS As String = ""
        LByte.Clear()
        ' Builds a single batch per tick: the first row fixes copies, printer and client, and
        ' later rows are appended while all three match, stopping at the first row that differs.
        ' Example: ids 5, 6, 7 share printer, client and 2 copies while id 8 does not, so the
        ' batch is 5..7, the loop exits, and id 8 waits for a later tick.
        For y = 0 To Dbytes.Tables(0).Rows.Count - 1
            If Pid = -1 Then
                Pid = Dbytes.Tables(0).Rows(y).Item("id")
                PId2 = Dbytes.Tables(0).Rows(y).Item("id")
                Pcopie = Dbytes.Tables(0).Rows(y).Item("stampa_copie")
                PNomeS = Dbytes.Tables(0).Rows(y).Item("nome_stampante")
                Pid_Client = Dbytes.Tables(0).Rows(y).Item("id_cliente")
                LByte.Add(Dbytes.Tables(0).Rows(y).Item("stampa_byte"))
            Else
                If Pcopie = Dbytes.Tables(0).Rows(y).Item("stampa_copie") _
                    AndAlso PNomeS = Dbytes.Tables(0).Rows(y).Item("nome_stampante") _
                    AndAlso Pid_Client = Dbytes.Tables(0).Rows(y).Item("id_cliente") _
                    Then
                    LByte.Add(Dbytes.Tables(0).Rows(y).Item("stampa_byte"))
                    PId2 = Dbytes.Tables(0).Rows(y).Item("id")
                Else
                    Exit For
                End If
            End If
        Next
        If Pid <> -1 Then
            Try
                ' Copies form the outer loop, so each copy is a full ordered pass over the pages; with
                ' Pcopie 0 nothing prints but the rows are still marked C below.
                For j = 1 To Pcopie
                    For y = 0 To LByte.Count - 1
                        ' Must be assigned before Print, because the PrintPage handler reads this
                        ' value to draw the page.
                        var.Stampa_Testo = LByte.Item(y)
                        'stampa
                        pDoc.PrinterSettings.PrinterName = PNomeS
                        pDoc.DocumentName = "stampa_nav"
                        ' Each page is its own Print call, producing one single-page spooler document
                        ' per page per copy.
                        pDoc.Print()
                    Next
                Next
                ' Every id from the first to the last id of the batch, inclusive, is loaded, set to
                ' state C and saved, which keeps those rows out of later queries.
                For x = Pid To PId2
                    Stampa.Id = x
                    Stampa.Rec_Find(var.Db_Stampe, MyConn)
                    Stampa.Stampa_Stato = "C"
                    Stampa.Rec_Mod(var.Db_Stampe, MyConn)
                Next
            Catch ex As Exception
                ' A page image that cannot be read or a printer that cannot be had ends the batch
                ' here: its rows stay pending, in the list, and are tried again at the next tick.
            End Try
        End If
        MyConn.Close()
        '---------
        'Controllo esistenza processo VelriTec
        ' If no process named VelriTec is found, or enumerating processes throws, End terminates
        ' the application immediately.
        Dim NessunProcessoVelriTec As Boolean = True
        Try
            Dim APs() As System.Diagnostics.Process
            APs = System.Diagnostics.Process.GetProcesses()
            Dim i As Integer
            For i = 0 To APs.Length - 1
                'test app name
                Try
                    If APs(i).ProcessName = "VelriTec" Then
                        NessunProcessoVelriTec = False
                    End If
                Catch ex As InvalidOperationException
                    ' A process that ended since the list was taken has no name and is skipped.
                End Try
            Next
        Catch ex As Exception
            NessunProcessoVelriTec = True
        End Try
        If NessunProcessoVelriTec = True Then
            ' The tray icon is removed first: left to its finalizer, it stalls or breaks the end.
            NotifyIcon1.Dispose()
            End
        End If
    End Sub
    ''' <summary>
    ''' Returns the whole text of the file; on any exception it returns Nothing and places the
    ''' exception message in ErrInfo.
    ''' </summary>
    Public Function GetFileContents(ByVal FullPath As String, _
       Optional ByRef ErrInfo As String = "") As String

        '     Retorna:
        '         -Todo el contenido del archivo especificado
        '         -Nothing en caso de que el archivo no exista,
        '         o que no pueda ser leido

        '     Parámetros_
        '         FullPath   -> Ruta completa al archivo
        '         ErrInfo    -> Devuelve información del error en
        '                       caso de que el resultado sea Nothing

        Dim strContents As String
        Dim objReader As System.IO.StreamReader
        Try
            objReader = New System.IO.StreamReader(FullPath)
            strContents = objReader.ReadToEnd()
            objReader.Close()
            Return strContents
        Catch Ex As Exception
            ErrInfo = Ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Draws the staged image stretched to 210 x 297 mm; the two text boxes give margins that are
    ''' negated, so the default 0.5 puts the image at (-0.5, -0.5) mm. Any exception is passed on to
    ''' Print, so nothing is spooled for that page and the tick leaves its rows pending.
    ''' </summary>
    Private Sub pDoc_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pDoc.PrintPage
        Try
            e.Graphics.PageUnit = GraphicsUnit.Millimeter
            Select Case e.PageSettings.Landscape
                Case False
                    ' PORTRAIT

                Case True
                    ' LANDSCAPE
            End Select
            Dim Immagine As Image
            ' The margins are read with a decimal point whatever the regional settings.
            Dim MargineX As Single = Val(T_Margine_X.Text) * -1
            Dim MargineY As Single = Val(T_Margine_Y.Text) * -1
            Immagine = New Bitmap(var.Stampa_Testo)
            e.Graphics.DrawImage(Immagine, MargineX, MargineY, 210, 297)
            Immagine.Dispose()
            ' One page per Print call, matching the per-page loop in the tick handler.
            e.HasMorePages = False
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Closing is cancelled and the form is only hidden, so the timer keeps running; the process
    ''' ends only through End.
    ''' </summary>
    Private Sub FrmSpool_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Me.Visible = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        e.Cancel = True
    End Sub

    Private Sub NotifyIcon1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDown
    End Sub
    Private Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick
    End Sub
    Private Sub C_Menu_Visualizza_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C_Menu_Visualizza.Click
        ' The designer creates the form with Opacity 0, so this is what makes it visible.
        Me.Opacity = 100
        Me.Visible = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
    End Sub
    Private Sub C_Menu_Info_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C_Menu_Info.Click
        Dim FrmHelp As New Fr_VelriTec
        ' The dialog receives this form through FrHome and is shown modally, blocking the timer's
        ' message loop until it closes.
        FrmHelp.FrHome = Me
        FrmHelp.Icon = Me.Icon
        FrmHelp.ShowDialog()
    End Sub

    ''' <summary>
    ''' The Chiudi menu item ends the process outright, bypassing the cancelled Closing handler.
    ''' </summary>
    Private Sub C_Menu_Chiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C_Menu_Chiudi.Click
        ' As in the tick, the tray icon is removed before the end.
        NotifyIcon1.Dispose()
        End
    End Sub
End Class
