''' <summary>
''' Builds one standalone S-2210 event per call from eventos_avulsos.s2210: the employer from the
''' row's own inscription, the worker from ClassPessoa. The event groups come from My_eSocial2210.
''' </summary>
Public Class Avulso_eSocial2210

    Public oDoc As XmlDocument

    ''' <summary>
    ''' On any exception the transaction is rolled back, oDoc is cleared, the output file is deleted
    ''' if this build wrote it, and the exception is thrown again.
    ''' </summary>
    Public Async Function S2210(id As Integer, PathSalvaXML As String, AssinaXML As Boolean, Certificado As Certificado) As Task(Of Boolean)

        ' A file already at the event's path is an earlier event's (same worker and month); a
        ' failed build leaves it.
        Dim ArquivoAnterior As Boolean
        Using scope As Devart.Data.PostgreSql.PgSqlTransaction = Database.Conn.BeginTransaction()
            Try

                Dim Cat As Models.ClassS2210 = Await Models.ClassS2210.GetItemAsync(id)

                Dim P As ClassPessoa = ClassPessoa.GetPessoa(Cat.Codigo_pessoa)

                If IsNothing(P) Then Throw New Exception("Trabalhador da CAT não encontrado.")

                PathSalvaXML = Path.Combine(PathSalvaXML, Cat.Nrinsc_emp, "S-2210-" & Format(Now, "yyyyMM") & "-env-esocial-evtCAT-" & P.Cpf & "-" & P.Nome & ".xml")
                ArquivoAnterior = File.Exists(PathSalvaXML)

                ' IDeSocial reduces NrInsc to the number the employer is identified by.
                Dim NrInsc As String = Cat.Nrinsc_emp

                Dim eSocial As New eSocial2210_2026_07_01.eSocial With {
                    .evtCAT = New eSocial2210_2026_07_01.eSocialEvtCAT With {
                        .Id = IDeSocial(Cat.Tpinsc_emp, NrInsc),
                        .ideEvento = My_eSocial2210.IdeEvento(Cat.Nrrecibo, Certificado.TpAmb),
                        .ideEmpregador = New eSocial2210_2026_07_01.T_ideEmpregador With {.tpInsc = Cat.Tpinsc_emp, .nrInsc = NrInsc},
                        .ideVinculo = My_eSocial2210.IdeVinculo(P.Cpf, Cat.Matricula, Cat.Codcateg),
                        .cat = My_eSocial2210.Cat(Cat)
                    }
                }

                If Not Directory.Exists(Path.GetDirectoryName(PathSalvaXML)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(PathSalvaXML))
                End If

                oDoc = SerializeToXmlDocument(eSocial, "http://www.esocial.gov.br/schema/evt/evtCAT/v_S_01_03_00")

                If AssinaXML Then AssinarXmlDocument(oDoc, Certificado.Cert, Certificado.Key)

                Dim validar As New ValidarXML()

                Dim ret As Boolean = validar.ValidarXmlDocument(oDoc, PathSalvaXML, My_eSocial2210.XSD, AssinaXML)

                scope.Commit()

                Return ret

            Catch ex As Exception
                scope.Rollback()
                oDoc = Nothing
                If Not ArquivoAnterior AndAlso File.Exists(PathSalvaXML) Then
                    File.Delete(PathSalvaXML)
                End If
                Throw
            End Try
        End Using

    End Function

End Class
