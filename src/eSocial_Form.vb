' Runs the eSocial screen, where an operator picks a company, lists its pending, in-process or
' sent events, turns the selected ones into XML, and then sends them or checks batch results.
' Construction sets the user and connection, runs AbreForm, and fills the company combo through
' the radio-button event. btPreparar_Click fills ListDoc and switches the buttons into send mode;
' btEnviar_Click or btCancelar_Click empties ListDoc and switches back. The Certificado field
' holds the environment, the inscription and the signing certificate used in every step, and some
' operators keep it in a pipe-separated settings file. A disabled company combo means a filter is
' applied, so several handlers rebuild the grid only in that state.
Imports System.ServiceModel
Imports Devart.Data.PostgreSql
Imports System.Xml
Imports RalvaNia.Models
Imports RalvaNia.Controller

Public Class eSocial_Form

    ''' <summary>
    ''' Data source of cbFirmas; each entry is a late-bound anonymous object with Cod, Desc,
    ''' AssinaXML and ClienteEnvia, and btPreparar_Click reads those names by late binding, so their
    ''' spelling must not change.
    ''' </summary>
    Dim FirmasLista As List(Of Object)
    ''' <summary>
    ''' Holds the signing settings shared by preparing, sending and batch checks; it is created in
    ''' MontaComboFirmas or CarregaConfiguracaoCertificado before Load reads its Cert.
    ''' </summary>
    Dim Certificado As Certificado
    ''' <summary>
    ''' XML documents prepared by btPreparar_Click or PrepararAvulsoAsync, as {Codigo, Evento, Doc}
    ''' items, kept until btEnviar_Click sends them or btCancelar_Click drops them.
    ''' </summary>
    Dim ListDoc As List(Of Object)
    Private ReadOnly ItensGrid As List(Of ItemGrid)

    Private _controller As eSocial_FormController

    ''' <summary>
    ''' The controller is built first because checking rbEmpresasPendentes can raise its
    ''' CheckedChanged handler, which rebuilds the company combo, and later handlers call
    ''' _controller.MontaGrid.
    ''' </summary>
    Private Sub AbreForm()
        _controller = New eSocial_FormController(Me)

        DGV1.AutoGenerateColumns = False
        ' If the button was unchecked, this raises RbEmpresasPendentes_CheckedChanged and so runs
        ' MontaComboFirmas during construction.
        rbEmpresasPendentes.Checked = True

        GravaXSD()

    End Sub

    ''' <summary>
    ''' Builds the company list for the current operator: a stored company list from the password
    ''' table restricts it to those companies and marks the operator with the flag that selects the
    ''' standalone-event paths; otherwise it shows companies with unsent events, or all active
    ''' companies.
    ''' </summary>
    Private Sub MontaComboFirmas()

        FirmasLista = New List(Of Object)

        ' The flag is reset on each rebuild and set again only when the stored company filter is
        ' non-empty.
        Operador.UsuarioQuavetixApp = False

        Dim vSQL As String

        '' **** Pega a(s) empresa(s) na tabela do Usuario
        Dim vFiltroFirma = Database.vDados("empresa", "public.senha", "codoperador = " & Operador.CodigoUsuario)

        ' No matching password row means the operator is unknown; the buttons that need a company
        ' are disabled before the exception leaves the method.
        If IsNothing(vFiltroFirma) Then
            AlterarCertificadoButton.Enabled = False
            btConsultarLotes.Enabled = False
            ButtonImprimir.Enabled = False
            Throw New Exception("Usuario não encontrado.")
        End If

        ' The stored value is placed directly inside IN (...), so it must be a comma-separated
        ' list of codes; for example "3,7" gives " AND codfirma IN (3,7)".
        If vFiltroFirma IsNot DBNull.Value AndAlso Not String.IsNullOrWhiteSpace(vFiltroFirma) Then

            vSQL = " AND codfirma IN (" & vFiltroFirma & ")"

            CarregaConfiguracaoCertificado()
            Operador.UsuarioQuavetixApp = True
            pnFiltroEmpresa.Visible = False ' se for cliente essa parte não aparece
        Else ''' CASO NÃO TENHA EMPRESA ESPECIFICA, TRAZ AS PENDENTES

            ' Selects companies that have at least one event either never put in an envelope, or
            ' whose latest envelope (the highest codigo per event) has a status outside 200–299;
            ' for S-2220 and S-2240 an event flagged alterado also counts, and the two S-3000
            ' parts reach the company through the linked ASO or S-2240 record.
            vSQL = " AND codfirma IN (
SELECT f.codfirma
FROM esocial.esocial_s2210 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.funcionario_id
LEFT JOIN esocial.esocial_envelope_s2210 env ON env.s2210_id = e.id
WHERE env.s2210_id ISNULL OR 
(env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2210 GROUP BY s2210_id)
AND NOT env.codstatus BETWEEN 200 AND 299)
GROUP BY f.codfirma

UNION

SELECT a.codfirma
FROM public.asos a
LEFT JOIN esocial.esocial_envelope_s2220 e ON e.codaso = a.codaso
WHERE a.finalizado NOTNULL AND a.codfirma NOTNULL AND 
  (e.codaso ISNULL OR
  (e.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2220 GROUP BY codaso)
  AND (NOT e.codstatus BETWEEN 200 AND 299 OR a.alterado = TRUE)))
GROUP BY a.codfirma

UNION

SELECT f.codfirma
FROM esocial.esocial_s2221 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.funcionario_id
LEFT JOIN esocial.esocial_envelope_s2221 env ON env.s2221_id = e.id
WHERE env.s2221_id ISNULL OR 
(env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2221 GROUP BY s2221_id)
AND NOT env.codstatus BETWEEN 200 AND 299)
GROUP BY f.codfirma

UNION

SELECT f.codfirma
FROM esocial.esocial_s2240 e
LEFT JOIN public.funcionarios f ON f.codfuncionario = e.codfuncionario
LEFT JOIN esocial.esocial_envelope_s2240 env ON env.codigo_esocial_s2240 = e.codigo
WHERE env.codigo_esocial_s2240 ISNULL OR 
(env.codigo IN (SELECT MAX(codigo) FROM esocial.esocial_envelope_s2240 GROUP BY codigo_esocial_s2240)
AND (NOT env.codstatus BETWEEN 200 AND 299 OR e.alterado = TRUE))
GROUP BY f.codfirma

UNION

SELECT
  a.codfirma
FROM esocial.s3000 e
LEFT JOIN esocial.s3000_s2220 l ON l.codigo_s3000 = e.codigo
LEFT JOIN public.asos a ON a.codaso = l.codaso
LEFT JOIN public.pacientes p ON p.codpaci = a.codpaciente
LEFT JOIN esocial.esocial_envelope_eventos_s3000 envl ON envl.codigo_s3000 = e.codigo
LEFT JOIN esocial.esocial_envelope_eventos env ON env.codigo = envl.codigo_envelope_eventos
LEFT JOIN esocial.esocial_envelope evp ON evp.codigo = env.codigo_envelope
WHERE envl.codigo_envelope_eventos ISNULL OR (NOT env.codstatus BETWEEN 200 AND 299
AND env.codigo IN 
(SELECT MAX(codigo_envelope_eventos) FROM esocial.esocial_envelope_eventos_s3000 e
LEFT JOIN esocial.s3000_s2220 l ON l.codigo_s3000 = e.codigo_s3000 GROUP BY l.codaso))

UNION

SELECT
  fun.codfirma
FROM esocial.s3000 e
LEFT JOIN esocial.s3000_s2240 l ON l.codigo_s3000 = e.codigo
LEFT JOIN esocial.esocial_s2240 es ON es.codigo = l.codigo_esocial_s2240
LEFT JOIN public.funcionarios fun ON fun.codfuncionario = es.codfuncionario
LEFT JOIN public.pacientes p ON p.codpaci = fun.codpaci
LEFT JOIN esocial.esocial_envelope_eventos_s3000 envl ON envl.codigo_s3000 = e.codigo
LEFT JOIN esocial.esocial_envelope_eventos env ON env.codigo = envl.codigo_envelope_eventos
LEFT JOIN esocial.esocial_envelope evp ON evp.codigo = env.codigo_envelope
WHERE envl.codigo_envelope_eventos ISNULL OR (NOT env.codstatus BETWEEN 200 AND 299
AND env.codigo IN 
(SELECT MAX(codigo_envelope_eventos) FROM esocial.esocial_envelope_eventos_s3000 e
LEFT JOIN esocial.s3000_s2240 l ON l.codigo_s3000 = e.codigo_s3000 GROUP BY l.codigo_esocial_s2240)))"

            ' With "all companies" chosen the pending filter is dropped, and every active company
            ' is listed.
            If rbEmpresasTodas.Checked Then vSQL = ""

            ' The certificate is only created once here; a later rebuild keeps the one already
            ' chosen on screen.
            If IsNothing(Certificado) Then

                '***** Monta o certificado 
                Certificado = New Certificado()

                '***** Pega o diretorio salvo no banco
                Me.txtLocaleSocial.Text = Database.vDados("local_esocial", "empresa", "")

            End If


        End If

        ' Code 0 always comes first; for flagged operators it stands for standalone events ("Sem
        ' Vínculo"), and btEnviar_Click, btConsultarLotes_Click and btPreparar_Click test
        ' SelectedValue = 0 for that case.
        FirmasLista.Add(New With {.Cod = 0, .Desc = If(Operador.UsuarioQuavetixApp, "Sem Vínculo", "Particular"), .AssinaXML = False, .ClienteEnvia = False})

        MontaCertificado()

        ' Description example: nome " loja ", cgc "123", blank fantasia gives "LOJA - 123"; each
        ' separator is added only when its field is non-empty. Companies with tipoxml 'C' get
        ' assinaxml True and those with envioxml 'C' get clienteenviaxml True.
        Dim vStr As String = "SELECT codfirma,
TRIM(UPPER(nome)) ||
CASE WHEN TRIM(cgc) = '' OR cgc ISNULL THEN '' ELSE ' - ' || TRIM(cgc) END ||
CASE WHEN TRIM(fantasia) = '' OR fantasia ISNULL THEN '' ELSE  ' - ' || TRIM(fantasia) END AS firma,
CASE WHEN tipoxml = 'C' THEN TRUE ELSE FALSE END AS assinaxml,
CASE WHEN envioxml = 'C' THEN TRUE ELSE FALSE END AS clienteenviaxml
FROM firmas WHERE ativo" & vSQL & " ORDER BY firma"

        Using cmd As New PgSqlCommand(vStr, Conn)

            Using dr As PgSqlDataReader = cmd.ExecuteReader()

                While dr.Read()

                    Dim _codigo As Integer = dr.Item("codfirma")
                    Dim _desc As String = dr.Item("firma")
                    Dim _assinaxml As Boolean = dr.Item("assinaxml")
                    Dim _clienteenviaxml As Boolean = dr.Item("clienteenviaxml")
                    FirmasLista.Add(New With {.Cod = _codigo, .Desc = _desc, .AssinaXML = _assinaxml, .ClienteEnvia = _clienteenviaxml})

                End While

            End Using

        End Using

        cbFirmas.ValueMember = "Cod"
        cbFirmas.DisplayMember = "Desc"
        ' DataSource is set last, after ValueMember and DisplayMember, so the combo binds with the
        ' right member names.
        cbFirmas.DataSource = FirmasLista

    End Sub

    ''' <summary>
    ''' Copies the Certificado settings into the certificate panel; a TpAmb other than 1 shows as
    ''' restricted production and a TpInsc other than 1 as CPF.
    ''' </summary>
    Private Sub MontaCertificado()

        ' ***** Confere se o local salvo é vazio para colocar padrao desktop
        If String.IsNullOrWhiteSpace(Me.txtLocaleSocial.Text) Then Me.txtLocaleSocial.Text = My.Computer.FileSystem.SpecialDirectories.Desktop

        '*** Carrega a partir do certificado
        If Me.Certificado IsNot Nothing Then

            'Pega o tipo de ambiente para Escolher no Radio Button
            If Me.Certificado.TpAmb = 1 Then
                Me.rbProducao.Checked = True
            Else
                Me.rbProducaoRestrita.Checked = True
            End If

            '''''''''''''''''''' POPULA O COMBO
            If Me.Certificado.Cert IsNot Nothing Then

                Dim Lista As New List(Of Object)
                ' The combo gets a single item with the same {Cert, Key, Desc} shape that
                ' AlterarCertificadoButton_Click and GravaConfiguracaoCertificado read late-bound.
                Lista.Add(New With {.Cert = Me.Certificado.Cert, .Key = Me.Certificado.Key, .Desc = Me.Certificado.Cert.SubjectName.Name})

                Me.cbCertificado.ValueMember = "Cert"
                Me.cbCertificado.DisplayMember = "Desc"
                Me.cbCertificado.DataSource() = Lista

            End If

            ' The radio button is set before the number so that rbCPF_CheckedChanged can apply the
            ' CNPJ or CPF mask first, and the digits then fill that mask.
            If Me.Certificado.TpInsc = 1 Then
                Me.rbCNPJ.Checked = True
            Else
                Me.rbCPF.Checked = True
            End If

            Me.maskCnpjCpf.Text = Me.Certificado.NrInsc

        End If


        ' From here on maskCnpjCpf.Text returns only the digits, which is what
        ' GravaConfiguracaoCertificado saves and AlterarCertificadoButton_Click stores in NrInsc.
        Me.maskCnpjCpf.TextMaskFormat = MaskFormat.ExcludePromptAndLiterals

    End Sub

    ''' <summary>
    ''' Writes the embedded eSocial schema resources to a fixed folder on each form opening and
    ''' replaces any earlier copies, so that code outside this form can find them on disk.
    ''' </summary>
    Private Sub GravaXSD()

        Dim caminho As String = "C:\Recursos\Quavetix\eSocial\XSD\"

        ' Because the path ends in a backslash, GetDirectoryName returns the folder itself, so
        ' this creates the XSD folder when it is missing.
        If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(caminho)) Then System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(caminho))

        '' Cria o arquivo de texto e grava o conteúdo do recurso
        Using objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(caminho & "evtCAT.xsd", False)

            objWriter.WriteLine(My.Resources.evtCAT)
            objWriter.Close()

        End Using

        '' Cria o arquivo de texto e grava o conteúdo do recurso
        Using objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(caminho & "evtExclusao.xsd", False)

            objWriter.WriteLine(My.Resources.evtExclusao)
            objWriter.Close()

        End Using

        '' Cria o arquivo de texto e grava o conteúdo do recurso
        Using objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(caminho & "evtExpRisco.xsd", False)

            objWriter.WriteLine(My.Resources.evtExpRisco)
            objWriter.Close()

        End Using

        '' Cria o arquivo de texto e grava o conteúdo do recurso
        Using objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(caminho & "evtMonit.xsd", False)

            objWriter.WriteLine(My.Resources.evtMonit)
            objWriter.Close()

        End Using

        '' Cria o arquivo de texto e grava o conteúdo do recurso
        Using objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(caminho & "evtToxic.xsd", False)

            objWriter.WriteLine(My.Resources.evtToxic)
            objWriter.Close()

        End Using

        '' Cria o arquivo de texto e grava o conteúdo do recurso
        Using objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(caminho & "tipos.xsd", False)

            objWriter.WriteLine(My.Resources.tipos)
            objWriter.Close()

        End Using

        '' Cria o arquivo de texto e grava o conteúdo do recurso
        Using objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(caminho & "xmldsig-core-schema.xsd", False)

            objWriter.WriteLine(My.Resources.xmldsig_core_schema)
            objWriter.Close()

        End Using

    End Sub

    ''' <summary>
    ''' True gives preparation mode: Preparar, Filtro and batch check are on and the selection
    ''' column can be edited. False gives send mode after a preparation: only Enviar and Cancelar
    ''' are on, and selections are locked so the grid stays in step with ListDoc.
    ''' </summary>
    Private Sub SetBotoes(Value As Boolean)

        btEnviar.Enabled = Not Value
        btCancelar.Enabled = Not Value

        seleciona_cln.ReadOnly = Not Value

        btPreparar.Enabled = Value
        btFiltro.Enabled = Value
        btConsultarLotes.Enabled = Value

    End Sub

    ''' <summary>
    ''' Saves the certificate panel for flagged operators only, as one line
    ''' "folder|environment|serial|inscription type|number|", for example
    ''' "D:\xml|2||1|12345678000190|" when no certificate is chosen. Any error is ignored.
    ''' </summary>
    Private Sub GravaConfiguracaoCertificado()

        If Operador.UsuarioQuavetixApp Then

            Try

                Dim Caminho As String = "C:\Recursos\Quavetix\"
                Dim Arquivo = "QuavetixAppConf.ini"

                If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(Caminho)) Then System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(Caminho))

                Dim selectedItem = Me.cbCertificado.SelectedItem()

                ' The order of the fields must match the indexes read in
                ' CarregaConfiguracaoCertificado.
                Dim vStr As String = Me.txtLocaleSocial.Text & "|"

                vStr &= CStr(If(Me.rbProducao.Checked(), 1, 2)) & "|"
                vStr += If(IsNothing(selectedItem), "", selectedItem.Cert.SerialNumber) & "|"

                vStr = vStr & CStr(If(Me.rbCNPJ.Checked(), 1, 2)) & "|"
                vStr = vStr & Me.maskCnpjCpf.Text & "|"

                Using objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Caminho & Arquivo, False)

                    objWriter.WriteLine(vStr)
                    objWriter.Close()

                End Using

            Catch ex As Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Restores Certificado from the settings file written by GravaConfiguracaoCertificado. When
    ''' the file is missing or has fewer than five fields, it falls back to environment 2 and
    ''' inscription type 1, which MontaCertificado shows as restricted production and CNPJ.
    ''' </summary>
    Private Sub CarregaConfiguracaoCertificado()

        Dim Caminho As String = "C:\Recursos\Quavetix\"
        Dim Arquivo = "QuavetixAppConf.ini"

        If System.IO.File.Exists(Caminho & Arquivo) Then

            Try

                ' The trailing "|" and the line break written with the file end up in a sixth
                ' field that is never read, so the number in field 4 stays free of the line break.
                Dim Campos() As String = System.IO.File.ReadAllText(Caminho & Arquivo).Split("|")

                ' The folder is assigned before the other fields are read, so it is kept even when
                ' a short file sends control to the fallback.
                Me.txtLocaleSocial.Text = Campos(0)

                Dim TpAmb As String = Campos(1)
                Dim NrSerCert As String = Campos(2)
                Dim TpInsc As String = Campos(3)
                Dim NrInsc As String = Campos(4)

                Me.Certificado = New Certificado(NrSerCert, TpAmb, TpInsc, NrInsc)

            Catch ex As Exception
                Me.Certificado = New Certificado("", 2, 1, "")
            End Try

            Exit Sub

        End If

        Me.Certificado = New Certificado("", 2, 1, "")

    End Sub

    ''' <summary>
    ''' Conn and Operador.CodigoUsuario are set before AbreForm because building the company combo
    ''' queries the database with that user code. The owner form is the target of the late-bound
    ''' calls in DGV1_CellDoubleClick.
    ''' </summary>
    Public Sub New(ByRef oForm As Object, ByRef aConn As PgSqlConnection, _CodigoUsuario As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Conn = aConn

        Operador.CodigoUsuario = _CodigoUsuario

        Me.Owner = oForm

        AbreForm()

        ' Header cells take the alignment of their column's data cells.
        For Each _coluna As DataGridViewColumn In DGV1.Columns
            _coluna.HeaderCell.Style.Alignment = _coluna.DefaultCellStyle.Alignment
        Next

        ' Not awaited; the constructor returns while the logo check may still be running.
        AtualizaDocumentosAsync()

    End Sub

    ''' <summary>
    ''' When a certificate is already loaded, the certificate panel starts hidden; this relies on
    ''' GroupBox2 being visible at first, since the handler toggles it.
    ''' </summary>
    Private Sub eSocial_Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not IsNothing(Me.Certificado.Cert) Then Me.BtHideShowCert_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Toggles between applying and clearing the company filter. The combo's Enabled state is the
    ''' marker for "filter applied", which btEnviar_Click, btConsultarLotes_Click and the view radio
    ''' buttons check before rebuilding the grid.
    ''' </summary>
    Private Sub btFiltro_Click(sender As Object, e As EventArgs) Handles btFiltro.Click

        Try

            If cbFirmas.Enabled Then

                _controller.MontaGrid()

                btFiltro.Text = "&Limpar Filtro"
                cbFirmas.Enabled = False
                pnFiltroEmpresa.Enabled = False
                DGV1.Focus()

            Else

                DGV1.DataSource = Nothing

                btFiltro.Text = "&F i l t r o"
                cbFirmas.Enabled = True
                pnFiltroEmpresa.Enabled = True

                Label2.Visible = False
                Label3.Visible = False

                lblSituacao.Text = ""

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "eSocial", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btSair_Click(sender As Object, e As EventArgs) Handles btSair.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lets the form be dragged by the version label.
    ''' </summary>
    Private Sub VersaoLabel_MouseMove(sender As Object, e As MouseEventArgs) Handles VersaoLabel.MouseMove
        MoveForm_MouseMove(Me, e)
    End Sub

    ''' <summary>
    ''' Records in the pronto_envio tables whether an S-2220 or S-2240 event produced its XML, as an
    ''' update followed by an insert when the update changed no rows. The Boolean goes in as "True"
    ''' or "False", which PostgreSQL reads as boolean literals.
    ''' </summary>
    Private Sub AtualizaProntoParaEnvio(Evento As Short, CodigoEvento As Integer, ResultadoEvento As Boolean, assinaXML As Boolean, clienteEnvia As Boolean)

        If Operador.UsuarioQuavetixApp Then Exit Sub

        ' AndAlso binds tighter than OrElse, so the method continues only when the company both
        ' signs the XML and sends it itself; for example assinaXML True with clienteEnvia False
        ' exits.
        If Not assinaXML OrElse assinaXML AndAlso Not clienteEnvia Then Exit Sub

        Select Case Evento

            Case 2220

                If CShort(Executa("UPDATE esocial.esocial_s2220_pronto_envio SET 
pronto = " & ResultadoEvento & " WHERE codaso = " & CodigoEvento & ";")) = 0 Then

                    Executa("INSERT INTO esocial.esocial_s2220_pronto_envio (codaso, pronto) 
VALUES (" & CodigoEvento & ", " & ResultadoEvento & ");")

                End If

            Case 2240

                If CShort(Executa("UPDATE esocial.esocial_s2240_pronto_envio SET 
pronto = " & ResultadoEvento & " WHERE codigo_esocial_s2240 = " & CodigoEvento & ";")) = 0 Then

                    Executa("INSERT INTO esocial.esocial_s2240_pronto_envio (codigo_esocial_s2240, pronto) 
VALUES (" & CodigoEvento & ", " & ResultadoEvento & ");")

                End If

        End Select

    End Sub

    Private Sub btCancelar_Click(sender As Object, e As EventArgs) Handles btCancelar.Click
        ListDoc = Nothing

        SetBotoes(True)
    End Sub

    Private Sub btEnviar_Click(sender As Object, e As EventArgs) Handles btEnviar.Click

        ' Standalone sending applies only to a flagged operator on the code-0 entry, matching the
        ' choice made in btPreparar_Click.
        Dim Avulso As Boolean = Operador.UsuarioQuavetixApp AndAlso cbFirmas.SelectedValue = 0

        My_eSocialEnvioLoteEventos.EnviarLoteEventos(ListDoc, Me.Certificado, Avulso)

        ListDoc = Nothing

        SetBotoes(True)

        ' The grid is rebuilt only while a filter is applied, so that sent rows show their new
        ' status.
        If Not cbFirmas.Enabled Then
            _controller.MontaGrid()
        End If

    End Sub

    ''' <summary>
    ''' Asks eSocial for the result of every stored batch protocol whose processing status is not
    ''' final for the chosen company, then shows how many succeeded and failed.
    ''' </summary>
    Private Sub btConsultarLotes_Click(sender As Object, e As EventArgs) Handles btConsultarLotes.Click

        ' Requires an applied filter (combo disabled) so the query uses the company the grid
        ' shows.
        If IsNothing(cbFirmas.SelectedItem) OrElse cbFirmas.Enabled Then

            MessageBox.Show("Selecione a empresa a qual deseja consultar os lotes.", "eSocial", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Exit Sub

        End If

        Cursor.Current = Cursors.WaitCursor

        ' GroupBox1 is disabled because DoEvents below processes user input while the loop runs,
        ' and this keeps the same actions from being started twice.
        GroupBox1.Enabled = False

        PB1.Value = 0
        PnAguarde.Visible = True
        Application.DoEvents()

        Dim ProtocolosDoBanco As New List(Of String)

        Dim vFirma As Integer = cbFirmas.SelectedValue

        Dim cmdConsultaLotes As String

        ' Code 0 for a flagged operator means that operator's standalone envelopes; for other
        ' operators, code 0 means envelopes whose ASO, direct or through an S-3000, has no
        ' company.
        If Operador.UsuarioQuavetixApp AndAlso vFirma = 0 Then

            ' Envelopes with a status of 200–301 are left out; for example 201 is skipped and 302
            ' is checked again, and a null status fails both comparisons, so those envelopes are
            ' skipped too.
            cmdConsultaLotes = "SELECT protocolo FROM esocial.esocial_envelope env
LEFT JOIN esocial.esocial_envelope_s2210_avulso s1 ON env.codigo = s1.codigo_envelope
LEFT JOIN eventos_avulsos.s2210 cat ON cat.id = s1.cods2210
LEFT JOIN eventos_avulsos.pessoas p ON p.codigo = cat.codigo_pessoa
LEFT JOIN esocial.esocial_envelope_s2220_avulso s2 ON env.codigo = s2.codigo_envelope
LEFT JOIN eventos_avulsos.s2220 aso ON aso.codigo = s2.cods2220
LEFT JOIN esocial.esocial_envelope_s2240_avulso s4 ON env.codigo = s4.codigo_envelope
LEFT JOIN eventos_avulsos.s2240 amb ON amb.codigo = s4.cods2240
WHERE
  (s1.codigo NOTNULL OR s2.codigo NOTNULL OR s4.codigo NOTNULL)
  AND (processamento_codstatus < 200 OR processamento_codstatus > 301)
  AND (p.codoperador = " & Operador.CodigoUsuario & " OR aso.codoperador = " & Operador.CodigoUsuario & " OR amb.codoperador = " & Operador.CodigoUsuario & ")"

        ElseIf vFirma = 0 Then

            cmdConsultaLotes = "SELECT DISTINCT protocolo FROM esocial.esocial_envelope env
LEFT JOIN esocial.esocial_envelope_s2220 s2220 ON env.codigo = s2220.codigo_envelope
LEFT JOIN public.asos a ON a.codaso = s2220.codaso
LEFT JOIN esocial.esocial_envelope_eventos evt ON evt.codigo_envelope = env.codigo
LEFT JOIN esocial.esocial_envelope_eventos_s3000 l ON l.codigo_envelope_eventos = evt.codigo
LEFT JOIN esocial.s3000_s2220 s2 ON s2.codigo_s3000 = l.codigo_s3000
LEFT JOIN public.asos aso ON aso.codaso = s2.codaso
WHERE ((a.codaso NOTNULL AND a.codfirma ISNULL)
OR (aso.codaso NOTNULL AND aso.codfirma ISNULL))
AND (processamento_codstatus < 200 OR processamento_codstatus > 301)"

        Else

            ' Reaches the company through every event type an envelope can carry (S-2210, S-2220,
            ' S-2221, S-2240 and the S-3000 links to S-2220 and S-2240), and GROUP BY gives each
            ' protocol once.
            cmdConsultaLotes = "SELECT protocolo FROM esocial.esocial_envelope env
LEFT JOIN esocial.esocial_envelope_s2210 s2210 ON env.codigo = s2210.codigo_envelope
LEFT JOIN esocial.esocial_s2210 s10 ON s10.id = s2210.s2210_id
LEFT JOIN public.funcionarios f1 ON f1.codfuncionario = s10.funcionario_id
LEFT JOIN esocial.esocial_envelope_s2220 s2220 ON env.codigo = s2220.codigo_envelope
LEFT JOIN public.asos a ON a.codaso = s2220.codaso
LEFT JOIN esocial.esocial_envelope_s2221 s2221 ON env.codigo = s2221.codigo_envelope
LEFT JOIN esocial.esocial_s2221 s21 ON s21.id = s2221.s2221_id
LEFT JOIN public.funcionarios f2221 ON f2221.codfuncionario = s21.funcionario_id
LEFT JOIN esocial.esocial_envelope_s2240 s2240 ON env.codigo = s2240.codigo_envelope
LEFT JOIN esocial.esocial_s2240 es ON es.codigo = s2240.codigo_esocial_s2240
LEFT JOIN public.funcionarios f ON f.codfuncionario = es.codfuncionario
LEFT JOIN esocial.esocial_envelope_eventos evt ON evt.codigo_envelope = env.codigo
LEFT JOIN esocial.esocial_envelope_eventos_s3000 l ON l.codigo_envelope_eventos = evt.codigo
LEFT JOIN esocial.s3000_s2220 s2 ON s2.codigo_s3000 = l.codigo_s3000
LEFT JOIN public.asos aso ON aso.codaso = s2.codaso
LEFT JOIN esocial.s3000_s2240 s4 ON s4.codigo_s3000 = l.codigo_s3000
LEFT JOIN esocial.esocial_s2240 s4es ON s4es.codigo = s4.codigo_esocial_s2240
LEFT JOIN public.funcionarios fun ON fun.codfuncionario = s4es.codfuncionario
WHERE
  (processamento_codstatus < 200 OR processamento_codstatus > 301)
  AND (a.codfirma = " & vFirma & " OR f.codfirma = " & vFirma & " OR aso.codfirma = " & vFirma & " OR fun.codfirma = " & vFirma & " OR f1.codfirma = " & vFirma & " OR f2221.codfirma = " & vFirma & ")
GROUP BY protocolo"

        End If

        Using DR As PgSqlDataReader = AbreReader(cmdConsultaLotes, Conn)

            While DR.Read

                ProtocolosDoBanco.Add(DR.Item("protocolo"))

            End While

        End Using

        ' Nothing to check: the UI is restored here because this path skips the restore at the
        ' end.
        If ProtocolosDoBanco.Count = 0 Then

            GroupBox1.Enabled = True

            PnAguarde.Visible = False
            Application.DoEvents()
            Cursor.Current = Cursors.Default

            MessageBox.Show("Sem Lotes a serem consultados.", "eSocial", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Exit Sub

        End If

        ' The progress bar counts one step per protocol.
        PB1.Maximum = ProtocolosDoBanco.Count

        Dim Sucesso As Short = 0
        Dim RetornoSucesso As String = String.Empty
        Dim Falha As Short = 0
        Dim RetornoFalha As String = String.Empty

        For Each _protocolo As String In ProtocolosDoBanco

            If My_eSocialConsultaLoteEventos.ConsultaLoteEventos(_protocolo, Me.Certificado) Then

                Sucesso += 1

                RetornoSucesso &= vbNewLine & "  - " & _protocolo

            Else
                Falha += 1
                RetornoFalha &= vbNewLine & "  - " & _protocolo
            End If

            PB1.Value += 1
            Application.DoEvents()

        Next

        If Not cbFirmas.Enabled Then
            _controller.MontaGrid()
        End If

        GroupBox1.Enabled = True

        PnAguarde.Visible = False
        Application.DoEvents()
        Cursor.Current = Cursors.Default

        ' For example 2 successes and 1 failure give "2 Lote(s) Processado(s).", two "  -
        ' protocol" lines, then "1 Lote(s) Não Processado(s)." with one line for the failed
        ' protocol.
        MessageBox.Show(String.Format("{0} Lote(s) Processado(s).{1}{2} Lote(s) Não Processado(s).{3}", Sucesso.ToString, RetornoSucesso,
vbNewLine & Falha.ToString, RetornoFalha), "eSocial", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Enter runs the filter only while the company combo has focus.
    ''' </summary>
    Private Sub cbFirmas_GotFocus(sender As Object, e As EventArgs) Handles cbFirmas.GotFocus
        AcceptButton = btFiltro
    End Sub

    Private Sub cbFirmas_LostFocus(sender As Object, e As EventArgs) Handles cbFirmas.LostFocus
        AcceptButton = Nothing
    End Sub

    ''' <summary>
    ''' Shared by the three view buttons; the event from the button that became checked is ignored,
    ''' so each switch refreshes the grid once, from the button that was unchecked. The action
    ''' buttons are disabled in the in-process view.
    ''' </summary>
    Private Sub rbEnviados_CheckedChanged(sender As Object, e As EventArgs) Handles rbEnviados.CheckedChanged, rbPendentes.CheckedChanged, rbProcessamento.CheckedChanged

        If sender.Checked Then Exit Sub

        BotoesPanel.Enabled = Not rbProcessamento.Checked

        If Not cbFirmas.Enabled Then
            _controller.MontaGrid()
        End If

    End Sub

    Private Sub ckSelecionaTodos_CheckedChanged(sender As Object, e As EventArgs) Handles ckSelecionaTodos.CheckedChanged

        Dim bln As Boolean = ckSelecionaTodos.Checked

        ' Sets every row's selection cell; in send mode this is how the selection column can still
        ' change.
        For Each dr As DataGridViewRow In DGV1.Rows
            dr.Cells(seleciona_cln.Index).Value = bln
        Next

    End Sub

    ''' <summary>
    ''' Handles only rbCPF's event, which fires on each switch between the two buttons; the CNPJ
    ''' mask takes 14 digits and the CPF mask 11, and "," is MaskedTextBox's culture thousands
    ''' placeholder.
    ''' </summary>
    Private Sub rbCPF_CheckedChanged(sender As Object, e As EventArgs) Handles rbCPF.CheckedChanged

        If rbCNPJ.Checked Then
            maskCnpjCpf.Mask = "##,###,###/####-##"
            Exit Sub
        End If

        maskCnpjCpf.Mask = "###,###,###-##"

    End Sub

    ''' <summary>
    ''' Toggles certificate editing. Applying copies the chosen certificate and key, environment,
    ''' inscription type and digit-only number into Certificado and saves them; entering edit mode
    ''' disables GroupBox1 until the changes are applied.
    ''' </summary>
    Private Sub AlterarCertificadoButton_Click(sender As Object, e As EventArgs) Handles AlterarCertificadoButton.Click

        If Me.CertificadoPanel.Enabled Then

            Dim item = Me.cbCertificado.SelectedItem

            If Not item Is Nothing Then
                Me.Certificado.Cert = item.Cert
                Me.Certificado.Key = item.Key
            End If

            Me.Certificado.TpAmb = If(Me.rbProducao.Checked(), 1, 2)
            Me.Certificado.TpInsc = If(Me.rbCNPJ.Checked(), 1, 2)
            Me.Certificado.NrInsc = Me.maskCnpjCpf.Text()

            GravaConfiguracaoCertificado()

            Me.CertificadoPanel.Enabled = False
            Me.GroupBox1.Enabled = True
            Me.AlterarCertificadoButton.Text = "A l t e r a r" & vbCrLf & "D a d o s   D o" & vbCrLf & "C e r t i f i c a d o"

        Else

            Me.CertificadoPanel.Enabled = True
            Me.GroupBox1.Enabled = False
            Me.AlterarCertificadoButton.Text = "A p l i c a r" & vbCrLf & "C o n f i g u r a ç ã o"

        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick a certificate and puts it in the combo, but Certificado changes only when
    ''' AlterarCertificadoButton_Click applies it.
    ''' </summary>
    Private Sub MudarCertificadoButton_Click(sender As Object, e As EventArgs) Handles MudarCertificadoButton.Click

        Dim X509Certificate As System.Security.Cryptography.X509Certificates.X509Certificate2 = Assinatura.EscolherCertificado("")

        If X509Certificate IsNot Nothing Then

            Dim Provider As System.Security.Cryptography.RSACryptoServiceProvider = Assinatura.LerDispositivo(X509Certificate, "")

            Dim Lista As New List(Of Object)
            Lista.Add(New With {.Cert = X509Certificate, .Key = Provider, .Desc = X509Certificate.SubjectName.Name})
            Me.cbCertificado.ValueMember = "Cert"
            Me.cbCertificado.DisplayMember = "Desc"
            Me.cbCertificado.DataSource() = Lista

            ' ***** PEGA O CODIGO 
            Dim vSplit() As String

            ' Takes the part after ":" in the first subject item; for example
            ' "CN=NAME:12345678000190, OU=..." gives "12345678000190", which SoNro turns into 14
            ' characters, so CNPJ is chosen. A subject with no ":" leaves the inscription fields
            ' unchanged.
            vSplit = Split(X509Certificate.SubjectName.Name.Split(","c)(0), ":")

            If vSplit.Length > 1 Then

                Dim vNum = SoNro(vSplit(1))

                ' The radio button is set before the text so the matching mask is active when the
                ' digits are written.
                If vNum.Length > 11 Then
                    rbCNPJ.Checked = True
                Else
                    rbCPF.Checked = True
                End If

                maskCnpjCpf.Text = vNum

            End If

        End If

    End Sub

    Private Sub LocalXmlButton_Click(sender As Object, e As EventArgs) Handles LocalXmlButton.Click

        FolderBrowserDialog1.SelectedPath = Me.txtLocaleSocial.Text

        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then Me.txtLocaleSocial.Text = FolderBrowserDialog1.SelectedPath

    End Sub


    ''' <summary>
    ''' A click on the notes or status cell of a data row (header row is -1) opens the full text in
    ''' a box titled with the column header.
    ''' </summary>
    Private Sub DGV1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV1.CellClick
        If e.RowIndex = -1 Then Exit Sub

        Select Case e.ColumnIndex

            Case obs_cln.Index, status_cln.Index
                Dim _text As String = DGV1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                Dim _title As String = DGV1.Columns(e.ColumnIndex).HeaderText

                If Not String.IsNullOrWhiteSpace(_text) Then

                    DescricaoBox(_text, _title)

                End If

                Exit Sub

        End Select

    End Sub

    ''' <summary>
    ''' A double-click asks the owner form, through late binding, to open the event's source record
    ''' or the patient; S-3000 rows have no matching branch and do nothing.
    ''' </summary>
    Private Sub DGV1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV1.CellDoubleClick

        If e.RowIndex = -1 Then Exit Sub

        If IsNothing(Me.Owner) Then Exit Sub

        Dim FormPrincipal As Object = Me.Owner
        Dim ItemSelecionado As ItemGrid = DGV1.Rows(e.RowIndex).DataBoundItem

        With FormPrincipal

            Select Case e.ColumnIndex

                Case EventoDisplayCln.Index

                    If ItemSelecionado.Evento = 2210 Then
                        .AbreS2210(ItemSelecionado.Codigo)
                    ElseIf ItemSelecionado.Evento = 2220 Then
                        .AbreResultado(ItemSelecionado.Codigo)
                    ElseIf ItemSelecionado.Evento = 2221 Then
                        .AbreS2221(ItemSelecionado.Codigo)
                    ElseIf ItemSelecionado.Evento = 2240 Then
                        .AbreS2240(ItemSelecionado.Codigo)
                    End If

                Case funcionario_cln.Index

                    .AbrePaciente(ItemSelecionado.CodigoPaciente)

                    Exit Sub

            End Select

        End With

    End Sub

    Private Sub ButtonImprimir_Click(sender As Object, e As EventArgs) Handles ButtonImprimir.Click

        ImprimirRelatorio()

    End Sub

    Private Sub ImprimirRelatorio()

        Try

            ' Select Case True takes the first checked view: pending 0, in process 1, sent 2; with
            ' none checked it stays 0.
            Dim tipoEnvio As Int16 = 0

            Select Case True
                Case rbPendentes.Checked
                    tipoEnvio = 0
                Case rbProcessamento.Checked
                    tipoEnvio = 1
                Case rbEnviados.Checked
                    tipoEnvio = 2
            End Select

            Using xForm As New Relatorio_Form

                ' The combo value is the company code, and 0 is the first entry added by
                ' MontaComboFirmas.
                xForm.CarregaFirmas(cbFirmas.SelectedValue, tipoEnvio)
                xForm.ShowDialog()

            End Using

        Catch ex As Exception

            MessageBox.Show(ex.Message, "eSocial", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    Private Sub BtHistorico_Click(sender As Object, e As EventArgs) Handles BtHistorico.Click

        Try

            Dim selectedRow As DataGridViewRow = DGV1.CurrentRow

            If IsNothing(selectedRow) Then Exit Sub

            ' Opens the history of the current row's event and code; "N0" adds group separators,
            ' for example 12345 shows as 12,345 or 12.345 depending on culture.
            Using XHistorico As New Historico(selectedRow.Cells(evento_cln.Index).Value, selectedRow.Cells(codigo_cln.Index).Value)

                XHistorico.InfoLabel.Text = "Funcionário: " & selectedRow.Cells(funcionario_cln.Index).Value & vbCrLf &
                    "Evento: " & selectedRow.Cells(EventoDisplayCln.Index).Value & vbCrLf &
                    "Codigo: " & CInt(selectedRow.Cells(codigo_cln.Index).Value).ToString("N0")

                XHistorico.ShowDialog()

            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message, "eSocial", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Hiding moves GroupBox1 up into the certificate area and makes it 148 taller; showing puts it
    ''' back at (6, 176) and takes the 148 away, so the two branches must use the same amount.
    ''' </summary>
    Private Sub BtHideShowCert_Click(sender As Object, e As EventArgs) Handles BtHideShowCert.Click

        If Me.GroupBox2.Visible Then

            Me.GroupBox2.Visible = False

            Me.GroupBox1.Location = Me.GroupBox2.Location

            Me.GroupBox1.Height += 148

            Me.BtHideShowCert.Text = "Mostrar Certificado"

        Else

            Me.GroupBox2.Visible = True

            Me.GroupBox1.Location = New Point(6, 176)

            Me.GroupBox1.Height -= 148

            Me.BtHideShowCert.Text = "Esconder Certificado"

        End If

    End Sub

    ''' <summary>
    ''' Fires on both checking and unchecking, so switching between pending and all companies
    ''' rebuilds the combo.
    ''' </summary>
    Private Sub RbEmpresasPendentes_CheckedChanged(sender As Object, e As EventArgs) Handles rbEmpresasPendentes.CheckedChanged
        Me.MontaComboFirmas()
    End Sub

    ''' <summary>
    ''' Keeps a local copy of the "LOGO" system document and stores its file name in
    ''' Biblioteca.FileNameLogo; the file content is downloaded only when the file is missing or
    ''' older than the document's DataInclusao.
    ''' </summary>
    Private Async Sub AtualizaDocumentosAsync()

        Dim Caminho As String = "C:\Recursos\Quavetix"

        Dim Documento As DocumentoSistemaModel = Await DocumentoSistemaModel.GetItemAsync("LOGO")

        If Not IsNothing(Documento) Then

            Biblioteca.FileNameLogo = Documento.Nome

            Dim ArquivoLogo As String = System.IO.Path.Combine(Caminho, Documento.Nome)

            If System.IO.File.Exists(ArquivoLogo) Then

                '***** Atualiza somente se o arquivo salvo for mais antigo
                If System.IO.File.GetLastWriteTime(ArquivoLogo) < Documento.DataInclusao Then

                    ' GetAnexoAsync fills Documento.Arquivo, so it must finish before the bytes
                    ' are written.
                    Await Documento.GetAnexoAsync()

                    System.IO.File.WriteAllBytes(ArquivoLogo, Documento.Arquivo)

                End If

            Else

                Await Documento.GetAnexoAsync()

                System.IO.File.WriteAllBytes(ArquivoLogo, Documento.Arquivo)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds the XML for every selected grid row, records each row's result and fills ListDoc;
    ''' when signing applies, it leaves the form in send mode for btEnviar_Click.
    ''' </summary>
    Private Async Sub btPreparar_Click(sender As Object, e As EventArgs) Handles btPreparar.Click

        Dim FirmaSelecionada = cbFirmas.SelectedItem

        If IsNothing(FirmaSelecionada) Then Exit Sub

        ' In the in-process or sent views the selected events will be sent again, so confirmation
        ' is required; No is the default button.
        If Not rbPendentes.Checked AndAlso MessageBox.Show("Tem certeza que deseja reenviar os dados ao eSocial? Os dados serão substituídos!", "eSocial", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub

        If String.IsNullOrWhiteSpace(txtLocaleSocial.Text) Then txtLocaleSocial.Text = My.Computer.FileSystem.SpecialDirectories.Desktop

        Dim LocalSalvarXML As String = txtLocaleSocial.Text
        Dim AssinaXML As Boolean = True
        Dim ComErro As Boolean = False

        PB1.Value = 0
        ' The bar counts every row, selected or not, and each row adds one step below.
        PB1.Maximum = DGV1.Rows.Count
        PnAguarde.Visible = True
        Application.DoEvents()

        ' The code-0 entry of a flagged operator takes the standalone path, which always signs
        ' (AssinaXML stays True).
        If Operador.UsuarioQuavetixApp AndAlso cbFirmas.SelectedValue = 0 Then

            ComErro = Await PrepararAvulsoAsync(LocalSalvarXML, AssinaXML)

        Else

            ' Companies that do not sign their XML go through EnviaEmail.Parcial for each event
            ' that succeeds.
            Dim EnviaParcial As Boolean = FirmaSelecionada.AssinaXML = False

            ' Signing rule: flagged operators follow the company's AssinaXML; otherwise the form
            ' signs only when the company signs and does not send itself. For example AssinaXML
            ' True with ClienteEnvia True gives unsigned files, and that combination is the one
            ' AtualizaProntoParaEnvio records.
            If Operador.UsuarioQuavetixApp Then
                AssinaXML = FirmaSelecionada.AssinaXML
            ElseIf FirmaSelecionada.AssinaXML AndAlso Not FirmaSelecionada.ClienteEnvia Then
                AssinaXML = True
            Else
                AssinaXML = False
            End If

            If AssinaXML AndAlso IsNothing(Me.Certificado.Cert) Then

                ' The three calls open edit mode, pick a certificate and apply it, so Certificado
                ' gets the choice and it is saved; this order must be kept.
                If MessageBox.Show("Certificado não selecionado. Selecione antes de continuar." & vbCrLf & vbCrLf & "Desesa selecionar agora?", "eSocial", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                    AlterarCertificadoButton_Click(Nothing, Nothing)
                    MudarCertificadoButton_Click(Nothing, Nothing)
                    AlterarCertificadoButton_Click(Nothing, Nothing)
                End If

                ' Still no certificate: stop before any XML is generated.
                If IsNothing(Me.Certificado.Cert) Then
                    PnAguarde.Visible = False
                    Application.DoEvents()
                    Exit Sub
                End If

            End If

            ListDoc = New List(Of Object)

            For Each dr As DataGridViewRow In DGV1.Rows

                If CBool(dr.Cells(seleciona_cln.Index).Value) Then

                    Dim Codigo As Integer = CInt(dr.Cells(codigo_cln.Index).Value)
                    Dim Evento As Short = CShort(dr.Cells(evento_cln.Index).Value)
                    Dim oDoc As XmlDocument = Nothing

                    Try

                        Select Case Evento

                            Case 2210
                                Dim Evento2210 As New My_eSocial2210
                                ' Each event builder returns False on failure; the empty exception
                                ' sends the row to the error branch with the default message.
                                If Not Await Evento2210.S2210(Codigo, LocalSalvarXML, AssinaXML, Me.Certificado) Then Throw New Exception()
                                oDoc = Evento2210.oDoc

                            Case 2220
                                If Not My_eSocial2220.S2220(Codigo, LocalSalvarXML, AssinaXML, Me.Certificado, oDoc) Then Throw New Exception()

                            Case 2221
                                Dim Evento2221 As New My_eSocial2221
                                If Not Await Evento2221.S2221(Codigo, LocalSalvarXML, AssinaXML, Me.Certificado) Then Throw New Exception()
                                oDoc = Evento2221.oDoc

                            Case 2240
                                If Not My_eSocial2240.S2240(Codigo, LocalSalvarXML, AssinaXML, Me.Certificado, oDoc) Then Throw New Exception()

                            Case 3000
                                Dim Evento3000 As New My_eSocial3000
                                If Not Evento3000.GeraEvento(Codigo, LocalSalvarXML, AssinaXML, Me.Certificado, oDoc) Then Throw New Exception()

                            Case Else
                                Throw New Exception(String.Format("Evento {0} não existe.", Evento))

                        End Select

                        ' Success: the row waits for sending, and its notes are cleared.
                        dr.Cells(status_cln.Index).Value = "Aguardando Envio."
                        dr.Cells(obs_cln.Index).Value = ""

                        If EnviaParcial Then EnviaEmail.Parcial(EnviaParcial, Evento, Codigo, oDoc)

                        AtualizaProntoParaEnvio(Evento, Codigo, True, FirmaSelecionada.AssinaXML, FirmaSelecionada.ClienteEnvia)

                    Catch ex As Exception

                        ' The document is dropped so that the failed row is not added to ListDoc,
                        ' and unselecting it keeps it out of a later run until the user selects it
                        ' again.
                        oDoc = Nothing
                        dr.Cells(seleciona_cln.Index).Value = False
                        dr.Cells(status_cln.Index).Value = "Erro."
                        dr.Cells(obs_cln.Index).Value = ex.Message
                        ComErro = True

                        AtualizaProntoParaEnvio(Evento, Codigo, False, FirmaSelecionada.AssinaXML, FirmaSelecionada.ClienteEnvia)

                    End Try

                    ' Only events that built without error go into ListDoc for btEnviar_Click.
                    If Not IsNothing(oDoc) Then ListDoc.Add(New With {.Codigo = Codigo, .Evento = Evento, .Doc = oDoc})

                End If

                PB1.Value += 1
                Application.DoEvents()

            Next

        End If

        PnAguarde.Visible = False
        Application.DoEvents()

        ' Errors are reported, but the correct documents are still kept.
        If ComErro Then MsgBox("Arquivo(s) com erro(s)." & vbCrLf & "Será encaminhado somente os corretos.", MsgBoxStyle.Information, "eSocial")

        ' ListDoc was assigned on both paths above, so Count is safe to read here. Send mode opens
        ' only when the files were signed; otherwise the user is told where the files were saved,
        ' or, for a company that signs and sends itself, to tell the company.
        If ListDoc.Count = 0 Then
            MsgBox("Não tem Eventos a serem Enviados/Gerados.", MsgBoxStyle.Information, "eSocial")
        ElseIf AssinaXML Then
            SetBotoes(False)
            MsgBox("Eventos prontos para serem enviados.", MsgBoxStyle.Information, "eSocial")
        ElseIf Not Operador.UsuarioQuavetixApp AndAlso FirmaSelecionada.AssinaXML AndAlso FirmaSelecionada.ClienteEnvia Then
            MsgBox("Eventos prontos para serem enviados. Informe a Empresa.", MsgBoxStyle.Information, "eSocial")
        Else
            MsgBox("Arquivo(s) criado(s) em " & LocalSalvarXML, MsgBoxStyle.Information, "eSocial")
        End If

    End Sub

    ''' <summary>
    ''' Standalone version of the preparation loop, for S-2210, S-2220 and S-2240 only, with no
    ''' partial e-mail or ready-for-sending records. It fills the shared ListDoc and returns True
    ''' when any selected row failed.
    ''' </summary>
    Private Async Function PrepararAvulsoAsync(LocalSalvarXML As String, AssinaXML As Boolean) As Task(Of Boolean)

        Dim ComErro As Boolean = False

        ListDoc = New List(Of Object)

        For Each dr As DataGridViewRow In DGV1.Rows

            If CBool(dr.Cells(seleciona_cln.Index).Value) Then

                Dim Codigo As Integer = CInt(dr.Cells(codigo_cln.Index).Value)
                Dim Evento As Short = CShort(dr.Cells(evento_cln.Index).Value)
                Dim oDoc As XmlDocument = Nothing

                Try

                    Select Case Evento

                        Case 2210
                            Dim Evento2210 As New Avulso_eSocial2210
                            If Not Await Evento2210.S2210(Codigo, LocalSalvarXML, AssinaXML, Me.Certificado) Then Throw New Exception()
                            oDoc = Evento2210.oDoc

                        Case 2220
                            Dim Evento2220 As New Avulso_eSocial2220
                            If Not Evento2220.GeraEvento(Codigo, LocalSalvarXML, AssinaXML, Me.Certificado, oDoc) Then Throw New Exception()

                        Case 2240
                            Dim Evento2240 As New Avulso_eSocial2240
                            If Not Evento2240.GeraEvento(Codigo, LocalSalvarXML, AssinaXML, Me.Certificado, oDoc) Then Throw New Exception()

                        Case Else
                            Throw New Exception(String.Format("Evento {0} não existe.", Evento))

                    End Select

                    dr.Cells(status_cln.Index).Value = "Aguardando Envio."
                    dr.Cells(obs_cln.Index).Value = ""

                Catch ex As Exception

                    ' A failed row is unselected and marked with the error message, so only the
                    ' correct events reach ListDoc.
                    oDoc = Nothing
                    dr.Cells(seleciona_cln.Index).Value = False
                    dr.Cells(status_cln.Index).Value = "Erro."
                    dr.Cells(obs_cln.Index).Value = ex.Message
                    ComErro = True

                End Try

                If Not IsNothing(oDoc) Then ListDoc.Add(New With {.Codigo = Codigo, .Evento = Evento, .Doc = oDoc})

            End If

            ' Advances once per grid row, matching the PB1.Maximum set by btPreparar_Click.
            PB1.Value += 1
            Application.DoEvents()

        Next

        Return ComErro

    End Function

End Class
