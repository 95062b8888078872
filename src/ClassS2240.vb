Imports Devart.Data.PostgreSql

''' <summary>
''' Holds one row of eventos_avulsos.s2240 together with its child rows. AgNoc rows carry their own
''' Epi rows, and RespReg rows hang directly off the record.
''' </summary>
Public Class ClassS2240
    Public Property Codigo As Integer
    Public Property Codigo_Pessoa As Integer
    Public Property NrRecibo As String
    Public Property TpInsc As Integer
    Public Property NrInsc As String
    Public Property Matricula As String
    Public Property CodCateg As Integer
    Public Property DtIniCondicao As Date
    Public Property InfoAmb_LocalAmb As Integer
    Public Property InfoAmb_DscSetor As String
    Public Property InfoAmb_TpInsc As Integer
    Public Property InfoAmb_NrInsc As String
    Public Property DscAtivdes As String
    Public Property ObsCompl As String
    ''' <summary>
    ''' Nullable because dtfimcondicao is the one column GetS2240 passes through DBNullToNothing, so
    ''' a NULL end date becomes Nothing rather than a Date.
    ''' </summary>
    Public Property DtFimCondicao As Date?
    ''' <summary>
    ''' Public fields filled only by GetS2240 from rows whose codigo_s2240 matches Codigo; they
    ''' start empty so a record with no children still has usable lists.
    ''' </summary>
    Public LstAgNoc As New List(Of AgNoc)
    Public LstRespReg As New List(Of RespReg)

    ''' <summary>
    ''' Returns Nothing when no s2240 row has the given codigo. Otherwise it loads the header, then
    ''' its AgNoc rows, then each AgNoc's Epi rows, then its RespReg rows, for a total of three
    ''' queries plus one per AgNoc, all on the shared Conn.
    ''' </summary>
    Public Shared Function GetS2240(_Codigo As Integer) As ClassS2240
        Dim ClassS2240 As ClassS2240 = Nothing
        ' _Codigo is an Integer, so only its digits are concatenated into the WHERE clause.
        Dim SQL As String = "SELECT 
  codigo,
  codigo_pessoa,
  nrrecibo,
  tpinsc,
  nrinsc,
  matricula,
  codcateg,
  dtinicondicao,
  infoamb_localamb,
  infoamb_dscsetor,
  infoamb_tpinsc,
  infoamb_nrinsc,
  dscativdes,
  obscompl,
  dtfimcondicao
FROM 
  eventos_avulsos.s2240 
WHERE codigo = " & _Codigo
        ' Each reader is disposed by its Using block before the next query opens another reader on
        ' the same Conn.
        Using DR_REGISTRO As PgSqlDataReader = AbreReader(SQL, Conn)
            If DR_REGISTRO.Read Then
                ClassS2240 = New ClassS2240
                ' Apart from dtfimcondicao, every column is converted directly into its property,
                ' so these columns are expected to hold non-NULL values.
                ClassS2240.Codigo = DR_REGISTRO("codigo")
                ClassS2240.Codigo_Pessoa = DR_REGISTRO("codigo_pessoa")
                ClassS2240.NrRecibo = DR_REGISTRO("nrrecibo")
                ClassS2240.TpInsc = DR_REGISTRO("tpinsc")
                ClassS2240.NrInsc = DR_REGISTRO("nrinsc")
                ClassS2240.Matricula = DR_REGISTRO("matricula")
                ClassS2240.CodCateg = DR_REGISTRO("codcateg")
                ClassS2240.DtIniCondicao = DR_REGISTRO("dtinicondicao")
                ClassS2240.InfoAmb_LocalAmb = DR_REGISTRO("infoamb_localamb")
                ClassS2240.InfoAmb_DscSetor = DR_REGISTRO("infoamb_dscsetor")
                ClassS2240.InfoAmb_TpInsc = DR_REGISTRO("infoamb_tpinsc")
                ClassS2240.InfoAmb_NrInsc = DR_REGISTRO("infoamb_nrinsc")
                ClassS2240.DscAtivdes = DR_REGISTRO("dscativdes")
                ClassS2240.ObsCompl = DR_REGISTRO("obscompl")
                ClassS2240.DtFimCondicao = DBNullToNothing(DR_REGISTRO("dtfimcondicao"))
            Else
                ' The early return skips all child queries, so callers get Nothing and never an
                ' object with empty lists for a missing record.
                Return ClassS2240
            End If
        End Using
        ' The child queries reuse the caller's _Codigo, which equals ClassS2240.Codigo because the
        ' header was selected by that same value.
        SQL = "SELECT 
  codigo,
  codigo_s2240,
  codagnoc,
  dscagnoc,
  tpaval,
  intconc,
  limtol,
  unmed,
  tecmedicao,
  utilizepc,
  eficepc,
  utilizepi,
  eficepi,
  epicompl_preenche,
  medprotecao,
  condfuncto,
  usoinint,
  przvalid,
  periodictroca,
  higienizacao,
  nrprocjud
FROM 
  eventos_avulsos.s2240_agnoc 
WHERE codigo_s2240 = " & _Codigo
        Using DR_REGISTRO As PgSqlDataReader = AbreReader(SQL, Conn)
            While DR_REGISTRO.Read
                Dim ClassAgNoc As New AgNoc
                ClassAgNoc.Codigo = DR_REGISTRO("codigo")
                ClassAgNoc.Codigo_s2240 = DR_REGISTRO("codigo_s2240")
                ClassAgNoc.Codagnoc = DR_REGISTRO("codagnoc")
                ClassAgNoc.Dscagnoc = DR_REGISTRO("dscagnoc")
                ClassAgNoc.Tpaval = DR_REGISTRO("tpaval")
                ClassAgNoc.Intconc = DR_REGISTRO("intconc")
                ClassAgNoc.Limtol = DR_REGISTRO("limtol")
                ClassAgNoc.Unmed = DR_REGISTRO("unmed")
                ClassAgNoc.Tecmedicao = DR_REGISTRO("tecmedicao")
                ' Columns assigned to Char properties keep only the first character of the text
                ' the reader returns.
                ClassAgNoc.Utilizepc = DR_REGISTRO("utilizepc")
                ClassAgNoc.Eficepc = DR_REGISTRO("eficepc")
                ClassAgNoc.Utilizepi = DR_REGISTRO("utilizepi")
                ClassAgNoc.Eficepi = DR_REGISTRO("eficepi")
                ClassAgNoc.Epicompl_preenche = DR_REGISTRO("epicompl_preenche")
                ClassAgNoc.Medprotecao = DR_REGISTRO("medprotecao")
                ClassAgNoc.Condfuncto = DR_REGISTRO("condfuncto")
                ClassAgNoc.Usoinint = DR_REGISTRO("usoinint")
                ClassAgNoc.Przvalid = DR_REGISTRO("przvalid")
                ClassAgNoc.Periodictroca = DR_REGISTRO("periodictroca")
                ClassAgNoc.Higienizacao = DR_REGISTRO("higienizacao")
                ClassAgNoc.Nrprocjud = DR_REGISTRO("nrprocjud")
                ClassS2240.LstAgNoc.Add(ClassAgNoc)
            End While
        End Using
        ' Runs only after the AgNoc reader has closed. The loop adds to each AgNoc's own LstEpi
        ' and not to LstAgNoc, so the collection being enumerated is left unchanged. For example,
        ' three AgNoc rows cause three extra queries.
        For Each AgNoc As AgNoc In ClassS2240.LstAgNoc
            SQL = "SELECT 
  codigo,
  codigo_s2240_agnoc,
  docaval,
  dscepi
FROM 
  eventos_avulsos.s2240_epi
WHERE codigo_s2240_agnoc = " & AgNoc.Codigo
            Using DR_REGISTRO As PgSqlDataReader = AbreReader(SQL, Conn)
                While DR_REGISTRO.Read
                    Dim ClassEpi As New Epi
                    ClassEpi.Codigo = DR_REGISTRO("codigo")
                    ClassEpi.Codigo_s2240_agnoc = DR_REGISTRO("codigo_s2240_agnoc")
                    ClassEpi.Docaval = DR_REGISTRO("docaval")
                    ClassEpi.Dscepi = DR_REGISTRO("dscepi")
                    AgNoc.LstEpi.Add(ClassEpi)
                End While
            End Using
        Next
        ' RespReg rows are read independently of AgNoc, so a record can have responsible entries
        ' without any agents, or the reverse.
        SQL = "SELECT 
  codigo,
  codigo_s2240,
  medico_respreg
FROM 
  eventos_avulsos.s2240_respreg
WHERE codigo_s2240 = " & _Codigo
        Using DR_REGISTRO As PgSqlDataReader = AbreReader(SQL, Conn)
            While DR_REGISTRO.Read
                Dim ClassRespReg As New RespReg
                ClassRespReg.Codigo = DR_REGISTRO("codigo")
                ClassRespReg.Codigo_s2240 = DR_REGISTRO("codigo_s2240")
                ClassRespReg.Medico_respreg = DR_REGISTRO("medico_respreg")
                ClassS2240.LstRespReg.Add(ClassRespReg)
            End While
        End Using
        Return ClassS2240
    End Function

    ''' <summary>
    ''' One agent row linked to its S2240 record by Codigo_s2240. Its LstEpi is filled by GetS2240
    ''' and is not written by Incluir.
    ''' </summary>
    Public Class AgNoc
        Public Property Codigo As Integer
        Public Property Codigo_s2240 As Integer
        Public Property Codagnoc As String
        Public Property Dscagnoc As String
        Public Property Tpaval As Integer
        Public Property Intconc As String
        Public Property Limtol As String
        Public Property Unmed As Integer
        Public Property Tecmedicao As String
        Public Property Utilizepc As Integer
        Public Property Eficepc As Char
        Public Property Utilizepi As Integer
        Public Property Eficepi As Char
        Public Property Epicompl_preenche As Boolean
        Public Property Medprotecao As Char
        Public Property Condfuncto As Char
        Public Property Usoinint As Char
        Public Property Przvalid As Char
        Public Property Periodictroca As Char
        Public Property Higienizacao As Char
        Public Property Nrprocjud As String

        Public LstEpi As New List(Of Epi)
        ''' <summary>
        ''' Codigo_s2240 must be set before calling, since it is concatenated unquoted. The key
        ''' comes from fazseq('s2240_agnoc') in the database and replaces Codigo afterwards. Text
        ''' fields have single quotes doubled by Replace or passed through EscapaSql.
        ''' Epicompl_preenche is written as True or False, which PostgreSQL reads as a boolean.
        ''' </summary>
        Public Sub Incluir()
            Dim SQL = "INSERT INTO 
  eventos_avulsos.s2240_agnoc
(
  codigo,
  codigo_s2240,
  codagnoc,
  dscagnoc,
  tpaval,
  intconc,
  limtol,
  unmed,
  tecmedicao,
  utilizepc,
  eficepc,
  utilizepi,
  eficepi,
  epicompl_preenche,
  medprotecao,
  condfuncto,
  usoinint,
  przvalid,
  periodictroca,
  higienizacao,
  nrprocjud
)
VALUES (
  fazseq('s2240_agnoc'),
  " & Codigo_s2240 & ",
  '" & Replace(Codagnoc, "'", "''") & "',
  '" & Dscagnoc.EscapaSql & "',
  '" & Tpaval & "',
  '" & Replace(Intconc, "'", "''") & "',
  '" & Replace(Limtol, "'", "''") & "',
  " & Unmed & ",
  '" & Tecmedicao.EscapaSql & "',
  '" & Utilizepc & "',
  '" & Eficepc & "',
  '" & Utilizepi & "',
  '" & Eficepi & "',
  " & Epicompl_preenche & ",
  '" & Medprotecao & "',
  '" & Condfuncto & "',
  '" & Usoinint & "',
  '" & Przvalid & "',
  '" & Periodictroca & "',
  '" & Higienizacao & "',
  '" & Replace(Nrprocjud, "'", "''") & "'
) RETURNING codigo;"
            ' If RETURNING yields no row, Codigo keeps whatever value it held before the call.
            Using dr As PgSqlDataReader = AbreReader(SQL, Conn)
                If dr.Read Then
                    Codigo = dr("codigo")
                End If
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' One protective-equipment row belonging to an AgNoc. GetS2240 finds it by matching
    ''' Codigo_s2240_agnoc to the agent's Codigo.
    ''' </summary>
    Public Class Epi
        Public Property Codigo As Integer
        Public Property Codigo_s2240_agnoc As Integer
        Public Property Docaval As String
        Public Property Dscepi As String

        ''' <summary>
        ''' Codigo_s2240_agnoc must already hold the agent's generated Codigo, which exists only
        ''' after AgNoc.Incluir has read it back. The parent therefore has to be inserted first.
        ''' </summary>
        Public Sub Incluir()
            Dim SQL = "INSERT INTO 
  eventos_avulsos.s2240_epi
(
  codigo,
  codigo_s2240_agnoc,
  docaval,
  dscepi
)
VALUES (
  fazseq('s2240_epi'),
  " & Codigo_s2240_agnoc & ",
  '" & Docaval.EscapaSql & "',
  '" & Dscepi.EscapaSql & "'
) RETURNING codigo;"
            ' Same read-back pattern as AgNoc.Incluir: the sequence value from fazseq('s2240_epi')
            ' becomes this object's Codigo.
            Using dr As PgSqlDataReader = AbreReader(SQL, Conn)
                If dr.Read Then
                    Codigo = dr("codigo")
                End If
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' Links a responsible entry to an S2240 record. Medico_respreg is stored as an integer code.
    ''' </summary>
    Public Class RespReg
        Public Property Codigo As Integer
        Public Property Codigo_s2240 As Integer
        Public Property Medico_respreg As Integer

        ''' <summary>
        ''' Both values are Integers and are concatenated without quotes. Codigo is assigned by
        ''' fazseq('s2240_respreg') and returned through RETURNING.
        ''' </summary>
        Public Sub Incluir()
            Dim SQL = "INSERT INTO 
  eventos_avulsos.s2240_respreg
(
  codigo,
  codigo_s2240,
  medico_respreg
)
VALUES (
  fazseq('s2240_respreg'),
  " & Codigo_s2240 & ",
  " & Medico_respreg & "
) RETURNING codigo;"
            Using dr As PgSqlDataReader = AbreReader(SQL, Conn)
                If dr.Read Then
                    Codigo = dr("codigo")
                End If
            End Using
        End Sub
    End Class
End Class
