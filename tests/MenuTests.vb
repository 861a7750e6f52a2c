''' <summary>
''' The tray menu's items, clicked as the menu clicks them.
''' </summary>
Public Class MenuTests

    <Fact>
    Public Sub MostraSpool_ShowsWindow_ClosingOnlyHidesIt()
        Dim spool As FrmSpool = Started()
        Try
            ' PerformClick raises the item's Click, so the tray menu never has to open.
            spool.C_Menu_Visualizza.PerformClick()
            Assert.True(spool.Visible)
            Assert.Equal(1.0, spool.Opacity)
            Assert.Equal(FormWindowState.Normal, spool.WindowState)
            ' Close is expected only to hide the form, with the timer still running, so the same
            ' item can show it again.
            spool.Close()
            Assert.False(spool.Visible)
            Assert.False(spool.IsDisposed)
            Assert.True(spool.Tim_Spool.Enabled)
            spool.C_Menu_Visualizza.PerformClick()
            Assert.True(spool.Visible)
        Finally
            spool.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Info_ShowsAboutDialog_OkClosesIt()
        Dim spool As New FrmSpool
        Dim seen As Fr_VelriTec = Nothing
        Dim shown As String() = Nothing
        ' The about dialog is modal, so the click below blocks; Idle fires inside the dialog's
        ' loop, records its three texts once and presses OK so the click can return.
        Dim onIdle As EventHandler =
            Sub()
                seen = Application.OpenForms.OfType(Of Fr_VelriTec)().FirstOrDefault()
                If seen Is Nothing OrElse shown IsNot Nothing Then Return
                shown = {seen.Text, seen.T_Titolo.Text, seen.T_Info.Text}
                seen.B_Ok.PerformClick()
            End Sub
        AddHandler Application.Idle, onIdle
        Try
            spool.C_Menu_Info.PerformClick()
        Finally
            RemoveHandler Application.Idle, onIdle
        End Try
        Assert.Equal("Informazioni su " & spool.var.InterTitolo, shown(0))
        Assert.Equal(spool.var.InterTitolo, shown(1))
        Assert.StartsWith("Avviso: questo programma", shown(2))
        Assert.Contains("Tel: +39", shown(2))
        Assert.Empty(Application.OpenForms.OfType(Of Fr_VelriTec)())
        spool.Dispose()
    End Sub

    <Fact>
    Public Sub Chiudi_EndsProgram()
        ' This test assembly runs as a child whose Main clicks Chiudi; it must end with code 0
        ' rather than returning 3.
        Assert.True(EndsByItself("MonitorStampe.Tests.exe"))
    End Sub

End Class
