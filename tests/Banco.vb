<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts on a fresh database copied from a template made once per run from
''' db/schema.sql, with the module's shared connection open on it.
''' </summary>
Public MustInherit Class Banco
    Implements IDisposable

    Private Shared ReadOnly Servidor As String = If(Environment.GetEnvironmentVariable("RALVANIA_TEST_DB"), "Host=127.0.0.1;Username=ralvania;Password=ralvania") & ";Pooling=false"
    Private Shared ReadOnly Nome As String = If(Environment.GetEnvironmentVariable("RALVANIA_TEST_NAME"), "ralvania_teste")
    Private Shared TemplatePronto As Boolean

    Public Shared ReadOnly Property Raiz As String
        Get
            Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While Not File.Exists(Path.Combine(d.FullName, "db", "schema.sql"))
                d = d.Parent
            End While
            Return d.FullName
        End Get
    End Property

    Private Shared Sub Admin(sql As String, Optional banco As String = "postgres")
        Using c As New PgSqlConnection(Servidor & ";Database=" & banco)
            c.Open()
            Call New PgSqlCommand(sql, c).ExecuteNonQuery()
        End Using
    End Sub

    Protected Sub New()
        If Not TemplatePronto Then
            Admin("DROP DATABASE IF EXISTS " & Nome & "_modelo WITH (FORCE)")
            Admin("CREATE DATABASE " & Nome & "_modelo")
            Admin(File.ReadAllText(Path.Combine(Raiz, "db", "schema.sql")), Nome & "_modelo")
            TemplatePronto = True
        End If
        Admin("DROP DATABASE IF EXISTS " & Nome & " WITH (FORCE)")
        Admin("CREATE DATABASE " & Nome & " TEMPLATE " & Nome & "_modelo")
        Database.Conn = New PgSqlConnection(Servidor & ";Database=" & Nome)
        Database.Conn.Open()
    End Sub

    ''' <summary>Runs test-data SQL with its values as parameters :p1, :p2, ...; returns the first column.</summary>
    Protected Shared Function Sql(texto As String, ParamArray valores() As Object) As Object
        Using cmd As New PgSqlCommand(texto, Database.Conn)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("p" & (i + 1), valores(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Protected Contador As Integer

    ''' <summary>
    ''' One event of a new worker (or standalone person) named nome, of company (or operator) dono,
    ''' dated quando (an ASO of type 1), with one envelope per status in sts, the last one the
    ''' latest, processed on quando.
    ''' </summary>
    Protected Sub Ev(tipo As String, nome As String, dono As Object, quando As Date, ParamArray sts() As Integer)
        Dim t = {
            ({"2210", "INSERT INTO esocial.esocial_s2210 (id, funcionario_id, dtacid) VALUES (:p1, :p1, :p3)", "s2210", "s2210_id"}),
            ({"2221", "INSERT INTO esocial.esocial_s2221 (id, funcionario_id, dtexame) VALUES (:p1, :p1, :p3)", "s2221", "s2221_id"}),
            ({"2220", "INSERT INTO asos (codaso, codpaciente, codfirma, codtpaso, data, finalizado) VALUES (:p1, :p1, :p2, :p4, :p3, :p3)", "s2220", "codaso"}),
            ({"2240", "INSERT INTO esocial.esocial_s2240 (codigo, codfuncionario, infoexprisco_dtinicondicao) VALUES (:p5, :p1, :p3)", "s2240", "codigo_esocial_s2240"}),
            ({"a2220", "INSERT INTO eventos_avulsos.s2220 (codigo, codigo_pessoa, tipoaso, dtaso) VALUES (:p1, :p1, :p4, :p3)", "s2220_avulso", "cods2220"}),
            ({"a2240", "INSERT INTO eventos_avulsos.s2240 (codigo, codigo_pessoa, dtinicondicao) VALUES (:p1, :p1, :p3)", "s2240_avulso", "cods2240"})
        }.First(Function(x) x(0) = tipo)
        Contador += 1
        Dim ev = Contador
        If tipo.StartsWith("a") Then
            Sql("INSERT INTO eventos_avulsos.pessoas (codigo, nome, codoperador) VALUES (:p1, :p2, :p3)", ev, nome, dono)
        Else
            Sql("INSERT INTO pacientes (codpaci, nome) VALUES (:p1, :p2)", ev, nome)
            Sql("INSERT INTO funcionarios (codfuncionario, codpaci, codfirma) VALUES (:p1, :p1, :p2)", ev, dono)
        End If
        Dim cod = If(tipo = "2240", ev + 100, ev) ' an S-2240 row's code is not its employee's
        Sql(t(1), ev, dono, quando, 1, cod)
        For Each s In sts
            Contador += 1
            Sql("INSERT INTO esocial.esocial_envelope (codigo, processamento_datahora) VALUES (:p1, :p2)", Contador, quando)
            Sql("INSERT INTO esocial.esocial_envelope_" & t(2) & " (codigo, codigo_envelope, " & t(3) & ", codstatus) VALUES (:p1, :p1, :p2, :p3)", Contador, cod, s)
        Next
    End Sub

    ''' <summary>Raises a grid's cell event (CellClick, CellDoubleClick) as the mouse does on that cell of the first row.</summary>
    Protected Shared Sub Clica(grade As Windows.Forms.DataGridView, evento As String, coluna As Integer)
        grade.GetType().GetMethod("On" & evento, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grade, {New Windows.Forms.DataGridViewCellEventArgs(coluna, 0)})
    End Sub

    ''' <summary>Writes the XSD resources as the window does when it opens (eSocial_Form.GravaXSD), for the builders to validate against.</summary>
    Protected Shared Sub GravaXsd()
        GetType(eSocial_Form).GetMethod("GravaXSD", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(eSocial_Form)), Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Database.Conn.Close()
    End Sub
End Class
