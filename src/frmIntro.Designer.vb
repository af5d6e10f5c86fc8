<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIntro
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents lblTitulo As System.Windows.Forms.Label
	Public WithEvents imgLogo As System.Windows.Forms.PictureBox
	Public WithEvents picBaner As System.Windows.Forms.Panel
	Public WithEvents lstInfo As System.Windows.Forms.ListBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmIntro))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.picBaner = New System.Windows.Forms.Panel
		Me.lblTitulo = New System.Windows.Forms.Label
		Me.lblInfoVersao = New System.Windows.Forms.Label
		Me.imgLogo = New System.Windows.Forms.PictureBox
		Me.lstInfo = New System.Windows.Forms.ListBox
		Me.fraQuadro = New System.Windows.Forms.GroupBox
		Me.picBaner.SuspendLayout()
		CType(Me.imgLogo, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraQuadro.SuspendLayout()
		Me.SuspendLayout()
		Me.picBaner.BackColor = System.Drawing.SystemColors.Window
		Me.picBaner.Controls.Add(Me.lblTitulo)
		Me.picBaner.Controls.Add(Me.lblInfoVersao)
		Me.picBaner.Controls.Add(Me.imgLogo)
		Me.picBaner.Cursor = System.Windows.Forms.Cursors.Default
		Me.picBaner.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picBaner.Location = New System.Drawing.Point(-15, -6)
		Me.picBaner.Name = "picBaner"
		Me.picBaner.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picBaner.Size = New System.Drawing.Size(595, 116)
		Me.picBaner.TabIndex = 3
		Me.lblTitulo.BackColor = System.Drawing.Color.Transparent
		Me.lblTitulo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblTitulo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblTitulo.Location = New System.Drawing.Point(106, 15)
		Me.lblTitulo.Name = "lblTitulo"
		Me.lblTitulo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblTitulo.Size = New System.Drawing.Size(461, 40)
		Me.lblTitulo.TabIndex = 5
		Me.lblTitulo.Text = "Atenção: o %1 e seus componentes estão sendo Atualizados. Aguarde o processamento" & _
			" das tarefas..."
		Me.lblInfoVersao.Location = New System.Drawing.Point(106, 55)
		Me.lblInfoVersao.Name = "lblInfoVersao"
		Me.lblInfoVersao.Size = New System.Drawing.Size(461, 53)
		Me.lblInfoVersao.TabIndex = 2
		Me.lblInfoVersao.Text = "Processando..."
		Me.imgLogo.Cursor = System.Windows.Forms.Cursors.Default
		Me.imgLogo.Image = CType(resources.GetObject("imgLogo.Image"), System.Drawing.Image)
		Me.imgLogo.Location = New System.Drawing.Point(27, 18)
		Me.imgLogo.Margin = New System.Windows.Forms.Padding(3, 3, 12, 3)
		Me.imgLogo.Name = "imgLogo"
		Me.imgLogo.Size = New System.Drawing.Size(64, 64)
		Me.imgLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.imgLogo.TabIndex = 6
		Me.imgLogo.TabStop = False
		Me.lstInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.lstInfo.BackColor = System.Drawing.SystemColors.Window
		Me.lstInfo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstInfo.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstInfo.Location = New System.Drawing.Point(9, 16)
		Me.lstInfo.Name = "lstInfo"
		Me.lstInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstInfo.Size = New System.Drawing.Size(522, 264)
		Me.lstInfo.TabIndex = 1
		Me.fraQuadro.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.fraQuadro.BackColor = System.Drawing.SystemColors.Control
		Me.fraQuadro.Controls.Add(Me.lstInfo)
		Me.fraQuadro.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraQuadro.Location = New System.Drawing.Point(12, 116)
		Me.fraQuadro.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
		Me.fraQuadro.Name = "fraQuadro"
		Me.fraQuadro.Padding = New System.Windows.Forms.Padding(0)
		Me.fraQuadro.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraQuadro.Size = New System.Drawing.Size(540, 290)
		Me.fraQuadro.TabIndex = 0
		Me.fraQuadro.TabStop = False
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(564, 415)
		Me.ControlBox = False
		Me.Controls.Add(Me.fraQuadro)
		Me.Controls.Add(Me.picBaner)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmIntro"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "%1 - Atualização Automática"
		Me.picBaner.ResumeLayout(False)
		Me.picBaner.PerformLayout()
		CType(Me.imgLogo, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraQuadro.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents lblInfoVersao As System.Windows.Forms.Label
	Public WithEvents fraQuadro As System.Windows.Forms.GroupBox
#End Region
End Class
