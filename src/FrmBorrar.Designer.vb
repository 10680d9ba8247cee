<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBorrar
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TxbQry0 = New System.Windows.Forms.TextBox()
        Me.LblCount = New System.Windows.Forms.Label()
        Me.LblPosSourceInfo = New System.Windows.Forms.Label()
        Me.CboSource = New System.Windows.Forms.ComboBox()
        Me.BtnAbrir = New System.Windows.Forms.Button()
        Me.LblSrcRecCount = New System.Windows.Forms.Label()
        Me.TxbPosSource = New System.Windows.Forms.TextBox()
        Me.DGVSourcePlus = New System.Windows.Forms.DataGridView()
        Me.BtnPOSR = New System.Windows.Forms.Button()
        Me.BtnDelete = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.BgwDelete = New System.ComponentModel.BackgroundWorker()
        Me.BgWLoad = New System.ComponentModel.BackgroundWorker()
        Me.LblMsg = New System.Windows.Forms.Label()
        Me.TxbSNCUT = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DGVSourcePlus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TxbSNCUT)
        Me.GroupBox1.Controls.Add(Me.TxbQry0)
        Me.GroupBox1.Controls.Add(Me.LblCount)
        Me.GroupBox1.Controls.Add(Me.LblPosSourceInfo)
        Me.GroupBox1.Controls.Add(Me.CboSource)
        Me.GroupBox1.Controls.Add(Me.BtnAbrir)
        Me.GroupBox1.Controls.Add(Me.LblSrcRecCount)
        Me.GroupBox1.Controls.Add(Me.TxbPosSource)
        Me.GroupBox1.Controls.Add(Me.DGVSourcePlus)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 11)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(363, 489)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Source"
        '
        'TxbQry0
        '
        Me.TxbQry0.Location = New System.Drawing.Point(7, 460)
        Me.TxbQry0.Name = "TxbQry0"
        Me.TxbQry0.Size = New System.Drawing.Size(106, 20)
        Me.TxbQry0.TabIndex = 10
        '
        'LblCount
        '
        Me.LblCount.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblCount.Location = New System.Drawing.Point(297, 459)
        Me.LblCount.Name = "LblCount"
        Me.LblCount.Size = New System.Drawing.Size(60, 20)
        Me.LblCount.TabIndex = 9
        Me.LblCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblPosSourceInfo
        '
        Me.LblPosSourceInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblPosSourceInfo.Location = New System.Drawing.Point(7, 50)
        Me.LblPosSourceInfo.Name = "LblPosSourceInfo"
        Me.LblPosSourceInfo.Size = New System.Drawing.Size(145, 20)
        Me.LblPosSourceInfo.TabIndex = 8
        Me.LblPosSourceInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CboSource
        '
        Me.CboSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboSource.FormattingEnabled = True
        Me.CboSource.Location = New System.Drawing.Point(272, 49)
        Me.CboSource.Name = "CboSource"
        Me.CboSource.Size = New System.Drawing.Size(85, 21)
        Me.CboSource.TabIndex = 7
        '
        'BtnAbrir
        '
        Me.BtnAbrir.Location = New System.Drawing.Point(272, 17)
        Me.BtnAbrir.Name = "BtnAbrir"
        Me.BtnAbrir.Size = New System.Drawing.Size(84, 23)
        Me.BtnAbrir.TabIndex = 6
        Me.BtnAbrir.Text = "Abrir"
        Me.BtnAbrir.UseVisualStyleBackColor = True
        '
        'LblSrcRecCount
        '
        Me.LblSrcRecCount.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblSrcRecCount.Location = New System.Drawing.Point(158, 50)
        Me.LblSrcRecCount.Name = "LblSrcRecCount"
        Me.LblSrcRecCount.Size = New System.Drawing.Size(108, 20)
        Me.LblSrcRecCount.TabIndex = 5
        Me.LblSrcRecCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxbPosSource
        '
        Me.TxbPosSource.Location = New System.Drawing.Point(6, 19)
        Me.TxbPosSource.Name = "TxbPosSource"
        Me.TxbPosSource.Size = New System.Drawing.Size(260, 20)
        Me.TxbPosSource.TabIndex = 1
        '
        'DGVSourcePlus
        '
        Me.DGVSourcePlus.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVSourcePlus.Location = New System.Drawing.Point(7, 76)
        Me.DGVSourcePlus.Name = "DGVSourcePlus"
        Me.DGVSourcePlus.Size = New System.Drawing.Size(349, 378)
        Me.DGVSourcePlus.TabIndex = 0
        '
        'BtnPOSR
        '
        Me.BtnPOSR.Location = New System.Drawing.Point(353, 2)
        Me.BtnPOSR.Name = "BtnPOSR"
        Me.BtnPOSR.Size = New System.Drawing.Size(23, 14)
        Me.BtnPOSR.TabIndex = 7
        Me.BtnPOSR.UseVisualStyleBackColor = True
        '
        'BtnDelete
        '
        Me.BtnDelete.Location = New System.Drawing.Point(381, 28)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(75, 53)
        Me.BtnDelete.TabIndex = 8
        Me.BtnDelete.Text = "Borrar"
        Me.BtnDelete.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(11, 523)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(365, 10)
        Me.ProgressBar1.TabIndex = 9
        '
        'BgwDelete
        '
        Me.BgwDelete.WorkerReportsProgress = True
        Me.BgwDelete.WorkerSupportsCancellation = True
        '
        'BgWLoad
        '
        Me.BgWLoad.WorkerReportsProgress = True
        Me.BgWLoad.WorkerSupportsCancellation = True
        '
        'LblMsg
        '
        Me.LblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblMsg.Location = New System.Drawing.Point(11, 500)
        Me.LblMsg.Name = "LblMsg"
        Me.LblMsg.Size = New System.Drawing.Size(365, 20)
        Me.LblMsg.TabIndex = 10
        Me.LblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxbSNCUT
        '
        Me.TxbSNCUT.Location = New System.Drawing.Point(8, 91)
        Me.TxbSNCUT.Multiline = True
        Me.TxbSNCUT.Name = "TxbSNCUT"
        Me.TxbSNCUT.ReadOnly = True
        Me.TxbSNCUT.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TxbSNCUT.Size = New System.Drawing.Size(347, 340)
        Me.TxbSNCUT.TabIndex = 11
        '
        'FrmBorrar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(464, 538)
        Me.Controls.Add(Me.LblMsg)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.BtnDelete)
        Me.Controls.Add(Me.BtnPOSR)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmBorrar"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Borrar Registros POS-R"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.DGVSourcePlus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents BtnAbrir As System.Windows.Forms.Button
    Friend WithEvents LblSrcRecCount As System.Windows.Forms.Label
    Friend WithEvents TxbPosSource As System.Windows.Forms.TextBox
    Friend WithEvents DGVSourcePlus As System.Windows.Forms.DataGridView
    Friend WithEvents LblPosSourceInfo As System.Windows.Forms.Label
    Friend WithEvents CboSource As System.Windows.Forms.ComboBox
    Friend WithEvents BtnPOSR As System.Windows.Forms.Button
    Friend WithEvents LblCount As System.Windows.Forms.Label
    Friend WithEvents TxbQry0 As System.Windows.Forms.TextBox
    Friend WithEvents BtnDelete As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents BgwDelete As System.ComponentModel.BackgroundWorker
    Friend WithEvents BgWLoad As System.ComponentModel.BackgroundWorker
    Friend WithEvents LblMsg As System.Windows.Forms.Label
    Friend WithEvents TxbSNCUT As System.Windows.Forms.TextBox

End Class
