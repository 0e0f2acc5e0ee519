' Pushes deletions recorded in local sync entries to the server, with one private function per
' record type, each running the same sequence. A function builds that type's BP from the
' class-wide ServidorBDados and usuarioVO. It then splits the entry's DsChave on ';' into the
' positional key its _obter expects. If a record comes back, the function gives it the BP's
' BDados, calls _consultar, sets IcSincronizando and calls _excluir. The entry is then removed
' through _excluirSincronizacaoLocal and True is returned. Any exception is raised as an Andamento
' event with ProcessandoErro, written to the text log under "Sincronizacao", and returned as
' False.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Net.Mail
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP


    ''' <summary>
    ''' Deletes on the server the record named by the sync entry's DsChave, then removes that
    ''' pending entry. It returns True when the record was deleted or was already absent. Any
    ''' exception is reported through Andamento, logged, and turned into False.
    ''' </summary>
    Private Function _excluirRelatorioFavoritoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try


            ' A new BP is built on every call from the class-wide ServidorBDados and usuarioVO, so
            ' nothing carries over from one sync entry to the next.
            Dim RelatorioFavoritoBP As New RelatorioFavoritoBP(ServidorBDados, usuarioVO)

            Dim RelatorioFavoritoBO As New RelatorioFavoritoBO(RelatorioFavoritoBP.BDados)

            ' DsChave is positional and split on ';' into IdEmpresa, IdRelatorio and IdUsuario.
            ' For example, "1;45;7" gives "1", "45" and "7". Fewer than three fields throws
            ' IndexOutOfRangeException and ends in the Catch. Extra fields are ignored, and an
            ' empty field is passed on as "".
            Dim vChaves As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = vChaves(0)
            Dim IdRelatorio As String = vChaves(1)
            Dim IdUsuario As String = vChaves(2)

            ' The object built above is replaced by whatever _obter returns; only that result is
            ' used from here on.
            RelatorioFavoritoBO = RelatorioFavoritoBP._obter(IdEmpresa, IdRelatorio, IdUsuario)

            ' A missing server record is not treated as an error. The pending entry is still
            ' removed below, so it does not stay queued.
            If RelatorioFavoritoBO IsNot Nothing Then

                ' The fetched object is given the BP's BDados before it is queried and deleted.
                RelatorioFavoritoBO.DefinirBDados(RelatorioFavoritoBP.BDados)
                RelatorioFavoritoBO._consultar()

                ' The flag must be set before _excluir, the only call that follows it, so the
                ' delete runs with it on.
                RelatorioFavoritoBO.IcSincronizando = True
                RelatorioFavoritoBO._excluir()


            End If


            ' Reached only when lookup, query and delete all returned without throwing. On any
            ' earlier failure the entry stays pending for a later run. If this call itself throws,
            ' the server record is already gone, yet the method still returns False.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Both counters are passed through unchanged; this method never advances them.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RelatorioFavorito", ex.Message, AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            ' The log entry is written after the event is raised. If an Andamento handler throws,
            ' that exception leaves the Catch, and neither this log line nor the False return is
            ' reached.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes one Relatorio record from the server for a pending sync entry, then drops the entry.
    ''' Returns True when the record was deleted or _obter found nothing. Returns False after any
    ''' exception, which is reported through Andamento and logged. Both counters are only forwarded
    ''' to the error event.
    ''' </summary>
    Private Function _excluirRelatorioServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try


            Dim RelatorioBP As New RelatorioBP(ServidorBDados, usuarioVO)

            ' This object is replaced at the _obter call below, so only the looked-up object is
            ' ever queried and deleted.
            Dim RelatorioBO As New RelatorioBO(RelatorioBP.BDados)

            ' Two fields, IdEmpresa then IdRelatorio. A key with only one field ends in the Catch.
            Dim vChaves As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = vChaves(0)
            ' For DsChave "3;12", IdEmpresa is "3" and IdRelatorio is "12". With "3" alone, the
            ' index 1 access throws before any server call is made.
            Dim IdRelatorio As String = vChaves(1)

            RelatorioBO = RelatorioBP._obter(IdEmpresa, IdRelatorio)

            If RelatorioBO IsNot Nothing Then

                RelatorioBO.DefinirBDados(RelatorioBP.BDados)
                ' The found record is refreshed through the BP's BDados before the delete, in the
                ' same order that every function in this class follows.
                RelatorioBO._consultar()

                RelatorioBO.IcSincronizando = True
                RelatorioBO._excluir()


            End If


            ' This runs whether or not a server record existed, so an entry naming a report that
            ' is already gone is cleared instead of retried.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The label names the Relatorio table, so whoever handles Andamento can tell this
            ' failure apart from the other record types.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Relatorio", ex.Message, AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes a RegraProgramaFidelidadeProduto row on the server from a three-part key, then
    ''' clears the sync entry. Returns True on success or when the record is absent. Returns False,
    ''' with an Andamento error event and a log entry, on any exception.
    ''' </summary>
    Private Function _excluirRegraProgramaFidelidadeProdutoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try


            Dim RegraProgramaFidelidadeProdutoBP As New RegraProgramaFidelidadeProdutoBP(ServidorBDados, usuarioVO)

            Dim RegraProgramaFidelidadeProdutoBO As New RegraProgramaFidelidadeProdutoBO(RegraProgramaFidelidadeProdutoBP.BDados)

            ' Three fields, in the order IdEmpresa, IdProgramaFidelidade, IdProduto, matching the
            ' _obter arguments.
            Dim vChaves As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = vChaves(0)
            Dim IdProgramaFidelidade As String = vChaves(1)
            ' Worked case: "1;5;300" gives IdEmpresa "1", IdProgramaFidelidade "5" and IdProduto
            ' "300". A two-field key such as "1;5" throws on this line, and nothing on the server
            ' is touched.
            Dim IdProduto As String = vChaves(2)

            RegraProgramaFidelidadeProdutoBO = RegraProgramaFidelidadeProdutoBP._obter(IdEmpresa, IdProgramaFidelidade, IdProduto)

            If RegraProgramaFidelidadeProdutoBO IsNot Nothing Then

                RegraProgramaFidelidadeProdutoBO.DefinirBDados(RegraProgramaFidelidadeProdutoBP.BDados)
                RegraProgramaFidelidadeProdutoBO._consultar()

                ' If _consultar throws, this flag is never set and _excluir is skipped, so the
                ' sync entry stays queued.
                RegraProgramaFidelidadeProdutoBO.IcSincronizando = True
                RegraProgramaFidelidadeProdutoBO._excluir()


            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The table label identifies which record type failed, since every method logs under
            ' the same "Sincronizacao" category.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RegraProgramaFidelidadeProduto", ex.Message, AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a RegraProgramaFidelidade server row keyed by company and program, then clears the
    ''' sync entry. Only the first two fields are read, so a three-field
    ''' RegraProgramaFidelidadeProduto key passed here would be looked up by its first two values
    ''' alone.
    ''' </summary>
    Private Function _excluirRegraProgramaFidelidadeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try


            Dim RegraProgramaFidelidadeBP As New RegraProgramaFidelidadeBP(ServidorBDados, usuarioVO)

            Dim RegraProgramaFidelidadeBO As New RegraProgramaFidelidadeBO(RegraProgramaFidelidadeBP.BDados)

            ' Two fields, IdEmpresa then IdProgramaFidelidade.
            Dim vChaves As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = vChaves(0)
            Dim IdProgramaFidelidade As String = vChaves(1)

            RegraProgramaFidelidadeBO = RegraProgramaFidelidadeBP._obter(IdEmpresa, IdProgramaFidelidade)

            If RegraProgramaFidelidadeBO IsNot Nothing Then

                RegraProgramaFidelidadeBO.DefinirBDados(RegraProgramaFidelidadeBP.BDados)
                RegraProgramaFidelidadeBO._consultar()

                RegraProgramaFidelidadeBO.IcSincronizando = True
                RegraProgramaFidelidadeBO._excluir()


            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Same handling as the other functions: counters are forwarded unchanged and the
            ' result is False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RegraProgramaFidelidade", ex.Message, AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a RegistroLoteArquivoCNAB240 row on the server from a four-part key, then clears its
    ''' sync entry. Returns True when the row was deleted or absent, and False after any exception.
    ''' </summary>
    Private Function _excluirRegistroLoteArquivoCNAB240Servidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try


            Dim RegistroLoteArquivoCNAB240BP As New RegistroLoteArquivoCNAB240BP(ServidorBDados, usuarioVO)

            Dim RegistroLoteArquivoCNAB240BO As New RegistroLoteArquivoCNAB240BO(RegistroLoteArquivoCNAB240BP.BDados)

            ' Four fields, starting with IdRegistroLoteArquivoCNAB240 rather than a company id.
            ' The order must match the _obter parameters.
            Dim vChaves As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdRegistroLoteArquivoCNAB240 As String = vChaves(0)
            Dim IdArquivoCNAB240 As String = vChaves(1)
            Dim CdTipoRegistro As String = vChaves(2)
            ' For "10;4;3;25", IdRegistroLoteArquivoCNAB240 is "10", IdArquivoCNAB240 is "4",
            ' CdTipoRegistro is "3" and IdSequencialDoRegistro is "25". A key with only three
            ' fields throws on this line.
            Dim IdSequencialDoRegistro As String = vChaves(3)

            RegistroLoteArquivoCNAB240BO = RegistroLoteArquivoCNAB240BP._obter(IdRegistroLoteArquivoCNAB240, IdArquivoCNAB240, CdTipoRegistro, IdSequencialDoRegistro)

            If RegistroLoteArquivoCNAB240BO IsNot Nothing Then

                RegistroLoteArquivoCNAB240BO.DefinirBDados(RegistroLoteArquivoCNAB240BP.BDados)
                RegistroLoteArquivoCNAB240BO._consultar()

                RegistroLoteArquivoCNAB240BO.IcSincronizando = True
                RegistroLoteArquivoCNAB240BO._excluir()


            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RegistroLoteArquivoCNAB240", ex.Message, AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes a RegistroE3 row on the server, keyed by a sequence number and CdAssinatura and not
    ''' by company, then clears the sync entry. Failures are handled as in the other functions.
    ''' </summary>
    Private Function _excluirRegistroE3Servidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try


            Dim RegistroE3BP As New RegistroE3BP(ServidorBDados, usuarioVO)

            Dim RegistroE3BO As New RegistroE3BO(RegistroE3BP.BDados)

            ' Two fields, NuSequencialDoRegistro then CdAssinatura.
            Dim vChaves As String() = SincronizacaoBO.DsChave.Split(";")
            Dim NuSequencialDoRegistro As String = vChaves(0)
            ' With "17;ABC", NuSequencialDoRegistro is "17" and CdAssinatura is "ABC". Because the
            ' key is split at every ';', a CdAssinatura that itself holds a ';' reaches _obter cut
            ' at that character.
            Dim CdAssinatura As String = vChaves(1)

            RegistroE3BO = RegistroE3BP._obter(NuSequencialDoRegistro, CdAssinatura)

            If RegistroE3BO IsNot Nothing Then

                RegistroE3BO.DefinirBDados(RegistroE3BP.BDados)
                RegistroE3BO._consultar()

                RegistroE3BO.IcSincronizando = True
                RegistroE3BO._excluir()


            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RegistroE3", ex.Message, AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a RegistroE2 server row identified by IdUF and DtParaEmissao, then clears the sync
    ''' entry. Returns True when the row was deleted or absent, and False after any exception.
    ''' </summary>
    Private Function _excluirRegistroE2Servidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try


            Dim RegistroE2BP As New RegistroE2BP(ServidorBDados, usuarioVO)

            Dim RegistroE2BO As New RegistroE2BO(RegistroE2BP.BDados)

            ' Two fields, IdUF then DtParaEmissao, both kept as text and handed to _obter
            ' unparsed.
            Dim vChaves As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdUF As String = vChaves(0)
            ' The date keeps the exact text written into DsChave. Any exception _obter raises over
            ' it is reported through the Catch like any other failure.
            Dim DtParaEmissao As String = vChaves(1)

            RegistroE2BO = RegistroE2BP._obter(IdUF, DtParaEmissao)

            If RegistroE2BO IsNot Nothing Then

                RegistroE2BO.DefinirBDados(RegistroE2BP.BDados)
                RegistroE2BO._consultar()

                RegistroE2BO.IcSincronizando = True
                RegistroE2BO._excluir()


            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The pending entry is left in place here, so a later run tries this key again.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RegistroE2", ex.Message, AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes a RegistroDeSaidaICMS row on the server from an eight-part key, then clears the sync
    ''' entry. This key and the RegistroDeEntradaICMS key are the longest any function in this class
    ''' reads.
    ''' </summary>
    Private Function _excluirRegistroDeSaidaICMSServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try


            Dim RegistroDeSaidaICMSBP As New RegistroDeSaidaICMSBP(ServidorBDados, usuarioVO)

            Dim RegistroDeSaidaICMSBO As New RegistroDeSaidaICMSBO(RegistroDeSaidaICMSBP.BDados)

            ' Eight fields with no IdEmpresa. The order differs from the RegistroDeEntradaICMS
            ' key, so the two formats are not interchangeable.
            Dim vChaves As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdUF As String = vChaves(0)
            Dim CdModelo As String = vChaves(1)
            Dim VlAliquota As String = vChaves(2)
            Dim DtMesAno As String = vChaves(3)
            Dim IdOperacaoFiscal As String = vChaves(4)
            Dim CdCFOP As String = vChaves(5)
            Dim IdRegime As String = vChaves(6)
            ' Indexes 0 through 7 must all exist. A key with seven fields throws here, at
            ' vChaves(7), before _obter is called.
            Dim CdSituacaoTributaria As String = vChaves(7)

            RegistroDeSaidaICMSBO = RegistroDeSaidaICMSBP._obter(IdUF, CdModelo, VlAliquota, DtMesAno, IdOperacaoFiscal, CdCFOP, IdRegime, CdSituacaoTributaria)

            If RegistroDeSaidaICMSBO IsNot Nothing Then

                RegistroDeSaidaICMSBO.DefinirBDados(RegistroDeSaidaICMSBP.BDados)
                RegistroDeSaidaICMSBO._consultar()

                RegistroDeSaidaICMSBO.IcSincronizando = True
                RegistroDeSaidaICMSBO._excluir()


            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RegistroDeSaidaICMS", ex.Message, AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a RegistroDeEntradaICMS row on the server from an eight-part key that starts with
    ''' IdEmpresa and includes NuTerminal and CdECFImpressora, then clears the sync entry. Returns
    ''' True when the row was deleted or absent, and False after any exception.
    ''' </summary>
    Private Function _excluirRegistroDeEntradaICMSServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try


            Dim RegistroDeEntradaICMSBP As New RegistroDeEntradaICMSBP(ServidorBDados, usuarioVO)

            Dim RegistroDeEntradaICMSBO As New RegistroDeEntradaICMSBO(RegistroDeEntradaICMSBP.BDados)

            ' Eight fields with IdEmpresa first. VlAliquota is last here but third in the
            ' RegistroDeSaidaICMS key.
            Dim vChaves As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = vChaves(0)
            Dim IdUF As String = vChaves(1)
            Dim NuTerminal As String = vChaves(2)
            Dim CdECFImpressora As String = vChaves(3)
            Dim DtMesAno As String = vChaves(4)
            Dim IdOperacaoFiscal As String = vChaves(5)
            Dim CdCFOP As String = vChaves(6)
            ' A RegistroDeSaidaICMS key sent here would still split into eight fields, but each
            ' value would land in a different slot; for instance, its IdUF would be read as
            ' IdEmpresa.
            Dim VlAliquota As String = vChaves(7)

            RegistroDeEntradaICMSBO = RegistroDeEntradaICMSBP._obter(IdEmpresa, IdUF, NuTerminal, CdECFImpressora, DtMesAno, IdOperacaoFiscal, CdCFOP, VlAliquota)

            If RegistroDeEntradaICMSBO IsNot Nothing Then

                RegistroDeEntradaICMSBO.DefinirBDados(RegistroDeEntradaICMSBP.BDados)
                RegistroDeEntradaICMSBO._consultar()

                RegistroDeEntradaICMSBO.IcSincronizando = True
                RegistroDeEntradaICMSBO._excluir()


            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RegistroDeEntradaICMS", ex.Message, AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a ReducaoZ row on the server from a terminal, date and number key, then clears the
    ''' sync entry. Returns True when the row was deleted or absent, and False after any exception.
    ''' </summary>
    Private Function _excluirReducaoZServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try


            Dim ReducaoZBP As New ReducaoZBP(ServidorBDados, usuarioVO)

            Dim ReducaoZBO As New ReducaoZBO(ReducaoZBP.BDados)

            ' Three fields, QtTerminal, DtEmissao, NuReducaoZ, passed to _obter as strings.
            Dim vChaves As String() = SincronizacaoBO.DsChave.Split(";")
            Dim QtTerminal As String = vChaves(0)
            Dim DtEmissao As String = vChaves(1)
            ' For "2;x;150", QtTerminal is "2", DtEmissao is "x" and NuReducaoZ is "150". None of
            ' them is converted before _obter receives them.
            Dim NuReducaoZ As String = vChaves(2)

            ReducaoZBO = ReducaoZBP._obter(QtTerminal, DtEmissao, NuReducaoZ)

            If ReducaoZBO IsNot Nothing Then

                ReducaoZBO.DefinirBDados(ReducaoZBP.BDados)
                ReducaoZBO._consultar()

                ReducaoZBO.IcSincronizando = True
                ReducaoZBO._excluir()


            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' A failure here leaves the ReducaoZ entry queued, and only this label, the message
            ' and the log entry identify it.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ReducaoZ", ex.Message, AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a Receita row on the server by IdEmpresa and NuReceita, then clears the sync entry.
    ''' Returns True when the row was deleted or absent, and False after any exception.
    ''' </summary>
    Private Function _excluirReceitaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try


            Dim ReceitaBP As New ReceitaBP(ServidorBDados, usuarioVO)

            Dim ReceitaBO As New ReceitaBO(ReceitaBP.BDados)

            ' Two fields, IdEmpresa then NuReceita.
            Dim vChaves As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = vChaves(0)
            ' With "1;880", IdEmpresa is "1" and NuReceita is "880". Any field after the second is
            ' ignored.
            Dim NuReceita As String = vChaves(1)

            ReceitaBO = ReceitaBP._obter(IdEmpresa, NuReceita)

            If ReceitaBO IsNot Nothing Then

                ReceitaBO.DefinirBDados(ReceitaBP.BDados)
                ReceitaBO._consultar()

                ReceitaBO.IcSincronizando = True
                ReceitaBO._excluir()


            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Receita", ex.Message, AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a RecebivelCartao row on the server and clears the sync entry. Its two-field key is
    ''' read as IdEmpresa, then IdReceita, and both go to _obter in that order.
    ''' </summary>
    Private Function _excluirRecebivelCartaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try


            Dim RecebivelCartaoBP As New RecebivelCartaoBP(ServidorBDados, usuarioVO)

            Dim RecebivelCartaoBO As New RecebivelCartaoBO(RecebivelCartaoBP.BDados)

            Dim vChaves As String() = SincronizacaoBO.DsChave.Split(";")
            ' Two fields, IdEmpresa then IdReceita.
            Dim IdEmpresa As String = vChaves(0)
            ' With "1;880", IdEmpresa is "1" and IdReceita is "880". A one-field key throws here.
            Dim IdReceita As String = vChaves(1)

            RecebivelCartaoBO = RecebivelCartaoBP._obter(IdEmpresa, IdReceita)

            If RecebivelCartaoBO IsNot Nothing Then

                RecebivelCartaoBO.DefinirBDados(RecebivelCartaoBP.BDados)
                RecebivelCartaoBO._consultar()

                RecebivelCartaoBO.IcSincronizando = True
                RecebivelCartaoBO._excluir()


            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            ' True here means the sync entry was cleared, not that a server row was found and
            ' deleted.
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RecebivelCartao", ex.Message, AndamentoProcessamento.ProcessandoErro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

End Class
