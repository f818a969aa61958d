Namespace GalmeTor.TorreZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSqlSetup
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(frmSqlSetup))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.lblDescrizioneStep = New System.Windows.Forms.Label()
        Me.lblTitolo = New System.Windows.Forms.Label()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.cmdChiudi = New System.Windows.Forms.Button()
        Me.PanelSX = New System.Windows.Forms.Panel()
        Me.lblStep11 = New System.Windows.Forms.Label()
        Me.PcBStep11 = New System.Windows.Forms.PictureBox()
        Me.PcBStep10 = New System.Windows.Forms.PictureBox()
        Me.PcBStep9 = New System.Windows.Forms.PictureBox()
        Me.PcBStep8 = New System.Windows.Forms.PictureBox()
        Me.PcBStep7 = New System.Windows.Forms.PictureBox()
        Me.PcBStep6 = New System.Windows.Forms.PictureBox()
        Me.PcBStep5 = New System.Windows.Forms.PictureBox()
        Me.PcBStep4 = New System.Windows.Forms.PictureBox()
        Me.PcBStep3 = New System.Windows.Forms.PictureBox()
        Me.PcBStep2 = New System.Windows.Forms.PictureBox()
        Me.PcBStep1 = New System.Windows.Forms.PictureBox()
        Me.lblStep10 = New System.Windows.Forms.Label()
        Me.lblStep9 = New System.Windows.Forms.Label()
        Me.lblStep8 = New System.Windows.Forms.Label()
        Me.lblStep7 = New System.Windows.Forms.Label()
        Me.lblStep6 = New System.Windows.Forms.Label()
        Me.lblStep5 = New System.Windows.Forms.Label()
        Me.lblStep4 = New System.Windows.Forms.Label()
        Me.lblStep3 = New System.Windows.Forms.Label()
        Me.lblStep2 = New System.Windows.Forms.Label()
        Me.lblStep1 = New System.Windows.Forms.Label()
        Me.PanelDX = New System.Windows.Forms.Panel()
        Me.LblStep = New System.Windows.Forms.Label()
        Me.PBSplash = New System.Windows.Forms.ProgressBar()
        Me.btnVisLog = New System.Windows.Forms.Button()
        Me.lblPath = New System.Windows.Forms.Label()
        Me.GRBTipoInstallazione = New System.Windows.Forms.GroupBox()
        Me.rbWithSSMS = New System.Windows.Forms.RadioButton()
        Me.rbOnlySQLServer = New System.Windows.Forms.RadioButton()
        Me.btnReRun = New System.Windows.Forms.Button()
        Me.PBAvanzamento = New System.Windows.Forms.ProgressBar()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.PanelSX.SuspendLayout()
        CType(Me.PcBStep11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PcBStep10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PcBStep9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PcBStep8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PcBStep7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PcBStep6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PcBStep5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PcBStep4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PcBStep3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PcBStep2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PcBStep1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelDX.SuspendLayout()
        Me.GRBTipoInstallazione.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34.69388!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.30612!))
        Me.TableLayoutPanel1.Controls.Add(Me.PanelTop, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PanelBottom, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PanelSX, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PanelDX, 1, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 17.61745!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 82.38255!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 59.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(834, 644)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'PanelTop
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.PanelTop, 2)
        Me.PanelTop.Controls.Add(Me.lblDescrizioneStep)
        Me.PanelTop.Controls.Add(Me.lblTitolo)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTop.Location = New System.Drawing.Point(1, 1)
        Me.PanelTop.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(832, 102)
        Me.PanelTop.TabIndex = 0
        '
        'lblDescrizioneStep
        '
        Me.lblDescrizioneStep.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescrizioneStep.ForeColor = System.Drawing.Color.Navy
        Me.lblDescrizioneStep.Location = New System.Drawing.Point(12, 39)
        Me.lblDescrizioneStep.Name = "lblDescrizioneStep"
        Me.lblDescrizioneStep.Size = New System.Drawing.Size(809, 49)
        Me.lblDescrizioneStep.TabIndex = 33
        Me.lblDescrizioneStep.Text = "Descrizione step..."
        '
        'lblTitolo
        '
        Me.lblTitolo.AutoSize = True
        Me.lblTitolo.Font = New System.Drawing.Font("Verdana", 12.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitolo.Location = New System.Drawing.Point(11, 8)
        Me.lblTitolo.Name = "lblTitolo"
        Me.lblTitolo.Size = New System.Drawing.Size(72, 20)
        Me.lblTitolo.TabIndex = 0
        Me.lblTitolo.Text = "Label1"
        '
        'PanelBottom
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.PanelBottom, 2)
        Me.PanelBottom.Controls.Add(Me.btnOk)
        Me.PanelBottom.Controls.Add(Me.cmdChiudi)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBottom.Location = New System.Drawing.Point(1, 583)
        Me.PanelBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(832, 60)
        Me.PanelBottom.TabIndex = 1
        '
        'btnOk
        '
        Me.btnOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.btnOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOk.Location = New System.Drawing.Point(557, 12)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnOk.Size = New System.Drawing.Size(129, 36)
        Me.btnOk.TabIndex = 18
        Me.btnOk.Text = "Installa"
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'cmdChiudi
        '
        Me.cmdChiudi.BackColor = System.Drawing.SystemColors.Control
        Me.cmdChiudi.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdChiudi.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdChiudi.Location = New System.Drawing.Point(692, 12)
        Me.cmdChiudi.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmdChiudi.Name = "cmdChiudi"
        Me.cmdChiudi.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdChiudi.Size = New System.Drawing.Size(129, 36)
        Me.cmdChiudi.TabIndex = 17
        Me.cmdChiudi.Text = "Chiudi"
        Me.cmdChiudi.UseVisualStyleBackColor = False
        '
        'PanelSX
        '
        Me.PanelSX.Controls.Add(Me.lblStep11)
        Me.PanelSX.Controls.Add(Me.PcBStep11)
        Me.PanelSX.Controls.Add(Me.PcBStep10)
        Me.PanelSX.Controls.Add(Me.PcBStep9)
        Me.PanelSX.Controls.Add(Me.PcBStep8)
        Me.PanelSX.Controls.Add(Me.PcBStep7)
        Me.PanelSX.Controls.Add(Me.PcBStep6)
        Me.PanelSX.Controls.Add(Me.PcBStep5)
        Me.PanelSX.Controls.Add(Me.PcBStep4)
        Me.PanelSX.Controls.Add(Me.PcBStep3)
        Me.PanelSX.Controls.Add(Me.PcBStep2)
        Me.PanelSX.Controls.Add(Me.PcBStep1)
        Me.PanelSX.Controls.Add(Me.lblStep10)
        Me.PanelSX.Controls.Add(Me.lblStep9)
        Me.PanelSX.Controls.Add(Me.lblStep8)
        Me.PanelSX.Controls.Add(Me.lblStep7)
        Me.PanelSX.Controls.Add(Me.lblStep6)
        Me.PanelSX.Controls.Add(Me.lblStep5)
        Me.PanelSX.Controls.Add(Me.lblStep4)
        Me.PanelSX.Controls.Add(Me.lblStep3)
        Me.PanelSX.Controls.Add(Me.lblStep2)
        Me.PanelSX.Controls.Add(Me.lblStep1)
        Me.PanelSX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelSX.Location = New System.Drawing.Point(1, 104)
        Me.PanelSX.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelSX.Name = "PanelSX"
        Me.PanelSX.Size = New System.Drawing.Size(288, 478)
        Me.PanelSX.TabIndex = 2
        '
        'lblStep11
        '
        Me.lblStep11.AutoSize = True
        Me.lblStep11.Location = New System.Drawing.Point(47, 420)
        Me.lblStep11.Name = "lblStep11"
        Me.lblStep11.Size = New System.Drawing.Size(151, 16)
        Me.lblStep11.TabIndex = 22
        Me.lblStep11.Text = "Avvio installazione GB"
        '
        'PcBStep11
        '
        Me.PcBStep11.Location = New System.Drawing.Point(15, 415)
        Me.PcBStep11.Name = "PcBStep11"
        Me.PcBStep11.Size = New System.Drawing.Size(26, 26)
        Me.PcBStep11.TabIndex = 21
        Me.PcBStep11.TabStop = False
        '
        'PcBStep10
        '
        Me.PcBStep10.Location = New System.Drawing.Point(15, 371)
        Me.PcBStep10.Name = "PcBStep10"
        Me.PcBStep10.Size = New System.Drawing.Size(26, 26)
        Me.PcBStep10.TabIndex = 20
        Me.PcBStep10.TabStop = False
        '
        'PcBStep9
        '
        Me.PcBStep9.Location = New System.Drawing.Point(15, 328)
        Me.PcBStep9.Name = "PcBStep9"
        Me.PcBStep9.Size = New System.Drawing.Size(26, 26)
        Me.PcBStep9.TabIndex = 19
        Me.PcBStep9.TabStop = False
        '
        'PcBStep8
        '
        Me.PcBStep8.Location = New System.Drawing.Point(15, 288)
        Me.PcBStep8.Name = "PcBStep8"
        Me.PcBStep8.Size = New System.Drawing.Size(26, 26)
        Me.PcBStep8.TabIndex = 18
        Me.PcBStep8.TabStop = False
        '
        'PcBStep7
        '
        Me.PcBStep7.Location = New System.Drawing.Point(15, 248)
        Me.PcBStep7.Name = "PcBStep7"
        Me.PcBStep7.Size = New System.Drawing.Size(26, 26)
        Me.PcBStep7.TabIndex = 17
        Me.PcBStep7.TabStop = False
        '
        'PcBStep6
        '
        Me.PcBStep6.Location = New System.Drawing.Point(15, 208)
        Me.PcBStep6.Name = "PcBStep6"
        Me.PcBStep6.Size = New System.Drawing.Size(26, 26)
        Me.PcBStep6.TabIndex = 16
        Me.PcBStep6.TabStop = False
        '
        'PcBStep5
        '
        Me.PcBStep5.Location = New System.Drawing.Point(15, 168)
        Me.PcBStep5.Name = "PcBStep5"
        Me.PcBStep5.Size = New System.Drawing.Size(26, 26)
        Me.PcBStep5.TabIndex = 15
        Me.PcBStep5.TabStop = False
        '
        'PcBStep4
        '
        Me.PcBStep4.Location = New System.Drawing.Point(15, 84)
        Me.PcBStep4.Name = "PcBStep4"
        Me.PcBStep4.Size = New System.Drawing.Size(26, 26)
        Me.PcBStep4.TabIndex = 14
        Me.PcBStep4.TabStop = False
        '
        'PcBStep3
        '
        Me.PcBStep3.Location = New System.Drawing.Point(15, 123)
        Me.PcBStep3.Name = "PcBStep3"
        Me.PcBStep3.Size = New System.Drawing.Size(26, 26)
        Me.PcBStep3.TabIndex = 13
        Me.PcBStep3.TabStop = False
        '
        'PcBStep2
        '
        Me.PcBStep2.Location = New System.Drawing.Point(15, 46)
        Me.PcBStep2.Name = "PcBStep2"
        Me.PcBStep2.Size = New System.Drawing.Size(26, 26)
        Me.PcBStep2.TabIndex = 12
        Me.PcBStep2.TabStop = False
        '
        'PcBStep1
        '
        Me.PcBStep1.Location = New System.Drawing.Point(15, 8)
        Me.PcBStep1.Name = "PcBStep1"
        Me.PcBStep1.Size = New System.Drawing.Size(26, 26)
        Me.PcBStep1.TabIndex = 11
        Me.PcBStep1.TabStop = False
        '
        'lblStep10
        '
        Me.lblStep10.AutoSize = True
        Me.lblStep10.Location = New System.Drawing.Point(47, 377)
        Me.lblStep10.Name = "lblStep10"
        Me.lblStep10.Size = New System.Drawing.Size(191, 16)
        Me.lblStep10.TabIndex = 10
        Me.lblStep10.Text = "Impostazione regola firewall"
        '
        'lblStep9
        '
        Me.lblStep9.Location = New System.Drawing.Point(47, 333)
        Me.lblStep9.Name = "lblStep9"
        Me.lblStep9.Size = New System.Drawing.Size(208, 21)
        Me.lblStep9.TabIndex = 8
        Me.lblStep9.Text = "Verifica connessione database "
        '
        'lblStep8
        '
        Me.lblStep8.AutoSize = True
        Me.lblStep8.Location = New System.Drawing.Point(47, 293)
        Me.lblStep8.Name = "lblStep8"
        Me.lblStep8.Size = New System.Drawing.Size(169, 16)
        Me.lblStep8.TabIndex = 7
        Me.lblStep8.Text = "Installazione SQL Server"
        '
        'lblStep7
        '
        Me.lblStep7.AutoSize = True
        Me.lblStep7.Location = New System.Drawing.Point(46, 253)
        Me.lblStep7.Name = "lblStep7"
        Me.lblStep7.Size = New System.Drawing.Size(144, 16)
        Me.lblStep7.TabIndex = 6
        Me.lblStep7.Text = "Verifica velocità CPU"
        '
        'lblStep6
        '
        Me.lblStep6.AutoSize = True
        Me.lblStep6.Location = New System.Drawing.Point(47, 213)
        Me.lblStep6.Name = "lblStep6"
        Me.lblStep6.Size = New System.Drawing.Size(161, 16)
        Me.lblStep6.TabIndex = 5
        Me.lblStep6.Text = "Verifica spazio su disco"
        '
        'lblStep5
        '
        Me.lblStep5.AutoSize = True
        Me.lblStep5.Location = New System.Drawing.Point(47, 173)
        Me.lblStep5.Name = "lblStep5"
        Me.lblStep5.Size = New System.Drawing.Size(154, 16)
        Me.lblStep5.TabIndex = 4
        Me.lblStep5.Text = "Verifica RAM installata"
        '
        'lblStep4
        '
        Me.lblStep4.AutoSize = True
        Me.lblStep4.Location = New System.Drawing.Point(46, 90)
        Me.lblStep4.Name = "lblStep4"
        Me.lblStep4.Size = New System.Drawing.Size(184, 16)
        Me.lblStep4.TabIndex = 3
        Me.lblStep4.Text = "Verifica software installato"
        '
        'lblStep3
        '
        Me.lblStep3.AutoSize = True
        Me.lblStep3.Location = New System.Drawing.Point(47, 129)
        Me.lblStep3.Name = "lblStep3"
        Me.lblStep3.Size = New System.Drawing.Size(170, 16)
        Me.lblStep3.TabIndex = 2
        Me.lblStep3.Text = "Verifica Framework .Net "
        '
        'lblStep2
        '
        Me.lblStep2.AutoSize = True
        Me.lblStep2.Location = New System.Drawing.Point(47, 49)
        Me.lblStep2.Name = "lblStep2"
        Me.lblStep2.Size = New System.Drawing.Size(105, 16)
        Me.lblStep2.TabIndex = 1
        Me.lblStep2.Text = "Download Files"
        '
        'lblStep1
        '
        Me.lblStep1.AutoSize = True
        Me.lblStep1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep1.Location = New System.Drawing.Point(47, 13)
        Me.lblStep1.Name = "lblStep1"
        Me.lblStep1.Size = New System.Drawing.Size(123, 16)
        Me.lblStep1.TabIndex = 0
        Me.lblStep1.Text = "Tipo Installazione"
        '
        'PanelDX
        '
        Me.PanelDX.Controls.Add(Me.LblStep)
        Me.PanelDX.Controls.Add(Me.PBSplash)
        Me.PanelDX.Controls.Add(Me.btnVisLog)
        Me.PanelDX.Controls.Add(Me.lblPath)
        Me.PanelDX.Controls.Add(Me.GRBTipoInstallazione)
        Me.PanelDX.Controls.Add(Me.btnReRun)
        Me.PanelDX.Controls.Add(Me.PBAvanzamento)
        Me.PanelDX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDX.Location = New System.Drawing.Point(290, 104)
        Me.PanelDX.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelDX.Name = "PanelDX"
        Me.PanelDX.Size = New System.Drawing.Size(543, 478)
        Me.PanelDX.TabIndex = 3
        '
        'LblStep
        '
        Me.LblStep.AutoSize = True
        Me.LblStep.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblStep.Location = New System.Drawing.Point(22, 72)
        Me.LblStep.Name = "LblStep"
        Me.LblStep.Size = New System.Drawing.Size(77, 13)
        Me.LblStep.TabIndex = 24
        Me.LblStep.Text = "Step Attuale"
        Me.LblStep.Visible = False
        '
        'PBSplash
        '
        Me.PBSplash.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PBSplash.Location = New System.Drawing.Point(25, 88)
        Me.PBSplash.MarqueeAnimationSpeed = 30
        Me.PBSplash.Name = "PBSplash"
        Me.PBSplash.Size = New System.Drawing.Size(507, 23)
        Me.PBSplash.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.PBSplash.TabIndex = 23
        Me.PBSplash.Visible = False
        '
        'btnVisLog
        '
        Me.btnVisLog.BackColor = System.Drawing.SystemColors.Control
        Me.btnVisLog.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnVisLog.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnVisLog.Location = New System.Drawing.Point(425, 113)
        Me.btnVisLog.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnVisLog.Name = "btnVisLog"
        Me.btnVisLog.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnVisLog.Size = New System.Drawing.Size(107, 36)
        Me.btnVisLog.TabIndex = 22
        Me.btnVisLog.Text = "View Log"
        Me.btnVisLog.UseVisualStyleBackColor = False
        Me.btnVisLog.Visible = False
        '
        'lblPath
        '
        Me.lblPath.AutoSize = True
        Me.lblPath.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPath.Location = New System.Drawing.Point(22, 13)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(37, 13)
        Me.lblPath.TabIndex = 21
        Me.lblPath.Text = "Path:"
        '
        'GRBTipoInstallazione
        '
        Me.GRBTipoInstallazione.Controls.Add(Me.rbWithSSMS)
        Me.GRBTipoInstallazione.Controls.Add(Me.rbOnlySQLServer)
        Me.GRBTipoInstallazione.Location = New System.Drawing.Point(25, 164)
        Me.GRBTipoInstallazione.Name = "GRBTipoInstallazione"
        Me.GRBTipoInstallazione.Size = New System.Drawing.Size(507, 144)
        Me.GRBTipoInstallazione.TabIndex = 20
        Me.GRBTipoInstallazione.TabStop = False
        '
        'rbWithSSMS
        '
        Me.rbWithSSMS.AutoSize = True
        Me.rbWithSSMS.BackColor = System.Drawing.SystemColors.Control
        Me.rbWithSSMS.Location = New System.Drawing.Point(23, 94)
        Me.rbWithSSMS.Name = "rbWithSSMS"
        Me.rbWithSSMS.Size = New System.Drawing.Size(406, 20)
        Me.rbWithSSMS.TabIndex = 1
        Me.rbWithSSMS.TabStop = True
        Me.rbWithSSMS.Text = "Installa MS SQL Server e SQL Server Management Studio"
        Me.rbWithSSMS.UseVisualStyleBackColor = False
        '
        'rbOnlySQLServer
        '
        Me.rbOnlySQLServer.AutoSize = True
        Me.rbOnlySQLServer.Checked = True
        Me.rbOnlySQLServer.Location = New System.Drawing.Point(23, 48)
        Me.rbOnlySQLServer.Name = "rbOnlySQLServer"
        Me.rbOnlySQLServer.Size = New System.Drawing.Size(178, 20)
        Me.rbOnlySQLServer.TabIndex = 0
        Me.rbOnlySQLServer.TabStop = True
        Me.rbOnlySQLServer.Text = "Installa MS SQL Server"
        Me.rbOnlySQLServer.UseVisualStyleBackColor = True
        '
        'btnReRun
        '
        Me.btnReRun.BackColor = System.Drawing.SystemColors.Control
        Me.btnReRun.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnReRun.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnReRun.Location = New System.Drawing.Point(312, 113)
        Me.btnReRun.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnReRun.Name = "btnReRun"
        Me.btnReRun.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnReRun.Size = New System.Drawing.Size(107, 36)
        Me.btnReRun.TabIndex = 19
        Me.btnReRun.Text = "Re-run Step"
        Me.btnReRun.UseVisualStyleBackColor = False
        '
        'PBAvanzamento
        '
        Me.PBAvanzamento.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PBAvanzamento.Location = New System.Drawing.Point(25, 45)
        Me.PBAvanzamento.Name = "PBAvanzamento"
        Me.PBAvanzamento.Size = New System.Drawing.Size(507, 23)
        Me.PBAvanzamento.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.PBAvanzamento.TabIndex = 0
        '
        'frmSqlSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(834, 644)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmSqlSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "GalmeTor - SQL Setup"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelSX.ResumeLayout(False)
        Me.PanelSX.PerformLayout()
        CType(Me.PcBStep11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PcBStep10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PcBStep9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PcBStep8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PcBStep7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PcBStep6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PcBStep5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PcBStep4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PcBStep3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PcBStep2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PcBStep1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelDX.ResumeLayout(False)
        Me.PanelDX.PerformLayout()
        Me.GRBTipoInstallazione.ResumeLayout(False)
        Me.GRBTipoInstallazione.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelSX As System.Windows.Forms.Panel
    Friend WithEvents PanelDX As System.Windows.Forms.Panel
    Friend WithEvents lblTitolo As System.Windows.Forms.Label
    Friend WithEvents lblDescrizioneStep As System.Windows.Forms.Label
    Public WithEvents cmdChiudi As System.Windows.Forms.Button
    Public WithEvents btnOk As System.Windows.Forms.Button
    Public WithEvents btnReRun As System.Windows.Forms.Button
    Friend WithEvents PBAvanzamento As System.Windows.Forms.ProgressBar
    Friend WithEvents GRBTipoInstallazione As System.Windows.Forms.GroupBox
    Friend WithEvents rbWithSSMS As System.Windows.Forms.RadioButton
    Friend WithEvents rbOnlySQLServer As System.Windows.Forms.RadioButton
    Friend WithEvents lblStep1 As System.Windows.Forms.Label
    Friend WithEvents lblStep10 As System.Windows.Forms.Label
    Friend WithEvents lblStep9 As System.Windows.Forms.Label
    Friend WithEvents lblStep8 As System.Windows.Forms.Label
    Friend WithEvents lblStep7 As System.Windows.Forms.Label
    Friend WithEvents lblStep6 As System.Windows.Forms.Label
    Friend WithEvents lblStep5 As System.Windows.Forms.Label
    Friend WithEvents lblStep4 As System.Windows.Forms.Label
    Friend WithEvents lblStep3 As System.Windows.Forms.Label
    Friend WithEvents lblStep2 As System.Windows.Forms.Label
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents PcBStep10 As System.Windows.Forms.PictureBox
    Friend WithEvents PcBStep9 As System.Windows.Forms.PictureBox
    Friend WithEvents PcBStep8 As System.Windows.Forms.PictureBox
    Friend WithEvents PcBStep7 As System.Windows.Forms.PictureBox
    Friend WithEvents PcBStep6 As System.Windows.Forms.PictureBox
    Friend WithEvents PcBStep5 As System.Windows.Forms.PictureBox
    Friend WithEvents PcBStep4 As System.Windows.Forms.PictureBox
    Friend WithEvents PcBStep3 As System.Windows.Forms.PictureBox
    Friend WithEvents PcBStep2 As System.Windows.Forms.PictureBox
    Friend WithEvents PcBStep1 As System.Windows.Forms.PictureBox
    Public WithEvents btnVisLog As Button
    Friend WithEvents PBSplash As ProgressBar
    Friend WithEvents LblStep As Label
    Friend WithEvents lblStep11 As System.Windows.Forms.Label
    Friend WithEvents PcBStep11 As System.Windows.Forms.PictureBox
End Class
End Namespace
