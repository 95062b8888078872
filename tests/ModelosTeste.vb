Imports RalvaNia.Models

Public Class ModelosTeste
    Inherits Banco

    ''' <summary>
    ''' Builds an unsaved S-2210 whose times are offsets of the accident day. 8.5 hours gives 08:30
    ''' and 9.75 hours gives 09:45, so time columns can be checked after the round trip.
    ''' </summary>
    Private Shared Function Cat(funcionario As Integer, dia As Date) As Esocial_s2210
        Return New Esocial_s2210 With {.Funcionario_id = funcionario, .Dtacid = dia, .Tpacid = 1, .Hracid = dia.AddHours(8.5),
            .Hrstrabantesacid = New TimeSpan(2, 15, 0), .Tpcat = 1, .Codsitgeradora = 200004300, .Iniciatcat = 1, .Tplocal = 1,
            .Dsclograd = "Rua São João", .Nrlograd = "10", .Codparteating = 753030000, .Lateralidade = 1, .Codagntcausador = 302010300,
            .Dtatendimento = dia, .Hratendimento = dia.AddHours(9.75), .Durtrat = 1, .Dsclesao = 706050000, .Codcid = "S610",
            .Nmemit = "Médica", .Ideoc = 1, .Nroc = "1234"}
    End Function

    <Fact>
    Public Async Function Esocial_s2210_GravaListaLeAlteraApaga() As Task
        ' a and b belong to employee 7, with a on the later day. A third row for employee 8 checks
        ' the list filter.
        Dim a = Cat(7, #3/2/2026#), b = Cat(7, #3/1/2026#)
        Await a.InsertAsync() : Await b.InsertAsync() : Await Cat(8, #3/1/2026#).InsertAsync()

        Dim lista = Await Esocial_s2210.GetListaAsync(7)
        ' b comes first although inserted second, so the list is not in insertion order; here it
        ' follows Dtacid.
        Assert.Equal({b.Id, a.Id}, lista.Select(Function(x) x.Id))
        Assert.Equal("Rua São João", lista(1).Dsclograd)
        Assert.Equal(New TimeSpan(8, 30, 0), lista(1).Hracid.Value.TimeOfDay)

        Dim item = Await Esocial_s2210.GetItemAsync(a.Id)
        ' The single-item read gives the street without accents, while the list kept them.
        Assert.Equal("Rua Sao Joao", item.Dsclograd)
        Assert.Equal(New TimeSpan(9, 45, 0), item.Hratendimento.TimeOfDay)
        Assert.Equal(New TimeSpan(2, 15, 0), item.Hrstrabantesacid)
        Assert.Null(item.Nrrecibo)
        item.Nrrecibo = "1.2.0000000000000000001"
        ' UpdateAsync and DeleteAsync return the affected row count.
        Assert.Equal(1, Await item.UpdateAsync())
        Assert.Equal("1.2.0000000000000000001", (Await Esocial_s2210.GetItemAsync(a.Id)).Nrrecibo)

        Assert.Equal(1, Await item.DeleteAsync())
        Assert.Equal(1, Await Esocial_s2210.DeleteAsync(b.Id))
        ' Deleting an id that is already gone returns 0 instead of throwing.
        Assert.Equal(0, Await Esocial_s2210.DeleteAsync(b.Id))
        Assert.Null(Await Esocial_s2210.GetItemAsync(a.Id))
        Assert.Empty(Await Esocial_s2210.GetListaAsync(7))
    End Function

    <Fact>
    Public Async Function ClassS2210_GravaListaLeAlteraApaga() As Task
        Dim dia = #3/2/2026#
        Dim a As New ClassS2210 With {.Codigo_pessoa = 3, .Tpinsc_emp = 1, .Nrinsc_emp = "12345678000195", .Codcateg = 101, .Dtacid = dia,
            .Tpacid = 1, .Hracid = dia.AddHours(8.5), .Hrstrabantesacid = dia.AddHours(2), .Tpcat = 1, .Codsitgeradora = 200004300,
            .Iniciatcat = 1, .Tplocal = 1, .Dsclograd = "Rua A", .Nrlograd = "1", .Codparteating = 753030000, .Lateralidade = 1,
            .Codagntcausador = 302010300, .Dtatendimento = dia, .Hratendimento = dia.AddHours(9.75), .Durtrat = 1, .Dsclesao = 706050000,
            .Codcid = "S610", .Nmemit = "Médica", .Ideoc = 1, .Nroc = "1234"}
        Await a.InsertAsync()
        ' Moves the row to employee 5 directly in SQL, so the list read finds it whatever
        ' InsertAsync stored in funcionario_id.
        Sql("UPDATE eventos_avulsos.s2210 SET funcionario_id = 5 WHERE id = :p1", a.Id)

        Dim lista = Await ClassS2210.GetListaAsync(5)
        Assert.Equal(New TimeSpan(9, 45, 0), Assert.Single(lista).Hratendimento.TimeOfDay)

        Dim item = Await ClassS2210.GetItemAsync(a.Id)
        ' Here Hrstrabantesacid is a date whose time of day holds the hours, unlike the TimeSpan
        ' in Esocial_s2210.
        Assert.Equal(New TimeSpan(2, 0, 0), item.Hrstrabantesacid.Value.TimeOfDay)
        Assert.Equal(101, item.Codcateg)
        item.Matricula = "M1"
        Assert.Equal(1, Await item.UpdateAsync())
        Assert.Equal("M1", (Await ClassS2210.GetItemAsync(a.Id)).Matricula)

        Assert.Equal(1, Await item.DeleteAsync())
        ' For the static delete to return 1, the re-insert must leave a.Id pointing at a stored
        ' row.
        Await a.InsertAsync()
        Assert.Equal(1, Await ClassS2210.DeleteAsync(a.Id))
        Assert.Null(Await ClassS2210.GetItemAsync(a.Id))
    End Function

    <Fact>
    Public Async Function Esocial_s2221_GravaLeAlteraApaga() As Task
        Dim t As New Esocial_s2221 With {.Funcionario_id = 4, .Dtexame = #5/4/2026#, .Cnpjlab = "12345678000195", .Codseqexame = "AB123456789", .Nmmed = "Dr X"}
        Await t.InsertAsync()
        Dim item = Await Esocial_s2221.GetItemAsync(t.Id)
        Assert.Equal("AB123456789", item.Codseqexame)
        ' Columns not set on insert, such as Nrcrm, read back as Nothing.
        Assert.Null(item.Nrcrm)
        item.Ufcrm = "SP"
        Assert.Equal(1, Await item.UpdateAsync())
        Assert.Equal("SP", (Await Esocial_s2221.GetItemAsync(t.Id)).Ufcrm)
        Assert.Equal(1, Await item.DeleteAsync())
        Assert.Null(Await Esocial_s2221.GetItemAsync(t.Id))
    End Function

    ' A time picker shows and gives back an afternoon hour as such.
    <Fact>
    Public Sub DtpHora_HoraDaTarde()
        Using dtp As New Windows.Forms.DateTimePicker
            ' Creates the control's handle before the value is set, so Text shows the formatted
            ' time.
            dtp.CreateControl()
            DB.DtpHora(dtp, #1/2/2026 3:30:00 PM#)
            ' The afternoon hour keeps 24-hour form: 3:30 PM reads "15:30", not "03:30".
            Assert.Equal("15:30", dtp.Text)
            Assert.Equal(New TimeSpan(15, 30, 0), CDate(DB.GetDtpHora(dtp)).TimeOfDay)
        End Using
    End Sub

    <Fact>
    Public Async Function DocumentoSistema_GravaListaAnexoAlteraApaga() As Task
        Dim d As New DocumentoSistemaModel With {.Documento = "LOGO", .Nome = "logo.png", .Arquivo = {1, 2, 3}, .DataInclusao = #1/2/2026 10:00#}
        Await d.InsertAsync()
        Await New DocumentoSistemaModel With {.Documento = "A", .Nome = "a.txt", .Arquivo = {9}, .DataInclusao = Now}.InsertAsync()
        ' A second insert with the same Documento key throws a plain Exception with the message
        ' "Já existe.".
        Dim ex = Await Assert.ThrowsAsync(Of Exception)(Function() d.InsertAsync())
        Assert.Equal("Já existe.", ex.Message)

        ' The list is ordered by Nome: "a.txt" before "logo.png".
        Assert.Equal({"a.txt", "logo.png"}, (Await DocumentoSistemaModel.GetListaAsync()).Select(Function(x) x.Nome))
        Dim item = Await DocumentoSistemaModel.GetItemAsync("LOGO")
        ' GetItemAsync leaves Arquivo Nothing; the bytes come only from GetAnexoAsync.
        Assert.Null(item.Arquivo)
        ' Renaming an item loaded without its file keeps the stored file.
        item.Nome = "logo2.png"
        Assert.Equal(1, Await item.UpdateAsync())
        Await item.GetAnexoAsync()
        Assert.Equal(New Byte() {1, 2, 3}, item.Arquivo)

        ' Setting Arquivo makes UpdateAsync replace the stored bytes, read back as {4}.
        item.Arquivo = {4}
        Assert.Equal(1, Await item.UpdateAsync())
        Await item.GetAnexoAsync()
        Assert.Equal(New Byte() {4}, item.Arquivo)
        Assert.Equal(1, Await item.DeleteAsync())
        Assert.Null(Await DocumentoSistemaModel.GetItemAsync("LOGO"))
    End Function
End Class
