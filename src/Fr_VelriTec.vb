''' <summary>
''' About dialog: on load it copies the title from the owning form's settings into the heading and
''' caption, fills a read-only box with the notice and contact lines, and closes on OK.
''' </summary>
Public Class Fr_VelriTec

    ''' <summary>
    ''' Must be assigned before the form is shown, because Load dereferences FrHome.var.
    ''' </summary>
    Public FrHome As FrmSpool

    Private Sub Fr_VelriTec_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        T_Titolo.Text = FrHome.var.InterTitolo
        Me.Text = "Informazioni su " & T_Titolo.Text

        T_Info.Text = "Avviso: questo programma è tutelato dalle leggi sul copyright e dalle disposizioni dei trattati internazionali. " & _
                      "La riproduzione o distribuzione non autorizzata di questo programma, o di parte di esso, " & _
                      "sarà perseguibile civilmente e penalmente." & vbCrLf & vbCrLf

        T_Info.Text &= "Obleza srl" & vbCrLf
        T_Info.Text &= "via Esempio 1" & vbCrLf
        T_Info.Text &= "00000 Paese (XX) - Italy" & vbCrLf
        T_Info.Text &= "Tel: +39 000.000000" & vbCrLf
        T_Info.Text &= "Fax: +39 000.0000000 " & vbCrLf

        ' Caret goes to the start with nothing selected in both boxes.
        T_Titolo.SelectionStart = 0
        T_Titolo.SelectionLength = 0
        T_Info.SelectionStart = 0
        T_Info.SelectionLength = 0

    End Sub

    Private Sub B_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Ok.Click
        Me.Close()
    End Sub
End Class
