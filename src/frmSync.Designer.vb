<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSync
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSync))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.niNetBar = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.mnuNetBar = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuGestione = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuStop = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuConfiguraServer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdatDB = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuChiudi = New System.Windows.Forms.ToolStripMenuItem()
        Me.tTimer = New System.Windows.Forms.Timer(Me.components)
        Me.dgLog = New System.Windows.Forms.DataGridView()
        Me.Ora = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Log = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IconLog = New System.Windows.Forms.DataGridViewImageColumn()
        Me.lblLog = New System.Windows.Forms.Label()
        Me.lblVersione = New System.Windows.Forms.LinkLabel()
        Me.pnlTitolo = New System.Windows.Forms.Panel()
        Me.picIconBlue = New System.Windows.Forms.PictureBox()
        Me.picIconRed = New System.Windows.Forms.PictureBox()
        Me.picIconGreen = New System.Windows.Forms.PictureBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.picLogoNetBar = New System.Windows.Forms.PictureBox()
        Me.lblTitolo = New System.Windows.Forms.Label()
        Me.lblTimeUpdate = New System.Windows.Forms.Label()
        Me.tTimerReport = New System.Windows.Forms.Timer(Me.components)
        Me.mnuNetBar.SuspendLayout()
        CType(Me.dgLog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTitolo.SuspendLayout()
        CType(Me.picIconBlue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picIconRed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picIconGreen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLogoNetBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'niNetBar
        '
        Me.niNetBar.ContextMenuStrip = Me.mnuNetBar
        Me.niNetBar.Icon = CType(resources.GetObject("niNetBar.Icon"), System.Drawing.Icon)
        Me.niNetBar.Text = "NetFood - Copyright Contoso Software"
        Me.niNetBar.Visible = True
        '
        'mnuNetBar
        '
        Me.mnuNetBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuGestione, Me.ToolStripSeparator1, Me.mnuStop, Me.ToolStripSeparator2, Me.mnuConfiguraServer, Me.mnuUpdatDB, Me.ToolStripMenuItem1, Me.mnuChiudi})
        Me.mnuNetBar.Name = "mnuNetBar"
        Me.mnuNetBar.Size = New System.Drawing.Size(189, 132)
        '
        'mnuGestione
        '
        Me.mnuGestione.Image = CType(resources.GetObject("mnuGestione.Image"), System.Drawing.Image)
        Me.mnuGestione.Name = "mnuGestione"
        Me.mnuGestione.Size = New System.Drawing.Size(188, 22)
        Me.mnuGestione.Text = "&Administration"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(185, 6)
        '
        'mnuStop
        '
        Me.mnuStop.Image = CType(resources.GetObject("mnuStop.Image"), System.Drawing.Image)
        Me.mnuStop.Name = "mnuStop"
        Me.mnuStop.Size = New System.Drawing.Size(188, 22)
        Me.mnuStop.Text = "&Stop Service"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(185, 6)
        '
        'mnuConfiguraServer
        '
        Me.mnuConfiguraServer.Image = CType(resources.GetObject("mnuConfiguraServer.Image"), System.Drawing.Image)
        Me.mnuConfiguraServer.Name = "mnuConfiguraServer"
        Me.mnuConfiguraServer.Size = New System.Drawing.Size(188, 22)
        Me.mnuConfiguraServer.Text = "&Configuration Service"
        '
        'mnuUpdatDB
        '
        Me.mnuUpdatDB.Image = CType(resources.GetObject("mnuUpdatDB.Image"), System.Drawing.Image)
        Me.mnuUpdatDB.Name = "mnuUpdatDB"
        Me.mnuUpdatDB.Size = New System.Drawing.Size(188, 22)
        Me.mnuUpdatDB.Text = "&Update Local DB"
        Me.mnuUpdatDB.Visible = False
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(185, 6)
        '
        'mnuChiudi
        '
        Me.mnuChiudi.Image = CType(resources.GetObject("mnuChiudi.Image"), System.Drawing.Image)
        Me.mnuChiudi.Name = "mnuChiudi"
        Me.mnuChiudi.Size = New System.Drawing.Size(188, 22)
        Me.mnuChiudi.Text = "C&lose Popup"
        '
        'tTimer
        '
        Me.tTimer.Interval = 5000
        '
        'dgLog
        '
        Me.dgLog.AllowUserToAddRows = False
        Me.dgLog.AllowUserToDeleteRows = False
        Me.dgLog.AllowUserToResizeColumns = False
        Me.dgLog.AllowUserToResizeRows = False
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.dgLog.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle3
        Me.dgLog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgLog.BackgroundColor = System.Drawing.Color.White
        Me.dgLog.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgLog.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.dgLog.ColumnHeadersHeight = 30
        Me.dgLog.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgLog.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Ora, Me.Log, Me.IconLog})
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.Navy
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgLog.DefaultCellStyle = DataGridViewCellStyle4
        Me.dgLog.GridColor = System.Drawing.Color.Silver
        Me.dgLog.Location = New System.Drawing.Point(12, 86)
        Me.dgLog.MultiSelect = False
        Me.dgLog.Name = "dgLog"
        Me.dgLog.ReadOnly = True
        Me.dgLog.RowHeadersVisible = False
        Me.dgLog.RowTemplate.Height = 48
        Me.dgLog.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgLog.ShowCellErrors = False
        Me.dgLog.ShowCellToolTips = False
        Me.dgLog.ShowEditingIcon = False
        Me.dgLog.ShowRowErrors = False
        Me.dgLog.Size = New System.Drawing.Size(994, 664)
        Me.dgLog.TabIndex = 5
        '
        'Ora
        '
        Me.Ora.HeaderText = "Time"
        Me.Ora.Name = "Ora"
        Me.Ora.ReadOnly = True
        Me.Ora.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Ora.Width = 120
        '
        'Log
        '
        Me.Log.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Log.HeaderText = "Log"
        Me.Log.Name = "Log"
        Me.Log.ReadOnly = True
        Me.Log.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'IconLog
        '
        Me.IconLog.HeaderText = ""
        Me.IconLog.Name = "IconLog"
        Me.IconLog.ReadOnly = True
        Me.IconLog.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.IconLog.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.IconLog.Width = 40
        '
        'lblLog
        '
        Me.lblLog.AutoSize = True
        Me.lblLog.BackColor = System.Drawing.Color.Transparent
        Me.lblLog.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblLog.ForeColor = System.Drawing.Color.Black
        Me.lblLog.Location = New System.Drawing.Point(12, 65)
        Me.lblLog.Name = "lblLog"
        Me.lblLog.Size = New System.Drawing.Size(129, 19)
        Me.lblLog.TabIndex = 6
        Me.lblLog.Text = "Log Applicazione:"
        Me.lblLog.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVersione
        '
        Me.lblVersione.ActiveLinkColor = System.Drawing.Color.White
        Me.lblVersione.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVersione.AutoSize = True
        Me.lblVersione.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblVersione.ForeColor = System.Drawing.Color.White
        Me.lblVersione.LinkColor = System.Drawing.Color.White
        Me.lblVersione.Location = New System.Drawing.Point(876, 19)
        Me.lblVersione.Name = "lblVersione"
        Me.lblVersione.Size = New System.Drawing.Size(81, 13)
        Me.lblVersione.TabIndex = 8
        Me.lblVersione.TabStop = True
        Me.lblVersione.Text = "Version 1.0.0.0"
        '
        'pnlTitolo
        '
        Me.pnlTitolo.BackColor = System.Drawing.Color.Navy
        Me.pnlTitolo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlTitolo.Controls.Add(Me.picIconBlue)
        Me.pnlTitolo.Controls.Add(Me.lblVersione)
        Me.pnlTitolo.Controls.Add(Me.picIconRed)
        Me.pnlTitolo.Controls.Add(Me.picIconGreen)
        Me.pnlTitolo.Controls.Add(Me.btnClose)
        Me.pnlTitolo.Controls.Add(Me.picLogoNetBar)
        Me.pnlTitolo.Controls.Add(Me.lblTitolo)
        Me.pnlTitolo.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTitolo.Location = New System.Drawing.Point(0, 0)
        Me.pnlTitolo.Name = "pnlTitolo"
        Me.pnlTitolo.Size = New System.Drawing.Size(1018, 50)
        Me.pnlTitolo.TabIndex = 29
        '
        'picIconBlue
        '
        Me.picIconBlue.BackColor = System.Drawing.Color.Transparent
        Me.picIconBlue.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.picIconBlue.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picIconBlue.Dock = System.Windows.Forms.DockStyle.Left
        Me.picIconBlue.Image = CType(resources.GetObject("picIconBlue.Image"), System.Drawing.Image)
        Me.picIconBlue.Location = New System.Drawing.Point(132, 0)
        Me.picIconBlue.Name = "picIconBlue"
        Me.picIconBlue.Size = New System.Drawing.Size(44, 50)
        Me.picIconBlue.TabIndex = 19
        Me.picIconBlue.TabStop = False
        Me.picIconBlue.Visible = False
        '
        'picIconRed
        '
        Me.picIconRed.BackColor = System.Drawing.Color.Transparent
        Me.picIconRed.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.picIconRed.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picIconRed.Dock = System.Windows.Forms.DockStyle.Left
        Me.picIconRed.Image = CType(resources.GetObject("picIconRed.Image"), System.Drawing.Image)
        Me.picIconRed.Location = New System.Drawing.Point(88, 0)
        Me.picIconRed.Name = "picIconRed"
        Me.picIconRed.Size = New System.Drawing.Size(44, 50)
        Me.picIconRed.TabIndex = 18
        Me.picIconRed.TabStop = False
        Me.picIconRed.Visible = False
        '
        'picIconGreen
        '
        Me.picIconGreen.BackColor = System.Drawing.Color.Transparent
        Me.picIconGreen.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.picIconGreen.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picIconGreen.Dock = System.Windows.Forms.DockStyle.Left
        Me.picIconGreen.Image = CType(resources.GetObject("picIconGreen.Image"), System.Drawing.Image)
        Me.picIconGreen.Location = New System.Drawing.Point(44, 0)
        Me.picIconGreen.Name = "picIconGreen"
        Me.picIconGreen.Size = New System.Drawing.Size(44, 50)
        Me.picIconGreen.TabIndex = 17
        Me.picIconGreen.TabStop = False
        Me.picIconGreen.Visible = False
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.Transparent
        Me.btnClose.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnClose.FlatAppearance.BorderSize = 0
        Me.btnClose.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.btnClose.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.Location = New System.Drawing.Point(968, 0)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(50, 50)
        Me.btnClose.TabIndex = 16
        Me.btnClose.TabStop = False
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'picLogoNetBar
        '
        Me.picLogoNetBar.BackColor = System.Drawing.Color.Transparent
        Me.picLogoNetBar.BackgroundImage = CType(resources.GetObject("picLogoNetBar.BackgroundImage"), System.Drawing.Image)
        Me.picLogoNetBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.picLogoNetBar.Cursor = System.Windows.Forms.Cursors.Default
        Me.picLogoNetBar.Dock = System.Windows.Forms.DockStyle.Left
        Me.picLogoNetBar.Location = New System.Drawing.Point(0, 0)
        Me.picLogoNetBar.Name = "picLogoNetBar"
        Me.picLogoNetBar.Size = New System.Drawing.Size(44, 50)
        Me.picLogoNetBar.TabIndex = 13
        Me.picLogoNetBar.TabStop = False
        '
        'lblTitolo
        '
        Me.lblTitolo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitolo.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitolo.ForeColor = System.Drawing.Color.White
        Me.lblTitolo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTitolo.Location = New System.Drawing.Point(54, 14)
        Me.lblTitolo.Name = "lblTitolo"
        Me.lblTitolo.Size = New System.Drawing.Size(952, 23)
        Me.lblTitolo.TabIndex = 0
        Me.lblTitolo.Text = "NetFoodSyncPM Service"
        Me.lblTitolo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTimeUpdate
        '
        Me.lblTimeUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTimeUpdate.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblTimeUpdate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblTimeUpdate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTimeUpdate.Location = New System.Drawing.Point(670, 66)
        Me.lblTimeUpdate.Name = "lblTimeUpdate"
        Me.lblTimeUpdate.Size = New System.Drawing.Size(336, 18)
        Me.lblTimeUpdate.TabIndex = 17
        Me.lblTimeUpdate.Text = "Last Update"
        Me.lblTimeUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tTimerReport
        '
        Me.tTimerReport.Interval = 60000
        '
        'frmSync
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1018, 762)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblTimeUpdate)
        Me.Controls.Add(Me.pnlTitolo)
        Me.Controls.Add(Me.dgLog)
        Me.Controls.Add(Me.lblLog)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSync"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.mnuNetBar.ResumeLayout(False)
        CType(Me.dgLog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTitolo.ResumeLayout(False)
        Me.pnlTitolo.PerformLayout()
        CType(Me.picIconBlue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picIconRed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picIconGreen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLogoNetBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents niNetBar As System.Windows.Forms.NotifyIcon
    Friend WithEvents mnuNetBar As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuGestione As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuChiudi As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuStop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuConfiguraServer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tTimer As System.Windows.Forms.Timer
    Friend WithEvents dgLog As System.Windows.Forms.DataGridView
    Friend WithEvents lblLog As System.Windows.Forms.Label
    Friend WithEvents lblVersione As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlTitolo As System.Windows.Forms.Panel
    Friend WithEvents lblTitolo As System.Windows.Forms.Label
    Friend WithEvents picLogoNetBar As System.Windows.Forms.PictureBox
    Friend WithEvents picIconRed As System.Windows.Forms.PictureBox
    Friend WithEvents picIconGreen As System.Windows.Forms.PictureBox
    Friend WithEvents lblTimeUpdate As System.Windows.Forms.Label
    Friend WithEvents Ora As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Log As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IconLog As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents mnuUpdatDB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents picIconBlue As System.Windows.Forms.PictureBox
    Friend WithEvents tTimerReport As System.Windows.Forms.Timer

End Class
