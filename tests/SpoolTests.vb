' Drives FrmSpool's timer tick and its page handler against real printing through CUPS. Rows are
' added to the started form's jobs database, Tick invokes the private handler, and the tests read
' back row states, the list view and the PDF files the queue writes. Pdfs falls back to a cups-pdf
' output folder when PDF_OUT is unset, and QueueEmpty polls lpstat so files are counted only once
' queued jobs finish. Page makes a single-colour PNG of 210 by 297 pixels to stand for a page.
Imports System.IO

''' <summary>
''' The tick, through a started FrmSpool, with the VelriTec stand-in running and the printer
''' stand-in's queue PDF (stubs/standins.sh printer) writing each printed page into PDF_OUT.
''' </summary>
Public Class SpoolTests

    Private Shared ReadOnly Pdfs As String = If(Environment.GetEnvironmentVariable("PDF_OUT"), "/var/spool/cups-pdf/out")

    Private Shared Function Page(ByVal colour As Color) As String
        Dim image As String = Path.GetTempFileName() & ".png"
        Using bmp As New Bitmap(210, 297)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(colour)
            End Using
            bmp.Save(image, Imaging.ImageFormat.Png)
        End Using
        Return image
    End Function

    ''' <summary>
    ''' lpstat -o lists the queue's pending jobs, so output that is blank after trimming means none
    ''' remain.
    ''' </summary>
    Private Shared Function QueueEmpty() As Boolean
        Using lpstat As Process = Process.Start(New ProcessStartInfo("lpstat", "-o PDF") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim jobs As String = lpstat.StandardOutput.ReadToEnd()
            lpstat.WaitForExit()
            Return jobs.Trim() = ""
        End Using
    End Function

    <Fact>
    Public Sub Tick_ListsPendingPageZeroRows_NewestFirst()
        Dim spool As FrmSpool = Started()
        StartVelriTec()
        Try
            Dim conn As String = spool.var.Db_Stampe
            ' first and later share a client and differ only in page number, done is already C,
            ' and newest carries a later stamp, so only pending page-zero rows should be listed,
            ' newest first.
            Dim first As Integer = Row("Nessuna", 1, "0", "", 0).Rec_Add(conn, True, Nothing)
            Dim later As Integer = Row("Nessuna", 1, "0", "", 1).Rec_Add(conn, True, Nothing)
            Dim done As db_stampe = Row("Nessuna", 1, "0", "", 0)
            done.Stampa_Stato = "C"
            done.Rec_Add(conn, False, Nothing)
            Dim newest As db_stampe = Row("Nessuna", 2, "3", "", 0)
            newest.Stampa_Data = "20261231235907"
            Dim last As Integer = newest.Rec_Add(conn, True, Nothing)

            Tick(spool)

            Assert.Equal({CStr(last), CStr(first)}, spool.Lista.Items.Cast(Of ListViewItem).Select(Function(item) item.Text))
            ' The columns are id, printer, name, the stamp rewritten as day/month/year -
            ' hours:minutes:seconds, and copies.
            Assert.Equal({CStr(last), "Nessuna", "mario", "31/12/2026 - 23:59:07", "3"},
                         spool.Lista.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(column) column.Text))
            ' The page-1 row is not listed, yet the tick is expected to mark it C.
            Assert.Equal("C", New db_stampe(conn, later, Nothing).Stampa_Stato)
        Finally
            StopVelriTec()
            spool.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Tick_PrintsOneBatch_EachPageCopiesTimes_MarksItDone()
        Dim spool As FrmSpool = Started()
        StartVelriTec()
        Dim before As Integer = Directory.GetFiles(Pdfs).Length
        Try
            Dim conn As String = spool.var.Db_Stampe
            ' Two pages of client 1 form the first batch; then comes a client 2 row whose image
            ' does not exist, then another client 1 page. One tick should print only the first
            ' batch.
            Dim rows As Integer() = {Row("PDF", 1, "2", Page(Color.Red), 0).Rec_Add(conn, True, Nothing),
                                     Row("PDF", 1, "2", Page(Color.Blue), 1).Rec_Add(conn, True, Nothing),
                                     Row("PDF", 2, "2", Folder & "/missing.png", 0).Rec_Add(conn, True, Nothing),
                                     Row("PDF", 1, "2", Page(Color.Red), 0).Rec_Add(conn, True, Nothing)}

            Tick(spool)

            Assert.Equal({"C", "C", "A", "A"}, rows.Select(Function(id) New db_stampe(conn, id, Nothing).Stampa_Stato))
            ' The next batch's page image can't be read: nothing prints and its row stays pending.
            Tick(spool)
            Assert.Equal({"C", "C", "A", "A"}, rows.Select(Function(id) New db_stampe(conn, id, Nothing).Stampa_Stato))
            Dim waited As Integer = 0
            ' Waits at most about a minute, 601 rounds of 100 ms, for the queue to drain.
            Do Until QueueEmpty() OrElse waited > 600
                Threading.Thread.Sleep(100)
                waited += 1
            Loop
            ' Two pages at two copies each are expected to give four new files.
            Assert.Equal(before + 4, Directory.GetFiles(Pdfs).Length)
        Finally
            StopVelriTec()
            spool.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub PrintPage_DrawsImage210x297mm_ShiftedByMargins_UnderItalianSettings()
        Dim spool As New FrmSpool
        ' The form is never shown, so only what is set here feeds the handler: the page image and
        ' an X margin of 10.
        spool.var.Stampa_Testo = Page(Color.Red)
        spool.T_Margine_X.Text = "10"
        ' T_Margine_Y keeps its 0.5, read with a decimal point though the settings use a comma.
        Dim settings As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("it-IT")
        ' At 25.4 dpi one pixel is one millimetre.
        Using sheet As New Bitmap(300, 400)
            sheet.SetResolution(25.4, 25.4)
            Using g As Graphics = Graphics.FromImage(sheet)
                Dim args As New Printing.PrintPageEventArgs(g, New Rectangle(0, 0, 300, 400), New Rectangle(0, 0, 300, 400), New Printing.PageSettings())
                ' The handler is private, so it is invoked by reflection with the arguments the
                ' print document would pass.
                GetType(FrmSpool).GetMethod("pDoc_PrintPage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(spool, {spool.pDoc, args})
                Assert.False(args.HasMorePages)
            End Using
            ' These four pixels bound where the red image ends, so a wrong margin, unit or scale
            ' moves an edge past one of them.
            Assert.Equal(Color.Red.ToArgb(), sheet.GetPixel(1, 1).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), sheet.GetPixel(197, 295).ToArgb())
            Assert.Equal(0, sheet.GetPixel(203, 150).A)
            Assert.Equal(0, sheet.GetPixel(100, 298).A)
        End Using
        Threading.Thread.CurrentThread.CurrentCulture = settings
        spool.Dispose()
    End Sub

    <Fact>
    Public Sub Program_RunsWhileVelriTecRuns_EndsAtTickWithout()
        ' A 300 ms interval gives many ticks in the five seconds the program must keep running,
        ' and the new folder keeps its databases apart.
        File.WriteAllText(Folder & "/tempo_stampa.inav", "300" & vbLf)
        File.WriteAllText(Folder & "/pathdb.inav", NewFolder() & vbLf)
        StartVelriTec()
        ' Meanwhile other processes come and go, as the printer's do.
        Dim others As Process = Process.Start("bash", "-c ""for i in $(seq 100000); do /bin/true; done""")
        Try
            ' Expected: still running after five seconds while VelriTec runs, then ending with
            ' code 0 within thirty seconds once it is stopped.
            Assert.True(EndsByItself("MonitorStampe.exe", untilVelriTecStops:=True))
        Finally
            ' The process loop is killed whether or not the program ended.
            others.Kill()
            StopVelriTec()
            File.Delete(Folder & "/tempo_stampa.inav")
            File.Delete(Folder & "/pathdb.inav")
        End Try
    End Sub

End Class
