<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmKriaa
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmKriaa))
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.ChkMukafin = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.FontDialog1 = New System.Windows.Forms.FontDialog()
        Me.PnlDate = New System.Windows.Forms.Panel()
        Me.chkChool = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.rbnKeriaa = New System.Windows.Forms.RadioButton()
        Me.rbnZmanim = New System.Windows.Forms.RadioButton()
        Me.BtnFont = New System.Windows.Forms.Button()
        Me.BtnPlus = New System.Windows.Forms.Button()
        Me.BtnMinus = New System.Windows.Forms.Button()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.btnMamre = New System.Windows.Forms.Button()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlDate.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(3, 7)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridView1.Size = New System.Drawing.Size(571, 251)
        Me.DataGridView1.TabIndex = 1
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Location = New System.Drawing.Point(19, 6)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(57, 17)
        Me.RadioButton1.TabIndex = 6
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "עברית"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(12, 34)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(63, 17)
        Me.RadioButton2.TabIndex = 7
        Me.RadioButton2.Text = "אנגלית"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'ChkMukafin
        '
        Me.ChkMukafin.AutoSize = True
        Me.ChkMukafin.Location = New System.Drawing.Point(155, 61)
        Me.ChkMukafin.Name = "ChkMukafin"
        Me.ChkMukafin.Size = New System.Drawing.Size(62, 17)
        Me.ChkMukafin.TabIndex = 8
        Me.ChkMukafin.Text = "מוקפין"
        Me.ChkMukafin.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(293, 61)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(106, 17)
        Me.CheckBox1.TabIndex = 11
        Me.CheckBox1.Text = "השלמת הקריאה"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'PnlDate
        '
        Me.PnlDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlDate.Controls.Add(Me.CheckBox1)
        Me.PnlDate.Controls.Add(Me.chkChool)
        Me.PnlDate.Controls.Add(Me.ChkMukafin)
        Me.PnlDate.Location = New System.Drawing.Point(579, 7)
        Me.PnlDate.Name = "PnlDate"
        Me.PnlDate.Size = New System.Drawing.Size(404, 85)
        Me.PnlDate.TabIndex = 16
        '
        'chkChool
        '
        Me.chkChool.AutoSize = True
        Me.chkChool.Checked = My.MySettings.Default.Chool
        Me.chkChool.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "Chool", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkChool.Location = New System.Drawing.Point(4, 61)
        Me.chkChool.Name = "chkChool"
        Me.chkChool.Size = New System.Drawing.Size(50, 17)
        Me.chkChool.TabIndex = 2
        Me.chkChool.Text = "חו""ל"
        Me.chkChool.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.RadioButton2)
        Me.Panel1.Controls.Add(Me.RadioButton1)
        Me.Panel1.Location = New System.Drawing.Point(987, 7)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(95, 54)
        Me.Panel1.TabIndex = 17
        Me.Panel1.Visible = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.rbnKeriaa)
        Me.Panel2.Controls.Add(Me.rbnZmanim)
        Me.Panel2.Location = New System.Drawing.Point(987, 84)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(163, 54)
        Me.Panel2.TabIndex = 18
        Me.Panel2.Visible = False
        '
        'rbnKeriaa
        '
        Me.rbnKeriaa.AutoSize = True
        Me.rbnKeriaa.Checked = True
        Me.rbnKeriaa.Location = New System.Drawing.Point(27, 28)
        Me.rbnKeriaa.Name = "rbnKeriaa"
        Me.rbnKeriaa.Size = New System.Drawing.Size(128, 17)
        Me.rbnKeriaa.TabIndex = 7
        Me.rbnKeriaa.TabStop = True
        Me.rbnKeriaa.Text = "קריאת התורה מפורט"
        Me.rbnKeriaa.UseVisualStyleBackColor = True
        '
        'rbnZmanim
        '
        Me.rbnZmanim.AutoSize = True
        Me.rbnZmanim.Location = New System.Drawing.Point(7, 5)
        Me.rbnZmanim.Name = "rbnZmanim"
        Me.rbnZmanim.Size = New System.Drawing.Size(148, 17)
        Me.rbnZmanim.TabIndex = 6
        Me.rbnZmanim.Text = "זמני היום פרשה והפטרה"
        Me.rbnZmanim.UseVisualStyleBackColor = True
        '
        'BtnFont
        '
        Me.BtnFont.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.BtnFont.Image = My.Resources.Resources.FONT01
        Me.BtnFont.Location = New System.Drawing.Point(865, 98)
        Me.BtnFont.Name = "BtnFont"
        Me.BtnFont.Size = New System.Drawing.Size(118, 40)
        Me.BtnFont.TabIndex = 15
        Me.BtnFont.Text = "בחירת גופן"
        Me.BtnFont.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnFont.UseVisualStyleBackColor = True
        '
        'BtnPlus
        '
        Me.BtnPlus.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.BtnPlus.Image = My.Resources.Resources.plus
        Me.BtnPlus.Location = New System.Drawing.Point(726, 98)
        Me.BtnPlus.Name = "BtnPlus"
        Me.BtnPlus.Size = New System.Drawing.Size(108, 40)
        Me.BtnPlus.TabIndex = 14
        Me.BtnPlus.Text = "הגדלת גופן"
        Me.BtnPlus.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnPlus.UseVisualStyleBackColor = True
        '
        'BtnMinus
        '
        Me.BtnMinus.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.BtnMinus.Image = My.Resources.Resources.Minus
        Me.BtnMinus.Location = New System.Drawing.Point(579, 98)
        Me.BtnMinus.Name = "BtnMinus"
        Me.BtnMinus.Size = New System.Drawing.Size(111, 40)
        Me.BtnMinus.TabIndex = 13
        Me.BtnMinus.Text = "הקטנת גופן"
        Me.BtnMinus.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnMinus.UseVisualStyleBackColor = True
        '
        'LinkLabel2
        '
        Me.LinkLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.LinkLabel2.Location = New System.Drawing.Point(27, 16)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(156, 19)
        Me.LinkLabel2.TabIndex = 23
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "support@luach-soft.example"
        Me.LinkLabel2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Blue
        Me.Label3.Location = New System.Drawing.Point(24, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(160, 19)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = "08-5550123"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(27, 45)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(156, 21)
        Me.LinkLabel1.TabIndex = 20
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "www.luach-soft.example"
        Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.Label1.Location = New System.Drawing.Point(208, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(188, 78)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "תוכנה זו נכתבה בס""ד ע""י" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "הרב משה לוי ״אור השחר" & _
            "״" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "לצורך הציבור להפצה בחינם" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "עדכון אחרון: כד כסלו תש""ע"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.LinkLabel1)
        Me.GroupBox1.Controls.Add(Me.LinkLabel2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(581, 144)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(402, 114)
        Me.GroupBox1.TabIndex = 24
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "אודות התוכנה ומחברה"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 93)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(390, 17)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "הפסוקים באדיבות מכון ממרא"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'RichTextBox1
        '
        Me.RichTextBox1.DataBindings.Add(New System.Windows.Forms.Binding("Font", My.MySettings.Default, "MyFont", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.RichTextBox1.Font = My.MySettings.Default.MyFont
        Me.RichTextBox1.Location = New System.Drawing.Point(3, 264)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(980, 492)
        Me.RichTextBox1.TabIndex = 12
        Me.RichTextBox1.Text = ""
        '
        'btnMamre
        '
        Me.btnMamre.Location = New System.Drawing.Point(989, 156)
        Me.btnMamre.Name = "btnMamre"
        Me.btnMamre.Size = New System.Drawing.Size(75, 23)
        Me.btnMamre.TabIndex = 25
        Me.btnMamre.Text = "מכון ממרא"
        Me.btnMamre.UseVisualStyleBackColor = True
        Me.btnMamre.Visible = False
        '
        'FrmKriaa
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = My.MySettings.Default.MySize
        Me.Controls.Add(Me.btnMamre)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PnlDate)
        Me.Controls.Add(Me.BtnFont)
        Me.Controls.Add(Me.BtnPlus)
        Me.Controls.Add(Me.BtnMinus)
        Me.Controls.Add(Me.RichTextBox1)
        Me.DataBindings.Add(New System.Windows.Forms.Binding("ClientSize", My.MySettings.Default, "MySize", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmKriaa"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Text = "קריאת התורה"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlDate.ResumeLayout(False)
        Me.PnlDate.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents chkChool As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents ChkMukafin As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents BtnFont As System.Windows.Forms.Button
    Friend WithEvents BtnPlus As System.Windows.Forms.Button
    Friend WithEvents BtnMinus As System.Windows.Forms.Button
    Friend WithEvents PnlDate As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents rbnKeriaa As System.Windows.Forms.RadioButton
    Friend WithEvents rbnZmanim As System.Windows.Forms.RadioButton
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnMamre As System.Windows.Forms.Button


End Class
