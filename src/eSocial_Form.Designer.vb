<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class eSocial_Form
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(eSocial_Form))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.pnFiltroEmpresa = New System.Windows.Forms.Panel()
        Me.rbEmpresasTodas = New System.Windows.Forms.RadioButton()
        Me.rbEmpresasPendentes = New System.Windows.Forms.RadioButton()
        Me.lblSituacao = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BtHideShowCert = New System.Windows.Forms.Button()
        Me.BtHistorico = New System.Windows.Forms.Button()
        Me.PnAguarde = New System.Windows.Forms.Panel()
        Me.PB1 = New System.Windows.Forms.ProgressBar()
        Me.AguardeLabel = New System.Windows.Forms.Label()
        Me.rbProcessamento = New System.Windows.Forms.RadioButton()
        Me.ButtonImprimir = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.BotoesPanel = New System.Windows.Forms.Panel()
        Me.btPreparar = New System.Windows.Forms.Button()
        Me.btEnviar = New System.Windows.Forms.Button()
        Me.btCancelar = New System.Windows.Forms.Button()
        Me.rbEnviados = New System.Windows.Forms.RadioButton()
        Me.rbPendentes = New System.Windows.Forms.RadioButton()
        Me.ckSelecionaTodos = New System.Windows.Forms.CheckBox()
        Me.btConsultarLotes = New System.Windows.Forms.Button()
        Me.DGV1 = New System.Windows.Forms.DataGridView()
        Me.codigo_cln = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.seleciona_cln = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.evento_cln = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EventoDisplayCln = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataEventoCln = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.funcionario_cln = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pdhCln = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.status_cln = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.obs_cln = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btSair = New System.Windows.Forms.Button()
        Me.btFiltro = New System.Windows.Forms.Button()
        Me.cbFirmas = New System.Windows.Forms.ComboBox()
        Me.VersaoLabel = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.AlterarCertificadoButton = New System.Windows.Forms.Button()
        Me.CertificadoPanel = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.maskCnpjCpf = New System.Windows.Forms.MaskedTextBox()
        Me.rbCNPJ = New System.Windows.Forms.RadioButton()
        Me.rbCPF = New System.Windows.Forms.RadioButton()
        Me.MudarCertificadoButton = New System.Windows.Forms.Button()
        Me.cbCertificado = New System.Windows.Forms.ComboBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.rbProducaoRestrita = New System.Windows.Forms.RadioButton()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.rbProducao = New System.Windows.Forms.RadioButton()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.LocalXmlButton = New System.Windows.Forms.Button()
        Me.txtLocaleSocial = New System.Windows.Forms.TextBox()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.GroupBox1.SuspendLayout()
        Me.pnFiltroEmpresa.SuspendLayout()
        Me.PnAguarde.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BotoesPanel.SuspendLayout()
        CType(Me.DGV1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.CertificadoPanel.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(175, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "S e l e c i o n e   a   E m p r e s a"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.pnFiltroEmpresa)
        Me.GroupBox1.Controls.Add(Me.lblSituacao)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.BtHideShowCert)
        Me.GroupBox1.Controls.Add(Me.BtHistorico)
        Me.GroupBox1.Controls.Add(Me.PnAguarde)
        Me.GroupBox1.Controls.Add(Me.rbProcessamento)
        Me.GroupBox1.Controls.Add(Me.ButtonImprimir)
        Me.GroupBox1.Controls.Add(Me.PictureBox1)
        Me.GroupBox1.Controls.Add(Me.BotoesPanel)
        Me.GroupBox1.Controls.Add(Me.rbEnviados)
        Me.GroupBox1.Controls.Add(Me.rbPendentes)
        Me.GroupBox1.Controls.Add(Me.ckSelecionaTodos)
        Me.GroupBox1.Controls.Add(Me.btConsultarLotes)
        Me.GroupBox1.Controls.Add(Me.DGV1)
        Me.GroupBox1.Controls.Add(Me.btSair)
        Me.GroupBox1.Controls.Add(Me.btFiltro)
        Me.GroupBox1.Controls.Add(Me.cbFirmas)
        Me.GroupBox1.Font = New System.Drawing.Font("Calibri", 9.0!)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 176)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(877, 442)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'pnFiltroEmpresa
        '
        Me.pnFiltroEmpresa.Controls.Add(Me.rbEmpresasTodas)
        Me.pnFiltroEmpresa.Controls.Add(Me.rbEmpresasPendentes)
        Me.pnFiltroEmpresa.Location = New System.Drawing.Point(187, 17)
        Me.pnFiltroEmpresa.Name = "pnFiltroEmpresa"
        Me.pnFiltroEmpresa.Size = New System.Drawing.Size(145, 18)
        Me.pnFiltroEmpresa.TabIndex = 22
        '
        'rbEmpresasTodas
        '
        Me.rbEmpresasTodas.AutoSize = True
        Me.rbEmpresasTodas.Location = New System.Drawing.Point(83, 0)
        Me.rbEmpresasTodas.Name = "rbEmpresasTodas"
        Me.rbEmpresasTodas.Size = New System.Drawing.Size(57, 18)
        Me.rbEmpresasTodas.TabIndex = 2
        Me.rbEmpresasTodas.TabStop = True
        Me.rbEmpresasTodas.Text = "Todas"
        Me.rbEmpresasTodas.UseVisualStyleBackColor = True
        '
        'rbEmpresasPendentes
        '
        Me.rbEmpresasPendentes.AutoSize = True
        Me.rbEmpresasPendentes.Location = New System.Drawing.Point(0, 0)
        Me.rbEmpresasPendentes.Name = "rbEmpresasPendentes"
        Me.rbEmpresasPendentes.Size = New System.Drawing.Size(77, 18)
        Me.rbEmpresasPendentes.TabIndex = 1
        Me.rbEmpresasPendentes.TabStop = True
        Me.rbEmpresasPendentes.Text = "Pendente"
        Me.rbEmpresasPendentes.UseVisualStyleBackColor = True
        '
        'lblSituacao
        '
        Me.lblSituacao.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSituacao.AutoSize = True
        Me.lblSituacao.Location = New System.Drawing.Point(590, 64)
        Me.lblSituacao.Name = "lblSituacao"
        Me.lblSituacao.Size = New System.Drawing.Size(0, 14)
        Me.lblSituacao.TabIndex = 21
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Red
        Me.Label2.Location = New System.Drawing.Point(782, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 14)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "PCMSO Vencido"
        Me.Label2.Visible = False
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Webdings", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Red
        Me.Label3.Location = New System.Drawing.Point(767, 62)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(21, 19)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "i"
        Me.Label3.Visible = False
        '
        'BtHideShowCert
        '
        Me.BtHideShowCert.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.BtHideShowCert.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtHideShowCert.Location = New System.Drawing.Point(363, 9)
        Me.BtHideShowCert.Name = "BtHideShowCert"
        Me.BtHideShowCert.Size = New System.Drawing.Size(150, 23)
        Me.BtHideShowCert.TabIndex = 18
        Me.BtHideShowCert.Text = "Ocultar Certificado"
        Me.BtHideShowCert.UseVisualStyleBackColor = True
        '
        'BtHistorico
        '
        Me.BtHistorico.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtHistorico.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtHistorico.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtHistorico.ForeColor = System.Drawing.Color.Black
        Me.BtHistorico.Image = Global.RalvaNia.My.Resources.Resources.btDuplicar32
        Me.BtHistorico.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtHistorico.Location = New System.Drawing.Point(645, 396)
        Me.BtHistorico.Name = "BtHistorico"
        Me.BtHistorico.Size = New System.Drawing.Size(110, 40)
        Me.BtHistorico.TabIndex = 17
        Me.BtHistorico.Text = "Histórico"
        Me.BtHistorico.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PnAguarde
        '
        Me.PnAguarde.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PnAguarde.Controls.Add(Me.PB1)
        Me.PnAguarde.Controls.Add(Me.AguardeLabel)
        Me.PnAguarde.Location = New System.Drawing.Point(197, 185)
        Me.PnAguarde.Name = "PnAguarde"
        Me.PnAguarde.Size = New System.Drawing.Size(482, 100)
        Me.PnAguarde.TabIndex = 16
        Me.PnAguarde.Visible = False
        '
        'PB1
        '
        Me.PB1.Location = New System.Drawing.Point(42, 46)
        Me.PB1.Name = "PB1"
        Me.PB1.Size = New System.Drawing.Size(398, 23)
        Me.PB1.TabIndex = 1
        '
        'AguardeLabel
        '
        Me.AguardeLabel.AutoSize = True
        Me.AguardeLabel.Font = New System.Drawing.Font("Calibri", 15.0!, System.Drawing.FontStyle.Bold)
        Me.AguardeLabel.Location = New System.Drawing.Point(179, 13)
        Me.AguardeLabel.Name = "AguardeLabel"
        Me.AguardeLabel.Size = New System.Drawing.Size(124, 24)
        Me.AguardeLabel.TabIndex = 0
        Me.AguardeLabel.Text = "A G U A R D E"
        '
        'rbProcessamento
        '
        Me.rbProcessamento.AutoSize = True
        Me.rbProcessamento.Location = New System.Drawing.Point(213, 63)
        Me.rbProcessamento.Name = "rbProcessamento"
        Me.rbProcessamento.Size = New System.Drawing.Size(172, 18)
        Me.rbProcessamento.TabIndex = 15
        Me.rbProcessamento.Text = "E m   P r o c e s s a m e n t o"
        '
        'ButtonImprimir
        '
        Me.ButtonImprimir.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ButtonImprimir.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonImprimir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonImprimir.ForeColor = System.Drawing.Color.Black
        Me.ButtonImprimir.Image = Global.RalvaNia.My.Resources.Resources.btImpressora32
        Me.ButtonImprimir.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.ButtonImprimir.Location = New System.Drawing.Point(518, 396)
        Me.ButtonImprimir.Name = "ButtonImprimir"
        Me.ButtonImprimir.Size = New System.Drawing.Size(110, 40)
        Me.ButtonImprimir.TabIndex = 14
        Me.ButtonImprimir.Text = "Impr. Lotes" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "eSocial"
        Me.ButtonImprimir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox1.Location = New System.Drawing.Point(832, 7)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(39, 26)
        Me.PictureBox1.TabIndex = 13
        Me.PictureBox1.TabStop = False
        '
        'BotoesPanel
        '
        Me.BotoesPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BotoesPanel.Controls.Add(Me.btPreparar)
        Me.BotoesPanel.Controls.Add(Me.btEnviar)
        Me.BotoesPanel.Controls.Add(Me.btCancelar)
        Me.BotoesPanel.Location = New System.Drawing.Point(9, 396)
        Me.BotoesPanel.Name = "BotoesPanel"
        Me.BotoesPanel.Size = New System.Drawing.Size(376, 40)
        Me.BotoesPanel.TabIndex = 12
        '
        'btPreparar
        '
        Me.btPreparar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btPreparar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btPreparar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btPreparar.ForeColor = System.Drawing.Color.Black
        Me.btPreparar.Image = Global.RalvaNia.My.Resources.Resources.btESocial_Image
        Me.btPreparar.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.btPreparar.Location = New System.Drawing.Point(0, 0)
        Me.btPreparar.Name = "btPreparar"
        Me.btPreparar.Size = New System.Drawing.Size(110, 40)
        Me.btPreparar.TabIndex = 3
        Me.btPreparar.Text = "Preparar XML" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "eSocial"
        Me.btPreparar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btEnviar
        '
        Me.btEnviar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btEnviar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btEnviar.Enabled = False
        Me.btEnviar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btEnviar.ForeColor = System.Drawing.Color.Black
        Me.btEnviar.Image = CType(resources.GetObject("btEnviar.Image"), System.Drawing.Image)
        Me.btEnviar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btEnviar.Location = New System.Drawing.Point(128, 0)
        Me.btEnviar.Name = "btEnviar"
        Me.btEnviar.Size = New System.Drawing.Size(110, 40)
        Me.btEnviar.TabIndex = 6
        Me.btEnviar.Text = "E n v i a r" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "eSocial"
        Me.btEnviar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btCancelar
        '
        Me.btCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btCancelar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btCancelar.Enabled = False
        Me.btCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btCancelar.Image = CType(resources.GetObject("btCancelar.Image"), System.Drawing.Image)
        Me.btCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btCancelar.Location = New System.Drawing.Point(258, 0)
        Me.btCancelar.Name = "btCancelar"
        Me.btCancelar.Size = New System.Drawing.Size(110, 40)
        Me.btCancelar.TabIndex = 7
        Me.btCancelar.Text = "Cancelar" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "eSocial"
        Me.btCancelar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rbEnviados
        '
        Me.rbEnviados.AutoSize = True
        Me.rbEnviados.Location = New System.Drawing.Point(389, 63)
        Me.rbEnviados.Name = "rbEnviados"
        Me.rbEnviados.Size = New System.Drawing.Size(95, 18)
        Me.rbEnviados.TabIndex = 11
        Me.rbEnviados.Text = "E n v i a d o s"
        '
        'rbPendentes
        '
        Me.rbPendentes.AutoSize = True
        Me.rbPendentes.Checked = True
        Me.rbPendentes.Location = New System.Drawing.Point(102, 63)
        Me.rbPendentes.Name = "rbPendentes"
        Me.rbPendentes.Size = New System.Drawing.Size(107, 18)
        Me.rbPendentes.TabIndex = 10
        Me.rbPendentes.TabStop = True
        Me.rbPendentes.Text = "P e n d e n t e s"
        '
        'ckSelecionaTodos
        '
        Me.ckSelecionaTodos.AutoSize = True
        Me.ckSelecionaTodos.Location = New System.Drawing.Point(14, 63)
        Me.ckSelecionaTodos.Name = "ckSelecionaTodos"
        Me.ckSelecionaTodos.Size = New System.Drawing.Size(71, 18)
        Me.ckSelecionaTodos.TabIndex = 9
        Me.ckSelecionaTodos.Text = "T o d o s"
        '
        'btConsultarLotes
        '
        Me.btConsultarLotes.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btConsultarLotes.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btConsultarLotes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btConsultarLotes.ForeColor = System.Drawing.Color.Black
        Me.btConsultarLotes.Image = CType(resources.GetObject("btConsultarLotes.Image"), System.Drawing.Image)
        Me.btConsultarLotes.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.btConsultarLotes.Location = New System.Drawing.Point(391, 396)
        Me.btConsultarLotes.Name = "btConsultarLotes"
        Me.btConsultarLotes.Size = New System.Drawing.Size(110, 40)
        Me.btConsultarLotes.TabIndex = 8
        Me.btConsultarLotes.Text = "Consultar Lotes" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "eSocial"
        Me.btConsultarLotes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DGV1
        '
        Me.DGV1.AllowUserToAddRows = False
        Me.DGV1.AllowUserToDeleteRows = False
        Me.DGV1.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.DGV1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DGV1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV1.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DGV1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DGV1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.RaisedHorizontal
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Calibri", 9.0!)
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DGV1.ColumnHeadersHeight = 22
        Me.DGV1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DGV1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.codigo_cln, Me.seleciona_cln, Me.evento_cln, Me.EventoDisplayCln, Me.DataEventoCln, Me.funcionario_cln, Me.pdhCln, Me.status_cln, Me.obs_cln})
        Me.DGV1.Location = New System.Drawing.Point(9, 87)
        Me.DGV1.MultiSelect = False
        Me.DGV1.Name = "DGV1"
        Me.DGV1.RowHeadersVisible = False
        Me.DGV1.Size = New System.Drawing.Size(862, 306)
        Me.DGV1.TabIndex = 5
        '
        'codigo_cln
        '
        Me.codigo_cln.DataPropertyName = "Codigo"
        Me.codigo_cln.HeaderText = "codigo_cln"
        Me.codigo_cln.Name = "codigo_cln"
        Me.codigo_cln.Visible = False
        '
        'seleciona_cln
        '
        Me.seleciona_cln.DataPropertyName = "Selecionado"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.seleciona_cln.DefaultCellStyle = DataGridViewCellStyle3
        Me.seleciona_cln.HeaderText = "SELECIONA"
        Me.seleciona_cln.Name = "seleciona_cln"
        Me.seleciona_cln.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.seleciona_cln.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.seleciona_cln.Width = 68
        '
        'evento_cln
        '
        Me.evento_cln.DataPropertyName = "Evento"
        Me.evento_cln.HeaderText = "evento_cln"
        Me.evento_cln.Name = "evento_cln"
        Me.evento_cln.ReadOnly = True
        Me.evento_cln.Visible = False
        Me.evento_cln.Width = 65
        '
        'EventoDisplayCln
        '
        Me.EventoDisplayCln.DataPropertyName = "EventoDisplay"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.EventoDisplayCln.DefaultCellStyle = DataGridViewCellStyle4
        Me.EventoDisplayCln.HeaderText = "EVENTO"
        Me.EventoDisplayCln.Name = "EventoDisplayCln"
        Me.EventoDisplayCln.ReadOnly = True
        Me.EventoDisplayCln.Width = 65
        '
        'DataEventoCln
        '
        Me.DataEventoCln.DataPropertyName = "DataEvento"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DataEventoCln.DefaultCellStyle = DataGridViewCellStyle5
        Me.DataEventoCln.HeaderText = "DT.EVENTO"
        Me.DataEventoCln.Name = "DataEventoCln"
        Me.DataEventoCln.Width = 68
        '
        'funcionario_cln
        '
        Me.funcionario_cln.DataPropertyName = "Funcionario"
        Me.funcionario_cln.HeaderText = "F U N C I O N Á R I O S"
        Me.funcionario_cln.Name = "funcionario_cln"
        Me.funcionario_cln.ReadOnly = True
        Me.funcionario_cln.Width = 300
        '
        'pdhCln
        '
        Me.pdhCln.DataPropertyName = "DataProcessamento"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.pdhCln.DefaultCellStyle = DataGridViewCellStyle6
        Me.pdhCln.HeaderText = "DT.PROCESSAMENTO"
        Me.pdhCln.Name = "pdhCln"
        Me.pdhCln.Width = 120
        '
        'status_cln
        '
        Me.status_cln.DataPropertyName = "Status"
        Me.status_cln.HeaderText = "STATUS"
        Me.status_cln.Name = "status_cln"
        Me.status_cln.ReadOnly = True
        Me.status_cln.Width = 65
        '
        'obs_cln
        '
        Me.obs_cln.DataPropertyName = "Observacao"
        Me.obs_cln.HeaderText = "OBSERVAÇÃO"
        Me.obs_cln.Name = "obs_cln"
        Me.obs_cln.ReadOnly = True
        Me.obs_cln.Width = 150
        '
        'btSair
        '
        Me.btSair.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSair.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btSair.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btSair.Image = Global.RalvaNia.My.Resources.Resources.btSair32
        Me.btSair.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btSair.Location = New System.Drawing.Point(771, 396)
        Me.btSair.Name = "btSair"
        Me.btSair.Size = New System.Drawing.Size(100, 40)
        Me.btSair.TabIndex = 4
        Me.btSair.Text = "&S a i r"
        Me.btSair.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btFiltro
        '
        Me.btFiltro.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btFiltro.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btFiltro.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btFiltro.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btFiltro.Location = New System.Drawing.Point(793, 35)
        Me.btFiltro.Name = "btFiltro"
        Me.btFiltro.Size = New System.Drawing.Size(78, 23)
        Me.btFiltro.TabIndex = 2
        Me.btFiltro.Text = "&F i l t r o"
        '
        'cbFirmas
        '
        Me.cbFirmas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbFirmas.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cbFirmas.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbFirmas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFirmas.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbFirmas.FormattingEnabled = True
        Me.cbFirmas.Location = New System.Drawing.Point(9, 35)
        Me.cbFirmas.Name = "cbFirmas"
        Me.cbFirmas.Size = New System.Drawing.Size(778, 22)
        Me.cbFirmas.TabIndex = 1
        '
        'VersaoLabel
        '
        Me.VersaoLabel.AutoSize = True
        Me.VersaoLabel.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VersaoLabel.ForeColor = System.Drawing.Color.Red
        Me.VersaoLabel.Location = New System.Drawing.Point(4, 1)
        Me.VersaoLabel.Name = "VersaoLabel"
        Me.VersaoLabel.Size = New System.Drawing.Size(220, 26)
        Me.VersaoLabel.TabIndex = 2
        Me.VersaoLabel.Text = "eSocial - Versão 1.0.0.36"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.AlterarCertificadoButton)
        Me.GroupBox2.Controls.Add(Me.CertificadoPanel)
        Me.GroupBox2.Font = New System.Drawing.Font("Calibri", 9.0!)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 31)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(877, 148)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "I N F O R M A Ç Õ E S   D O   C E R T I F I C A D O"
        '
        'AlterarCertificadoButton
        '
        Me.AlterarCertificadoButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlterarCertificadoButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AlterarCertificadoButton.Image = CType(resources.GetObject("AlterarCertificadoButton.Image"), System.Drawing.Image)
        Me.AlterarCertificadoButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.AlterarCertificadoButton.Location = New System.Drawing.Point(738, 12)
        Me.AlterarCertificadoButton.Name = "AlterarCertificadoButton"
        Me.AlterarCertificadoButton.Size = New System.Drawing.Size(133, 133)
        Me.AlterarCertificadoButton.TabIndex = 1
        Me.AlterarCertificadoButton.Text = "Alterar Dados Certificado Digital"
        Me.AlterarCertificadoButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AlterarCertificadoButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'CertificadoPanel
        '
        Me.CertificadoPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CertificadoPanel.Controls.Add(Me.Panel2)
        Me.CertificadoPanel.Controls.Add(Me.MudarCertificadoButton)
        Me.CertificadoPanel.Controls.Add(Me.cbCertificado)
        Me.CertificadoPanel.Controls.Add(Me.Label59)
        Me.CertificadoPanel.Controls.Add(Me.rbProducaoRestrita)
        Me.CertificadoPanel.Controls.Add(Me.Label58)
        Me.CertificadoPanel.Controls.Add(Me.rbProducao)
        Me.CertificadoPanel.Controls.Add(Me.Label32)
        Me.CertificadoPanel.Controls.Add(Me.LocalXmlButton)
        Me.CertificadoPanel.Controls.Add(Me.txtLocaleSocial)
        Me.CertificadoPanel.Enabled = False
        Me.CertificadoPanel.Location = New System.Drawing.Point(6, 12)
        Me.CertificadoPanel.Name = "CertificadoPanel"
        Me.CertificadoPanel.Size = New System.Drawing.Size(726, 133)
        Me.CertificadoPanel.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.maskCnpjCpf)
        Me.Panel2.Controls.Add(Me.rbCNPJ)
        Me.Panel2.Controls.Add(Me.rbCPF)
        Me.Panel2.Location = New System.Drawing.Point(10, 105)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(285, 22)
        Me.Panel2.TabIndex = 43
        '
        'maskCnpjCpf
        '
        Me.maskCnpjCpf.Location = New System.Drawing.Point(123, 0)
        Me.maskCnpjCpf.Mask = "##,###,###/####-##"
        Me.maskCnpjCpf.Name = "maskCnpjCpf"
        Me.maskCnpjCpf.Size = New System.Drawing.Size(158, 22)
        Me.maskCnpjCpf.TabIndex = 39
        '
        'rbCNPJ
        '
        Me.rbCNPJ.AutoSize = True
        Me.rbCNPJ.Checked = True
        Me.rbCNPJ.Location = New System.Drawing.Point(0, 1)
        Me.rbCNPJ.Name = "rbCNPJ"
        Me.rbCNPJ.Size = New System.Drawing.Size(59, 18)
        Me.rbCNPJ.TabIndex = 37
        Me.rbCNPJ.TabStop = True
        Me.rbCNPJ.Tag = "1"
        Me.rbCNPJ.Text = "e-CNPJ"
        '
        'rbCPF
        '
        Me.rbCPF.AutoSize = True
        Me.rbCPF.Location = New System.Drawing.Point(64, 1)
        Me.rbCPF.Name = "rbCPF"
        Me.rbCPF.Size = New System.Drawing.Size(54, 18)
        Me.rbCPF.TabIndex = 38
        Me.rbCPF.Tag = "2"
        Me.rbCPF.Text = "e-CPF"
        '
        'MudarCertificadoButton
        '
        Me.MudarCertificadoButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MudarCertificadoButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MudarCertificadoButton.Location = New System.Drawing.Point(600, 105)
        Me.MudarCertificadoButton.Name = "MudarCertificadoButton"
        Me.MudarCertificadoButton.Size = New System.Drawing.Size(116, 23)
        Me.MudarCertificadoButton.TabIndex = 42
        Me.MudarCertificadoButton.Text = "Alterar Certificado"
        '
        'cbCertificado
        '
        Me.cbCertificado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbCertificado.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cbCertificado.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbCertificado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCertificado.DropDownWidth = 600
        Me.cbCertificado.Enabled = False
        Me.cbCertificado.FormattingEnabled = True
        Me.cbCertificado.Location = New System.Drawing.Point(10, 77)
        Me.cbCertificado.Name = "cbCertificado"
        Me.cbCertificado.Size = New System.Drawing.Size(706, 22)
        Me.cbCertificado.TabIndex = 41
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.Location = New System.Drawing.Point(7, 60)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(63, 14)
        Me.Label59.TabIndex = 40
        Me.Label59.Text = "Certificado"
        '
        'rbProducaoRestrita
        '
        Me.rbProducaoRestrita.AutoSize = True
        Me.rbProducaoRestrita.Location = New System.Drawing.Point(233, 37)
        Me.rbProducaoRestrita.Name = "rbProducaoRestrita"
        Me.rbProducaoRestrita.Size = New System.Drawing.Size(121, 18)
        Me.rbProducaoRestrita.TabIndex = 26
        Me.rbProducaoRestrita.TabStop = True
        Me.rbProducaoRestrita.Text = "Produção Restrita"
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Location = New System.Drawing.Point(7, 39)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(150, 14)
        Me.Label58.TabIndex = 25
        Me.Label58.Text = "Selecione o Tipo de Envio:"
        '
        'rbProducao
        '
        Me.rbProducao.AutoSize = True
        Me.rbProducao.Location = New System.Drawing.Point(157, 37)
        Me.rbProducao.Name = "rbProducao"
        Me.rbProducao.Size = New System.Drawing.Size(75, 18)
        Me.rbProducao.TabIndex = 24
        Me.rbProducao.TabStop = True
        Me.rbProducao.Text = "Produção"
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(7, 5)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(94, 30)
        Me.Label32.TabIndex = 21
        Me.Label32.Text = "Local dos Eventos XML eSocial"
        '
        'LocalXmlButton
        '
        Me.LocalXmlButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LocalXmlButton.Location = New System.Drawing.Point(641, 9)
        Me.LocalXmlButton.Name = "LocalXmlButton"
        Me.LocalXmlButton.Size = New System.Drawing.Size(75, 23)
        Me.LocalXmlButton.TabIndex = 22
        Me.LocalXmlButton.Text = "L o c a l"
        '
        'txtLocaleSocial
        '
        Me.txtLocaleSocial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLocaleSocial.Location = New System.Drawing.Point(101, 9)
        Me.txtLocaleSocial.MaxLength = 90
        Me.txtLocaleSocial.Name = "txtLocaleSocial"
        Me.txtLocaleSocial.Size = New System.Drawing.Size(534, 22)
        Me.txtLocaleSocial.TabIndex = 23
        '
        'eSocial_Form
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(892, 627)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.VersaoLabel)
        Me.Controls.Add(Me.GroupBox1)
        Me.DoubleBuffered = True
        Me.Name = "eSocial_Form"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "QuaveTix - eSocial Transmissor"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.pnFiltroEmpresa.ResumeLayout(False)
        Me.pnFiltroEmpresa.PerformLayout()
        Me.PnAguarde.ResumeLayout(False)
        Me.PnAguarde.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BotoesPanel.ResumeLayout(False)
        CType(Me.DGV1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.CertificadoPanel.ResumeLayout(False)
        Me.CertificadoPanel.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents cbFirmas As ComboBox
    Friend WithEvents btFiltro As Button
    Friend WithEvents DGV1 As DataGridView
    Friend WithEvents btSair As Button
    Friend WithEvents btPreparar As Button
    Friend WithEvents btCancelar As Button
    Friend WithEvents btEnviar As Button
    Friend WithEvents btConsultarLotes As Button
    Friend WithEvents ckSelecionaTodos As CheckBox
    Friend WithEvents rbEnviados As RadioButton
    Friend WithEvents rbPendentes As RadioButton
    Friend WithEvents VersaoLabel As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents CertificadoPanel As Panel
    Friend WithEvents cbCertificado As ComboBox
    Friend WithEvents Label59 As Label
    Friend WithEvents maskCnpjCpf As MaskedTextBox
    Friend WithEvents rbCPF As RadioButton
    Friend WithEvents rbCNPJ As RadioButton
    Friend WithEvents rbProducaoRestrita As RadioButton
    Friend WithEvents Label58 As Label
    Friend WithEvents rbProducao As RadioButton
    Friend WithEvents Label32 As Label
    Friend WithEvents LocalXmlButton As Button
    Friend WithEvents txtLocaleSocial As TextBox
    Friend WithEvents MudarCertificadoButton As Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents AlterarCertificadoButton As Button
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents BotoesPanel As Panel
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents ButtonImprimir As Button
    Friend WithEvents rbProcessamento As RadioButton
    Friend WithEvents PnAguarde As Panel
    Friend WithEvents PB1 As ProgressBar
    Friend WithEvents AguardeLabel As Label
    Friend WithEvents BtHistorico As Button
    Friend WithEvents BtHideShowCert As Button
    Friend WithEvents codigo_cln As DataGridViewTextBoxColumn
    Friend WithEvents seleciona_cln As DataGridViewCheckBoxColumn
    Friend WithEvents evento_cln As DataGridViewTextBoxColumn
    Friend WithEvents EventoDisplayCln As DataGridViewTextBoxColumn
    Friend WithEvents DataEventoCln As DataGridViewTextBoxColumn
    Friend WithEvents funcionario_cln As DataGridViewTextBoxColumn
    Friend WithEvents pdhCln As DataGridViewTextBoxColumn
    Friend WithEvents status_cln As DataGridViewTextBoxColumn
    Friend WithEvents obs_cln As DataGridViewTextBoxColumn
    Friend WithEvents Label2 As Label
    Friend WithEvents lblSituacao As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents pnFiltroEmpresa As Panel
    Friend WithEvents rbEmpresasPendentes As RadioButton
    Friend WithEvents rbEmpresasTodas As RadioButton
End Class
