<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.ComboPorts = New System.Windows.Forms.ComboBox()
        Me.LabelPorts = New System.Windows.Forms.Label()
        Me.ButtonWrite = New System.Windows.Forms.Button()
        Me.ButtonErase = New System.Windows.Forms.Button()
        Me.ProgressDownload = New System.Windows.Forms.ProgressBar()
        Me.RichMessage = New System.Windows.Forms.RichTextBox()
        Me.MenuMain = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuPackage = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.LinkDownload = New System.Windows.Forms.LinkLabel()
        Me.PictureClear = New System.Windows.Forms.PictureBox()
        Me.PictureMenu = New System.Windows.Forms.PictureBox()
        Me.TimerNotifClear = New System.Windows.Forms.Timer(Me.components)
        Me.ButtonPorts = New System.Windows.Forms.Button()
        Me.RadioReader = New System.Windows.Forms.RadioButton()
        Me.RadioVCard = New System.Windows.Forms.RadioButton()
        Me.LabelFirmware = New System.Windows.Forms.Label()
        Me.MenuMain.SuspendLayout()
        CType(Me.PictureClear, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ComboPorts
        '
        Me.ComboPorts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPorts.FormattingEnabled = True
        Me.ComboPorts.Location = New System.Drawing.Point(70, 12)
        Me.ComboPorts.Name = "ComboPorts"
        Me.ComboPorts.Size = New System.Drawing.Size(133, 21)
        Me.ComboPorts.TabIndex = 1
        '
        'LabelPorts
        '
        Me.LabelPorts.AutoSize = True
        Me.LabelPorts.Location = New System.Drawing.Point(12, 15)
        Me.LabelPorts.Name = "LabelPorts"
        Me.LabelPorts.Size = New System.Drawing.Size(34, 13)
        Me.LabelPorts.TabIndex = 0
        Me.LabelPorts.Text = "Ports:"
        '
        'ButtonWrite
        '
        Me.ButtonWrite.Location = New System.Drawing.Point(71, 93)
        Me.ButtonWrite.Name = "ButtonWrite"
        Me.ButtonWrite.Size = New System.Drawing.Size(195, 23)
        Me.ButtonWrite.TabIndex = 7
        Me.ButtonWrite.Text = "Write"
        Me.ButtonWrite.UseVisualStyleBackColor = True
        '
        'ButtonErase
        '
        Me.ButtonErase.Location = New System.Drawing.Point(71, 41)
        Me.ButtonErase.Name = "ButtonErase"
        Me.ButtonErase.Size = New System.Drawing.Size(195, 23)
        Me.ButtonErase.TabIndex = 4
        Me.ButtonErase.Text = "Erase"
        Me.ButtonErase.UseVisualStyleBackColor = True
        '
        'ProgressDownload
        '
        Me.ProgressDownload.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressDownload.Location = New System.Drawing.Point(0, 158)
        Me.ProgressDownload.Name = "ProgressDownload"
        Me.ProgressDownload.Size = New System.Drawing.Size(307, 3)
        Me.ProgressDownload.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressDownload.TabIndex = 6
        Me.ProgressDownload.Visible = False
        '
        'RichMessage
        '
        Me.RichMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichMessage.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RichMessage.Location = New System.Drawing.Point(0, 143)
        Me.RichMessage.Name = "RichMessage"
        Me.RichMessage.ReadOnly = True
        Me.RichMessage.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.RichMessage.Size = New System.Drawing.Size(307, 15)
        Me.RichMessage.TabIndex = 10
        Me.RichMessage.TabStop = False
        Me.RichMessage.Text = "Message"
        Me.RichMessage.Visible = False
        '
        'MenuMain
        '
        Me.MenuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuPackage, Me.MenuUpdate, Me.ToolStripMenuItem1, Me.MenuAbout, Me.ToolStripMenuItem2, Me.MenuExit})
        Me.MenuMain.Name = "MenuMain"
        Me.MenuMain.Size = New System.Drawing.Size(176, 104)
        '
        'MenuPackage
        '
        Me.MenuPackage.Name = "MenuPackage"
        Me.MenuPackage.Size = New System.Drawing.Size(175, 22)
        Me.MenuPackage.Text = "Download package"
        '
        'MenuUpdate
        '
        Me.MenuUpdate.Name = "MenuUpdate"
        Me.MenuUpdate.Size = New System.Drawing.Size(175, 22)
        Me.MenuUpdate.Text = "Check for update"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(172, 6)
        '
        'MenuAbout
        '
        Me.MenuAbout.Name = "MenuAbout"
        Me.MenuAbout.Size = New System.Drawing.Size(175, 22)
        Me.MenuAbout.Text = "About"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(172, 6)
        '
        'MenuExit
        '
        Me.MenuExit.Name = "MenuExit"
        Me.MenuExit.Size = New System.Drawing.Size(175, 22)
        Me.MenuExit.Text = "Exit"
        '
        'LinkDownload
        '
        Me.LinkDownload.ActiveLinkColor = System.Drawing.Color.RoyalBlue
        Me.LinkDownload.AutoSize = True
        Me.LinkDownload.LinkColor = System.Drawing.Color.RoyalBlue
        Me.LinkDownload.Location = New System.Drawing.Point(239, 124)
        Me.LinkDownload.Name = "LinkDownload"
        Me.LinkDownload.Size = New System.Drawing.Size(29, 13)
        Me.LinkDownload.TabIndex = 11
        Me.LinkDownload.Text = "Multi"
        Me.LinkDownload.Visible = False
        '
        'PictureClear
        '
        Me.PictureClear.Image = CType(resources.GetObject("PictureClear.Image"), System.Drawing.Image)
        Me.PictureClear.Location = New System.Drawing.Point(291, 124)
        Me.PictureClear.Name = "PictureClear"
        Me.PictureClear.Size = New System.Drawing.Size(13, 13)
        Me.PictureClear.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureClear.TabIndex = 14
        Me.PictureClear.TabStop = False
        Me.PictureClear.Visible = False
        '
        'PictureMenu
        '
        Me.PictureMenu.Image = CType(resources.GetObject("PictureMenu.Image"), System.Drawing.Image)
        Me.PictureMenu.Location = New System.Drawing.Point(272, 12)
        Me.PictureMenu.Name = "PictureMenu"
        Me.PictureMenu.Size = New System.Drawing.Size(32, 16)
        Me.PictureMenu.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureMenu.TabIndex = 13
        Me.PictureMenu.TabStop = False
        '
        'TimerNotifClear
        '
        Me.TimerNotifClear.Interval = 3000
        '
        'ButtonPorts
        '
        Me.ButtonPorts.Location = New System.Drawing.Point(209, 12)
        Me.ButtonPorts.Name = "ButtonPorts"
        Me.ButtonPorts.Size = New System.Drawing.Size(57, 23)
        Me.ButtonPorts.TabIndex = 2
        Me.ButtonPorts.Text = "Refresh"
        Me.ButtonPorts.UseVisualStyleBackColor = True
        '
        'RadioReader
        '
        Me.RadioReader.AutoSize = True
        Me.RadioReader.Location = New System.Drawing.Point(71, 70)
        Me.RadioReader.Name = "RadioReader"
        Me.RadioReader.Size = New System.Drawing.Size(86, 17)
        Me.RadioReader.TabIndex = 5
        Me.RadioReader.TabStop = True
        Me.RadioReader.Text = "Bellelix Reader"
        Me.RadioReader.UseVisualStyleBackColor = True
        '
        'RadioVCard
        '
        Me.RadioVCard.AutoSize = True
        Me.RadioVCard.Location = New System.Drawing.Point(183, 70)
        Me.RadioVCard.Name = "RadioVCard"
        Me.RadioVCard.Size = New System.Drawing.Size(83, 17)
        Me.RadioVCard.TabIndex = 6
        Me.RadioVCard.TabStop = True
        Me.RadioVCard.Text = "Bellelix V-Card"
        Me.RadioVCard.UseVisualStyleBackColor = True
        '
        'LabelFirmware
        '
        Me.LabelFirmware.AutoSize = True
        Me.LabelFirmware.Location = New System.Drawing.Point(13, 46)
        Me.LabelFirmware.Name = "LabelFirmware"
        Me.LabelFirmware.Size = New System.Drawing.Size(52, 13)
        Me.LabelFirmware.TabIndex = 3
        Me.LabelFirmware.Text = "Firmware:"
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(307, 161)
        Me.Controls.Add(Me.LabelFirmware)
        Me.Controls.Add(Me.RadioVCard)
        Me.Controls.Add(Me.RadioReader)
        Me.Controls.Add(Me.ButtonPorts)
        Me.Controls.Add(Me.LinkDownload)
        Me.Controls.Add(Me.PictureClear)
        Me.Controls.Add(Me.PictureMenu)
        Me.Controls.Add(Me.RichMessage)
        Me.Controls.Add(Me.ProgressDownload)
        Me.Controls.Add(Me.ButtonErase)
        Me.Controls.Add(Me.ButtonWrite)
        Me.Controls.Add(Me.LabelPorts)
        Me.Controls.Add(Me.ComboPorts)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "RenvaLin"
        Me.MenuMain.ResumeLayout(False)
        CType(Me.PictureClear, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureMenu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ComboPorts As ComboBox
    Friend WithEvents LabelPorts As Label
    Friend WithEvents ButtonWrite As Button
    Friend WithEvents ButtonErase As Button
    Friend WithEvents ProgressDownload As ProgressBar
    Friend WithEvents RichMessage As RichTextBox
    Friend WithEvents MenuMain As ContextMenuStrip
    Friend WithEvents MenuPackage As ToolStripMenuItem
    Friend WithEvents MenuUpdate As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents MenuAbout As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Friend WithEvents MenuExit As ToolStripMenuItem
    Friend WithEvents PictureMenu As PictureBox
    Friend WithEvents PictureClear As PictureBox
    Public LinkDownload As LinkLabel
    Friend WithEvents TimerNotifClear As Timer
    Friend WithEvents ButtonPorts As Button
    Friend WithEvents RadioReader As RadioButton
    Friend WithEvents RadioVCard As RadioButton
    Friend WithEvents LabelFirmware As Label
End Class
