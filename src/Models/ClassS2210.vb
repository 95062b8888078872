' Maps rows of the PostgreSQL table eventos_avulsos.s2210 to ClassS2210 objects and back, using
' Devart PgSqlCommand objects with colon-prefixed named parameters. GetListaAsync and GetItemAsync
' build new objects from query results, one for every row matching a funcionario_id and the other
' for a single id. InsertAsync writes the current property values and stores the
' database-generated key in Id. UpdateAsync and the instance DeleteAsync then target the row by
' that Id, so an object must come from a read or an insert before it is updated or deleted. Every
' method gets its connection from Connection.GetConnAsync and wraps only its command, plus the
' reader where there is one, in Using.
Imports Devart.Data.PostgreSql
Imports RalvaNia.Library

Namespace Models
''' <summary>
''' One instance holds one row. Every selected column has a property of the same name, and the
''' SELECT lists, the initializers and the parameter blocks all keep the order in which the
''' properties are declared here, which makes side-by-side comparison easy when a column is added.
''' </summary>
Public Class ClassS2210

    ''' <summary>
    ''' The parameterless constructor leaves every property at its type default: 0 for numbers,
    ''' False for Booleans, #1/1/0001# for Date, and Nothing for strings and nullables. InsertAsync
    ''' on a fresh instance therefore sends those defaults, not NULL, for every non-nullable
    ''' property.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Key of the row. It is 0 until InsertAsync stores the value from RETURNING id or a reader
    ''' fills it. UpdateAsync and the instance DeleteAsync match rows on it, so with the default 0
    ''' they target id 0.
    ''' </summary>
    Public Property Id As Integer
    Public Property Codigo_pessoa As Integer
    ''' <summary>
    ''' None of the String properties is checked for length in this class. Lengths appear only as
    ''' parameter sizes in InsertAsync and UpdateAsync, for example 23 for Nrrecibo and 14 for
    ''' Nrinsc_emp.
    ''' </summary>
    Public Property Nrrecibo As String
    Public Property Tpinsc_emp As Integer
    Public Property Nrinsc_emp As String
    Public Property Matricula As String
    ''' <summary>
    ''' The nullable value properties (Integer?, Short?, Date?, Boolean?) are the ones written
    ''' through DB.NothingToDBNull. On read, most of them come through DB.DBNullToNothing, except
    ''' Hracid and Hrstrabantesacid, which come through DB.HoraToDate.
    ''' </summary>
    Public Property Codcateg As Integer?
    ''' <summary>
    ''' Non-nullable Date read directly from the column. It is the first sort key of GetListaAsync
    ''' and is bound as PgSqlType.Date.
    ''' </summary>
    Public Property Dtacid As Date
    Public Property Tpacid As Short
    ''' <summary>
    ''' Holds a time of day in a Date? and is bound as PgSqlType.Time. It is the second sort key of
    ''' GetListaAsync, after Dtacid.
    ''' </summary>
    Public Property Hracid As Date?
    Public Property Hrstrabantesacid As Date?
    Public Property Tpcat As Short
    Public Property Indcatobito As Boolean
    Public Property Dtobito As Date?
    Public Property Indcomunpolicia As Boolean
    Public Property Codsitgeradora As Integer
    Public Property Iniciatcat As Short
    Public Property Obscat As String
    Public Property Ultdiatrab As Date?
    ''' <summary>
    ''' Three-state Boolean?: True, False, or Nothing when the column is NULL, unlike the plain
    ''' Boolean properties such as Indafast.
    ''' </summary>
    Public Property Houveafast As Boolean?
    Public Property Tplocal As Short
    Public Property Dsclocal As String
    Public Property Tplograd As String
    Public Property Dsclograd As String
    Public Property Nrlograd As String
    Public Property Complemento As String
    Public Property Bairro As String
    Public Property Cep As String
    Public Property Codmunic As Integer?
    Public Property Uf As String
    ''' <summary>
    ''' Pais, Ufoc and Nrreccatorig are bound as PgSqlType.Char with sizes 3, 2 and 23. Every other
    ''' string is bound as VarChar.
    ''' </summary>
    Public Property Pais As String
    Public Property Codpostal As String
    Public Property Idelocalacid As Boolean
    Public Property Tpinsc As Short?
    Public Property Nrinsc As String
    Public Property Codparteating As Integer
    Public Property Lateralidade As Short
    Public Property Codagntcausador As Integer
    Public Property Dtatendimento As Date
    ''' <summary>
    ''' Non-nullable Date that is still bound as PgSqlType.Time. Both readers fill it by taking
    ''' .Value of DB.HoraToDate's result, unlike Hracid, which keeps that result as a Date?.
    ''' </summary>
    Public Property Hratendimento As Date
    Public Property Indinternacao As Boolean
    Public Property Durtrat As Short
    Public Property Indafast As Boolean
    Public Property Dsclesao As Integer
    Public Property Dsccomplesao As String
    Public Property Diagprovavel As String
    Public Property Codcid As String
    Public Property Observacao As String
    Public Property Nmemit As String
    Public Property Ideoc As Short
    Public Property Nroc As String
    Public Property Ufoc As String
    Public Property Nrreccatorig As String
    Public Property Unidadeatendimento As String

    ''' <summary>
    ''' Returns every row whose funcionario_id equals FuncionarioId, each as a new ClassS2210, in
    ''' the query's sort order. funcionario_id serves only as a filter: it is not selected into any
    ''' property, and neither InsertAsync nor UpdateAsync writes it.
    ''' </summary>
    Public Shared Async Function GetListaAsync(FuncionarioId As Integer) As Task(Of List(Of ClassS2210))
        ' The list is created before the query, so an id with no rows returns an empty list rather
        ' than Nothing.
        Dim _lista As New List(Of ClassS2210)
        ' ORDER BY dtacid, hracid sorts ascending by date and then by time. PostgreSQL puts NULLs
        ' last in ascending order, so two rows with the same dtacid, one with hracid 08:00 and one
        ' with NULL, come back with the 08:00 row first.
        Dim SQL As String = "SELECT
          id,
          codigo_pessoa,
          nrrecibo,
          tpinsc_emp,
          nrinsc_emp,
          matricula,
          codcateg,
          dtacid,
          tpacid,
          hracid,
          hrstrabantesacid,
          tpcat,
          indcatobito,
          dtobito,
          indcomunpolicia,
          codsitgeradora,
          iniciatcat,
          obscat,
          ultdiatrab,
          houveafast,
          tplocal,
          dsclocal,
          tplograd,
          dsclograd,
          nrlograd,
          complemento,
          bairro,
          cep,
          codmunic,
          uf,
          pais,
          codpostal,
          idelocalacid,
          tpinsc,
          nrinsc,
          codparteating,
          lateralidade,
          codagntcausador,
          dtatendimento,
          hratendimento,
          indinternacao,
          durtrat,
          indafast,
          dsclesao,
          dsccomplesao,
          diagprovavel,
          codcid,
          observacao,
          nmemit,
          ideoc,
          nroc,
          ufoc,
          nrreccatorig,
          unidadeatendimento
        FROM
          eventos_avulsos.s2210
        WHERE
          funcionario_id = :funcionario_id
        ORDER BY dtacid, hracid;"

        ' The connection is awaited before the Try block and is not put in a Using here. Only the
        ' command and the reader below are disposed by this method.
        Dim conn = Await Connection.GetConnAsync
        Try
            Using Cmd As New PgSqlCommand(SQL, conn)
                ' The parameter name repeats the colon prefix of the placeholder in the SQL text.
                ' FuncionarioId is bound as an Int value and never concatenated into the query.
                Cmd.Parameters.Add(":funcionario_id", PgSqlType.Int).Value = FuncionarioId
                ' Disposing the reader at End Using closes the result set before the command
                ' itself is disposed.
                Using Dr = Await Cmd.ExecuteReaderAsync
                    ' Read is the synchronous call. Each True moves to the next row, and the loop
                    ' ends once the rows run out.
                    While Dr.Read
                        ' The initializer assigns the auto-properties' underscore backing fields
                        ' directly; VB names are case-insensitive, so ._id is the field behind Id.
                        ' Columns taken straight from Dr(...) rely on implicit conversion from
                        ' Object, so a NULL in any of them, such as nrinsc_emp or codcid, raises
                        ' InvalidCastException and aborts the whole list.
                        _lista.Add(New ClassS2210 With {._id = Dr("id"),
                                                        ._codigo_pessoa = Dr("codigo_pessoa"),
                                                        ._nrrecibo = DB.DBNullToNothing(Dr("nrrecibo")),
                                                        ._tpinsc_emp = Dr("tpinsc_emp"),
                                                        ._nrinsc_emp = Dr("nrinsc_emp"),
                                                        ._matricula = DB.DBNullToNothing(Dr("matricula")),
                                                        ._codcateg = DB.DBNullToNothing(Dr("codcateg")),
                                                        ._dtacid = Dr("dtacid"),
                                                        ._tpacid = Dr("tpacid"),
                                                        ._hracid = DB.HoraToDate(Dr("hracid")),
                                                        ._hrstrabantesacid = DB.HoraToDate(Dr("hrstrabantesacid")),
                                                        ._tpcat = Dr("tpcat"),
                                                        ._indcatobito = Dr("indcatobito"),
                                                        ._dtobito = DB.DBNullToNothing(Dr("dtobito")),
                                                        ._indcomunpolicia = Dr("indcomunpolicia"),
                                                        ._codsitgeradora = Dr("codsitgeradora"),
                                                        ._iniciatcat = Dr("iniciatcat"),
                                                        ._obscat = DB.DBNullToNothing(Dr("obscat")),
                                                        ._ultdiatrab = DB.DBNullToNothing(Dr("ultdiatrab")),
                                                        ._houveafast = DB.DBNullToNothing(Dr("houveafast")),
                                                        ._tplocal = Dr("tplocal"),
                                                        ._dsclocal = DB.DBNullToNothing(Dr("dsclocal")),
                                                        ._tplograd = DB.DBNullToNothing(Dr("tplograd")),
                                                        ._dsclograd = Dr("dsclograd"),
                                                        ._nrlograd = Dr("nrlograd"),
                                                        ._complemento = DB.DBNullToNothing(Dr("complemento")),
                                                        ._bairro = DB.DBNullToNothing(Dr("bairro")),
                                                        ._cep = DB.DBNullToNothing(Dr("cep")),
                                                        ._codmunic = DB.DBNullToNothing(Dr("codmunic")),
                                                        ._uf = DB.DBNullToNothing(Dr("uf")),
                                                        ._pais = DB.DBNullToNothing(Dr("pais")),
                                                        ._codpostal = DB.DBNullToNothing(Dr("codpostal")),
                                                        ._idelocalacid = Dr("idelocalacid"),
                                                        ._tpinsc = DB.DBNullToNothing(Dr("tpinsc")),
                                                        ._nrinsc = DB.DBNullToNothing(Dr("nrinsc")),
                                                        ._codparteating = Dr("codparteating"),
                                                        ._lateralidade = Dr("lateralidade"),
                                                        ._codagntcausador = Dr("codagntcausador"),
                                                        ._dtatendimento = Dr("dtatendimento"),
                                                        ._hratendimento = DB.HoraToDate(Dr("hratendimento")).Value,
                                                        ._indinternacao = Dr("indinternacao"),
                                                        ._durtrat = Dr("durtrat"),
                                                        ._indafast = Dr("indafast"),
                                                        ._dsclesao = Dr("dsclesao"),
                                                        ._dsccomplesao = DB.DBNullToNothing(Dr("dsccomplesao")),
                                                        ._diagprovavel = DB.DBNullToNothing(Dr("diagprovavel")),
                                                        ._codcid = Dr("codcid"),
                                                        ._observacao = DB.DBNullToNothing(Dr("observacao")),
                                                        ._nmemit = Dr("nmemit"),
                                                        ._ideoc = Dr("ideoc"),
                                                        ._nroc = Dr("nroc"),
                                                        ._ufoc = DB.DBNullToNothing(Dr("ufoc")),
                                                        ._nrreccatorig = DB.DBNullToNothing(Dr("nrreccatorig")),
                                                        ._unidadeatendimento = DB.DBNullToNothing(Dr("unidadeatendimento"))
                                                        })
                    End While
                End Using
            End Using
        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its original stack trace, so this
            ' Catch changes nothing that the caller sees.
            Throw
        End Try

        ' Reached after the reader is exhausted; the list holds one object for each matching row,
        ' in query order.
        Return _lista
    End Function

    ''' <summary>
    ''' Loads the single row whose id equals the argument into a new object, or returns Nothing when
    ''' no row has that id.
    ''' </summary>
    Public Shared Async Function GetItemAsync(id As Integer) As Task(Of ClassS2210)
        ' Left unassigned on purpose: as a reference-type local it starts as Nothing, and that
        ' Nothing is what the final Return gives for a missing id.
        Dim _item As ClassS2210
        ' Same column list as GetListaAsync and the same order, so the two initializers can be
        ' compared line by line.
        Dim SQL As String = "SELECT 
          id,
          codigo_pessoa,
          nrrecibo,
          tpinsc_emp,
          nrinsc_emp,
          matricula,
          codcateg,
          dtacid,
          tpacid,
          hracid,
          hrstrabantesacid,
          tpcat,
          indcatobito,
          dtobito,
          indcomunpolicia,
          codsitgeradora,
          iniciatcat,
          obscat,
          ultdiatrab,
          houveafast,
          tplocal,
          dsclocal,
          tplograd,
          dsclograd,
          nrlograd,
          complemento,
          bairro,
          cep,
          codmunic,
          uf,
          pais,
          codpostal,
          idelocalacid,
          tpinsc,
          nrinsc,
          codparteating,
          lateralidade,
          codagntcausador,
          dtatendimento,
          hratendimento,
          indinternacao,
          durtrat,
          indafast,
          dsclesao,
          dsccomplesao,
          diagprovavel,
          codcid,
          observacao,
          nmemit,
          ideoc,
          nroc,
          ufoc,
          nrreccatorig,
          unidadeatendimento
        FROM 
          eventos_avulsos.s2210
        WHERE
          id = :id
        ;"

        ' Connection handling matches GetListaAsync: awaited outside the Try block and not
        ' disposed here.
        Dim conn = Await Connection.GetConnAsync
        Try
            Using Cmd As New PgSqlCommand(SQL, conn)
                ' The id is bound as an Int parameter under the same colon-prefixed name used in
                ' the WHERE clause.
                Cmd.Parameters.Add(":id", PgSqlType.Int).Value = id
                Using dr = Await Cmd.ExecuteReaderAsync
                    ' The loop body runs at most once, because the Return inside it leaves on the
                    ' first row. If several rows shared an id, only the first would be returned.
                    While dr.Read

                        ' Column-for-column copy of the mapping in GetListaAsync, with the same
                        ' NULL rules. A change to one initializer must be repeated in the other,
                        ' or the two reads will disagree.
                        _item = New ClassS2210 With {._id = dr("id"),
                                                        ._codigo_pessoa = dr("codigo_pessoa"),
                                                        ._nrrecibo = DB.DBNullToNothing(dr("nrrecibo")),
                                                        ._tpinsc_emp = dr("tpinsc_emp"),
                                                        ._nrinsc_emp = dr("nrinsc_emp"),
                                                        ._matricula = DB.DBNullToNothing(dr("matricula")),
                                                        ._codcateg = DB.DBNullToNothing(dr("codcateg")),
                                                        ._dtacid = dr("dtacid"),
                                                        ._tpacid = dr("tpacid"),
                                                        ._hracid = DB.HoraToDate(dr("hracid")),
                                                        ._hrstrabantesacid = DB.HoraToDate(dr("hrstrabantesacid")),
                                                        ._tpcat = dr("tpcat"),
                                                        ._indcatobito = dr("indcatobito"),
                                                        ._dtobito = DB.DBNullToNothing(dr("dtobito")),
                                                        ._indcomunpolicia = dr("indcomunpolicia"),
                                                        ._codsitgeradora = dr("codsitgeradora"),
                                                        ._iniciatcat = dr("iniciatcat"),
                                                        ._obscat = DB.DBNullToNothing(dr("obscat")),
                                                        ._ultdiatrab = DB.DBNullToNothing(dr("ultdiatrab")),
                                                        ._houveafast = DB.DBNullToNothing(dr("houveafast")),
                                                        ._tplocal = dr("tplocal"),
                                                        ._dsclocal = DB.DBNullToNothing(dr("dsclocal")),
                                                        ._tplograd = DB.DBNullToNothing(dr("tplograd")),
                                                        ._dsclograd = dr("dsclograd"),
                                                        ._nrlograd = dr("nrlograd"),
                                                        ._complemento = DB.DBNullToNothing(dr("complemento")),
                                                        ._bairro = DB.DBNullToNothing(dr("bairro")),
                                                        ._cep = DB.DBNullToNothing(dr("cep")),
                                                        ._codmunic = DB.DBNullToNothing(dr("codmunic")),
                                                        ._uf = DB.DBNullToNothing(dr("uf")),
                                                        ._pais = DB.DBNullToNothing(dr("pais")),
                                                        ._codpostal = DB.DBNullToNothing(dr("codpostal")),
                                                        ._idelocalacid = dr("idelocalacid"),
                                                        ._tpinsc = DB.DBNullToNothing(dr("tpinsc")),
                                                        ._nrinsc = DB.DBNullToNothing(dr("nrinsc")),
                                                        ._codparteating = dr("codparteating"),
                                                        ._lateralidade = dr("lateralidade"),
                                                        ._codagntcausador = dr("codagntcausador"),
                                                        ._dtatendimento = dr("dtatendimento"),
                                                        ._hratendimento = DB.HoraToDate(dr("hratendimento")).Value,
                                                        ._indinternacao = dr("indinternacao"),
                                                        ._durtrat = dr("durtrat"),
                                                        ._indafast = dr("indafast"),
                                                        ._dsclesao = dr("dsclesao"),
                                                        ._dsccomplesao = DB.DBNullToNothing(dr("dsccomplesao")),
                                                        ._diagprovavel = DB.DBNullToNothing(dr("diagprovavel")),
                                                        ._codcid = dr("codcid"),
                                                        ._observacao = DB.DBNullToNothing(dr("observacao")),
                                                        ._nmemit = dr("nmemit"),
                                                        ._ideoc = dr("ideoc"),
                                                        ._nroc = dr("nroc"),
                                                        ._ufoc = DB.DBNullToNothing(dr("ufoc")),
                                                        ._nrreccatorig = DB.DBNullToNothing(dr("nrreccatorig")),
                                                        ._unidadeatendimento = DB.DBNullToNothing(dr("unidadeatendimento"))
                                                        }
                        ' Returning from inside the Using blocks still disposes the reader and the
                        ' command on the way out.
                        Return _item
                    End While
                End Using
            End Using
        Catch ex As Exception
            ' Rethrows with the original stack trace, like every other general Catch in this
            ' class.
            Throw
        End Try

        ' Only reached when the first Read returned False, so this returns Nothing.
        Return _item
    End Function

    ''' <summary>
    ''' Inserts the current property values as a new row and copies the database-assigned key into
    ''' Id. The id column is absent from the INSERT list, so the database supplies it. The method
    ''' returns a plain Task, so callers read the new key from Id after awaiting.
    ''' </summary>
    Public Async Function InsertAsync() As Task
        ' RETURNING id makes the INSERT yield a one-row, one-column result, which is why
        ' ExecuteScalarAsync is used below instead of ExecuteNonQueryAsync.
        Dim SQL As String = "INSERT INTO 
          eventos_avulsos.s2210
        (
          codigo_pessoa,
          nrrecibo,
          tpinsc_emp,
          nrinsc_emp,
          matricula,
          codcateg,
          dtacid,
          tpacid,
          hracid,
          hrstrabantesacid,
          tpcat,
          indcatobito,
          dtobito,
          indcomunpolicia,
          codsitgeradora,
          iniciatcat,
          obscat,
          ultdiatrab,
          houveafast,
          tplocal,
          dsclocal,
          tplograd,
          dsclograd,
          nrlograd,
          complemento,
          bairro,
          cep,
          codmunic,
          uf,
          pais,
          codpostal,
          idelocalacid,
          tpinsc,
          nrinsc,
          codparteating,
          lateralidade,
          codagntcausador,
          dtatendimento,
          hratendimento,
          indinternacao,
          durtrat,
          indafast,
          dsclesao,
          dsccomplesao,
          diagprovavel,
          codcid,
          observacao,
          nmemit,
          ideoc,
          nroc,
          ufoc,
          nrreccatorig,
          unidadeatendimento
        )
        VALUES (
          :codigo_pessoa,
          :nrrecibo,
          :tpinsc_emp,
          :nrinsc_emp,
          :matricula,
          :codcateg,
          :dtacid,
          :tpacid,
          :hracid,
          :hrstrabantesacid,
          :tpcat,
          :indcatobito,
          :dtobito,
          :indcomunpolicia,
          :codsitgeradora,
          :iniciatcat,
          :obscat,
          :ultdiatrab,
          :houveafast,
          :tplocal,
          :dsclocal,
          :tplograd,
          :dsclograd,
          :nrlograd,
          :complemento,
          :bairro,
          :cep,
          :codmunic,
          :uf,
          :pais,
          :codpostal,
          :idelocalacid,
          :tpinsc,
          :nrinsc,
          :codparteating,
          :lateralidade,
          :codagntcausador,
          :dtatendimento,
          :hratendimento,
          :indinternacao,
          :durtrat,
          :indafast,
          :dsclesao,
          :dsccomplesao,
          :diagprovavel,
          :codcid,
          :observacao,
          :nmemit,
          :ideoc,
          :nroc,
          :ufoc,
          :nrreccatorig,
          :unidadeatendimento
        ) RETURNING id;"

        ' The connection is obtained outside the Try block, as in the readers.
        Dim conn = Await Connection.GetConnAsync
        Try
            Using Cmd As New PgSqlCommand(SQL, conn)
                ' Each Add mirrors one column in the INSERT list. Nullable or optional values go
                ' through DB.NothingToDBNull, while nrinsc_emp, dsclograd, nrlograd, codcid,
                ' nmemit and nroc are passed as they are, the same split the readers make with
                ' DB.DBNullToNothing.
                Cmd.Parameters.Add(":codigo_pessoa", PgSqlType.Int).Value = Me._codigo_pessoa
                ' Sizes given with VarChar and Char, such as 23 here, are the only length limits
                ' stated in this class. Nothing here trims or checks a longer string before the
                ' command runs.
                Cmd.Parameters.Add(":nrrecibo", PgSqlType.VarChar, 23).Value = DB.NothingToDBNull(Me._nrrecibo)
                Cmd.Parameters.Add(":tpinsc_emp", PgSqlType.Int).Value = Me._tpinsc_emp
                Cmd.Parameters.Add(":nrinsc_emp", PgSqlType.VarChar, 14).Value = Me._nrinsc_emp
                Cmd.Parameters.Add(":matricula", PgSqlType.VarChar, 30).Value = DB.NothingToDBNull(Me._matricula)
                Cmd.Parameters.Add(":codcateg", PgSqlType.Int).Value = DB.NothingToDBNull(Me._codcateg)
                Cmd.Parameters.Add(":dtacid", PgSqlType.Date).Value = Me._dtacid
                Cmd.Parameters.Add(":tpacid", PgSqlType.SmallInt).Value = Me._tpacid
                ' Hracid and Hrstrabantesacid are Date? values bound as PgSqlType.Time through the
                ' null helper. Hratendimento, further down, is bound without it because it cannot
                ' be Nothing.
                Cmd.Parameters.Add(":hracid", PgSqlType.Time).Value = DB.NothingToDBNull(Me._hracid)
                Cmd.Parameters.Add(":hrstrabantesacid", PgSqlType.Time).Value = DB.NothingToDBNull(Me._hrstrabantesacid)
                Cmd.Parameters.Add(":tpcat", PgSqlType.SmallInt).Value = Me._tpcat
                Cmd.Parameters.Add(":indcatobito", PgSqlType.Boolean).Value = Me._indcatobito
                Cmd.Parameters.Add(":dtobito", PgSqlType.Date).Value = DB.NothingToDBNull(Me._dtobito)
                Cmd.Parameters.Add(":indcomunpolicia", PgSqlType.Boolean).Value = Me._indcomunpolicia
                Cmd.Parameters.Add(":codsitgeradora", PgSqlType.Int).Value = Me._codsitgeradora
                Cmd.Parameters.Add(":iniciatcat", PgSqlType.SmallInt).Value = Me._iniciatcat
                Cmd.Parameters.Add(":obscat", PgSqlType.VarChar, 999).Value = DB.NothingToDBNull(Me._obscat)
                Cmd.Parameters.Add(":ultdiatrab", PgSqlType.Date).Value = DB.NothingToDBNull(Me._ultdiatrab)
                Cmd.Parameters.Add(":houveafast", PgSqlType.Boolean).Value = DB.NothingToDBNull(Me._houveafast)
                Cmd.Parameters.Add(":tplocal", PgSqlType.SmallInt).Value = Me._tplocal
                Cmd.Parameters.Add(":dsclocal", PgSqlType.VarChar, 255).Value = DB.NothingToDBNull(Me._dsclocal)
                Cmd.Parameters.Add(":tplograd", PgSqlType.VarChar, 4).Value = DB.NothingToDBNull(Me._tplograd)
                Cmd.Parameters.Add(":dsclograd", PgSqlType.VarChar, 100).Value = Me._dsclograd
                Cmd.Parameters.Add(":nrlograd", PgSqlType.VarChar, 10).Value = Me._nrlograd
                Cmd.Parameters.Add(":complemento", PgSqlType.VarChar, 30).Value = DB.NothingToDBNull(Me._complemento)
                Cmd.Parameters.Add(":bairro", PgSqlType.VarChar, 90).Value = DB.NothingToDBNull(Me._bairro)
                Cmd.Parameters.Add(":cep", PgSqlType.VarChar, 8).Value = DB.NothingToDBNull(Me._cep)
                Cmd.Parameters.Add(":codmunic", PgSqlType.Int).Value = DB.NothingToDBNull(Me._codmunic)
                Cmd.Parameters.Add(":uf", PgSqlType.VarChar, 2).Value = DB.NothingToDBNull(Me._uf)
                Cmd.Parameters.Add(":pais", PgSqlType.Char, 3).Value = DB.NothingToDBNull(Me._pais)
                Cmd.Parameters.Add(":codpostal", PgSqlType.VarChar, 12).Value = DB.NothingToDBNull(Me._codpostal)
                Cmd.Parameters.Add(":idelocalacid", PgSqlType.Boolean).Value = Me._idelocalacid
                Cmd.Parameters.Add(":tpinsc", PgSqlType.SmallInt).Value = DB.NothingToDBNull(Me._tpinsc)
                Cmd.Parameters.Add(":nrinsc", PgSqlType.VarChar, 14).Value = DB.NothingToDBNull(Me._nrinsc)
                Cmd.Parameters.Add(":codparteating", PgSqlType.Int).Value = Me._codparteating
                Cmd.Parameters.Add(":lateralidade", PgSqlType.SmallInt).Value = Me._lateralidade
                Cmd.Parameters.Add(":codagntcausador", PgSqlType.Int).Value = Me._codagntcausador
                Cmd.Parameters.Add(":dtatendimento", PgSqlType.Date).Value = Me._dtatendimento
                ' Non-nullable Date bound as Time directly, matching the .Value unwrap the readers
                ' use for the same column.
                Cmd.Parameters.Add(":hratendimento", PgSqlType.Time).Value = Me._hratendimento
                Cmd.Parameters.Add(":indinternacao", PgSqlType.Boolean).Value = Me._indinternacao
                Cmd.Parameters.Add(":durtrat", PgSqlType.SmallInt).Value = Me._durtrat
                Cmd.Parameters.Add(":indafast", PgSqlType.Boolean).Value = Me._indafast
                Cmd.Parameters.Add(":dsclesao", PgSqlType.Int).Value = Me._dsclesao
                Cmd.Parameters.Add(":dsccomplesao", PgSqlType.VarChar, 200).Value = DB.NothingToDBNull(Me._dsccomplesao)
                Cmd.Parameters.Add(":diagprovavel", PgSqlType.VarChar, 100).Value = DB.NothingToDBNull(Me._diagprovavel)
                Cmd.Parameters.Add(":codcid", PgSqlType.VarChar, 4).Value = Me._codcid
                Cmd.Parameters.Add(":observacao", PgSqlType.VarChar, 255).Value = DB.NothingToDBNull(Me._observacao)
                Cmd.Parameters.Add(":nmemit", PgSqlType.VarChar, 70).Value = Me._nmemit
                Cmd.Parameters.Add(":ideoc", PgSqlType.SmallInt).Value = Me._ideoc
                Cmd.Parameters.Add(":nroc", PgSqlType.VarChar, 14).Value = Me._nroc
                Cmd.Parameters.Add(":ufoc", PgSqlType.Char, 2).Value = DB.NothingToDBNull(Me._ufoc)
                Cmd.Parameters.Add(":nrreccatorig", PgSqlType.Char, 23).Value = DB.NothingToDBNull(Me._nrreccatorig)
                Cmd.Parameters.Add(":unidadeatendimento", PgSqlType.VarChar, 100).Value = DB.NothingToDBNull(Me._unidadeatendimento)
                ' ExecuteScalarAsync returns the RETURNING value as Object, which is converted to
                ' Integer on assignment. If the command throws, Id keeps its earlier value.
                Me._id = Await Cmd.ExecuteScalarAsync
            End Using
        Catch ex As PgSqlException
            ' The PgSqlException clause must come before Catch ex As Exception to be reached at
            ' all. 23505 is PostgreSQL's unique-violation SQLSTATE: the new row repeats a value
            ' that a unique constraint already holds.
            If ex.ErrorCode = "23505" Then
                ' String.Format with no arguments returns the text unchanged. The new Exception
                ' carries only this message, so callers cannot tell which constraint was violated.
                Throw New Exception(String.Format("Já existe."))
            Else
                ' Any other database error is rethrown unchanged, keeping its error code.
                Throw
            End If
        Catch ex As Exception
            ' Non-database exceptions, such as a failed conversion of the returned id, pass
            ' through unchanged.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Overwrites every column of the row whose id equals Id with the current property values.
    ''' Returns the affected-row count from ExecuteNonQueryAsync, which is 0 when no row has that
    ''' id, so callers can detect a missing row by that count.
    ''' </summary>
    Public Async Function UpdateAsync() As Task(Of Integer)
        ' The SET list writes every column, so any property still at its default, for example on
        ' an object built with New and never read, replaces the stored value. Load the row with
        ' GetItemAsync before changing single properties.
        Dim SQL As String = "UPDATE 
          eventos_avulsos.s2210
        SET 
          codigo_pessoa = :codigo_pessoa,
          nrrecibo = :nrrecibo,
          tpinsc_emp = :tpinsc_emp,
          nrinsc_emp = :nrinsc_emp,
          matricula = :matricula,
          codcateg = :codcateg,
          dtacid = :dtacid,
          tpacid = :tpacid,
          hracid = :hracid,
          hrstrabantesacid = :hrstrabantesacid,
          tpcat = :tpcat,
          indcatobito = :indcatobito,
          dtobito = :dtobito,
          indcomunpolicia = :indcomunpolicia,
          codsitgeradora = :codsitgeradora,
          iniciatcat = :iniciatcat,
          obscat = :obscat,
          ultdiatrab = :ultdiatrab,
          houveafast = :houveafast,
          tplocal = :tplocal,
          dsclocal = :dsclocal,
          tplograd = :tplograd,
          dsclograd = :dsclograd,
          nrlograd = :nrlograd,
          complemento = :complemento,
          bairro = :bairro,
          cep = :cep,
          codmunic = :codmunic,
          uf = :uf,
          pais = :pais,
          codpostal = :codpostal,
          idelocalacid = :idelocalacid,
          tpinsc = :tpinsc,
          nrinsc = :nrinsc,
          codparteating = :codparteating,
          lateralidade = :lateralidade,
          codagntcausador = :codagntcausador,
          dtatendimento = :dtatendimento,
          hratendimento = :hratendimento,
          indinternacao = :indinternacao,
          durtrat = :durtrat,
          indafast = :indafast,
          dsclesao = :dsclesao,
          dsccomplesao = :dsccomplesao,
          diagprovavel = :diagprovavel,
          codcid = :codcid,
          observacao = :observacao,
          nmemit = :nmemit,
          ideoc = :ideoc,
          nroc = :nroc,
          ufoc = :ufoc,
          nrreccatorig = :nrreccatorig,
          unidadeatendimento = :unidadeatendimento
        WHERE
          id = :id
        ;"

        ' The connection is obtained the same way as in InsertAsync.
        Dim conn = Await Connection.GetConnAsync
        Try
            Using Cmd As New PgSqlCommand(SQL, conn)
                ' :id binds the WHERE clause. The remaining bindings repeat InsertAsync one for
                ' one, so a column added to the table needs changes in both writers and both
                ' readers.
                Cmd.Parameters.Add(":id", PgSqlType.Int).Value = Me._id
                Cmd.Parameters.Add(":codigo_pessoa", PgSqlType.Int).Value = Me._codigo_pessoa
                Cmd.Parameters.Add(":nrrecibo", PgSqlType.VarChar, 23).Value = DB.NothingToDBNull(Me._nrrecibo)
                Cmd.Parameters.Add(":tpinsc_emp", PgSqlType.Int).Value = Me._tpinsc_emp
                Cmd.Parameters.Add(":nrinsc_emp", PgSqlType.VarChar, 14).Value = Me._nrinsc_emp
                Cmd.Parameters.Add(":matricula", PgSqlType.VarChar, 30).Value = DB.NothingToDBNull(Me._matricula)
                Cmd.Parameters.Add(":codcateg", PgSqlType.Int).Value = DB.NothingToDBNull(Me._codcateg)
                Cmd.Parameters.Add(":dtacid", PgSqlType.Date).Value = Me._dtacid
                Cmd.Parameters.Add(":tpacid", PgSqlType.SmallInt).Value = Me._tpacid
                Cmd.Parameters.Add(":hracid", PgSqlType.Time).Value = DB.NothingToDBNull(Me._hracid)
                Cmd.Parameters.Add(":hrstrabantesacid", PgSqlType.Time).Value = DB.NothingToDBNull(Me._hrstrabantesacid)
                Cmd.Parameters.Add(":tpcat", PgSqlType.SmallInt).Value = Me._tpcat
                Cmd.Parameters.Add(":indcatobito", PgSqlType.Boolean).Value = Me._indcatobito
                Cmd.Parameters.Add(":dtobito", PgSqlType.Date).Value = DB.NothingToDBNull(Me._dtobito)
                Cmd.Parameters.Add(":indcomunpolicia", PgSqlType.Boolean).Value = Me._indcomunpolicia
                Cmd.Parameters.Add(":codsitgeradora", PgSqlType.Int).Value = Me._codsitgeradora
                Cmd.Parameters.Add(":iniciatcat", PgSqlType.SmallInt).Value = Me._iniciatcat
                Cmd.Parameters.Add(":obscat", PgSqlType.VarChar, 999).Value = DB.NothingToDBNull(Me._obscat)
                Cmd.Parameters.Add(":ultdiatrab", PgSqlType.Date).Value = DB.NothingToDBNull(Me._ultdiatrab)
                Cmd.Parameters.Add(":houveafast", PgSqlType.Boolean).Value = DB.NothingToDBNull(Me._houveafast)
                Cmd.Parameters.Add(":tplocal", PgSqlType.SmallInt).Value = Me._tplocal
                Cmd.Parameters.Add(":dsclocal", PgSqlType.VarChar, 255).Value = DB.NothingToDBNull(Me._dsclocal)
                Cmd.Parameters.Add(":tplograd", PgSqlType.VarChar, 4).Value = DB.NothingToDBNull(Me._tplograd)
                Cmd.Parameters.Add(":dsclograd", PgSqlType.VarChar, 100).Value = Me._dsclograd
                Cmd.Parameters.Add(":nrlograd", PgSqlType.VarChar, 10).Value = Me._nrlograd
                Cmd.Parameters.Add(":complemento", PgSqlType.VarChar, 30).Value = DB.NothingToDBNull(Me._complemento)
                Cmd.Parameters.Add(":bairro", PgSqlType.VarChar, 90).Value = DB.NothingToDBNull(Me._bairro)
                Cmd.Parameters.Add(":cep", PgSqlType.VarChar, 8).Value = DB.NothingToDBNull(Me._cep)
                Cmd.Parameters.Add(":codmunic", PgSqlType.Int).Value = DB.NothingToDBNull(Me._codmunic)
                Cmd.Parameters.Add(":uf", PgSqlType.VarChar, 2).Value = DB.NothingToDBNull(Me._uf)
                Cmd.Parameters.Add(":pais", PgSqlType.Char, 3).Value = DB.NothingToDBNull(Me._pais)
                Cmd.Parameters.Add(":codpostal", PgSqlType.VarChar, 12).Value = DB.NothingToDBNull(Me._codpostal)
                Cmd.Parameters.Add(":idelocalacid", PgSqlType.Boolean).Value = Me._idelocalacid
                Cmd.Parameters.Add(":tpinsc", PgSqlType.SmallInt).Value = DB.NothingToDBNull(Me._tpinsc)
                Cmd.Parameters.Add(":nrinsc", PgSqlType.VarChar, 14).Value = DB.NothingToDBNull(Me._nrinsc)
                Cmd.Parameters.Add(":codparteating", PgSqlType.Int).Value = Me._codparteating
                Cmd.Parameters.Add(":lateralidade", PgSqlType.SmallInt).Value = Me._lateralidade
                Cmd.Parameters.Add(":codagntcausador", PgSqlType.Int).Value = Me._codagntcausador
                Cmd.Parameters.Add(":dtatendimento", PgSqlType.Date).Value = Me._dtatendimento
                Cmd.Parameters.Add(":hratendimento", PgSqlType.Time).Value = Me._hratendimento
                Cmd.Parameters.Add(":indinternacao", PgSqlType.Boolean).Value = Me._indinternacao
                Cmd.Parameters.Add(":durtrat", PgSqlType.SmallInt).Value = Me._durtrat
                Cmd.Parameters.Add(":indafast", PgSqlType.Boolean).Value = Me._indafast
                Cmd.Parameters.Add(":dsclesao", PgSqlType.Int).Value = Me._dsclesao
                Cmd.Parameters.Add(":dsccomplesao", PgSqlType.VarChar, 200).Value = DB.NothingToDBNull(Me._dsccomplesao)
                Cmd.Parameters.Add(":diagprovavel", PgSqlType.VarChar, 100).Value = DB.NothingToDBNull(Me._diagprovavel)
                Cmd.Parameters.Add(":codcid", PgSqlType.VarChar, 4).Value = Me._codcid
                Cmd.Parameters.Add(":observacao", PgSqlType.VarChar, 255).Value = DB.NothingToDBNull(Me._observacao)
                Cmd.Parameters.Add(":nmemit", PgSqlType.VarChar, 70).Value = Me._nmemit
                Cmd.Parameters.Add(":ideoc", PgSqlType.SmallInt).Value = Me._ideoc
                Cmd.Parameters.Add(":nroc", PgSqlType.VarChar, 14).Value = Me._nroc
                Cmd.Parameters.Add(":ufoc", PgSqlType.Char, 2).Value = DB.NothingToDBNull(Me._ufoc)
                Cmd.Parameters.Add(":nrreccatorig", PgSqlType.Char, 23).Value = DB.NothingToDBNull(Me._nrreccatorig)
                Cmd.Parameters.Add(":unidadeatendimento", PgSqlType.VarChar, 100).Value = DB.NothingToDBNull(Me._unidadeatendimento)
                ' Returning from inside Using still disposes the command, and the count is
                ' returned to the caller as an Integer.
                Return Await Cmd.ExecuteNonQueryAsync()
            End Using
        Catch ex As PgSqlException
            ' An UPDATE can also turn a value into one that collides with another row, so it gets
            ' the same 23505 translation as InsertAsync.
            If ex.ErrorCode = "23505" Then
                ' Callers see the same message for an insert or an update collision and cannot
                ' tell the two apart from the exception alone.
                Throw New Exception(String.Format("Já existe."))
            Else
                ' Any other database error is rethrown unchanged.
                Throw
            End If
        Catch ex As Exception
            ' Non-database exceptions are rethrown unchanged.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Deletes the row matching this instance's Id and returns the affected-row count, 0 when none
    ''' matched. The object's properties, including Id, are left as they were, so calling
    ''' InsertAsync afterwards would add a new row with a new key.
    ''' </summary>
    Public Async Function DeleteAsync() As Task(Of Integer)
        ' Same statement text as the Shared overload; the two differ only in where the id comes
        ' from.
        Dim SQL As String = "DELETE FROM eventos_avulsos.s2210 WHERE id = :id;"

        ' The connection is obtained outside the Try block, as elsewhere in this class.
        Dim conn = Await Connection.GetConnAsync
        Try
            Using Cmd As New PgSqlCommand(SQL, conn)
                ' Me._id is read once, when the parameter is bound, before the command runs.
                Cmd.Parameters.Add(":id", PgSqlType.Int).Value = Me._id
                ' The count comes from ExecuteNonQueryAsync and is returned unchanged.
                Return Await Cmd.ExecuteNonQueryAsync()
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Shared overload for callers that hold only the key. It runs the same SQL and returns the
    ''' same count as the instance DeleteAsync, without loading the row first.
    ''' </summary>
    Public Shared Async Function DeleteAsync(id As Integer) As Task(Of Integer)
        Dim SQL As String = "DELETE FROM eventos_avulsos.s2210 WHERE id = :id;"

        ' The connection is obtained the same way as in the instance overload.
        Dim conn = Await Connection.GetConnAsync
        Try
            Using Cmd As New PgSqlCommand(SQL, conn)
                ' The argument is bound as an Int parameter, never concatenated into the SQL.
                Cmd.Parameters.Add(":id", PgSqlType.Int).Value = id
                Return Await Cmd.ExecuteNonQueryAsync()
            End Using
        Catch ex As Exception
            ' Rethrows with the original stack trace, including database errors from the DELETE.
            Throw
        End Try
    End Function

End Class
End Namespace
