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

    ''' <summary>Writes the XSD resources where eSocial_Form.GravaXSD does, for the builders to validate against.</summary>
    Protected Shared Sub GravaXsd()
        Dim caminho = "C:\Recursos\Quavetix\eSocial\XSD\"
        Directory.CreateDirectory(Path.GetDirectoryName(caminho))
        For Each n In {"evtCAT", "evtExclusao", "evtExpRisco", "evtMonit", "evtToxic", "tipos", "xmldsig-core-schema"}
            File.WriteAllText(caminho & n & ".xsd", RalvaNia.My.Resources.ResourceManager.GetString(n.Replace("-", "_")))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Database.Conn.Close()
    End Sub
End Class
