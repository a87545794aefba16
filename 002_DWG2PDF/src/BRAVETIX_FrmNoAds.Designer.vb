<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BRAVETIX_FrmNoAds
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BRAVETIX_FrmNoAds))
        Me.rdoAddTuFuLast = New System.Windows.Forms.RadioButton()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.chkAddTuFu = New System.Windows.Forms.CheckBox()
        Me.chkIsKeepDir = New System.Windows.Forms.CheckBox()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.txtPrintOutPath = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbPlotConfigNames = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkAutoSeparate = New System.Windows.Forms.CheckBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.cmbAppointTuFu = New System.Windows.Forms.ComboBox()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.txtAutoSaveDir = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkIsReplaceShx = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbPlotStyleSheet = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.LinkLabel5 = New System.Windows.Forms.LinkLabel()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.LinkLabel4 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel3 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel6 = New System.Windows.Forms.LinkLabel()
        Me.UC_Set1 = New AppRole.UC_Set()
        Me.LinkLabel7 = New System.Windows.Forms.LinkLabel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lbxDwgs = New System.Windows.Forms.ListView()
        Me.chkAllLayout = New System.Windows.Forms.CheckBox()
        Me.labTitle = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'rdoAddTuFuLast
        '
        Me.rdoAddTuFuLast.AutoSize = True
        Me.rdoAddTuFuLast.Checked = True
        Me.rdoAddTuFuLast.Enabled = False
        Me.rdoAddTuFuLast.Location = New System.Drawing.Point(155, 96)
        Me.rdoAddTuFuLast.Name = "rdoAddTuFuLast"
        Me.rdoAddTuFuLast.Size = New System.Drawing.Size(49, 17)
        Me.rdoAddTuFuLast.TabIndex = 19
        Me.rdoAddTuFuLast.TabStop = True
        Me.rdoAddTuFuLast.Text = "后缀"
        Me.rdoAddTuFuLast.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Enabled = False
        Me.RadioButton1.Location = New System.Drawing.Point(100, 96)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(49, 17)
        Me.RadioButton1.TabIndex = 18
        Me.RadioButton1.Text = "前缀"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'chkAddTuFu
        '
        Me.chkAddTuFu.AutoSize = True
        Me.chkAddTuFu.Location = New System.Drawing.Point(75, 73)
        Me.chkAddTuFu.Name = "chkAddTuFu"
        Me.chkAddTuFu.Size = New System.Drawing.Size(122, 17)
        Me.chkAddTuFu.TabIndex = 17
        Me.chkAddTuFu.Text = "文件名加图幅标记"
        Me.chkAddTuFu.UseVisualStyleBackColor = True
        '
        'chkIsKeepDir
        '
        Me.chkIsKeepDir.AutoSize = True
        Me.chkIsKeepDir.Enabled = False
        Me.chkIsKeepDir.Location = New System.Drawing.Point(75, 50)
        Me.chkIsKeepDir.Name = "chkIsKeepDir"
        Me.chkIsKeepDir.Size = New System.Drawing.Size(98, 17)
        Me.chkIsKeepDir.TabIndex = 16
        Me.chkIsKeepDir.Text = "保持目录结构"
        Me.chkIsKeepDir.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.Button11.Location = New System.Drawing.Point(79, 17)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(22, 21)
        Me.Button11.TabIndex = 36
        Me.Button11.Text = "?"
        Me.Button11.UseVisualStyleBackColor = False
        '
        'Button9
        '
        Me.Button9.Image = CType(resources.GetObject("Button9.Image"), System.Drawing.Image)
        Me.Button9.Location = New System.Drawing.Point(19, 368)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(70, 25)
        Me.Button9.TabIndex = 46
        Me.Button9.UseVisualStyleBackColor = True
        Me.Button9.Visible = False
        '
        'Button6
        '
        Me.Button6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.Location = New System.Drawing.Point(413, 66)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(62, 22)
        Me.Button6.TabIndex = 8
        Me.Button6.Text = "浏览"
        Me.Button6.UseVisualStyleBackColor = True
        Me.Button6.Visible = False
        '
        'Button2
        '
        Me.Button2.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
        Me.Button2.Location = New System.Drawing.Point(357, 368)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(70, 25)
        Me.Button2.TabIndex = 42
        Me.Button2.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.Button11)
        Me.GroupBox3.Controls.Add(Me.Button6)
        Me.GroupBox3.Controls.Add(Me.txtPrintOutPath)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.cmbPlotConfigNames)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Location = New System.Drawing.Point(19, 160)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(484, 48)
        Me.GroupBox3.TabIndex = 39
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "虚拟打印机选项"
        '
        'txtPrintOutPath
        '
        Me.txtPrintOutPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPrintOutPath.Location = New System.Drawing.Point(149, 67)
        Me.txtPrintOutPath.Name = "txtPrintOutPath"
        Me.txtPrintOutPath.Size = New System.Drawing.Size(259, 20)
        Me.txtPrintOutPath.TabIndex = 7
        Me.txtPrintOutPath.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(6, 70)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(136, 13)
        Me.Label6.TabIndex = 35
        Me.Label6.Text = "虚拟打印机PDF输出位置"
        Me.Label6.Visible = False
        '
        'cmbPlotConfigNames
        '
        Me.cmbPlotConfigNames.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPlotConfigNames.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPlotConfigNames.FormattingEnabled = True
        Me.cmbPlotConfigNames.Items.AddRange(New Object() {"Adobe PDF", "pdfFactory Pro"})
        Me.cmbPlotConfigNames.Location = New System.Drawing.Point(109, 17)
        Me.cmbPlotConfigNames.MaxDropDownItems = 16
        Me.cmbPlotConfigNames.Name = "cmbPlotConfigNames"
        Me.cmbPlotConfigNames.Size = New System.Drawing.Size(365, 21)
        Me.cmbPlotConfigNames.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.cmbPlotConfigNames, "由于PDFCreator打印机问题,使用该打印机时,dwg图纸需要移动到系统盘(如C:\)下(路径无要求)" & _
                ",才能打印出正确的pdf ")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(9, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(67, 13)
        Me.Label5.TabIndex = 32
        Me.Label5.Text = "虚拟打印机"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label4.Location = New System.Drawing.Point(18, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(82, 13)
        Me.Label4.TabIndex = 44
        Me.Label4.Text = "DWG文件列表"
        '
        'chkAutoSeparate
        '
        Me.chkAutoSeparate.AutoSize = True
        Me.chkAutoSeparate.Checked = True
        Me.chkAutoSeparate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAutoSeparate.Location = New System.Drawing.Point(70, 78)
        Me.chkAutoSeparate.Name = "chkAutoSeparate"
        Me.chkAutoSeparate.Size = New System.Drawing.Size(74, 17)
        Me.chkAutoSeparate.TabIndex = 12
        Me.chkAutoSeparate.Text = "自动分图"
        Me.chkAutoSeparate.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Image = CType(resources.GetObject("Button3.Image"), System.Drawing.Image)
        Me.Button3.Location = New System.Drawing.Point(433, 368)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(70, 25)
        Me.Button3.TabIndex = 43
        Me.Button3.UseVisualStyleBackColor = True
        '
        'cmbAppointTuFu
        '
        Me.cmbAppointTuFu.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAppointTuFu.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbAppointTuFu.FormattingEnabled = True
        Me.cmbAppointTuFu.Items.AddRange(New Object() {"自动判断图幅", "A0", "A1", "A2", "A3", "A4"})
        Me.cmbAppointTuFu.Location = New System.Drawing.Point(70, 23)
        Me.cmbAppointTuFu.MaxDropDownItems = 16
        Me.cmbAppointTuFu.Name = "cmbAppointTuFu"
        Me.cmbAppointTuFu.Size = New System.Drawing.Size(134, 21)
        Me.cmbAppointTuFu.TabIndex = 10
        '
        'txtAutoSaveDir
        '
        Me.txtAutoSaveDir.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAutoSaveDir.Location = New System.Drawing.Point(75, 20)
        Me.txtAutoSaveDir.Name = "txtAutoSaveDir"
        Me.txtAutoSaveDir.Size = New System.Drawing.Size(110, 20)
        Me.txtAutoSaveDir.TabIndex = 14
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(14, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "保存位置"
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.Location = New System.Drawing.Point(191, 18)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(59, 23)
        Me.Button1.TabIndex = 15
        Me.Button1.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.rdoAddTuFuLast)
        Me.GroupBox2.Controls.Add(Me.RadioButton1)
        Me.GroupBox2.Controls.Add(Me.chkAddTuFu)
        Me.GroupBox2.Controls.Add(Me.chkIsKeepDir)
        Me.GroupBox2.Controls.Add(Me.txtAutoSaveDir)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.Button1)
        Me.GroupBox2.Location = New System.Drawing.Point(244, 224)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(259, 130)
        Me.GroupBox2.TabIndex = 41
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "保存选项"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.chkIsReplaceShx)
        Me.GroupBox1.Controls.Add(Me.chkAutoSeparate)
        Me.GroupBox1.Controls.Add(Me.cmbAppointTuFu)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.cmbPlotStyleSheet)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(19, 224)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(216, 130)
        Me.GroupBox1.TabIndex = 40
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "转换选项"
        '
        'chkIsReplaceShx
        '
        Me.chkIsReplaceShx.AutoSize = True
        Me.chkIsReplaceShx.Checked = True
        Me.chkIsReplaceShx.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkIsReplaceShx.Location = New System.Drawing.Point(70, 103)
        Me.chkIsReplaceShx.Name = "chkIsReplaceShx"
        Me.chkIsReplaceShx.Size = New System.Drawing.Size(74, 17)
        Me.chkIsReplaceShx.TabIndex = 27
        Me.chkIsReplaceShx.Text = "替换字体"
        Me.chkIsReplaceShx.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(9, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 13)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "指定图幅"
        '
        'cmbPlotStyleSheet
        '
        Me.cmbPlotStyleSheet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPlotStyleSheet.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPlotStyleSheet.FormattingEnabled = True
        Me.cmbPlotStyleSheet.Items.AddRange(New Object() {"A0", "A1", "A2", "A3", "A4", "自动判断图幅"})
        Me.cmbPlotStyleSheet.Location = New System.Drawing.Point(70, 51)
        Me.cmbPlotStyleSheet.MaxDropDownItems = 16
        Me.cmbPlotStyleSheet.Name = "cmbPlotStyleSheet"
        Me.cmbPlotStyleSheet.Size = New System.Drawing.Size(134, 21)
        Me.cmbPlotStyleSheet.Sorted = True
        Me.cmbPlotStyleSheet.TabIndex = 11
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(9, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "指定样式"
        '
        'Button5
        '
        Me.Button5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.Image = CType(resources.GetObject("Button5.Image"), System.Drawing.Image)
        Me.Button5.Location = New System.Drawing.Point(305, 9)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(62, 22)
        Me.Button5.TabIndex = 35
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.Image = CType(resources.GetObject("Button4.Image"), System.Drawing.Image)
        Me.Button4.Location = New System.Drawing.Point(237, 9)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(62, 22)
        Me.Button4.TabIndex = 34
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button10.Image = CType(resources.GetObject("Button10.Image"), System.Drawing.Image)
        Me.Button10.Location = New System.Drawing.Point(442, 9)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(62, 22)
        Me.Button10.TabIndex = 37
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button8.Image = CType(resources.GetObject("Button8.Image"), System.Drawing.Image)
        Me.Button8.Location = New System.Drawing.Point(373, 9)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(62, 22)
        Me.Button8.TabIndex = 36
        Me.Button8.UseVisualStyleBackColor = True
        '
        'LinkLabel5
        '
        Me.LinkLabel5.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LinkLabel5.ForeColor = System.Drawing.SystemColors.Control
        Me.LinkLabel5.Image = My.Resources.Resources.guanzhu_icon
        Me.LinkLabel5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LinkLabel5.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkLabel5.LinkColor = System.Drawing.Color.Black
        Me.LinkLabel5.Location = New System.Drawing.Point(410, 404)
        Me.LinkLabel5.Name = "LinkLabel5"
        Me.LinkLabel5.Size = New System.Drawing.Size(42, 20)
        Me.LinkLabel5.TabIndex = 90
        Me.LinkLabel5.TabStop = True
        Me.LinkLabel5.Text = "关注"
        Me.LinkLabel5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PictureBox6
        '
        Me.PictureBox6.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox6.Image = My.Resources.Resources.weibo_icon02
        Me.PictureBox6.Location = New System.Drawing.Point(485, 404)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox6.TabIndex = 85
        Me.PictureBox6.TabStop = False
        '
        'PictureBox5
        '
        Me.PictureBox5.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox5.Image = My.Resources.Resources.weibo_icon01
        Me.PictureBox5.Location = New System.Drawing.Point(459, 404)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox5.TabIndex = 84
        Me.PictureBox5.TabStop = False
        '
        'LinkLabel4
        '
        Me.LinkLabel4.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LinkLabel4.ForeColor = System.Drawing.SystemColors.Control
        Me.LinkLabel4.Image = My.Resources.Resources.icon041
        Me.LinkLabel4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LinkLabel4.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkLabel4.LinkColor = System.Drawing.Color.LightSlateGray
        Me.LinkLabel4.Location = New System.Drawing.Point(183, 404)
        Me.LinkLabel4.Name = "LinkLabel4"
        Me.LinkLabel4.Size = New System.Drawing.Size(52, 20)
        Me.LinkLabel4.TabIndex = 99
        Me.LinkLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LinkLabel3
        '
        Me.LinkLabel3.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LinkLabel3.ForeColor = System.Drawing.SystemColors.Control
        Me.LinkLabel3.Image = My.Resources.Resources.icon031
        Me.LinkLabel3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LinkLabel3.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkLabel3.LinkColor = System.Drawing.Color.LightSlateGray
        Me.LinkLabel3.Location = New System.Drawing.Point(125, 404)
        Me.LinkLabel3.Name = "LinkLabel3"
        Me.LinkLabel3.Size = New System.Drawing.Size(52, 20)
        Me.LinkLabel3.TabIndex = 98
        Me.LinkLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LinkLabel2
        '
        Me.LinkLabel2.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LinkLabel2.ForeColor = System.Drawing.SystemColors.Control
        Me.LinkLabel2.Image = My.Resources.Resources.icon021
        Me.LinkLabel2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LinkLabel2.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkLabel2.LinkColor = System.Drawing.Color.LightSlateGray
        Me.LinkLabel2.Location = New System.Drawing.Point(72, 404)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(52, 20)
        Me.LinkLabel2.TabIndex = 97
        Me.LinkLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LinkLabel1
        '
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LinkLabel1.ForeColor = System.Drawing.SystemColors.Control
        Me.LinkLabel1.Image = My.Resources.Resources.icon011
        Me.LinkLabel1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LinkLabel1.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkLabel1.LinkColor = System.Drawing.Color.LightSlateGray
        Me.LinkLabel1.Location = New System.Drawing.Point(17, 404)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(52, 20)
        Me.LinkLabel1.TabIndex = 96
        Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LinkLabel6
        '
        Me.LinkLabel6.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LinkLabel6.ForeColor = System.Drawing.SystemColors.Control
        Me.LinkLabel6.Image = My.Resources.Resources.question
        Me.LinkLabel6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LinkLabel6.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkLabel6.LinkColor = System.Drawing.Color.LightSlateGray
        Me.LinkLabel6.Location = New System.Drawing.Point(468, 0)
        Me.LinkLabel6.Name = "LinkLabel6"
        Me.LinkLabel6.Size = New System.Drawing.Size(31, 20)
        Me.LinkLabel6.TabIndex = 100
        Me.LinkLabel6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'UC_Set1
        '
        Me.UC_Set1.BackColor = System.Drawing.Color.Transparent
        Me.UC_Set1.Location = New System.Drawing.Point(442, 1)
        Me.UC_Set1.Margin = New System.Windows.Forms.Padding(0)
        Me.UC_Set1.Name = "UC_Set1"
        Me.UC_Set1.Size = New System.Drawing.Size(26, 20)
        Me.UC_Set1.TabIndex = 101
        '
        'LinkLabel7
        '
        Me.LinkLabel7.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LinkLabel7.ForeColor = System.Drawing.SystemColors.Control
        Me.LinkLabel7.Image = My.Resources.Resources.login_closed
        Me.LinkLabel7.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LinkLabel7.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkLabel7.LinkColor = System.Drawing.Color.LightSlateGray
        Me.LinkLabel7.Location = New System.Drawing.Point(495, 0)
        Me.LinkLabel7.Name = "LinkLabel7"
        Me.LinkLabel7.Size = New System.Drawing.Size(29, 20)
        Me.LinkLabel7.TabIndex = 102
        Me.LinkLabel7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = My.Resources.Resources.dwg2pdfMain
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Controls.Add(Me.lbxDwgs)
        Me.Panel1.Controls.Add(Me.chkAllLayout)
        Me.Panel1.Controls.Add(Me.LinkLabel4)
        Me.Panel1.Controls.Add(Me.LinkLabel3)
        Me.Panel1.Controls.Add(Me.LinkLabel2)
        Me.Panel1.Controls.Add(Me.LinkLabel1)
        Me.Panel1.Controls.Add(Me.LinkLabel5)
        Me.Panel1.Controls.Add(Me.PictureBox6)
        Me.Panel1.Controls.Add(Me.PictureBox5)
        Me.Panel1.Controls.Add(Me.Button9)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.GroupBox3)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Button3)
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.Button5)
        Me.Panel1.Controls.Add(Me.Button4)
        Me.Panel1.Controls.Add(Me.Button10)
        Me.Panel1.Controls.Add(Me.Button8)
        Me.Panel1.Location = New System.Drawing.Point(1, 34)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(522, 440)
        Me.Panel1.TabIndex = 103
        '
        'lbxDwgs
        '
        Me.lbxDwgs.CheckBoxes = True
        Me.lbxDwgs.Location = New System.Drawing.Point(19, 52)
        Me.lbxDwgs.Name = "lbxDwgs"
        Me.lbxDwgs.Size = New System.Drawing.Size(482, 105)
        Me.lbxDwgs.TabIndex = 100
        Me.ToolTip1.SetToolTip(Me.lbxDwgs, "☑ 勾选 打印布局")
        Me.lbxDwgs.UseCompatibleStateImageBehavior = False
        Me.lbxDwgs.View = System.Windows.Forms.View.List
        '
        'chkAllLayout
        '
        Me.chkAllLayout.AutoSize = True
        Me.chkAllLayout.BackColor = System.Drawing.Color.Transparent
        Me.chkAllLayout.Location = New System.Drawing.Point(26, 34)
        Me.chkAllLayout.Name = "chkAllLayout"
        Me.chkAllLayout.Size = New System.Drawing.Size(116, 17)
        Me.chkAllLayout.TabIndex = 101
        Me.chkAllLayout.Text = "图纸在布局(全选)"
        Me.ToolTip1.SetToolTip(Me.chkAllLayout, "如勾选,则只转换布局空间的图纸," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "否则,只转换模型空间的图纸")
        Me.chkAllLayout.UseVisualStyleBackColor = False
        '
        'labTitle
        '
        Me.labTitle.AutoSize = True
        Me.labTitle.BackColor = System.Drawing.Color.Transparent
        Me.labTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.labTitle.ForeColor = System.Drawing.SystemColors.Window
        Me.labTitle.Location = New System.Drawing.Point(34, 10)
        Me.labTitle.Name = "labTitle"
        Me.labTitle.Size = New System.Drawing.Size(171, 14)
        Me.labTitle.TabIndex = 104
        Me.labTitle.Text = "DWG批转PDF工具 V3.3.5"
        '
        'BRAVETIX_FrmNoAds
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.dwg2pdfHead
        Me.ClientSize = New System.Drawing.Size(524, 472)
        Me.Controls.Add(Me.labTitle)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.LinkLabel7)
        Me.Controls.Add(Me.UC_Set1)
        Me.Controls.Add(Me.LinkLabel6)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(524, 472)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(524, 472)
        Me.Name = "BRAVETIX_FrmNoAds"
        Me.Text = "BRAVETIX_FrmNoAds"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rdoAddTuFuLast As System.Windows.Forms.RadioButton
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents chkAddTuFu As System.Windows.Forms.CheckBox
    Friend WithEvents chkIsKeepDir As System.Windows.Forms.CheckBox
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtPrintOutPath As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbPlotConfigNames As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkAutoSeparate As System.Windows.Forms.CheckBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents cmbAppointTuFu As System.Windows.Forms.ComboBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents txtAutoSaveDir As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbPlotStyleSheet As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents LinkLabel5 As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents LinkLabel4 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel3 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel6 As System.Windows.Forms.LinkLabel
    Friend WithEvents UC_Set1 As AppRole.UC_Set
    Friend WithEvents LinkLabel7 As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents labTitle As System.Windows.Forms.Label
    Friend WithEvents lbxDwgs As System.Windows.Forms.ListView
    Friend WithEvents chkAllLayout As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkIsReplaceShx As System.Windows.Forms.CheckBox
End Class
