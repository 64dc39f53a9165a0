<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HebGreDatePicker
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Me.CmbHyear = New System.Windows.Forms.ComboBox()
        Me.CmbLday = New System.Windows.Forms.ComboBox()
        Me.CmbHday = New System.Windows.Forms.ComboBox()
        Me.CmbHmonth = New System.Windows.Forms.ComboBox()
        Me.CmbShabatName = New System.Windows.Forms.ComboBox()
        Me.CmbWeekDay = New System.Windows.Forms.ComboBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CmbLmonth = New System.Windows.Forms.ComboBox()
        Me.CmbLyear = New System.Windows.Forms.ComboBox()
        Me.BtnToday = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'CmbHyear
        '
        Me.CmbHyear.DropDownHeight = 120
        Me.CmbHyear.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CmbHyear.FormattingEnabled = True
        Me.CmbHyear.IntegralHeight = False
        Me.CmbHyear.Location = New System.Drawing.Point(169, 3)
        Me.CmbHyear.MaxDropDownItems = 15
        Me.CmbHyear.Name = "CmbHyear"
        Me.CmbHyear.Size = New System.Drawing.Size(85, 24)
        Me.CmbHyear.TabIndex = 3
        Me.CmbHyear.Text = "תשסח"
        '
        'CmbLday
        '
        Me.CmbLday.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CmbLday.FormattingEnabled = True
        Me.CmbLday.Location = New System.Drawing.Point(342, 28)
        Me.CmbLday.MaxDropDownItems = 15
        Me.CmbLday.Name = "CmbLday"
        Me.CmbLday.Size = New System.Drawing.Size(48, 24)
        Me.CmbLday.TabIndex = 5
        Me.CmbLday.Text = "29"
        '
        'CmbHday
        '
        Me.CmbHday.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CmbHday.FormattingEnabled = True
        Me.CmbHday.Location = New System.Drawing.Point(342, 3)
        Me.CmbHday.MaxDropDownItems = 15
        Me.CmbHday.Name = "CmbHday"
        Me.CmbHday.Size = New System.Drawing.Size(48, 24)
        Me.CmbHday.TabIndex = 1
        Me.CmbHday.Text = "כט"
        '
        'CmbHmonth
        '
        Me.CmbHmonth.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CmbHmonth.FormattingEnabled = True
        Me.CmbHmonth.Location = New System.Drawing.Point(258, 3)
        Me.CmbHmonth.MaxDropDownItems = 13
        Me.CmbHmonth.Name = "CmbHmonth"
        Me.CmbHmonth.Size = New System.Drawing.Size(80, 24)
        Me.CmbHmonth.TabIndex = 2
        Me.CmbHmonth.Text = "אלול"
        '
        'CmbShabatName
        '
        Me.CmbShabatName.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CmbShabatName.FormattingEnabled = True
        Me.CmbShabatName.Location = New System.Drawing.Point(30, 3)
        Me.CmbShabatName.MaxDropDownItems = 20
        Me.CmbShabatName.Name = "CmbShabatName"
        Me.CmbShabatName.Size = New System.Drawing.Size(135, 24)
        Me.CmbShabatName.TabIndex = 4
        Me.CmbShabatName.Text = "תולדות"
        '
        'CmbWeekDay
        '
        Me.CmbWeekDay.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CmbWeekDay.FormattingEnabled = True
        Me.CmbWeekDay.Location = New System.Drawing.Point(30, 28)
        Me.CmbWeekDay.Name = "CmbWeekDay"
        Me.CmbWeekDay.Size = New System.Drawing.Size(135, 24)
        Me.CmbWeekDay.TabIndex = 8
        Me.CmbWeekDay.Text = "שלישי"
        '
        'CmbLmonth
        '
        Me.CmbLmonth.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CmbLmonth.FormattingEnabled = True
        Me.CmbLmonth.Location = New System.Drawing.Point(258, 27)
        Me.CmbLmonth.MaxDropDownItems = 12
        Me.CmbLmonth.Name = "CmbLmonth"
        Me.CmbLmonth.Size = New System.Drawing.Size(80, 24)
        Me.CmbLmonth.TabIndex = 6
        Me.CmbLmonth.Text = "נובמבר"
        '
        'CmbLyear
        '
        Me.CmbLyear.DropDownHeight = 120
        Me.CmbLyear.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CmbLyear.FormattingEnabled = True
        Me.CmbLyear.IntegralHeight = False
        Me.CmbLyear.Items.AddRange(New Object() {"4", "3", "2", "1", "0", "-1", "-2", "-3"})
        Me.CmbLyear.Location = New System.Drawing.Point(169, 28)
        Me.CmbLyear.MaxDropDownItems = 15
        Me.CmbLyear.Name = "CmbLyear"
        Me.CmbLyear.Size = New System.Drawing.Size(85, 24)
        Me.CmbLyear.TabIndex = 7
        Me.CmbLyear.Text = "1999"
        '
        'BtnToday
        '
        Me.BtnToday.BackgroundImage = Global.HebGreDatePicker.My.Resources.Resources.ARW08DN
        Me.BtnToday.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.BtnToday.Font = New System.Drawing.Font("Tahoma", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.BtnToday.Location = New System.Drawing.Point(3, 14)
        Me.BtnToday.Name = "BtnToday"
        Me.BtnToday.Size = New System.Drawing.Size(23, 24)
        Me.BtnToday.TabIndex = 0
        Me.BtnToday.TabStop = False
        Me.BtnToday.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.BtnToday, "Today")
        Me.BtnToday.UseVisualStyleBackColor = True
        '
        'HebGreDatePicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CmbLyear)
        Me.Controls.Add(Me.BtnToday)
        Me.Controls.Add(Me.CmbWeekDay)
        Me.Controls.Add(Me.CmbShabatName)
        Me.Controls.Add(Me.CmbHmonth)
        Me.Controls.Add(Me.CmbHday)
        Me.Controls.Add(Me.CmbLday)
        Me.Controls.Add(Me.CmbLmonth)
        Me.Controls.Add(Me.CmbHyear)
        Me.Name = "HebGreDatePicker"
        Me.Size = New System.Drawing.Size(394, 56)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CmbHyear As System.Windows.Forms.ComboBox
    Friend WithEvents CmbLday As System.Windows.Forms.ComboBox
    Friend WithEvents CmbHday As System.Windows.Forms.ComboBox
    Friend WithEvents CmbHmonth As System.Windows.Forms.ComboBox
    Friend WithEvents CmbShabatName As System.Windows.Forms.ComboBox
    Friend WithEvents CmbWeekDay As System.Windows.Forms.ComboBox
    Friend WithEvents BtnToday As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CmbLmonth As System.Windows.Forms.ComboBox
    Friend WithEvents CmbLyear As System.Windows.Forms.ComboBox

End Class
