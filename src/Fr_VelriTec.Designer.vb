<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Fr_VelriTec
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents T_Info As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents T_Titolo As TextBox
    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer
    Friend WithEvents B_Ok As Button

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Fr_VelriTec))
        Me.T_Info = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.T_Titolo = New System.Windows.Forms.TextBox()
        Me.B_Ok = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'T_Info
        '
        Me.T_Info.BackColor = System.Drawing.SystemColors.Control
        Me.T_Info.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.T_Info.Location = New System.Drawing.Point(10, 25)
        Me.T_Info.Multiline = True
        Me.T_Info.Name = "T_Info"
        Me.T_Info.ReadOnly = True
        Me.T_Info.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.T_Info.Size = New System.Drawing.Size(460, 155)
        Me.T_Info.TabIndex = 0
        Me.T_Info.Text = ""
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(10, 5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(460, 100)
        Me.PictureBox1.TabIndex = 207
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'T_Titolo
        '
        Me.T_Titolo.BackColor = System.Drawing.SystemColors.Control
        Me.T_Titolo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.T_Titolo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.T_Titolo.Location = New System.Drawing.Point(9, 5)
        Me.T_Titolo.Multiline = True
        Me.T_Titolo.Name = "T_Titolo"
        Me.T_Titolo.ReadOnly = True
        Me.T_Titolo.Size = New System.Drawing.Size(460, 20)
        Me.T_Titolo.TabIndex = 209
        Me.T_Titolo.Text = ""
        '
        'B_Ok
        '
        Me.B_Ok.Location = New System.Drawing.Point(155, 185)
        Me.B_Ok.Name = "B_Ok"
        Me.B_Ok.Size = New System.Drawing.Size(185, 25)
        Me.B_Ok.TabIndex = 210
        Me.B_Ok.Text = "Ok"
        '
        'Fr_VelriTec
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(479, 213)
        Me.Controls.Add(Me.B_Ok)
        Me.Controls.Add(Me.T_Titolo)
        Me.Controls.Add(Me.T_Info)
        Me.Controls.Add(Me.PictureBox1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Fr_VelriTec"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Informazioni su VelriTec"
        Me.ResumeLayout(False)

    End Sub
End Class
