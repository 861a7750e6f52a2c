' Checks what FrmSpool does when shown, driven by the settings files beside the program:
' tempo_stampa.inav sets the timer interval and pathdb.inav the database folder. Each test deletes
' the files it writes, so later tests start from the defaults.
Imports System.IO

Public Class StartTests

    <Fact>
    Public Sub Start_MakesDatabaseAndTable_TakesInterval()
        File.WriteAllText(Folder & "/tempo_stampa.inav", "1500" & vbLf)
        Dim spool As FrmSpool = Nothing
        Try
            spool = Started()
            Assert.Equal("Monitor Stampe", spool.NotifyIcon1.Text)
            ' The interval is taken from the file, here 1500 ms.
            Assert.Equal(1500, spool.Tim_Spool.Interval)
            Assert.True(spool.Tim_Spool.Enabled)
            Dim jobs As New DataSet
            sub_db.Ricerca(spool.var.Db_Stampe, jobs, "SELECT * FROM db_stampe", Nothing)
            ' A newly made db_stampe is expected to have eleven columns.
            Assert.Equal(11, jobs.Tables(0).Columns.Count)
            Assert.True(File.Exists(spool.var.Db_Path & "/db_stampe.mdb"))
        Finally
            File.Delete(Folder & "/tempo_stampa.inav")
            spool?.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Start_PathOfMissingFolder_LeavesDatabasesBesideProgram()
        File.WriteAllText(Folder & "/pathdb.inav", "/no/such/folder" & vbLf)
        Dim spool As New FrmSpool
        Try
            spool.Show()
            ' A folder that does not exist falls back to the program's own folder, and with no
            ' tempo_stampa.inav the timer keeps 8000 ms.
            Assert.Equal(Folder, spool.var.Db_Path)
            Assert.True(File.Exists(Folder & "/db_stampe.mdb"))
            Assert.Equal(8000, spool.Tim_Spool.Interval)
        Finally
            spool.Dispose()
            File.Delete(Folder & "/pathdb.inav")
            File.Delete(Folder & "/db_stampe.mdb")
        End Try
    End Sub

    <Fact>
    Public Sub GetFileContents_GivesText_OrNothingAndError()
        Dim text As String = Path.GetTempFileName()
        File.WriteAllText(text, "riga 1" & vbLf & "riga 2")
        Dim spool As New FrmSpool
        Dim errore As String = ""
        Assert.Equal("riga 1" & vbLf & "riga 2", spool.GetFileContents(text, errore))
        Assert.Equal("", errore)
        ' A missing file gives Nothing and an error that names the path.
        Assert.Null(spool.GetFileContents(text & ".none", errore))
        Assert.Contains(".none", errore)
        spool.Dispose()
    End Sub

End Class
