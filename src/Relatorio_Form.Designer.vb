<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Relatorio_Form
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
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

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBoxFirma = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBoxStatus = New System.Windows.Forms.ComboBox()
        Me.ButtonImprimir = New System.Windows.Forms.Button()
        Me.ButtonSair = New System.Windows.Forms.Button()
        Me.GroupBoxCorpo = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RadioButtonSemVinculo = New System.Windows.Forms.RadioButton()
        Me.RadioButtonEmpresas = New System.Windows.Forms.RadioButton()
        Me.GroupBoxPeriodo = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DateTimePickerAte = New System.Windows.Forms.DateTimePicker()
        Me.DateTimePickerDe = New System.Windows.Forms.DateTimePicker()
        Me.RadioButtonPeriodo = New System.Windows.Forms.RadioButton()
        Me.RadioButtonTudo = New System.Windows.Forms.RadioButton()
        Me.GroupBoxCorpo.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBoxPeriodo.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(163, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "S e l e c i o n e   a   E m p r e s a"
        '
        'ComboBoxFirma
        '
        Me.ComboBoxFirma.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxFirma.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboBoxFirma.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboBoxFirma.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxFirma.FormattingEnabled = True
        Me.ComboBoxFirma.Location = New System.Drawing.Point(7, 38)
        Me.ComboBoxFirma.Name = "ComboBoxFirma"
        Me.ComboBoxFirma.Size = New System.Drawing.Size(500, 22)
        Me.ComboBoxFirma.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(148, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "S e l e c i o n e   o   S t a t u s"
        '
        'ComboBoxStatus
        '
        Me.ComboBoxStatus.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboBoxStatus.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboBoxStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxStatus.FormattingEnabled = True
        Me.ComboBoxStatus.Location = New System.Drawing.Point(7, 80)
        Me.ComboBoxStatus.Name = "ComboBoxStatus"
        Me.ComboBoxStatus.Size = New System.Drawing.Size(241, 22)
        Me.ComboBoxStatus.TabIndex = 3
        '
        'ButtonImprimir
        '
        Me.ButtonImprimir.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ButtonImprimir.BackColor = System.Drawing.Color.Transparent
        Me.ButtonImprimir.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonImprimir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonImprimir.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonImprimir.ForeColor = System.Drawing.Color.Black
        Me.ButtonImprimir.Image = My.Resources.Resources.btImpressora32
        Me.ButtonImprimir.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.ButtonImprimir.Location = New System.Drawing.Point(123, 234)
        Me.ButtonImprimir.Name = "ButtonImprimir"
        Me.ButtonImprimir.Size = New System.Drawing.Size(110, 40)
        Me.ButtonImprimir.TabIndex = 16
        Me.ButtonImprimir.Text = "Visualizar"
        Me.ButtonImprimir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ButtonImprimir.UseVisualStyleBackColor = False
        '
        'ButtonSair
        '
        Me.ButtonSair.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ButtonSair.BackColor = System.Drawing.Color.Transparent
        Me.ButtonSair.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonSair.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonSair.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonSair.Image = My.Resources.Resources.btSair32
        Me.ButtonSair.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonSair.Location = New System.Drawing.Point(291, 234)
        Me.ButtonSair.Name = "ButtonSair"
        Me.ButtonSair.Size = New System.Drawing.Size(100, 40)
        Me.ButtonSair.TabIndex = 15
        Me.ButtonSair.Text = "&S a i r"
        Me.ButtonSair.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ButtonSair.UseVisualStyleBackColor = False
        '
        'GroupBoxCorpo
        '
        Me.GroupBoxCorpo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxCorpo.Controls.Add(Me.Panel1)
        Me.GroupBoxCorpo.Controls.Add(Me.GroupBoxPeriodo)
        Me.GroupBoxCorpo.Controls.Add(Me.RadioButtonPeriodo)
        Me.GroupBoxCorpo.Controls.Add(Me.RadioButtonTudo)
        Me.GroupBoxCorpo.Controls.Add(Me.ComboBoxFirma)
        Me.GroupBoxCorpo.Controls.Add(Me.ButtonImprimir)
        Me.GroupBoxCorpo.Controls.Add(Me.ButtonSair)
        Me.GroupBoxCorpo.Controls.Add(Me.Label1)
        Me.GroupBoxCorpo.Controls.Add(Me.Label2)
        Me.GroupBoxCorpo.Controls.Add(Me.ComboBoxStatus)
        Me.GroupBoxCorpo.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GroupBoxCorpo.Location = New System.Drawing.Point(12, 12)
        Me.GroupBoxCorpo.Name = "GroupBoxCorpo"
        Me.GroupBoxCorpo.Size = New System.Drawing.Size(514, 280)
        Me.GroupBoxCorpo.TabIndex = 17
        Me.GroupBoxCorpo.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.RadioButtonSemVinculo)
        Me.Panel1.Controls.Add(Me.RadioButtonEmpresas)
        Me.Panel1.Location = New System.Drawing.Point(172, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(171, 30)
        Me.Panel1.TabIndex = 20
        '
        'RadioButtonSemVinculo
        '
        Me.RadioButtonSemVinculo.AutoSize = True
        Me.RadioButtonSemVinculo.Location = New System.Drawing.Point(82, 3)
        Me.RadioButtonSemVinculo.Name = "RadioButtonSemVinculo"
        Me.RadioButtonSemVinculo.Size = New System.Drawing.Size(86, 18)
        Me.RadioButtonSemVinculo.TabIndex = 1
        Me.RadioButtonSemVinculo.Text = "Sem Vínculo"
        Me.RadioButtonSemVinculo.UseVisualStyleBackColor = True
        '
        'RadioButtonEmpresas
        '
        Me.RadioButtonEmpresas.AutoSize = True
        Me.RadioButtonEmpresas.Checked = True
        Me.RadioButtonEmpresas.Location = New System.Drawing.Point(3, 3)
        Me.RadioButtonEmpresas.Name = "RadioButtonEmpresas"
        Me.RadioButtonEmpresas.Size = New System.Drawing.Size(73, 18)
        Me.RadioButtonEmpresas.TabIndex = 0
        Me.RadioButtonEmpresas.TabStop = True
        Me.RadioButtonEmpresas.Text = "Empresas"
        Me.RadioButtonEmpresas.UseVisualStyleBackColor = True
        '
        'GroupBoxPeriodo
        '
        Me.GroupBoxPeriodo.Controls.Add(Me.Label4)
        Me.GroupBoxPeriodo.Controls.Add(Me.Label3)
        Me.GroupBoxPeriodo.Controls.Add(Me.DateTimePickerAte)
        Me.GroupBoxPeriodo.Controls.Add(Me.DateTimePickerDe)
        Me.GroupBoxPeriodo.Enabled = False
        Me.GroupBoxPeriodo.Location = New System.Drawing.Point(99, 146)
        Me.GroupBoxPeriodo.Name = "GroupBoxPeriodo"
        Me.GroupBoxPeriodo.Size = New System.Drawing.Size(316, 78)
        Me.GroupBoxPeriodo.TabIndex = 19
        Me.GroupBoxPeriodo.TabStop = False
        Me.GroupBoxPeriodo.Text = "P e r i o d o"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(160, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(30, 14)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "A t é"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(58, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(24, 14)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "D e"
        '
        'DateTimePickerAte
        '
        Me.DateTimePickerAte.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerAte.Location = New System.Drawing.Point(163, 39)
        Me.DateTimePickerAte.Name = "DateTimePickerAte"
        Me.DateTimePickerAte.Size = New System.Drawing.Size(96, 22)
        Me.DateTimePickerAte.TabIndex = 1
        '
        'DateTimePickerDe
        '
        Me.DateTimePickerDe.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerDe.Location = New System.Drawing.Point(61, 39)
        Me.DateTimePickerDe.Name = "DateTimePickerDe"
        Me.DateTimePickerDe.Size = New System.Drawing.Size(96, 22)
        Me.DateTimePickerDe.TabIndex = 0
        '
        'RadioButtonPeriodo
        '
        Me.RadioButtonPeriodo.AutoSize = True
        Me.RadioButtonPeriodo.Location = New System.Drawing.Point(259, 108)
        Me.RadioButtonPeriodo.Name = "RadioButtonPeriodo"
        Me.RadioButtonPeriodo.Size = New System.Drawing.Size(158, 32)
        Me.RadioButtonPeriodo.TabIndex = 18
        Me.RadioButtonPeriodo.Text = "P e r i o d o (Somente com " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "data de Processamento)"
        Me.RadioButtonPeriodo.UseVisualStyleBackColor = True
        '
        'RadioButtonTudo
        '
        Me.RadioButtonTudo.AutoSize = True
        Me.RadioButtonTudo.Checked = True
        Me.RadioButtonTudo.Location = New System.Drawing.Point(98, 108)
        Me.RadioButtonTudo.Name = "RadioButtonTudo"
        Me.RadioButtonTudo.Size = New System.Drawing.Size(144, 32)
        Me.RadioButtonTudo.TabIndex = 17
        Me.RadioButtonTudo.TabStop = True
        Me.RadioButtonTudo.Text = "T u d o (com e sem " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "data de Processamento)"
        Me.RadioButtonTudo.UseVisualStyleBackColor = True
        '
        'Relatorio_Form
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(538, 304)
        Me.Controls.Add(Me.GroupBoxCorpo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Relatorio_Form"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Relatório"
        Me.GroupBoxCorpo.ResumeLayout(False)
        Me.GroupBoxCorpo.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBoxPeriodo.ResumeLayout(False)
        Me.GroupBoxPeriodo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents ComboBoxFirma As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents ComboBoxStatus As ComboBox
    Friend WithEvents ButtonImprimir As Button
    Friend WithEvents ButtonSair As Button
    Friend WithEvents GroupBoxCorpo As GroupBox
    Friend WithEvents RadioButtonPeriodo As RadioButton
    Friend WithEvents RadioButtonTudo As RadioButton
    Friend WithEvents GroupBoxPeriodo As GroupBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents DateTimePickerAte As DateTimePicker
    Friend WithEvents DateTimePickerDe As DateTimePicker
    Friend WithEvents Panel1 As Panel
    Friend WithEvents RadioButtonSemVinculo As RadioButton
    Friend WithEvents RadioButtonEmpresas As RadioButton
End Class
