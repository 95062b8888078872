''' <summary>
''' Lists the send history of one eSocial event record in the grid Dgv and lets the user open any
''' cell's text. The constructor stores the event type and record id, then loads the grid at once.
''' CarregaHistorico picks the loader for the event type. Each loader formats a query with the id
''' and hands it to Database.CarregaGrid with the shared Database.Conn. Dgv_CellClick then shows
''' cell contents through DescricaoBox.
''' </summary>
Public Class Historico

    ''' <summary>
    ''' Set only in the constructor, before CarregaHistorico runs, because the loaders read both
    ''' fields.
    ''' </summary>
    Private ReadOnly _evento As Int16
    Private ReadOnly _id As Int32

    Sub New(ByVal evento As Int16, ByVal id As Int32)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._evento = evento
        Me._id = id
        ' Must come after both fields are assigned, since the queries use _evento and _id. Loading
        ' here means the form is already filled when it is shown.
        CarregaHistorico()

        ' Gives each header the same alignment as its column's cells.
        For Each column As DataGridViewColumn In Me.Dgv.Columns
            column.HeaderCell.Style.Alignment = column.DefaultCellStyle.Alignment
        Next

    End Sub

    ''' <summary>
    ''' Any other event value throws, so the constructor fails and no form is created.
    ''' </summary>
    Private Sub CarregaHistorico()
        Select Case _evento
            Case 2210
                Evento2210()
            Case 2220
                Evento2220()
            Case 2221
                Evento2221()
            Case 2240
                Evento2240()
            Case 3000
                Evento3000()
            Case Else
                Throw New Exception("Evento invalido.")
        End Select
    End Sub

    Private Sub Evento2210()
        ' The Int32 id is formatted straight into the SQL text. LEFT JOIN keeps event rows that
        ' have no envelope. Their envio is null, so where nulls fall in the descending order
        ' depends on the database. The two 'Visualizar' literals fill columns used as click
        ' targets.
        Dim query = String.Format("SELECT 
  env.envio_datahora AS envio,
  env.processamento_datahora AS proc,
  e.id,
  e.codstatus,
  e.dscstatus,
  e.ocorrencias,
  e.nrrecibo,
  e.evento_xml,
  e.retornoevento_xml,
  'Visualizar',
  'Visualizar',
  env.processamento_codstatus || ' - ' || env.processamento_dscstatus
FROM esocial.esocial_envelope_s2210 e
LEFT JOIN esocial.esocial_envelope env ON env.codigo = e.codigo_envelope
WHERE e.s2210_id = {0}
ORDER BY envio DESC;", Me._id)
        Database.CarregaGrid(query, Me.Dgv, Database.Conn)
    End Sub

    Private Sub Evento2220()
        ' Same columns as Evento2210, but filtered by codaso instead of an s2220 id.
        Dim query = String.Format("SELECT 
  env.envio_datahora AS envio,
  env.processamento_datahora AS proc,
  e.id,
  e.codstatus,
  e.dscstatus,
  e.ocorrencias,
  e.nrrecibo,
  e.evento_xml,
  e.retornoevento_xml,
  'Visualizar',
  'Visualizar',
  env.processamento_codstatus || ' - ' || env.processamento_dscstatus
FROM esocial.esocial_envelope_s2220 e
LEFT JOIN esocial.esocial_envelope env ON env.codigo = e.codigo_envelope
WHERE e.codaso = {0}
ORDER BY envio DESC;", Me._id)
        Database.CarregaGrid(query, Me.Dgv, Database.Conn)
    End Sub

    Private Sub Evento2221()
        Dim query = String.Format("SELECT 
  env.envio_datahora AS envio,
  env.processamento_datahora AS proc,
  e.id,
  e.codstatus,
  e.dscstatus,
  e.ocorrencias,
  e.nrrecibo,
  e.evento_xml,
  e.retornoevento_xml,
  'Visualizar',
  'Visualizar',
  env.processamento_codstatus || ' - ' || env.processamento_dscstatus
FROM esocial.esocial_envelope_s2221 e
LEFT JOIN esocial.esocial_envelope env ON env.codigo = e.codigo_envelope
WHERE e.s2221_id = {0}
ORDER BY envio DESC;", Me._id)
        Database.CarregaGrid(query, Me.Dgv, Database.Conn)
    End Sub

    Private Sub Evento2240()
        ' _id is the esocial_s2240 code; the envelopes of every S-2240 row of its employee are listed.
        Dim query = String.Format("SELECT 
  env.envio_datahora AS envio,
  env.processamento_datahora AS proc,
  e.id,
  e.codstatus,
  e.dscstatus,
  e.ocorrencias,
  e.nrrecibo,
  e.evento_xml,
  e.retornoevento_xml,
  'Visualizar',
  'Visualizar',
  env.processamento_codstatus || ' - ' || env.processamento_dscstatus
FROM esocial.esocial_envelope_s2240 e
LEFT JOIN esocial.esocial_s2240 es ON es.codigo = e.codigo_esocial_s2240
LEFT JOIN esocial.esocial_envelope env ON env.codigo = e.codigo_envelope
WHERE es.codfuncionario = (SELECT codfuncionario FROM esocial.esocial_s2240 WHERE codigo = {0})
ORDER BY envio DESC;", Me._id)
        Database.CarregaGrid(query, Me.Dgv, Database.Conn)
    End Sub

    Private Sub Evento3000()
        ' The WHERE test on e3000 drops rows without a matching S-3000 link, so that LEFT JOIN
        ' keeps only linked events.
        Dim query = String.Format("SELECT 
  env.envio_datahora AS envio,
  env.processamento_datahora AS proc,
  e.id,
  e.codstatus,
  e.dscstatus,
  e.ocorrencias,
  e.nrrecibo,
  e.evento_xml,
  e.retornoevento_xml,
  'Visualizar',
  'Visualizar',
  env.processamento_codstatus || ' - ' || env.processamento_dscstatus
FROM esocial.esocial_envelope_eventos e
LEFT JOIN esocial.esocial_envelope env ON env.codigo = e.codigo_envelope
LEFT JOIN esocial.esocial_envelope_eventos_s3000 e3000 ON e3000.codigo_envelope_eventos = e.codigo
WHERE e3000.codigo_s3000 = {0}
ORDER BY envio DESC;", Me._id)
        Database.CarregaGrid(query, Me.Dgv, Database.Conn)
    End Sub

    Private Sub Historico_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub Dgv_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles Dgv.CellClick

        ' RowIndex is -1 for a header click, which is ignored.
        If e.RowIndex >= 0 Then

            ' A click on Column9 shows Column7's text, and a click on Column10 shows Column8's
            ' text, from the same row.
            If e.ColumnIndex = Column9.Index Then
                DescricaoBox(CStr(Dgv.Rows(e.RowIndex).Cells(Column7.Index).Value), "Histórico")
            ElseIf e.ColumnIndex = Column10.Index Then
                DescricaoBox(CStr(Dgv.Rows(e.RowIndex).Cells(Column8.Index).Value), "Histórico")
            Else
                ' Any other column shows its own value.
                DescricaoBox(CStr(Dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value), "Histórico")
            End If

        End If

    End Sub

End Class
