<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmUtama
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmUtama))
        Me.BtTargetFolder = New System.Windows.Forms.Button
        Me.Label13 = New System.Windows.Forms.Label
        Me.TbTargetFolder = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.DTPHingga = New System.Windows.Forms.DateTimePicker
        Me.DTPDari = New System.Windows.Forms.DateTimePicker
        Me.BtGo = New System.Windows.Forms.Button
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.Label3 = New System.Windows.Forms.Label
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RenewTicketToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar
        Me.TbWebTimeout = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.CkJKSuffix = New System.Windows.Forms.CheckBox
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtTargetFolder
        '
        Me.BtTargetFolder.BackgroundImage = My.Resources.Resources.openfolderHS
        Me.BtTargetFolder.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.BtTargetFolder.Location = New System.Drawing.Point(511, 124)
        Me.BtTargetFolder.Name = "BtTargetFolder"
        Me.BtTargetFolder.Size = New System.Drawing.Size(28, 23)
        Me.BtTargetFolder.TabIndex = 6
        Me.BtTargetFolder.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label13.Location = New System.Drawing.Point(25, 130)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(93, 13)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "Download Folder :"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TbTargetFolder
        '
        Me.TbTargetFolder.BackColor = System.Drawing.SystemColors.Window
        Me.TbTargetFolder.Location = New System.Drawing.Point(124, 126)
        Me.TbTargetFolder.MaxLength = 255
        Me.TbTargetFolder.Name = "TbTargetFolder"
        Me.TbTargetFolder.Size = New System.Drawing.Size(381, 20)
        Me.TbTargetFolder.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(224, 158)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(26, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "To :"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(82, 158)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "From :"
        '
        'DTPHingga
        '
        Me.DTPHingga.CustomFormat = "yyyy/MM/dd"
        Me.DTPHingga.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTPHingga.Location = New System.Drawing.Point(253, 154)
        Me.DTPHingga.MaxDate = New Date(2020, 1, 1, 0, 0, 0, 0)
        Me.DTPHingga.MinDate = New Date(1980, 1, 1, 0, 0, 0, 0)
        Me.DTPHingga.Name = "DTPHingga"
        Me.DTPHingga.Size = New System.Drawing.Size(94, 20)
        Me.DTPHingga.TabIndex = 10
        '
        'DTPDari
        '
        Me.DTPDari.CustomFormat = "yyyy/MM/dd"
        Me.DTPDari.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTPDari.Location = New System.Drawing.Point(124, 154)
        Me.DTPDari.MaxDate = New Date(2020, 1, 1, 0, 0, 0, 0)
        Me.DTPDari.MinDate = New Date(1980, 1, 1, 0, 0, 0, 0)
        Me.DTPDari.Name = "DTPDari"
        Me.DTPDari.Size = New System.Drawing.Size(94, 20)
        Me.DTPDari.TabIndex = 8
        '
        'BtGo
        '
        Me.BtGo.Location = New System.Drawing.Point(123, 180)
        Me.BtGo.Name = "BtGo"
        Me.BtGo.Size = New System.Drawing.Size(95, 29)
        Me.BtGo.TabIndex = 11
        Me.BtGo.Text = "&Download"
        Me.BtGo.UseVisualStyleBackColor = True
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 43)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(530, 28)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Aplikasi ini digunakan untuk mendownload file data transaksi EOD dari website BEI " & _
            "dan mengkonversikannya menjadi file MSxxxxxx.TXT sebagai file yg siap dieksport k" & _
            "e MetaStock atau AmiBroker."
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(569, 24)
        Me.MenuStrip1.TabIndex = 53
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RenewTicketToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'RenewTicketToolStripMenuItem
        '
        Me.RenewTicketToolStripMenuItem.Name = "RenewTicketToolStripMenuItem"
        Me.RenewTicketToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.RenewTicketToolStripMenuItem.Text = "&Renew Ticket ..."
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.ExitToolStripMenuItem.Text = "&Exit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.AboutToolStripMenuItem.Text = "&About ..."
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressBar1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 235)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(569, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 54
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(452, 17)
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 16)
        '
        'TbWebTimeout
        '
        Me.TbWebTimeout.Location = New System.Drawing.Point(124, 100)
        Me.TbWebTimeout.MaxLength = 3
        Me.TbWebTimeout.Name = "TbWebTimeout"
        Me.TbWebTimeout.Size = New System.Drawing.Size(67, 20)
        Me.TbWebTimeout.TabIndex = 2
        Me.TbWebTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(23, 103)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(95, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Timeout (second) :"
        '
        'CkJKSuffix
        '
        Me.CkJKSuffix.AutoSize = True
        Me.CkJKSuffix.Location = New System.Drawing.Point(227, 103)
        Me.CkJKSuffix.Name = "CkJKSuffix"
        Me.CkJKSuffix.Size = New System.Drawing.Size(212, 17)
        Me.CkJKSuffix.TabIndex = 3
        Me.CkJKSuffix.Text = "Add .JK suffix (ex: ANTM.JK, PGAS.JK)"
        Me.CkJKSuffix.UseVisualStyleBackColor = True
        '
        'FrmUtama
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(569, 257)
        Me.Controls.Add(Me.CkJKSuffix)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TbWebTimeout)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.BtGo)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.BtTargetFolder)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.TbTargetFolder)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DTPHingga)
        Me.Controls.Add(Me.DTPDari)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmUtama"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NorvaFen BEI Downloader"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtTargetFolder As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TbTargetFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DTPHingga As System.Windows.Forms.DateTimePicker
    Friend WithEvents DTPDari As System.Windows.Forms.DateTimePicker
    Friend WithEvents BtGo As System.Windows.Forms.Button
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RenewTicketToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents TbWebTimeout As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CkJKSuffix As System.Windows.Forms.CheckBox

End Class
