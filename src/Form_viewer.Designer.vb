<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form_viewer
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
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

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_viewer))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStrip_PCNAME = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.OriginalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EquilibradoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RápidoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EquilibradoTighToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.TelaInteiraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TamanhoOriginalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReduzidoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripDropDownButton2 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.UtilizarTecladoEMouseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SincronizarAÁreaDeTransferênciaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnviarCtrlAltDelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExibirPonteiroDoMouseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DesativarEntradasDeTecladoEMouseRemotasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.CapturarTelaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton_connect = New System.Windows.Forms.ToolStripButton()
        Me.label_status_info = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.Label_Time = New System.Windows.Forms.ToolStripLabel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Viewx0 = New AxViewerX.AxCSC_ViewerXControl()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer_ini = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_update = New System.Windows.Forms.Timer(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.Timer_hide_status = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_record = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_blink = New System.Windows.Forms.Timer(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Timer_end = New System.Windows.Forms.Timer(Me.components)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Viewx0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ToolStrip1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.PictureBox1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Viewx0)
        Me.SplitContainer1.Size = New System.Drawing.Size(882, 450)
        Me.SplitContainer1.SplitterDistance = 37
        Me.SplitContainer1.TabIndex = 1
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStrip_PCNAME, Me.ToolStripButton1, Me.ToolStripSeparator1, Me.ToolStripButton2, Me.ToolStripSeparator2, Me.ToolStripButton3, Me.ToolStripSeparator5, Me.ToolStripButton5, Me.ToolStripSeparator4, Me.ToolStripDropDownButton1, Me.ToolStripSeparator3, Me.ToolStripButton4, Me.ToolStripDropDownButton2, Me.ToolStripSeparator7, Me.ToolStripButton_connect, Me.label_status_info, Me.ToolStripButton8, Me.ToolStripButton6, Me.Label_Time})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(882, 38)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStrip_PCNAME
        '
        Me.ToolStrip_PCNAME.Name = "ToolStrip_PCNAME"
        Me.ToolStrip_PCNAME.Size = New System.Drawing.Size(55, 35)
        Me.ToolStrip_PCNAME.Text = "NomePC"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 35)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        Me.ToolStripButton1.ToolTipText = "Transferência de arquivos"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 38)
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(23, 35)
        Me.ToolStripButton2.Text = "ToolStripButton2"
        Me.ToolStripButton2.ToolTipText = "Chat - Falar com usuário remoto"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 38)
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Size = New System.Drawing.Size(43, 35)
        Me.ToolStripButton3.Text = "Trocar"
        Me.ToolStripButton3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ToolStripButton3.ToolTipText = "Trocar de monitor"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 38)
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OriginalToolStripMenuItem, Me.EquilibradoToolStripMenuItem, Me.RápidoToolStripMenuItem, Me.EquilibradoTighToolStripMenuItem})
        Me.ToolStripButton5.Image = CType(resources.GetObject("ToolStripButton5.Image"), System.Drawing.Image)
        Me.ToolStripButton5.Name = "ToolStripButton5"
        Me.ToolStripButton5.Size = New System.Drawing.Size(90, 35)
        Me.ToolStripButton5.Text = "Qualidade"
        Me.ToolStripButton5.ToolTipText = "Qualidade da imagem"
        '
        'OriginalToolStripMenuItem
        '
        Me.OriginalToolStripMenuItem.Name = "OriginalToolStripMenuItem"
        Me.OriginalToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.OriginalToolStripMenuItem.Text = "Original"
        '
        'EquilibradoToolStripMenuItem
        '
        Me.EquilibradoToolStripMenuItem.Checked = True
        Me.EquilibradoToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.EquilibradoToolStripMenuItem.Name = "EquilibradoToolStripMenuItem"
        Me.EquilibradoToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.EquilibradoToolStripMenuItem.Text = "Equilibrado"
        '
        'RápidoToolStripMenuItem
        '
        Me.RápidoToolStripMenuItem.Name = "RápidoToolStripMenuItem"
        Me.RápidoToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.RápidoToolStripMenuItem.Text = "Rápido"
        '
        'EquilibradoTighToolStripMenuItem
        '
        Me.EquilibradoTighToolStripMenuItem.Name = "EquilibradoTighToolStripMenuItem"
        Me.EquilibradoTighToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.EquilibradoTighToolStripMenuItem.Text = "EquilibradoTigh"
        Me.EquilibradoTighToolStripMenuItem.Visible = False
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 38)
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TelaInteiraToolStripMenuItem, Me.TamanhoOriginalToolStripMenuItem, Me.ReduzidoToolStripMenuItem})
        Me.ToolStripDropDownButton1.Image = CType(resources.GetObject("ToolStripDropDownButton1.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(100, 35)
        Me.ToolStripDropDownButton1.Text = "Visualização"
        '
        'TelaInteiraToolStripMenuItem
        '
        Me.TelaInteiraToolStripMenuItem.Name = "TelaInteiraToolStripMenuItem"
        Me.TelaInteiraToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.TelaInteiraToolStripMenuItem.Text = "Tela inteira"
        '
        'TamanhoOriginalToolStripMenuItem
        '
        Me.TamanhoOriginalToolStripMenuItem.Name = "TamanhoOriginalToolStripMenuItem"
        Me.TamanhoOriginalToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.TamanhoOriginalToolStripMenuItem.Text = "Tamanho original"
        '
        'ReduzidoToolStripMenuItem
        '
        Me.ReduzidoToolStripMenuItem.Checked = True
        Me.ReduzidoToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ReduzidoToolStripMenuItem.Name = "ReduzidoToolStripMenuItem"
        Me.ReduzidoToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.ReduzidoToolStripMenuItem.Text = "Reduzido"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 38)
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton4.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        Me.ToolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.Size = New System.Drawing.Size(46, 35)
        Me.ToolStripButton4.Text = "Sair"
        Me.ToolStripButton4.ToolTipText = "Sair - Fechar conexão"
        Me.ToolStripButton4.Visible = False
        '
        'ToolStripDropDownButton2
        '
        Me.ToolStripDropDownButton2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UtilizarTecladoEMouseToolStripMenuItem, Me.SincronizarAÁreaDeTransferênciaToolStripMenuItem, Me.EnviarCtrlAltDelToolStripMenuItem, Me.ExibirPonteiroDoMouseToolStripMenuItem, Me.DesativarEntradasDeTecladoEMouseRemotasToolStripMenuItem, Me.ToolStripSeparator8, Me.CapturarTelaToolStripMenuItem})
        Me.ToolStripDropDownButton2.Image = CType(resources.GetObject("ToolStripDropDownButton2.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton2.Name = "ToolStripDropDownButton2"
        Me.ToolStripDropDownButton2.Size = New System.Drawing.Size(61, 35)
        Me.ToolStripDropDownButton2.Text = "Mais"
        '
        'UtilizarTecladoEMouseToolStripMenuItem
        '
        Me.UtilizarTecladoEMouseToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.UtilizarTecladoEMouseToolStripMenuItem.Checked = True
        Me.UtilizarTecladoEMouseToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UtilizarTecladoEMouseToolStripMenuItem.Name = "UtilizarTecladoEMouseToolStripMenuItem"
        Me.UtilizarTecladoEMouseToolStripMenuItem.Size = New System.Drawing.Size(322, 22)
        Me.UtilizarTecladoEMouseToolStripMenuItem.Text = "Utilizar teclado e mouse"
        '
        'SincronizarAÁreaDeTransferênciaToolStripMenuItem
        '
        Me.SincronizarAÁreaDeTransferênciaToolStripMenuItem.Checked = True
        Me.SincronizarAÁreaDeTransferênciaToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SincronizarAÁreaDeTransferênciaToolStripMenuItem.Name = "SincronizarAÁreaDeTransferênciaToolStripMenuItem"
        Me.SincronizarAÁreaDeTransferênciaToolStripMenuItem.Size = New System.Drawing.Size(322, 22)
        Me.SincronizarAÁreaDeTransferênciaToolStripMenuItem.Text = "Sincronizar a área de transferência"
        '
        'EnviarCtrlAltDelToolStripMenuItem
        '
        Me.EnviarCtrlAltDelToolStripMenuItem.Image = CType(resources.GetObject("EnviarCtrlAltDelToolStripMenuItem.Image"), System.Drawing.Image)
        Me.EnviarCtrlAltDelToolStripMenuItem.Name = "EnviarCtrlAltDelToolStripMenuItem"
        Me.EnviarCtrlAltDelToolStripMenuItem.Size = New System.Drawing.Size(322, 22)
        Me.EnviarCtrlAltDelToolStripMenuItem.Text = "Enviar Ctrl+Alt+Del"
        '
        'ExibirPonteiroDoMouseToolStripMenuItem
        '
        Me.ExibirPonteiroDoMouseToolStripMenuItem.Name = "ExibirPonteiroDoMouseToolStripMenuItem"
        Me.ExibirPonteiroDoMouseToolStripMenuItem.Size = New System.Drawing.Size(322, 22)
        Me.ExibirPonteiroDoMouseToolStripMenuItem.Text = "Exibir ponteiro do mouse"
        '
        'DesativarEntradasDeTecladoEMouseRemotasToolStripMenuItem
        '
        Me.DesativarEntradasDeTecladoEMouseRemotasToolStripMenuItem.Name = "DesativarEntradasDeTecladoEMouseRemotasToolStripMenuItem"
        Me.DesativarEntradasDeTecladoEMouseRemotasToolStripMenuItem.Size = New System.Drawing.Size(322, 22)
        Me.DesativarEntradasDeTecladoEMouseRemotasToolStripMenuItem.Text = "Desativar entradas de teclado e mouse remotas"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(319, 6)
        '
        'CapturarTelaToolStripMenuItem
        '
        Me.CapturarTelaToolStripMenuItem.Image = CType(resources.GetObject("CapturarTelaToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CapturarTelaToolStripMenuItem.Name = "CapturarTelaToolStripMenuItem"
        Me.CapturarTelaToolStripMenuItem.Size = New System.Drawing.Size(322, 22)
        Me.CapturarTelaToolStripMenuItem.Text = "Capturar tela"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 38)
        '
        'ToolStripButton_connect
        '
        Me.ToolStripButton_connect.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton_connect.ForeColor = System.Drawing.Color.Green
        Me.ToolStripButton_connect.Image = CType(resources.GetObject("ToolStripButton_connect.Image"), System.Drawing.Image)
        Me.ToolStripButton_connect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_connect.Name = "ToolStripButton_connect"
        Me.ToolStripButton_connect.Size = New System.Drawing.Size(75, 35)
        Me.ToolStripButton_connect.Text = "Conectar"
        Me.ToolStripButton_connect.ToolTipText = "Conectar no computador remoto"
        '
        'label_status_info
        '
        Me.label_status_info.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.label_status_info.Name = "label_status_info"
        Me.label_status_info.Size = New System.Drawing.Size(48, 35)
        Me.label_status_info.Text = "Status..."
        '
        'ToolStripButton8
        '
        Me.ToolStripButton8.Image = CType(resources.GetObject("ToolStripButton8.Image"), System.Drawing.Image)
        Me.ToolStripButton8.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton8.Name = "ToolStripButton8"
        Me.ToolStripButton8.Size = New System.Drawing.Size(45, 35)
        Me.ToolStripButton8.Text = "Gravar"
        Me.ToolStripButton8.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripButton6
        '
        Me.ToolStripButton6.Image = CType(resources.GetObject("ToolStripButton6.Image"), System.Drawing.Image)
        Me.ToolStripButton6.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton6.Name = "ToolStripButton6"
        Me.ToolStripButton6.Size = New System.Drawing.Size(62, 35)
        Me.ToolStripButton6.Text = "Gravando"
        Me.ToolStripButton6.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ToolStripButton6.ToolTipText = "Gravando tela do suporte remoto"
        '
        'Label_Time
        '
        Me.Label_Time.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.Label_Time.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Time.ForeColor = System.Drawing.SystemColors.Highlight
        Me.Label_Time.Name = "Label_Time"
        Me.Label_Time.Size = New System.Drawing.Size(37, 35)
        Me.Label_Time.Text = "Time"
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(12, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(177, 155)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'Viewx0
        '
        Me.Viewx0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Viewx0.Enabled = True
        Me.Viewx0.Location = New System.Drawing.Point(0, 0)
        Me.Viewx0.Name = "Viewx0"
        Me.Viewx0.OcxState = CType(resources.GetObject("Viewx0.OcxState"), System.Windows.Forms.AxHost.State)
        Me.Viewx0.Size = New System.Drawing.Size(882, 409)
        Me.Viewx0.TabIndex = 0
        '
        'Timer_ini
        '
        Me.Timer_ini.Interval = 500
        '
        'Timer_update
        '
        Me.Timer_update.Enabled = True
        Me.Timer_update.Interval = 2000
        '
        'Timer_hide_status
        '
        Me.Timer_hide_status.Interval = 10000
        '
        'Timer_record
        '
        '
        'Timer_blink
        '
        Me.Timer_blink.Interval = 400
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "acr_status_gray.ico")
        Me.ImageList1.Images.SetKeyName(1, "acr_status_red.ico")
        Me.ImageList1.Images.SetKeyName(2, "acr_status_green.ico")
        '
        'Timer_end
        '
        Me.Timer_end.Interval = 2000
        '
        'Form_viewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(882, 450)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form_viewer"
        Me.Text = "Orange Remote Access Viewer"
        Me.TopMost = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Viewx0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Viewx0 As AxViewerX.AxCSC_ViewerXControl
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripButton1 As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripButton2 As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ToolStripButton3 As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripButton4 As ToolStripButton
    Friend WithEvents Timer_ini As Timer
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents ToolStripButton_connect As ToolStripButton
    Friend WithEvents Timer_update As Timer
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents ToolStripDropDownButton1 As ToolStripDropDownButton
    Friend WithEvents TelaInteiraToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TamanhoOriginalToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReduzidoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents ToolStripDropDownButton2 As ToolStripDropDownButton
    Friend WithEvents UtilizarTecladoEMouseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SincronizarAÁreaDeTransferênciaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EnviarCtrlAltDelToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ExibirPonteiroDoMouseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents CapturarTelaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As SaveFileDialog
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents label_status_info As ToolStripLabel
    Friend WithEvents Timer_hide_status As Timer
    Friend WithEvents ToolStrip_PCNAME As ToolStripLabel
    Friend WithEvents ToolStripButton6 As ToolStripButton
    Friend WithEvents Timer_record As Timer
    Friend WithEvents ToolStripButton8 As ToolStripButton
    Friend WithEvents Timer_blink As Timer
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents Label_Time As ToolStripLabel
    Friend WithEvents ToolStripButton5 As ToolStripDropDownButton
    Friend WithEvents OriginalToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EquilibradoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RápidoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EquilibradoTighToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DesativarEntradasDeTecladoEMouseRemotasToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Timer_end As Timer
End Class
