<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAll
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAll))
        Me.LblTitle = New System.Windows.Forms.Label()
        Me.LabelSend = New System.Windows.Forms.Label()
        Me.LabelAutoInv = New System.Windows.Forms.Label()
        Me.LabelEasyTax = New System.Windows.Forms.Label()
        Me.LabelTaxInv = New System.Windows.Forms.Label()
        Me.LabelBrowser = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.RadioRun = New System.Windows.Forms.RadioButton()
        Me.RadioInstall = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Lbl2 = New System.Windows.Forms.Label()
        Me.Lbl3 = New System.Windows.Forms.Label()
        Me.LabelXML = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblTitle
        '
        Me.LblTitle.AutoSize = True
        Me.LblTitle.BackColor = System.Drawing.Color.CornflowerBlue
        Me.LblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblTitle.Font = New System.Drawing.Font("Microsoft YaHei UI", 15.75!, System.Drawing.FontStyle.Bold)
        Me.LblTitle.ForeColor = System.Drawing.Color.White
        Me.LblTitle.Location = New System.Drawing.Point(12, 16)
        Me.LblTitle.Name = "LblTitle"
        Me.LblTitle.Size = New System.Drawing.Size(264, 28)
        Me.LblTitle.TabIndex = 266
        Me.LblTitle.Text = "领先的数电票全面解决方案"
        '
        'LabelSend
        '
        Me.LabelSend.AutoSize = True
        Me.LabelSend.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelSend.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSend.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelSend.Image = CType(resources.GetObject("LabelSend.Image"), System.Drawing.Image)
        Me.LabelSend.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSend.Location = New System.Drawing.Point(60, 266)
        Me.LabelSend.Name = "LabelSend"
        Me.LabelSend.Size = New System.Drawing.Size(231, 18)
        Me.LabelSend.TabIndex = 272
        Me.LabelSend.Text = "       销项数电票的归档与批量发送"
        '
        'LabelAutoInv
        '
        Me.LabelAutoInv.AutoSize = True
        Me.LabelAutoInv.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelAutoInv.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAutoInv.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelAutoInv.Image = CType(resources.GetObject("LabelAutoInv.Image"), System.Drawing.Image)
        Me.LabelAutoInv.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelAutoInv.Location = New System.Drawing.Point(60, 222)
        Me.LabelAutoInv.Name = "LabelAutoInv"
        Me.LabelAutoInv.Size = New System.Drawing.Size(206, 18)
        Me.LabelAutoInv.TabIndex = 273
        Me.LabelAutoInv.Text = "       AutoInvoice 批量开票助手"
        '
        'LabelEasyTax
        '
        Me.LabelEasyTax.AutoSize = True
        Me.LabelEasyTax.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelEasyTax.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEasyTax.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelEasyTax.Image = CType(resources.GetObject("LabelEasyTax.Image"), System.Drawing.Image)
        Me.LabelEasyTax.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelEasyTax.Location = New System.Drawing.Point(60, 356)
        Me.LabelEasyTax.Name = "LabelEasyTax"
        Me.LabelEasyTax.Size = New System.Drawing.Size(307, 18)
        Me.LabelEasyTax.TabIndex = 274
        Me.LabelEasyTax.Text = "       EasyTax 专用发票抵扣勾选（批量认证）"
        '
        'LabelTaxInv
        '
        Me.LabelTaxInv.AutoSize = True
        Me.LabelTaxInv.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelTaxInv.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTaxInv.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelTaxInv.Image = CType(resources.GetObject("LabelTaxInv.Image"), System.Drawing.Image)
        Me.LabelTaxInv.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelTaxInv.Location = New System.Drawing.Point(60, 312)
        Me.LabelTaxInv.Name = "LabelTaxInv"
        Me.LabelTaxInv.Size = New System.Drawing.Size(277, 18)
        Me.LabelTaxInv.TabIndex = 276
        Me.LabelTaxInv.Text = "       进项数电票的XML归档、验真与查重"
        '
        'LabelBrowser
        '
        Me.LabelBrowser.AutoSize = True
        Me.LabelBrowser.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelBrowser.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelBrowser.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBrowser.Image = CType(resources.GetObject("LabelBrowser.Image"), System.Drawing.Image)
        Me.LabelBrowser.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelBrowser.Location = New System.Drawing.Point(60, 179)
        Me.LabelBrowser.Name = "LabelBrowser"
        Me.LabelBrowser.Size = New System.Drawing.Size(171, 18)
        Me.LabelBrowser.TabIndex = 278
        Me.LabelBrowser.Text = "       电子税局专用浏览器"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel1.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(158, 412)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(120, 16)
        Me.LinkLabel1.TabIndex = 287
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "www.vendor.example"
        '
        'RadioRun
        '
        Me.RadioRun.AutoSize = True
        Me.RadioRun.Checked = True
        Me.RadioRun.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioRun.Location = New System.Drawing.Point(92, 17)
        Me.RadioRun.Name = "RadioRun"
        Me.RadioRun.Size = New System.Drawing.Size(71, 16)
        Me.RadioRun.TabIndex = 288
        Me.RadioRun.TabStop = True
        Me.RadioRun.Text = "运行模式"
        Me.RadioRun.UseVisualStyleBackColor = True
        '
        'RadioInstall
        '
        Me.RadioInstall.AutoSize = True
        Me.RadioInstall.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioInstall.Location = New System.Drawing.Point(6, 17)
        Me.RadioInstall.Name = "RadioInstall"
        Me.RadioInstall.Size = New System.Drawing.Size(77, 16)
        Me.RadioInstall.TabIndex = 289
        Me.RadioInstall.Text = "安装/升级"
        Me.RadioInstall.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RadioInstall)
        Me.GroupBox1.Controls.Add(Me.RadioRun)
        Me.GroupBox1.Location = New System.Drawing.Point(297, 84)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(170, 44)
        Me.GroupBox1.TabIndex = 290
        Me.GroupBox1.TabStop = False
        '
        'Lbl2
        '
        Me.Lbl2.AutoSize = True
        Me.Lbl2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl2.ForeColor = System.Drawing.Color.DimGray
        Me.Lbl2.Location = New System.Drawing.Point(14, 101)
        Me.Lbl2.Name = "Lbl2"
        Me.Lbl2.Size = New System.Drawing.Size(173, 16)
        Me.Lbl2.TabIndex = 291
        Me.Lbl2.Text = "点击选择要运行的软件："
        '
        'Lbl3
        '
        Me.Lbl3.AutoSize = True
        Me.Lbl3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl3.ForeColor = System.Drawing.Color.DeepPink
        Me.Lbl3.Location = New System.Drawing.Point(12, 52)
        Me.Lbl3.Name = "Lbl3"
        Me.Lbl3.Size = New System.Drawing.Size(308, 16)
        Me.Lbl3.TabIndex = 292
        Me.Lbl3.Text = "重新定义工作方式，让轻松与高效可以兼得！"
        '
        'LabelXML
        '
        Me.LabelXML.AutoSize = True
        Me.LabelXML.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelXML.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelXML.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelXML.Image = CType(resources.GetObject("LabelXML.Image"), System.Drawing.Image)
        Me.LabelXML.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelXML.Location = New System.Drawing.Point(60, 138)
        Me.LabelXML.Name = "LabelXML"
        Me.LabelXML.Size = New System.Drawing.Size(187, 18)
        Me.LabelXML.TabIndex = 293
        Me.LabelXML.Text = "       XML格式数电票阅读器"
        '
        'FrmAll
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(472, 450)
        Me.Controls.Add(Me.LabelXML)
        Me.Controls.Add(Me.Lbl3)
        Me.Controls.Add(Me.Lbl2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.LabelBrowser)
        Me.Controls.Add(Me.LabelTaxInv)
        Me.Controls.Add(Me.LabelEasyTax)
        Me.Controls.Add(Me.LabelAutoInv)
        Me.Controls.Add(Me.LabelSend)
        Me.Controls.Add(Me.LblTitle)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAll"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "bravaLix数电发票全能助手"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblTitle As Label
    Friend WithEvents LabelSend As Label
    Friend WithEvents LabelAutoInv As Label
    Friend WithEvents LabelEasyTax As Label
    Friend WithEvents LabelTaxInv As Label
    Friend WithEvents LabelBrowser As Label
    Friend WithEvents LinkLabel1 As LinkLabel
    Friend WithEvents RadioRun As RadioButton
    Friend WithEvents RadioInstall As RadioButton
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Lbl2 As Label
    Friend WithEvents Lbl3 As Label
    Friend WithEvents LabelXML As Label
End Class
