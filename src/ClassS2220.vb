' Loads one row of eventos_avulsos.s2220 by its key into a ClassS2220, then attaches its child
' exam rows from eventos_avulsos.s2220_exames through the nested Exames class. GetS2220 opens a
' reader with Database.AbreReader on the shared Conn. Only when a row is found does it call
' Exames.GetExames with that row's code, so a missing record returns Nothing and runs no exam
' query. Both queries are built by appending the integer key to the SQL text.
Imports Devart.Data.PostgreSql

Public Class ClassS2220
    Public Property Codigo As Integer
    Public Property CodigoPessoa As Integer
    Public Property NrRecibo As String
    Public Property TpInsc As Short
    Public Property NrInsc As String
    Public Property Matricula As String
    Public Property CodCateg As Integer
    Public Property TipoAso As Integer
    Public Property DtAso As Date
    Public Property ResAso As Boolean
    Public Property CodigoMedico As Integer
    Public Property CodigoRespMonit As Integer
    Public Property ResultadoAso As Boolean
    Public Property ResultadoExame As Boolean
    Public Property CodOperador As Integer
    Public Property DataUltimaAlteracao As Date
    Public Property Modulo As String

    ''' <summary>
    ''' Stays Nothing until GetS2220 finds a row. After that it always holds a list, which may be
    ''' empty.
    ''' </summary>
    Public LstExames As List(Of Exames)

    ''' <summary>
    ''' Reads at most one row: a single Read call, and any further matches are ignored. Returns
    ''' Nothing when no row has codigo equal to _Codigo, so callers must check for Nothing before
    ''' use.
    ''' </summary>
    Public Shared Function GetS2220(_Codigo As Integer) As ClassS2220
        Dim Result As ClassS2220 = Nothing
        Dim Sql As String = "SELECT " & vbNewLine &
"  codigo," & vbNewLine &
"  codigo_pessoa," & vbNewLine &
"  nrrecibo," & vbNewLine &
"  tpinsc," & vbNewLine &
"  nrinsc," & vbNewLine &
"  matricula," & vbNewLine &
"  codcateg," & vbNewLine &
"  tipoaso," & vbNewLine &
"  dtaso," & vbNewLine &
"  resaso," & vbNewLine &
"  codigo_medico," & vbNewLine &
"  codigo_respmonit," & vbNewLine &
"  resultado_aso," & vbNewLine &
"  resultado_exame," & vbNewLine &
"  codoperador," & vbNewLine &
"  data_ultima_alteracao," & vbNewLine &
"  modulo" & vbNewLine &
"FROM " & vbNewLine &
"  eventos_avulsos.s2220 WHERE codigo = " & _Codigo
        Using Rst As PgSqlDataReader = Database.AbreReader(Sql, Conn)
            If Rst.Read Then
                Result = New ClassS2220
                Result.Codigo = Rst("codigo")
                Result.CodigoPessoa = Rst("codigo_pessoa")
                Result.NrRecibo = Rst("nrrecibo")
                Result.TpInsc = Rst("tpinsc")
                Result.NrInsc = Rst("nrinsc")
                Result.Matricula = Rst("matricula")
                Result.CodCateg = Rst("codcateg")
                Result.TipoAso = Rst("tipoaso")
                Result.DtAso = Rst("dtaso")
                Result.ResAso = Rst("resaso")
                Result.CodigoMedico = Rst("codigo_medico")
                ' Only this column goes through Biblioteca.VNNull. Every other field is converted
                ' straight from the reader value, which relies on implicit conversion, such as
                ' from the reader value to Short for TpInsc.
                Result.CodigoRespMonit = Biblioteca.VNNull(Rst("codigo_respmonit"))
                Result.ResultadoAso = Rst("resultado_aso")
                Result.ResultadoExame = Rst("resultado_exame")
                Result.CodOperador = Rst("codoperador")
                Result.DataUltimaAlteracao = Rst("data_ultima_alteracao")
                Result.Modulo = Rst("modulo")

                ' Runs while the outer reader is still open. It uses the loaded Codigo, which
                ' equals _Codigo, as the foreign key into s2220_exames.
                Result.LstExames = ClassS2220.Exames.GetExames(Result.Codigo)
            End If
        End Using

        Return Result
    End Function

    Public Class Exames
        Public Property Codigo As Integer
        Public Property Codigo_s2220 As Integer
        Public Property DtExm As Date
        Public Property ProcRealizado As Integer
        Public Property ObsProc As String
        Public Property OrdExame As Short
        Public Property IndResult As Short

        ''' <summary>
        ''' Always returns a list, never Nothing: an empty one when no exam rows reference
        ''' CodigoS2220. Rows come back sorted by their own codigo ascending, and the list keeps
        ''' that order.
        ''' </summary>
        Public Shared Function GetExames(CodigoS2220 As Integer) As List(Of Exames)
            Dim Result As New List(Of Exames)
            Dim Sql As String = "SELECT " & vbNewLine &
"  codigo," & vbNewLine &
"  codigo_s2220," & vbNewLine &
"  dtexm," & vbNewLine &
"  procrealizado," & vbNewLine &
"  obsproc," & vbNewLine &
"  ordexame," & vbNewLine &
"  indresult" & vbNewLine &
"FROM " & vbNewLine &
"  eventos_avulsos.s2220_exames WHERE codigo_s2220 = " & CodigoS2220 & " ORDER BY codigo"
            Using Rst As PgSqlDataReader = Database.AbreReader(Sql, Conn)
                ' Builds one Exames per row and appends it, so the list length equals the number
                ' of matching rows.
                Do While Rst.Read
                    Dim Exa As Exames = New Exames
                    Exa.Codigo = Rst("codigo")
                    Exa.Codigo_s2220 = Rst("codigo_s2220")
                    Exa.DtExm = Rst("dtexm")
                    Exa.ProcRealizado = Rst("procrealizado")
                    Exa.ObsProc = Rst("obsproc")
                    Exa.OrdExame = Rst("ordexame")
                    Exa.IndResult = Rst("indresult")
                    Result.Add(Exa)
                Loop
            End Using

            Return Result
        End Function
    End Class
End Class
