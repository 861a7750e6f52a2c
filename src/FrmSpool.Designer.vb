Partial Class FrmSpool
    Inherits System.Windows.Forms.Form

#Region " Codice generato da Progettazione Windows Form  "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmSpool))
        Me.Tim_Spool = New System.Windows.Forms.Timer(Me.components)
        Me.Lista = New System.Windows.Forms.ListView
        Me.Col_01 = New System.Windows.Forms.ColumnHeader
        Me.Col_02 = New System.Windows.Forms.ColumnHeader
        Me.Col_03 = New System.Windows.Forms.ColumnHeader
        Me.Col_04 = New System.Windows.Forms.ColumnHeader
        Me.Col_05 = New System.Windows.Forms.ColumnHeader
        Me.pDoc = New System.Drawing.Printing.PrintDocument
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.C_Menu = New System.Windows.Forms.ContextMenu
        Me.C_Menu_Visualizza = New System.Windows.Forms.MenuItem
        Me.C_Menu_Info = New System.Windows.Forms.MenuItem
        Me.T_Margine_X = New System.Windows.Forms.TextBox
        Me.T_Margine_Y = New System.Windows.Forms.TextBox
        Me.C_Menu_Chiudi = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'Tim_Spool
        '
        Me.Tim_Spool.Interval = 8000
        '
        'Lista
        '
        Me.Lista.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Lista.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Col_01, Me.Col_02, Me.Col_03, Me.Col_04, Me.Col_05})
        Me.Lista.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lista.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Lista.GridLines = True
        Me.Lista.Location = New System.Drawing.Point(0, 0)
        Me.Lista.Name = "Lista"
        Me.Lista.Size = New System.Drawing.Size(728, 344)
        Me.Lista.TabIndex = 0
        Me.Lista.View = System.Windows.Forms.View.Details
        '
        'Col_01
        '
        Me.Col_01.Text = "Id"
        Me.Col_01.Width = 56
        '
        'Col_02
        '
        Me.Col_02.Text = "Stampante"
        Me.Col_02.Width = 207
        '
        'Col_03
        '
        Me.Col_03.Text = "Utente"
        Me.Col_03.Width = 134
        '
        'Col_04
        '
        Me.Col_04.Text = "Data Ora"
        Me.Col_04.Width = 242
        '
        'Col_05
        '
        Me.Col_05.Text = "Copie"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenu = Me.C_Menu
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "Monitor Stampe"
        Me.NotifyIcon1.Visible = True
        '
        'C_Menu
        '
        Me.C_Menu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.C_Menu_Visualizza, Me.C_Menu_Info, Me.C_Menu_Chiudi})
        '
        'C_Menu_Visualizza
        '
        Me.C_Menu_Visualizza.Index = 0
        Me.C_Menu_Visualizza.Text = "Mostra Spool"
        '
        'C_Menu_Info
        '
        Me.C_Menu_Info.Index = 1
        Me.C_Menu_Info.Text = "Info"
        '
        'T_Margine_X
        '
        Me.T_Margine_X.Location = New System.Drawing.Point(336, 368)
        Me.T_Margine_X.Name = "T_Margine_X"
        Me.T_Margine_X.TabIndex = 1
        Me.T_Margine_X.Text = "0.5"
        '
        'T_Margine_Y
        '
        Me.T_Margine_Y.Location = New System.Drawing.Point(448, 368)
        Me.T_Margine_Y.Name = "T_Margine_Y"
        Me.T_Margine_Y.TabIndex = 2
        Me.T_Margine_Y.Text = "0.5"
        '
        'C_Menu_Chiudi
        '
        Me.C_Menu_Chiudi.Index = 2
        Me.C_Menu_Chiudi.Text = "Chiudi"
        '
        'FrmSpool
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(728, 341)
        Me.Controls.Add(Me.T_Margine_Y)
        Me.Controls.Add(Me.T_Margine_X)
        Me.Controls.Add(Me.Lista)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSpool"
        Me.Opacity = 0
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Spool di stampa"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Tim_Spool As System.Windows.Forms.Timer
    Friend WithEvents Lista As System.Windows.Forms.ListView
    Friend WithEvents Col_01 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Col_02 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Col_03 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Col_04 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Col_05 As System.Windows.Forms.ColumnHeader
    Friend WithEvents pDoc As System.Drawing.Printing.PrintDocument
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents C_Menu As System.Windows.Forms.ContextMenu
    Friend WithEvents C_Menu_Visualizza As System.Windows.Forms.MenuItem
    Friend WithEvents C_Menu_Info As System.Windows.Forms.MenuItem
    Friend WithEvents T_Margine_X As System.Windows.Forms.TextBox
    Friend WithEvents T_Margine_Y As System.Windows.Forms.TextBox
    Friend WithEvents C_Menu_Chiudi As System.Windows.Forms.MenuItem

#End Region

End Class
