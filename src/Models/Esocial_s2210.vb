' Maps rows of the PostgreSQL table esocial.esocial_s2210 to objects of this class and writes them
' back, using the Devart PostgreSQL provider. Two shared readers build instances from query rows:
' one returns all rows of a Funcionario_id ordered by dtacid and hracid, and the other returns a
' single row by id with most free-text columns passed through unaccent. The instance methods write
' the object back. InsertAsync adds a row and stores the generated id in Id, while UpdateAsync and
' the instance DeleteAsync act on the row whose id equals Id, so Id is the state that ties a
' loaded or inserted object to its row. Every method takes its connection from GetConnAsync and
' passes nullable values through the DBNullToNothing and NothingToDBNull helpers, so the readers
' and writers must agree on which columns are nullable.
Imports Devart.Data.PostgreSql
Imports RalvaNia.Library

Namespace Models
''' <summary>
''' Each property has the same name as a table column. A nullable property (Integer?, Date?,
''' Boolean?, Short?, TimeSpan?) and most strings go through the null helpers on both read and
''' write. The other properties are read and bound directly, so a NULL in one of their columns
''' cannot be loaded: VB cannot convert a DBNull to Integer, Date, Boolean, Short or String.
''' </summary>
Public Class Esocial_s2210
    ''' <summary>
    ''' Stays 0 until InsertAsync stores the id from RETURNING id, or a reader fills it. UpdateAsync
    ''' and the instance DeleteAsync use it as their only row selector, so on an object that was
    ''' never inserted or loaded they act on id 0 and return 0 when no row has that id.
    ''' </summary>
    Public Property Id As Integer
    ''' <summary>
    ''' Nullable, but GetListaAsync filters with funcionario_id = :funcionario_id. A SQL equality
    ''' with NULL is never true, so rows whose funcionario_id is NULL never appear in any list.
    ''' </summary>
    Public Property Funcionario_id As Integer?
    Public Property Nrrecibo As String
    ''' <summary>
    ''' Non-nullable and bound without NothingToDBNull. On a new object left unset it sends Date's
    ''' default value, 1 January of year 1. It is also the first sort key of GetListaAsync.
    ''' </summary>
    Public Property Dtacid As Date
    Public Property Tpacid As Short
    ''' <summary>
    ''' A time of day held in a Date?. It is read through HoraToDate and bound as a PostgreSQL time
    ''' parameter, so only its time part reaches the column. It is the second sort key in
    ''' GetListaAsync, where PostgreSQL's default ascending order places NULL times after the timed
    ''' rows of the same dtacid.
    ''' </summary>
    Public Property Hracid As Date?
    ''' <summary>
    ''' Bound as a PostgreSQL interval, which is why this one is a TimeSpan? and not a Date?. A
    ''' value of 3 hours 30 minutes is the TimeSpan 03:30:00.
    ''' </summary>
    Public Property Hrstrabantesacid As TimeSpan?
    Public Property Tpcat As Short
    Public Property Indcatobito As Boolean
    Public Property Dtobito As Date?
    Public Property Indcomunpolicia As Boolean
    Public Property Codsitgeradora As Integer
    Public Property Iniciatcat As Short
    Public Property Obscat As String
    Public Property Ultdiatrab As Date?
    ''' <summary>
    ''' The only nullable Boolean property, so it is the only Boolean passed through the null
    ''' helpers. The other five Boolean properties are read and bound directly as True or False.
    ''' </summary>
    Public Property Houveafast As Boolean?
    Public Property Tplocal As Short
    Public Property Dsclocal As String
    Public Property Tplograd As String
    ''' <summary>
    ''' Dsclograd, Nrlograd, Codcid, Nmemit and Nroc are the string properties read without
    ''' DBNullToNothing and bound without NothingToDBNull. A NULL stored in one of these columns
    ''' makes the reader's assignment throw.
    ''' </summary>
    Public Property Dsclograd As String
    Public Property Nrlograd As String
    Public Property Complemento As String
    Public Property Bairro As String
    Public Property Cep As String
    ''' <summary>
    ''' Nullable Integer bound as int. Together with Funcionario_id and Tpinsc, it is one of the
    ''' numeric properties that goes through the null helpers.
    ''' </summary>
    Public Property Codmunic As Integer?
    Public Property Uf As String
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
    ''' Non-nullable, unlike Hracid. The readers take .Value of what HoraToDate returns for this
    ''' column, so a row where HoraToDate yields no value cannot be loaded by either reader.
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
    ''' Returns a new instance for every row of one Funcionario_id, ordered by dtacid and then
    ''' hracid. Text comes back as stored, with accents, unlike GetItemAsync. Each call runs a fresh
    ''' query, and callers get objects that share nothing with earlier results.
    ''' </summary>
    Public Shared Async Function GetListaAsync(FuncionarioId As Integer) As Task(Of List(Of Esocial_s2210))
        Dim sql As String
        ' The list is created before the query runs, so a Funcionario_id with no rows gives an
        ' empty list rather than Nothing.
        Dim lista As New List(Of Esocial_s2210)
        Try

            ' The readers look up every column name in this list by name. Removing a column here
            ' while the initializer still reads it makes the reader indexer throw an
            ' IndexOutOfRangeException for that name.
            sql = "SELECT
          id,
          funcionario_id,
          nrrecibo,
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
          esocial.esocial_s2210
        WHERE
          funcionario_id = :funcionario_id
        ORDER BY dtacid, hracid;"

            ' Only the command and the reader are placed in Using blocks in this method; the
            ' connection returned by GetConnAsync is not closed or disposed here.
            Dim conn As PgSqlConnection = Await GetConnAsync()
            Using command As New PgSqlCommand(sql, conn)
                command.Parameters.Add(":funcionario_id", PgSqlType.Int).Value = FuncionarioId

                Using result As Data.Common.DbDataReader = Await command.ExecuteReaderAsync()
                    While result.Read()
                        ' The initializer assigns the backing fields (_id and so on) of the
                        ' auto-implemented properties, which has the same effect as setting the
                        ' properties. Every value arrives from the reader as Object and relies on
                        ' implicit conversion to the field's type. If one row fails that
                        ' conversion, the exception leaves the method and the whole list is lost,
                        ' including the rows already read.
                        lista.Add(New Esocial_s2210 With {
                            ._id = result("id"),
                            ._funcionario_id = DBNullToNothing(result("funcionario_id")),
                            ._nrrecibo = DBNullToNothing(result("nrrecibo")),
                            ._dtacid = result("dtacid"),
                            ._tpacid = result("tpacid"),
                            ._hracid = HoraToDate(result("hracid")),
                            ._hrstrabantesacid = DBNullToNothing(result("hrstrabantesacid")),
                            ._tpcat = result("tpcat"),
                            ._indcatobito = result("indcatobito"),
                            ._dtobito = DBNullToNothing(result("dtobito")),
                            ._indcomunpolicia = result("indcomunpolicia"),
                            ._codsitgeradora = result("codsitgeradora"),
                            ._iniciatcat = result("iniciatcat"),
                            ._obscat = DBNullToNothing(result("obscat")),
                            ._ultdiatrab = DBNullToNothing(result("ultdiatrab")),
                            ._houveafast = DBNullToNothing(result("houveafast")),
                            ._tplocal = result("tplocal"),
                            ._dsclocal = DBNullToNothing(result("dsclocal")),
                            ._tplograd = DBNullToNothing(result("tplograd")),
                            ._dsclograd = result("dsclograd"),
                            ._nrlograd = result("nrlograd"),
                            ._complemento = DBNullToNothing(result("complemento")),
                            ._bairro = DBNullToNothing(result("bairro")),
                            ._cep = DBNullToNothing(result("cep")),
                            ._codmunic = DBNullToNothing(result("codmunic")),
                            ._uf = DBNullToNothing(result("uf")),
                            ._pais = DBNullToNothing(result("pais")),
                            ._codpostal = DBNullToNothing(result("codpostal")),
                            ._idelocalacid = result("idelocalacid"),
                            ._tpinsc = DBNullToNothing(result("tpinsc")),
                            ._nrinsc = DBNullToNothing(result("nrinsc")),
                            ._codparteating = result("codparteating"),
                            ._lateralidade = result("lateralidade"),
                            ._codagntcausador = result("codagntcausador"),
                            ._dtatendimento = result("dtatendimento"),
                            ._hratendimento = HoraToDate(result("hratendimento")).Value,
                            ._indinternacao = result("indinternacao"),
                            ._durtrat = result("durtrat"),
                            ._indafast = result("indafast"),
                            ._dsclesao = result("dsclesao"),
                            ._dsccomplesao = DBNullToNothing(result("dsccomplesao")),
                            ._diagprovavel = DBNullToNothing(result("diagprovavel")),
                            ._codcid = result("codcid"),
                            ._observacao = DBNullToNothing(result("observacao")),
                            ._nmemit = result("nmemit"),
                            ._ideoc = result("ideoc"),
                            ._nroc = result("nroc"),
                            ._ufoc = DBNullToNothing(result("ufoc")),
                            ._nrreccatorig = DBNullToNothing(result("nrreccatorig")),
                            ._unidadeatendimento = DBNullToNothing(result("unidadeatendimento"))
                        })
                    End While
                End Using
            End Using

            ' Reached only after the reader is exhausted, so the list holds every matching row in
            ' query order.
            Return lista

        Catch
            ' Throw without an operand rethrows the current exception unchanged and keeps its
            ' original stack trace.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Loads the row whose id is given, or returns Nothing when no row has that id. Unlike
    ''' GetListaAsync, it passes most free-text columns through PostgreSQL's unaccent, so the
    ''' returned strings have no diacritics. If an object loaded here is saved with UpdateAsync,
    ''' that unaccented text is written back over the stored text.
    ''' </summary>
    Public Shared Async Function GetItemAsync(id As Integer) As Task(Of Esocial_s2210)
        Dim sql As String

        Try

            ' unaccent is a PostgreSQL extension function, so this query fails on a database where
            ' the extension is not installed. Each AS alias restores the original column name so
            ' the reader lookups below still find it. tplograd, cep, uf, pais, nrinsc, codcid,
            ' ufoc and unidadeatendimento come back as stored.
            sql = "SELECT 
          id,
          funcionario_id,
          unaccent(nrrecibo) AS nrrecibo,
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
          unaccent(obscat) AS obscat,
          ultdiatrab,
          houveafast,
          tplocal,
          unaccent(dsclocal) AS dsclocal,
          tplograd,
          unaccent(dsclograd) AS dsclograd,
          unaccent(nrlograd) AS nrlograd,
          unaccent(complemento) AS complemento,
          unaccent(bairro) AS bairro,
          cep,
          codmunic,
          uf,
          pais,
          unaccent(codpostal) AS codpostal,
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
          unaccent(dsccomplesao) AS dsccomplesao,
          unaccent(diagprovavel) AS diagprovavel,
          codcid,
          unaccent(observacao) AS observacao,
          unaccent(nmemit) AS nmemit,
          ideoc,
          unaccent(nroc) AS nroc,
          ufoc,
          unaccent(nrreccatorig) AS nrreccatorig,
          unidadeatendimento
        FROM 
          esocial.esocial_s2210
        WHERE
          id = :id
        ;"

            Dim conn As PgSqlConnection = Await GetConnAsync()
            Using command As New PgSqlCommand(sql, conn)
                ' id is bound as an int parameter, the same way GetListaAsync binds
                ' funcionario_id.
                command.Parameters.Add(":id", PgSqlType.Int).Value = id

                Using result As Data.Common.DbDataReader = Await command.ExecuteReaderAsync()
                    While result.Read()
                        ' The loop body returns on the first row it reads, so at most one row
                        ' becomes an object and any further rows from the reader are ignored. The
                        ' field mapping matches GetListaAsync, so a change to one initializer has
                        ' to be repeated in the other.
                        Return New Esocial_s2210 With {
                            ._id = result("id"),
                            ._funcionario_id = DBNullToNothing(result("funcionario_id")),
                            ._nrrecibo = DBNullToNothing(result("nrrecibo")),
                            ._dtacid = result("dtacid"),
                            ._tpacid = result("tpacid"),
                            ._hracid = HoraToDate(result("hracid")),
                            ._hrstrabantesacid = DBNullToNothing(result("hrstrabantesacid")),
                            ._tpcat = result("tpcat"),
                            ._indcatobito = result("indcatobito"),
                            ._dtobito = DBNullToNothing(result("dtobito")),
                            ._indcomunpolicia = result("indcomunpolicia"),
                            ._codsitgeradora = result("codsitgeradora"),
                            ._iniciatcat = result("iniciatcat"),
                            ._obscat = DBNullToNothing(result("obscat")),
                            ._ultdiatrab = DBNullToNothing(result("ultdiatrab")),
                            ._houveafast = DBNullToNothing(result("houveafast")),
                            ._tplocal = result("tplocal"),
                            ._dsclocal = DBNullToNothing(result("dsclocal")),
                            ._tplograd = DBNullToNothing(result("tplograd")),
                            ._dsclograd = result("dsclograd"),
                            ._nrlograd = result("nrlograd"),
                            ._complemento = DBNullToNothing(result("complemento")),
                            ._bairro = DBNullToNothing(result("bairro")),
                            ._cep = DBNullToNothing(result("cep")),
                            ._codmunic = DBNullToNothing(result("codmunic")),
                            ._uf = DBNullToNothing(result("uf")),
                            ._pais = DBNullToNothing(result("pais")),
                            ._codpostal = DBNullToNothing(result("codpostal")),
                            ._idelocalacid = result("idelocalacid"),
                            ._tpinsc = DBNullToNothing(result("tpinsc")),
                            ._nrinsc = DBNullToNothing(result("nrinsc")),
                            ._codparteating = result("codparteating"),
                            ._lateralidade = result("lateralidade"),
                            ._codagntcausador = result("codagntcausador"),
                            ._dtatendimento = result("dtatendimento"),
                            ._hratendimento = HoraToDate(result("hratendimento")).Value,
                            ._indinternacao = result("indinternacao"),
                            ._durtrat = result("durtrat"),
                            ._indafast = result("indafast"),
                            ._dsclesao = result("dsclesao"),
                            ._dsccomplesao = DBNullToNothing(result("dsccomplesao")),
                            ._diagprovavel = DBNullToNothing(result("diagprovavel")),
                            ._codcid = result("codcid"),
                            ._observacao = DBNullToNothing(result("observacao")),
                            ._nmemit = result("nmemit"),
                            ._ideoc = result("ideoc"),
                            ._nroc = result("nroc"),
                            ._ufoc = DBNullToNothing(result("ufoc")),
                            ._nrreccatorig = DBNullToNothing(result("nrreccatorig")),
                            ._unidadeatendimento = DBNullToNothing(result("unidadeatendimento"))
                        }
                    End While
                End Using
            End Using

            ' Reached only when the query returned no row for this id.
            Return Nothing

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Inserts the current property values as a new row and then sets Id to the id generated by the
    ''' database. Any Id already set is ignored, because id is not in the column list. Calling this
    ''' twice on the same object inserts two rows and leaves Id pointing at the second one.
    ''' </summary>
    Public Async Function InsertAsync() As Task
        Dim sql As String

        Try

            ' RETURNING id makes the INSERT produce one row with one value. That is why the
            ' command runs with ExecuteScalarAsync and not ExecuteNonQueryAsync. The order of
            ' columns and of the :name placeholders must stay paired.
            sql = "INSERT INTO 
          esocial.esocial_s2210
        (
          funcionario_id,
          nrrecibo,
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
          :funcionario_id,
          :nrrecibo,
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

            Dim conn As PgSqlConnection = Await GetConnAsync()
            Using command As New PgSqlCommand(sql, conn)
                ' Nullable properties and most strings are passed through NothingToDBNull, and the
                ' rest are bound as they are. The VarChar and Char lengths given here (23, 999,
                ' 255 and so on) are repeated parameter for parameter in UpdateAsync, so a changed
                ' column size has to be edited in both methods.
                command.Parameters.Add(":funcionario_id", PgSqlType.Int).Value = NothingToDBNull(_funcionario_id)
                command.Parameters.Add(":nrrecibo", PgSqlType.VarChar, 23).Value = NothingToDBNull(_nrrecibo)
                command.Parameters.Add(":dtacid", PgSqlType.Date).Value = _dtacid
                command.Parameters.Add(":tpacid", PgSqlType.SmallInt).Value = _tpacid
                command.Parameters.Add(":hracid", PgSqlType.Time).Value = NothingToDBNull(_hracid)
                ' A TimeSpan bound as interval; it must stay an interval parameter so that the
                ' readers receive a value that fits the TimeSpan? field.
                command.Parameters.Add(":hrstrabantesacid", PgSqlType.Interval).Value = NothingToDBNull(_hrstrabantesacid)
                command.Parameters.Add(":tpcat", PgSqlType.SmallInt).Value = _tpcat
                command.Parameters.Add(":indcatobito", PgSqlType.Boolean).Value = _indcatobito
                command.Parameters.Add(":dtobito", PgSqlType.Date).Value = NothingToDBNull(_dtobito)
                command.Parameters.Add(":indcomunpolicia", PgSqlType.Boolean).Value = _indcomunpolicia
                command.Parameters.Add(":codsitgeradora", PgSqlType.Int).Value = _codsitgeradora
                command.Parameters.Add(":iniciatcat", PgSqlType.SmallInt).Value = _iniciatcat
                command.Parameters.Add(":obscat", PgSqlType.VarChar, 999).Value = NothingToDBNull(_obscat)
                command.Parameters.Add(":ultdiatrab", PgSqlType.Date).Value = NothingToDBNull(_ultdiatrab)
                command.Parameters.Add(":houveafast", PgSqlType.Boolean).Value = NothingToDBNull(_houveafast)
                command.Parameters.Add(":tplocal", PgSqlType.SmallInt).Value = _tplocal
                command.Parameters.Add(":dsclocal", PgSqlType.VarChar, 255).Value = NothingToDBNull(_dsclocal)
                command.Parameters.Add(":tplograd", PgSqlType.VarChar, 4).Value = NothingToDBNull(_tplograd)
                ' Bound directly without NothingToDBNull, like Nrlograd, Codcid, Nmemit and Nroc,
                ' which matches how the readers take these columns without DBNullToNothing.
                command.Parameters.Add(":dsclograd", PgSqlType.VarChar, 100).Value = _dsclograd
                command.Parameters.Add(":nrlograd", PgSqlType.VarChar, 10).Value = _nrlograd
                command.Parameters.Add(":complemento", PgSqlType.VarChar, 30).Value = NothingToDBNull(_complemento)
                command.Parameters.Add(":bairro", PgSqlType.VarChar, 90).Value = NothingToDBNull(_bairro)
                command.Parameters.Add(":cep", PgSqlType.VarChar, 8).Value = NothingToDBNull(_cep)
                command.Parameters.Add(":codmunic", PgSqlType.Int).Value = NothingToDBNull(_codmunic)
                command.Parameters.Add(":uf", PgSqlType.VarChar, 2).Value = NothingToDBNull(_uf)
                ' pais, ufoc and nrreccatorig are bound as fixed-length Char, while the other text
                ' parameters use VarChar.
                command.Parameters.Add(":pais", PgSqlType.Char, 3).Value = NothingToDBNull(_pais)
                command.Parameters.Add(":codpostal", PgSqlType.VarChar, 12).Value = NothingToDBNull(_codpostal)
                command.Parameters.Add(":idelocalacid", PgSqlType.Boolean).Value = _idelocalacid
                command.Parameters.Add(":tpinsc", PgSqlType.SmallInt).Value = NothingToDBNull(_tpinsc)
                command.Parameters.Add(":nrinsc", PgSqlType.VarChar, 14).Value = NothingToDBNull(_nrinsc)
                command.Parameters.Add(":codparteating", PgSqlType.Int).Value = _codparteating
                command.Parameters.Add(":lateralidade", PgSqlType.SmallInt).Value = _lateralidade
                command.Parameters.Add(":codagntcausador", PgSqlType.Int).Value = _codagntcausador
                command.Parameters.Add(":dtatendimento", PgSqlType.Date).Value = _dtatendimento
                ' Bound directly because Hratendimento is a plain Date. On an object whose
                ' Hratendimento was never set, the time part of Date's default value is sent.
                command.Parameters.Add(":hratendimento", PgSqlType.Time).Value = _hratendimento
                command.Parameters.Add(":indinternacao", PgSqlType.Boolean).Value = _indinternacao
                command.Parameters.Add(":durtrat", PgSqlType.SmallInt).Value = _durtrat
                command.Parameters.Add(":indafast", PgSqlType.Boolean).Value = _indafast
                command.Parameters.Add(":dsclesao", PgSqlType.Int).Value = _dsclesao
                command.Parameters.Add(":dsccomplesao", PgSqlType.VarChar, 200).Value = NothingToDBNull(_dsccomplesao)
                command.Parameters.Add(":diagprovavel", PgSqlType.VarChar, 100).Value = NothingToDBNull(_diagprovavel)
                command.Parameters.Add(":codcid", PgSqlType.VarChar, 4).Value = _codcid
                command.Parameters.Add(":observacao", PgSqlType.VarChar, 255).Value = NothingToDBNull(_observacao)
                command.Parameters.Add(":nmemit", PgSqlType.VarChar, 70).Value = _nmemit
                command.Parameters.Add(":ideoc", PgSqlType.SmallInt).Value = _ideoc
                command.Parameters.Add(":nroc", PgSqlType.VarChar, 14).Value = _nroc
                command.Parameters.Add(":ufoc", PgSqlType.Char, 2).Value = NothingToDBNull(_ufoc)
                command.Parameters.Add(":nrreccatorig", PgSqlType.Char, 23).Value = NothingToDBNull(_nrreccatorig)
                command.Parameters.Add(":unidadeatendimento", PgSqlType.VarChar, 100).Value = NothingToDBNull(_unidadeatendimento)

                ' ExecuteScalarAsync yields the RETURNING value as Object, and assigning it to _id
                ' relies on implicit conversion to Integer. If the insert throws, this line is not
                ' reached and _id keeps its previous value.
                Me._id = Await command.ExecuteScalarAsync()

            End Using

            Return

        Catch ex As PgSqlException
            Select Case ex.ErrorCode
                ' 23505 is PostgreSQL's SQLSTATE for a unique-constraint violation. The exception
                ' is replaced by a plain Exception whose message means "already exists" and that
                ' has no inner exception, so the constraint name and the server's detail are not
                ' passed on to callers.
                Case "23505"
                    Throw New Exception(String.Format("Já existe."))
                Case Else
                    ' Any other PostgreSQL error is rethrown unchanged.
                    Throw
            End Select
        Catch
            ' Exceptions from outside the provider, for example those raised by GetConnAsync or by
            ' parameter conversion, propagate unchanged through this bare catch.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Overwrites every column of the row whose id equals Id with the current property values and
    ''' returns the number of rows changed. When no row has that id it returns 0, writes nothing and
    ''' raises no error. Because all columns are set, a property left unset replaces the stored
    ''' value, so an object should be loaded first if only some fields are meant to change.
    ''' </summary>
    Public Async Function UpdateAsync() As Task(Of Integer)
        Dim sql As String

        Try

            sql = "UPDATE 
          esocial.esocial_s2210
        SET 
          funcionario_id = :funcionario_id,
          nrrecibo = :nrrecibo,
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

            Dim conn As PgSqlConnection = Await GetConnAsync()
            Using command As New PgSqlCommand(sql, conn)
                ' _id is bound only for the WHERE clause; the SET list never includes id, so an
                ' update cannot move a row to a different id.
                command.Parameters.Add(":id", PgSqlType.Int).Value = _id
                command.Parameters.Add(":funcionario_id", PgSqlType.Int).Value = NothingToDBNull(_funcionario_id)
                command.Parameters.Add(":nrrecibo", PgSqlType.VarChar, 23).Value = NothingToDBNull(_nrrecibo)
                command.Parameters.Add(":dtacid", PgSqlType.Date).Value = _dtacid
                command.Parameters.Add(":tpacid", PgSqlType.SmallInt).Value = _tpacid
                command.Parameters.Add(":hracid", PgSqlType.Time).Value = NothingToDBNull(_hracid)
                command.Parameters.Add(":hrstrabantesacid", PgSqlType.Interval).Value = NothingToDBNull(_hrstrabantesacid)
                command.Parameters.Add(":tpcat", PgSqlType.SmallInt).Value = _tpcat
                command.Parameters.Add(":indcatobito", PgSqlType.Boolean).Value = _indcatobito
                command.Parameters.Add(":dtobito", PgSqlType.Date).Value = NothingToDBNull(_dtobito)
                command.Parameters.Add(":indcomunpolicia", PgSqlType.Boolean).Value = _indcomunpolicia
                command.Parameters.Add(":codsitgeradora", PgSqlType.Int).Value = _codsitgeradora
                command.Parameters.Add(":iniciatcat", PgSqlType.SmallInt).Value = _iniciatcat
                command.Parameters.Add(":obscat", PgSqlType.VarChar, 999).Value = NothingToDBNull(_obscat)
                command.Parameters.Add(":ultdiatrab", PgSqlType.Date).Value = NothingToDBNull(_ultdiatrab)
                command.Parameters.Add(":houveafast", PgSqlType.Boolean).Value = NothingToDBNull(_houveafast)
                command.Parameters.Add(":tplocal", PgSqlType.SmallInt).Value = _tplocal
                command.Parameters.Add(":dsclocal", PgSqlType.VarChar, 255).Value = NothingToDBNull(_dsclocal)
                command.Parameters.Add(":tplograd", PgSqlType.VarChar, 4).Value = NothingToDBNull(_tplograd)
                command.Parameters.Add(":dsclograd", PgSqlType.VarChar, 100).Value = _dsclograd
                command.Parameters.Add(":nrlograd", PgSqlType.VarChar, 10).Value = _nrlograd
                command.Parameters.Add(":complemento", PgSqlType.VarChar, 30).Value = NothingToDBNull(_complemento)
                command.Parameters.Add(":bairro", PgSqlType.VarChar, 90).Value = NothingToDBNull(_bairro)
                command.Parameters.Add(":cep", PgSqlType.VarChar, 8).Value = NothingToDBNull(_cep)
                command.Parameters.Add(":codmunic", PgSqlType.Int).Value = NothingToDBNull(_codmunic)
                command.Parameters.Add(":uf", PgSqlType.VarChar, 2).Value = NothingToDBNull(_uf)
                command.Parameters.Add(":pais", PgSqlType.Char, 3).Value = NothingToDBNull(_pais)
                command.Parameters.Add(":codpostal", PgSqlType.VarChar, 12).Value = NothingToDBNull(_codpostal)
                command.Parameters.Add(":idelocalacid", PgSqlType.Boolean).Value = _idelocalacid
                command.Parameters.Add(":tpinsc", PgSqlType.SmallInt).Value = NothingToDBNull(_tpinsc)
                command.Parameters.Add(":nrinsc", PgSqlType.VarChar, 14).Value = NothingToDBNull(_nrinsc)
                command.Parameters.Add(":codparteating", PgSqlType.Int).Value = _codparteating
                command.Parameters.Add(":lateralidade", PgSqlType.SmallInt).Value = _lateralidade
                command.Parameters.Add(":codagntcausador", PgSqlType.Int).Value = _codagntcausador
                command.Parameters.Add(":dtatendimento", PgSqlType.Date).Value = _dtatendimento
                command.Parameters.Add(":hratendimento", PgSqlType.Time).Value = _hratendimento
                command.Parameters.Add(":indinternacao", PgSqlType.Boolean).Value = _indinternacao
                command.Parameters.Add(":durtrat", PgSqlType.SmallInt).Value = _durtrat
                command.Parameters.Add(":indafast", PgSqlType.Boolean).Value = _indafast
                command.Parameters.Add(":dsclesao", PgSqlType.Int).Value = _dsclesao
                command.Parameters.Add(":dsccomplesao", PgSqlType.VarChar, 200).Value = NothingToDBNull(_dsccomplesao)
                command.Parameters.Add(":diagprovavel", PgSqlType.VarChar, 100).Value = NothingToDBNull(_diagprovavel)
                command.Parameters.Add(":codcid", PgSqlType.VarChar, 4).Value = _codcid
                command.Parameters.Add(":observacao", PgSqlType.VarChar, 255).Value = NothingToDBNull(_observacao)
                command.Parameters.Add(":nmemit", PgSqlType.VarChar, 70).Value = _nmemit
                command.Parameters.Add(":ideoc", PgSqlType.SmallInt).Value = _ideoc
                command.Parameters.Add(":nroc", PgSqlType.VarChar, 14).Value = _nroc
                command.Parameters.Add(":ufoc", PgSqlType.Char, 2).Value = NothingToDBNull(_ufoc)
                command.Parameters.Add(":nrreccatorig", PgSqlType.Char, 23).Value = NothingToDBNull(_nrreccatorig)
                command.Parameters.Add(":unidadeatendimento", PgSqlType.VarChar, 100).Value = NothingToDBNull(_unidadeatendimento)

                ' ExecuteNonQueryAsync returns the affected row count, and that count is passed
                ' straight to the caller; 0 means no row matched Id.
                Return Await command.ExecuteNonQueryAsync()

            End Using

        Catch ex As PgSqlException
            Select Case ex.ErrorCode
                Case "23505"
                    ' The same translation as in InsertAsync. An update that makes a unique column
                    ' collide with another row reaches the caller only as the message "Já
                    ' existe.".
                    Throw New Exception(String.Format("Já existe."))
                Case Else
                    Throw
            End Select
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Deletes the row whose id equals this object's Id and returns the number of rows removed, 0
    ''' if none matched. The object's properties, Id included, are left as they were, so calling
    ''' InsertAsync afterwards adds the data again as a new row with a new id.
    ''' </summary>
    Public Async Function DeleteAsync() As Task(Of Integer)
        Dim sql As String

        Try

            sql = "DELETE FROM esocial.esocial_s2210 WHERE id = :id;"

            Dim conn As PgSqlConnection = Await GetConnAsync()
            Using command As New PgSqlCommand(sql, conn)
                command.Parameters.Add(":id", PgSqlType.Int).Value = _id

                ' The row count from ExecuteNonQueryAsync is returned as is.
                Return Await command.ExecuteNonQueryAsync()

            End Using

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The same DELETE as the instance overload, but keyed by the id argument, so a row can be
    ''' removed without first loading it into an object. It returns 0 when no row has that id.
    ''' </summary>
    Public Shared Async Function DeleteAsync(id As Integer) As Task(Of Integer)
        Dim sql As String

        Try

            sql = "DELETE FROM esocial.esocial_s2210 WHERE id = :id;"

            Dim conn As PgSqlConnection = Await GetConnAsync()
            Using command As New PgSqlCommand(sql, conn)
                command.Parameters.Add(":id", PgSqlType.Int).Value = id

                Return Await command.ExecuteNonQueryAsync()

            End Using

        Catch
            ' Rethrows unchanged, as in the other methods, so callers see the provider's exception
            ' type and stack trace.
            Throw
        End Try
    End Function


End Class
End Namespace
