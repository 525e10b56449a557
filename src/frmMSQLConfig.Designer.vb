<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMSQLConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMSQLConfig))
        Me.txtPathApp = New System.Windows.Forms.TextBox()
        Me.lblLocalServer = New System.Windows.Forms.Label()
        Me.lblPC = New System.Windows.Forms.Label()
        Me.pnlTitolo = New System.Windows.Forms.Panel()
        Me.lblTitolo = New System.Windows.Forms.Label()
        Me.picLogoDrariRo = New System.Windows.Forms.PictureBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtRemoteServer = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtRemoteUser = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtRemotePassword = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtRemoteDatabase = New System.Windows.Forms.TextBox()
        Me.btnsalva = New System.Windows.Forms.Button()
        Me.btnAnnulla = New System.Windows.Forms.Button()
        Me.cmbTipoSync = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtKeyPos = New System.Windows.Forms.TextBox()
        Me.btnSelezionaPM = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtFileTraining = New System.Windows.Forms.TextBox()
        Me.btnSelezionaTraining = New System.Windows.Forms.Button()
        Me.btnSvuotaDB = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbVersione = New System.Windows.Forms.ComboBox()
        Me.btnTestConnessione = New System.Windows.Forms.Button()
        Me.txtPosByServer = New System.Windows.Forms.TextBox()
        Me.txtPosByUser = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtPosByPassword = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtPosByDataBase = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtOrarioInvio = New System.Windows.Forms.MaskedTextBox()
        Me.lblOraInvio = New System.Windows.Forms.Label()
        Me.lblTipologiaReport = New System.Windows.Forms.Label()
        Me.cmbTipoRepot = New System.Windows.Forms.ComboBox()
        Me.lblGiorniSettimana = New System.Windows.Forms.Label()
        Me.chkLunedi = New System.Windows.Forms.CheckBox()
        Me.chkMartedi = New System.Windows.Forms.CheckBox()
        Me.chkMercoledi = New System.Windows.Forms.CheckBox()
        Me.chkGiovedi = New System.Windows.Forms.CheckBox()
        Me.chkVenerdi = New System.Windows.Forms.CheckBox()
        Me.chkSabato = New System.Windows.Forms.CheckBox()
        Me.chkDomenica = New System.Windows.Forms.CheckBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.cmbInviaReport = New System.Windows.Forms.ComboBox()
        Me.lblEmailInvio = New System.Windows.Forms.Label()
        Me.txtEmailInvio = New System.Windows.Forms.TextBox()
        Me.chkImportOperatori = New System.Windows.Forms.CheckBox()
        Me.pnlTitolo.SuspendLayout()
        CType(Me.picLogoDrariRo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtPathApp
        '
        Me.txtPathApp.BackColor = System.Drawing.Color.White
        Me.txtPathApp.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPathApp.Location = New System.Drawing.Point(16, 171)
        Me.txtPathApp.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtPathApp.MaxLength = 45
        Me.txtPathApp.Name = "txtPathApp"
        Me.txtPathApp.Size = New System.Drawing.Size(522, 27)
        Me.txtPathApp.TabIndex = 5
        '
        'lblLocalServer
        '
        Me.lblLocalServer.AutoSize = True
        Me.lblLocalServer.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLocalServer.Location = New System.Drawing.Point(13, 152)
        Me.lblLocalServer.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblLocalServer.Name = "lblLocalServer"
        Me.lblLocalServer.Size = New System.Drawing.Size(241, 16)
        Me.lblLocalServer.TabIndex = 4
        Me.lblLocalServer.Text = "Cartella installazione PosMaster"
        '
        'lblPC
        '
        Me.lblPC.BackColor = System.Drawing.Color.Transparent
        Me.lblPC.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblPC.ForeColor = System.Drawing.Color.Black
        Me.lblPC.Location = New System.Drawing.Point(16, 58)
        Me.lblPC.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPC.Name = "lblPC"
        Me.lblPC.Size = New System.Drawing.Size(564, 28)
        Me.lblPC.TabIndex = 0
        Me.lblPC.Text = "Dati PC"
        Me.lblPC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlTitolo
        '
        Me.pnlTitolo.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.pnlTitolo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlTitolo.Controls.Add(Me.lblTitolo)
        Me.pnlTitolo.Controls.Add(Me.picLogoDrariRo)
        Me.pnlTitolo.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTitolo.Location = New System.Drawing.Point(0, 0)
        Me.pnlTitolo.Name = "pnlTitolo"
        Me.pnlTitolo.Size = New System.Drawing.Size(1198, 50)
        Me.pnlTitolo.TabIndex = 21
        '
        'lblTitolo
        '
        Me.lblTitolo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitolo.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitolo.ForeColor = System.Drawing.Color.Black
        Me.lblTitolo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTitolo.Location = New System.Drawing.Point(54, 14)
        Me.lblTitolo.Name = "lblTitolo"
        Me.lblTitolo.Size = New System.Drawing.Size(1126, 23)
        Me.lblTitolo.TabIndex = 0
        Me.lblTitolo.Text = "PM Sync - Configuration"
        Me.lblTitolo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'picLogoDrariRo
        '
        Me.picLogoDrariRo.BackColor = System.Drawing.Color.Transparent
        Me.picLogoDrariRo.BackgroundImage = CType(resources.GetObject("picLogoDrariRo.BackgroundImage"), System.Drawing.Image)
        Me.picLogoDrariRo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.picLogoDrariRo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picLogoDrariRo.Dock = System.Windows.Forms.DockStyle.Left
        Me.picLogoDrariRo.ErrorImage = CType(resources.GetObject("picLogoDrariRo.ErrorImage"), System.Drawing.Image)
        Me.picLogoDrariRo.Location = New System.Drawing.Point(0, 0)
        Me.picLogoDrariRo.Name = "picLogoDrariRo"
        Me.picLogoDrariRo.Size = New System.Drawing.Size(44, 50)
        Me.picLogoDrariRo.TabIndex = 13
        Me.picLogoDrariRo.TabStop = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(15, 539)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(177, 16)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Remote SQL Server Name"
        '
        'txtRemoteServer
        '
        Me.txtRemoteServer.BackColor = System.Drawing.Color.LightYellow
        Me.txtRemoteServer.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRemoteServer.Location = New System.Drawing.Point(16, 558)
        Me.txtRemoteServer.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtRemoteServer.MaxLength = 45
        Me.txtRemoteServer.Name = "txtRemoteServer"
        Me.txtRemoteServer.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtRemoteServer.ReadOnly = True
        Me.txtRemoteServer.Size = New System.Drawing.Size(564, 27)
        Me.txtRemoteServer.TabIndex = 13
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(15, 589)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(37, 16)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "User"
        '
        'txtRemoteUser
        '
        Me.txtRemoteUser.BackColor = System.Drawing.Color.LightYellow
        Me.txtRemoteUser.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRemoteUser.Location = New System.Drawing.Point(16, 608)
        Me.txtRemoteUser.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtRemoteUser.MaxLength = 45
        Me.txtRemoteUser.Name = "txtRemoteUser"
        Me.txtRemoteUser.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtRemoteUser.ReadOnly = True
        Me.txtRemoteUser.Size = New System.Drawing.Size(267, 27)
        Me.txtRemoteUser.TabIndex = 15
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(292, 589)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(70, 16)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Password"
        '
        'txtRemotePassword
        '
        Me.txtRemotePassword.BackColor = System.Drawing.Color.LightYellow
        Me.txtRemotePassword.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRemotePassword.Location = New System.Drawing.Point(294, 608)
        Me.txtRemotePassword.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtRemotePassword.MaxLength = 45
        Me.txtRemotePassword.Name = "txtRemotePassword"
        Me.txtRemotePassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtRemotePassword.ReadOnly = True
        Me.txtRemotePassword.Size = New System.Drawing.Size(286, 27)
        Me.txtRemotePassword.TabIndex = 17
        Me.txtRemotePassword.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(15, 484)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(130, 16)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Server DataBase"
        '
        'txtRemoteDatabase
        '
        Me.txtRemoteDatabase.BackColor = System.Drawing.Color.White
        Me.txtRemoteDatabase.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRemoteDatabase.Location = New System.Drawing.Point(16, 503)
        Me.txtRemoteDatabase.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtRemoteDatabase.MaxLength = 45
        Me.txtRemoteDatabase.Name = "txtRemoteDatabase"
        Me.txtRemoteDatabase.Size = New System.Drawing.Size(437, 27)
        Me.txtRemoteDatabase.TabIndex = 11
        Me.txtRemoteDatabase.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnsalva
        '
        Me.btnsalva.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnsalva.BackColor = System.Drawing.Color.Navy
        Me.btnsalva.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnsalva.FlatAppearance.BorderSize = 0
        Me.btnsalva.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnsalva.Font = New System.Drawing.Font("Segoe UI Semibold", 9.25!, System.Drawing.FontStyle.Bold)
        Me.btnsalva.ForeColor = System.Drawing.Color.White
        Me.btnsalva.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnsalva.Location = New System.Drawing.Point(740, 695)
        Me.btnsalva.Name = "btnsalva"
        Me.btnsalva.Size = New System.Drawing.Size(140, 40)
        Me.btnsalva.TabIndex = 18
        Me.btnsalva.Text = "&SALVA"
        Me.btnsalva.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnsalva.UseVisualStyleBackColor = False
        '
        'btnAnnulla
        '
        Me.btnAnnulla.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnAnnulla.BackColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnAnnulla.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAnnulla.FlatAppearance.BorderSize = 0
        Me.btnAnnulla.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAnnulla.Font = New System.Drawing.Font("Segoe UI Semibold", 9.25!, System.Drawing.FontStyle.Bold)
        Me.btnAnnulla.ForeColor = System.Drawing.Color.White
        Me.btnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAnnulla.Location = New System.Drawing.Point(594, 695)
        Me.btnAnnulla.Name = "btnAnnulla"
        Me.btnAnnulla.Size = New System.Drawing.Size(135, 40)
        Me.btnAnnulla.TabIndex = 19
        Me.btnAnnulla.Text = "&ANNULLA"
        Me.btnAnnulla.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.btnAnnulla.UseVisualStyleBackColor = False
        '
        'cmbTipoSync
        '
        Me.cmbTipoSync.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoSync.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTipoSync.FormattingEnabled = True
        Me.cmbTipoSync.Items.AddRange(New Object() {"PosMaster", "RistoQuick", "PosBy", "PosMasterSQL"})
        Me.cmbTipoSync.Location = New System.Drawing.Point(16, 115)
        Me.cmbTipoSync.Name = "cmbTipoSync"
        Me.cmbTipoSync.Size = New System.Drawing.Size(271, 26)
        Me.cmbTipoSync.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(13, 95)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(140, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Tipo Importazione"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(292, 95)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(163, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Codice Punto Vendita"
        '
        'txtKeyPos
        '
        Me.txtKeyPos.BackColor = System.Drawing.Color.White
        Me.txtKeyPos.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKeyPos.Location = New System.Drawing.Point(295, 115)
        Me.txtKeyPos.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtKeyPos.MaxLength = 100
        Me.txtKeyPos.Name = "txtKeyPos"
        Me.txtKeyPos.Size = New System.Drawing.Size(285, 27)
        Me.txtKeyPos.TabIndex = 3
        Me.txtKeyPos.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnSelezionaPM
        '
        Me.btnSelezionaPM.BackColor = System.Drawing.Color.Navy
        Me.btnSelezionaPM.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSelezionaPM.FlatAppearance.BorderSize = 0
        Me.btnSelezionaPM.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelezionaPM.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnSelezionaPM.ForeColor = System.Drawing.Color.White
        Me.btnSelezionaPM.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSelezionaPM.Location = New System.Drawing.Point(545, 165)
        Me.btnSelezionaPM.Name = "btnSelezionaPM"
        Me.btnSelezionaPM.Size = New System.Drawing.Size(35, 33)
        Me.btnSelezionaPM.TabIndex = 6
        Me.btnSelezionaPM.Text = "..."
        Me.btnSelezionaPM.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSelezionaPM.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(15, 208)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(234, 16)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "File DB Training (PreView.mdb)"
        '
        'txtFileTraining
        '
        Me.txtFileTraining.BackColor = System.Drawing.Color.White
        Me.txtFileTraining.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFileTraining.Location = New System.Drawing.Point(16, 226)
        Me.txtFileTraining.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtFileTraining.MaxLength = 45
        Me.txtFileTraining.Name = "txtFileTraining"
        Me.txtFileTraining.Size = New System.Drawing.Size(522, 27)
        Me.txtFileTraining.TabIndex = 8
        '
        'btnSelezionaTraining
        '
        Me.btnSelezionaTraining.BackColor = System.Drawing.Color.Navy
        Me.btnSelezionaTraining.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSelezionaTraining.FlatAppearance.BorderSize = 0
        Me.btnSelezionaTraining.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelezionaTraining.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnSelezionaTraining.ForeColor = System.Drawing.Color.White
        Me.btnSelezionaTraining.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSelezionaTraining.Location = New System.Drawing.Point(545, 220)
        Me.btnSelezionaTraining.Name = "btnSelezionaTraining"
        Me.btnSelezionaTraining.Size = New System.Drawing.Size(35, 33)
        Me.btnSelezionaTraining.TabIndex = 9
        Me.btnSelezionaTraining.Text = "..."
        Me.btnSelezionaTraining.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSelezionaTraining.UseVisualStyleBackColor = False
        '
        'btnSvuotaDB
        '
        Me.btnSvuotaDB.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnSvuotaDB.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnSvuotaDB.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSvuotaDB.FlatAppearance.BorderSize = 0
        Me.btnSvuotaDB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSvuotaDB.Font = New System.Drawing.Font("Segoe UI Semibold", 9.25!, System.Drawing.FontStyle.Bold)
        Me.btnSvuotaDB.ForeColor = System.Drawing.Color.White
        Me.btnSvuotaDB.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSvuotaDB.Location = New System.Drawing.Point(316, 695)
        Me.btnSvuotaDB.Name = "btnSvuotaDB"
        Me.btnSvuotaDB.Size = New System.Drawing.Size(121, 40)
        Me.btnSvuotaDB.TabIndex = 20
        Me.btnSvuotaDB.Text = "&SVUOTA DB"
        Me.btnSvuotaDB.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.btnSvuotaDB.UseVisualStyleBackColor = False
        Me.btnSvuotaDB.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(457, 484)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(124, 16)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Server Versione"
        '
        'cmbVersione
        '
        Me.cmbVersione.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVersione.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbVersione.FormattingEnabled = True
        Me.cmbVersione.Items.AddRange(New Object() {"", "SR-TON", "SR-KAM", "SR-NET"})
        Me.cmbVersione.Location = New System.Drawing.Point(460, 504)
        Me.cmbVersione.Name = "cmbVersione"
        Me.cmbVersione.Size = New System.Drawing.Size(120, 26)
        Me.cmbVersione.TabIndex = 1
        '
        'btnTestConnessione
        '
        Me.btnTestConnessione.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnTestConnessione.BackColor = System.Drawing.Color.DarkGreen
        Me.btnTestConnessione.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnTestConnessione.FlatAppearance.BorderSize = 0
        Me.btnTestConnessione.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTestConnessione.Font = New System.Drawing.Font("Segoe UI Semibold", 9.25!, System.Drawing.FontStyle.Bold)
        Me.btnTestConnessione.ForeColor = System.Drawing.Color.White
        Me.btnTestConnessione.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnTestConnessione.Location = New System.Drawing.Point(448, 695)
        Me.btnTestConnessione.Name = "btnTestConnessione"
        Me.btnTestConnessione.Size = New System.Drawing.Size(135, 40)
        Me.btnTestConnessione.TabIndex = 19
        Me.btnTestConnessione.Text = "&TEST SERVER"
        Me.btnTestConnessione.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.btnTestConnessione.UseVisualStyleBackColor = False
        '
        'txtPosByServer
        '
        Me.txtPosByServer.BackColor = System.Drawing.Color.White
        Me.txtPosByServer.Enabled = False
        Me.txtPosByServer.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPosByServer.Location = New System.Drawing.Point(16, 295)
        Me.txtPosByServer.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtPosByServer.MaxLength = 45
        Me.txtPosByServer.Name = "txtPosByServer"
        Me.txtPosByServer.Size = New System.Drawing.Size(564, 27)
        Me.txtPosByServer.TabIndex = 13
        '
        'txtPosByUser
        '
        Me.txtPosByUser.BackColor = System.Drawing.Color.White
        Me.txtPosByUser.Enabled = False
        Me.txtPosByUser.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPosByUser.Location = New System.Drawing.Point(16, 413)
        Me.txtPosByUser.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtPosByUser.MaxLength = 45
        Me.txtPosByUser.Name = "txtPosByUser"
        Me.txtPosByUser.Size = New System.Drawing.Size(267, 27)
        Me.txtPosByUser.TabIndex = 15
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(292, 394)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(114, 16)
        Me.Label10.TabIndex = 16
        Me.Label10.Text = "PosBy Password"
        '
        'txtPosByPassword
        '
        Me.txtPosByPassword.BackColor = System.Drawing.Color.White
        Me.txtPosByPassword.Enabled = False
        Me.txtPosByPassword.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPosByPassword.Location = New System.Drawing.Point(294, 413)
        Me.txtPosByPassword.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtPosByPassword.MaxLength = 45
        Me.txtPosByPassword.Name = "txtPosByPassword"
        Me.txtPosByPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPosByPassword.Size = New System.Drawing.Size(286, 27)
        Me.txtPosByPassword.TabIndex = 17
        Me.txtPosByPassword.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(15, 335)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(130, 16)
        Me.Label11.TabIndex = 10
        Me.Label11.Text = "PosBy DabaBase"
        '
        'txtPosByDataBase
        '
        Me.txtPosByDataBase.BackColor = System.Drawing.Color.White
        Me.txtPosByDataBase.Enabled = False
        Me.txtPosByDataBase.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPosByDataBase.Location = New System.Drawing.Point(16, 354)
        Me.txtPosByDataBase.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtPosByDataBase.MaxLength = 45
        Me.txtPosByDataBase.Name = "txtPosByDataBase"
        Me.txtPosByDataBase.Size = New System.Drawing.Size(566, 27)
        Me.txtPosByDataBase.TabIndex = 11
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(15, 394)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(81, 16)
        Me.Label12.TabIndex = 14
        Me.Label12.Text = "PosBy User"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(15, 276)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(183, 16)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "PosBy SQL Server Name"
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold)
        Me.Label13.ForeColor = System.Drawing.Color.Black
        Me.Label13.Location = New System.Drawing.Point(612, 58)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(574, 28)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Dati Report Email"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtOrarioInvio
        '
        Me.txtOrarioInvio.Font = New System.Drawing.Font("Verdana", 11.75!, System.Drawing.FontStyle.Bold)
        Me.txtOrarioInvio.Location = New System.Drawing.Point(609, 171)
        Me.txtOrarioInvio.Mask = "00:00"
        Me.txtOrarioInvio.Name = "txtOrarioInvio"
        Me.txtOrarioInvio.Size = New System.Drawing.Size(147, 27)
        Me.txtOrarioInvio.TabIndex = 22
        Me.txtOrarioInvio.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtOrarioInvio.ValidatingType = GetType(Date)
        '
        'lblOraInvio
        '
        Me.lblOraInvio.AutoSize = True
        Me.lblOraInvio.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOraInvio.Location = New System.Drawing.Point(609, 152)
        Me.lblOraInvio.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOraInvio.Name = "lblOraInvio"
        Me.lblOraInvio.Size = New System.Drawing.Size(94, 16)
        Me.lblOraInvio.TabIndex = 0
        Me.lblOraInvio.Text = "Orario Invio"
        '
        'lblTipologiaReport
        '
        Me.lblTipologiaReport.AutoSize = True
        Me.lblTipologiaReport.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipologiaReport.Location = New System.Drawing.Point(760, 152)
        Me.lblTipologiaReport.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTipologiaReport.Name = "lblTipologiaReport"
        Me.lblTipologiaReport.Size = New System.Drawing.Size(90, 16)
        Me.lblTipologiaReport.TabIndex = 0
        Me.lblTipologiaReport.Text = "Tipo Report"
        '
        'cmbTipoRepot
        '
        Me.cmbTipoRepot.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoRepot.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTipoRepot.FormattingEnabled = True
        Me.cmbTipoRepot.Items.AddRange(New Object() {"", "1 Giorno Prima", "2 Giorni Prima", "3 Giorni Prima"})
        Me.cmbTipoRepot.Location = New System.Drawing.Point(763, 171)
        Me.cmbTipoRepot.Name = "cmbTipoRepot"
        Me.cmbTipoRepot.Size = New System.Drawing.Size(173, 26)
        Me.cmbTipoRepot.TabIndex = 1
        '
        'lblGiorniSettimana
        '
        Me.lblGiorniSettimana.AutoSize = True
        Me.lblGiorniSettimana.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGiorniSettimana.Location = New System.Drawing.Point(609, 210)
        Me.lblGiorniSettimana.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblGiorniSettimana.Name = "lblGiorniSettimana"
        Me.lblGiorniSettimana.Size = New System.Drawing.Size(102, 16)
        Me.lblGiorniSettimana.TabIndex = 0
        Me.lblGiorniSettimana.Text = "Giorni Report"
        '
        'chkLunedi
        '
        Me.chkLunedi.AutoSize = True
        Me.chkLunedi.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLunedi.Location = New System.Drawing.Point(612, 232)
        Me.chkLunedi.Name = "chkLunedi"
        Me.chkLunedi.Size = New System.Drawing.Size(69, 21)
        Me.chkLunedi.TabIndex = 23
        Me.chkLunedi.Text = "Lunedì"
        Me.chkLunedi.UseVisualStyleBackColor = True
        '
        'chkMartedi
        '
        Me.chkMartedi.AutoSize = True
        Me.chkMartedi.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMartedi.Location = New System.Drawing.Point(687, 232)
        Me.chkMartedi.Name = "chkMartedi"
        Me.chkMartedi.Size = New System.Drawing.Size(75, 21)
        Me.chkMartedi.TabIndex = 23
        Me.chkMartedi.Text = "Martedì"
        Me.chkMartedi.UseVisualStyleBackColor = True
        '
        'chkMercoledi
        '
        Me.chkMercoledi.AutoSize = True
        Me.chkMercoledi.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMercoledi.Location = New System.Drawing.Point(768, 232)
        Me.chkMercoledi.Name = "chkMercoledi"
        Me.chkMercoledi.Size = New System.Drawing.Size(88, 21)
        Me.chkMercoledi.TabIndex = 23
        Me.chkMercoledi.Text = "Mercoledì"
        Me.chkMercoledi.UseVisualStyleBackColor = True
        '
        'chkGiovedi
        '
        Me.chkGiovedi.AutoSize = True
        Me.chkGiovedi.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkGiovedi.Location = New System.Drawing.Point(862, 232)
        Me.chkGiovedi.Name = "chkGiovedi"
        Me.chkGiovedi.Size = New System.Drawing.Size(74, 21)
        Me.chkGiovedi.TabIndex = 23
        Me.chkGiovedi.Text = "Giovedì"
        Me.chkGiovedi.UseVisualStyleBackColor = True
        '
        'chkVenerdi
        '
        Me.chkVenerdi.AutoSize = True
        Me.chkVenerdi.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkVenerdi.Location = New System.Drawing.Point(942, 232)
        Me.chkVenerdi.Name = "chkVenerdi"
        Me.chkVenerdi.Size = New System.Drawing.Size(74, 21)
        Me.chkVenerdi.TabIndex = 23
        Me.chkVenerdi.Text = "Venerdì"
        Me.chkVenerdi.UseVisualStyleBackColor = True
        '
        'chkSabato
        '
        Me.chkSabato.AutoSize = True
        Me.chkSabato.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSabato.Location = New System.Drawing.Point(1022, 232)
        Me.chkSabato.Name = "chkSabato"
        Me.chkSabato.Size = New System.Drawing.Size(69, 21)
        Me.chkSabato.TabIndex = 23
        Me.chkSabato.Text = "Sabato"
        Me.chkSabato.UseVisualStyleBackColor = True
        '
        'chkDomenica
        '
        Me.chkDomenica.AutoSize = True
        Me.chkDomenica.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDomenica.Location = New System.Drawing.Point(1097, 232)
        Me.chkDomenica.Name = "chkDomenica"
        Me.chkDomenica.Size = New System.Drawing.Size(89, 21)
        Me.chkDomenica.TabIndex = 23
        Me.chkDomenica.Text = "Domenica"
        Me.chkDomenica.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(606, 95)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(97, 16)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Invio Report"
        '
        'cmbInviaReport
        '
        Me.cmbInviaReport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInviaReport.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbInviaReport.FormattingEnabled = True
        Me.cmbInviaReport.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbInviaReport.Location = New System.Drawing.Point(609, 115)
        Me.cmbInviaReport.Name = "cmbInviaReport"
        Me.cmbInviaReport.Size = New System.Drawing.Size(147, 26)
        Me.cmbInviaReport.TabIndex = 1
        '
        'lblEmailInvio
        '
        Me.lblEmailInvio.AutoSize = True
        Me.lblEmailInvio.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmailInvio.Location = New System.Drawing.Point(760, 94)
        Me.lblEmailInvio.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblEmailInvio.Name = "lblEmailInvio"
        Me.lblEmailInvio.Size = New System.Drawing.Size(141, 16)
        Me.lblEmailInvio.TabIndex = 2
        Me.lblEmailInvio.Text = "Email Invio Report"
        '
        'txtEmailInvio
        '
        Me.txtEmailInvio.BackColor = System.Drawing.Color.White
        Me.txtEmailInvio.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEmailInvio.Location = New System.Drawing.Point(763, 114)
        Me.txtEmailInvio.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtEmailInvio.MaxLength = 100
        Me.txtEmailInvio.Name = "txtEmailInvio"
        Me.txtEmailInvio.Size = New System.Drawing.Size(423, 27)
        Me.txtEmailInvio.TabIndex = 3
        Me.txtEmailInvio.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chkImportOperatori
        '
        Me.chkImportOperatori.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkImportOperatori.Location = New System.Drawing.Point(16, 651)
        Me.chkImportOperatori.Name = "chkImportOperatori"
        Me.chkImportOperatori.Size = New System.Drawing.Size(267, 21)
        Me.chkImportOperatori.TabIndex = 24
        Me.chkImportOperatori.Text = "Import Operatori Globale"
        Me.chkImportOperatori.UseVisualStyleBackColor = True
        '
        'frmMSQLConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1198, 745)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkImportOperatori)
        Me.Controls.Add(Me.chkDomenica)
        Me.Controls.Add(Me.chkSabato)
        Me.Controls.Add(Me.chkVenerdi)
        Me.Controls.Add(Me.chkMercoledi)
        Me.Controls.Add(Me.chkGiovedi)
        Me.Controls.Add(Me.chkMartedi)
        Me.Controls.Add(Me.chkLunedi)
        Me.Controls.Add(Me.txtOrarioInvio)
        Me.Controls.Add(Me.btnSvuotaDB)
        Me.Controls.Add(Me.cmbInviaReport)
        Me.Controls.Add(Me.cmbTipoRepot)
        Me.Controls.Add(Me.cmbVersione)
        Me.Controls.Add(Me.cmbTipoSync)
        Me.Controls.Add(Me.btnSelezionaTraining)
        Me.Controls.Add(Me.btnSelezionaPM)
        Me.Controls.Add(Me.btnsalva)
        Me.Controls.Add(Me.btnTestConnessione)
        Me.Controls.Add(Me.btnAnnulla)
        Me.Controls.Add(Me.pnlTitolo)
        Me.Controls.Add(Me.txtPosByDataBase)
        Me.Controls.Add(Me.txtRemoteDatabase)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtPosByPassword)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtRemotePassword)
        Me.Controls.Add(Me.txtPosByUser)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtRemoteUser)
        Me.Controls.Add(Me.txtEmailInvio)
        Me.Controls.Add(Me.lblEmailInvio)
        Me.Controls.Add(Me.txtKeyPos)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtPosByServer)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtRemoteServer)
        Me.Controls.Add(Me.txtFileTraining)
        Me.Controls.Add(Me.txtPathApp)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.lblGiorniSettimana)
        Me.Controls.Add(Me.lblTipologiaReport)
        Me.Controls.Add(Me.lblPC)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblOraInvio)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblLocalServer)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMSQLConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.pnlTitolo.ResumeLayout(False)
        CType(Me.picLogoDrariRo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtPathApp As System.Windows.Forms.TextBox
    Friend WithEvents lblLocalServer As System.Windows.Forms.Label
    Friend WithEvents lblPC As System.Windows.Forms.Label
    Friend WithEvents pnlTitolo As System.Windows.Forms.Panel
    Friend WithEvents lblTitolo As System.Windows.Forms.Label
    Friend WithEvents picLogoDrariRo As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtRemoteServer As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtRemoteUser As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtRemotePassword As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtRemoteDatabase As System.Windows.Forms.TextBox
    Friend WithEvents btnsalva As System.Windows.Forms.Button
    Friend WithEvents btnAnnulla As System.Windows.Forms.Button
    Friend WithEvents cmbTipoSync As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtKeyPos As System.Windows.Forms.TextBox
    Friend WithEvents btnSelezionaPM As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtFileTraining As System.Windows.Forms.TextBox
    Friend WithEvents btnSelezionaTraining As System.Windows.Forms.Button
    Friend WithEvents btnSvuotaDB As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbVersione As System.Windows.Forms.ComboBox
    Friend WithEvents btnTestConnessione As System.Windows.Forms.Button
    Friend WithEvents txtPosByServer As System.Windows.Forms.TextBox
    Friend WithEvents txtPosByUser As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtPosByPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtPosByDataBase As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtOrarioInvio As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblOraInvio As System.Windows.Forms.Label
    Friend WithEvents lblTipologiaReport As System.Windows.Forms.Label
    Friend WithEvents cmbTipoRepot As System.Windows.Forms.ComboBox
    Friend WithEvents lblGiorniSettimana As System.Windows.Forms.Label
    Friend WithEvents chkLunedi As System.Windows.Forms.CheckBox
    Friend WithEvents chkMartedi As System.Windows.Forms.CheckBox
    Friend WithEvents chkMercoledi As System.Windows.Forms.CheckBox
    Friend WithEvents chkGiovedi As System.Windows.Forms.CheckBox
    Friend WithEvents chkVenerdi As System.Windows.Forms.CheckBox
    Friend WithEvents chkSabato As System.Windows.Forms.CheckBox
    Friend WithEvents chkDomenica As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents cmbInviaReport As System.Windows.Forms.ComboBox
    Friend WithEvents lblEmailInvio As System.Windows.Forms.Label
    Friend WithEvents txtEmailInvio As System.Windows.Forms.TextBox
    Friend WithEvents chkImportOperatori As System.Windows.Forms.CheckBox
End Class
