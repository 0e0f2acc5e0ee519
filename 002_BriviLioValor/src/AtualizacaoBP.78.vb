' Applies deletions that arrive as sync records to the local database, with one function per
' table. Each function splits the record's DsChave on semicolons into that table's key fields and
' loads the local object through the table's BP `_obter`. If it finds the object, it rebinds it to
' LocalBDados, runs `_consultar`, sets IcSincronizando to True and calls `_excluir`. Whether or
' not a local row was found, it then passes the record's IdSincronizacao to
' `_excluirSincronizacaoServidor`. Any exception raises Andamento with status Erro, is written to
' the text log and yields False, so the caller can move on to the next record.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.ServiceModel

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Removes the local ParametroEmpresaUsuaria row named by a sync record's key and then clears
    ''' the sync entry. True means both steps ran without an exception. False means the error was
    ''' already reported and logged.
    ''' </summary>
    Private Function _excluirParametroEmpresaUsuariaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DsChave As String()
            Dim IdParametroEmpresaUsuaria As String
            Dim ParametroEmpresaUsuariaBP As New ParametroEmpresaUsuariaBP(LocalBDados, usuarioVO)
            Dim ParametroEmpresaUsuariaBO As New ParametroEmpresaUsuariaBO(LocalBDados)

            ' DsChave carries the key fields joined by semicolons, and only the first field is
            ' read here, so "7" and "7;9" both yield IdParametroEmpresaUsuaria "7". A null DsChave
            ' throws inside the Try and ends as False.
            DsChave = SincronizacaoBO.DsChave.Split(";")

            IdParametroEmpresaUsuaria = DsChave(0)

            ' The BO built above is replaced by whatever `_obter` returns. Nothing means the row
            ' is not present locally, and the delete block is skipped.
            ParametroEmpresaUsuariaBO = ParametroEmpresaUsuariaBP._obter(IdParametroEmpresaUsuaria)

            If Not ParametroEmpresaUsuariaBO Is Nothing Then

                ' The returned object is rebound to LocalBDados and refreshed with `_consultar`
                ' before the flag is set, and the flag is set before `_excluir`. Every function
                ' below keeps this obtain, bind, consult, flag, delete order.
                ParametroEmpresaUsuariaBO.DefinirBDados(LocalBDados)
                ParametroEmpresaUsuariaBO._consultar()

                ParametroEmpresaUsuariaBO.IcSincronizando = True

                ParametroEmpresaUsuariaBO._excluir()

            End If

            ' This line is reached both after a delete and when no local row was found, so a
            ' record already missing locally still clears its sync entry and returns True. If this
            ' call throws, the local delete has already happened but the function returns False.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The failure is reported at the current processed count with status Erro, and the
            ' table name in the description tells which deletion failed. The exception is also
            ' written to the text log, so the caller receives False rather than an exception.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroEmpresaUsuaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for ParametroEMail, keyed by a single id taken from the first DsChave field.
    ''' </summary>
    Private Function _excluirParametroEMailLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DsChave As String()
            Dim IdParametroEMail As String
            Dim ParametroEMailBP As New ParametroEMailBP(LocalBDados, usuarioVO)
            Dim ParametroEMailBO As New ParametroEMailBO(LocalBDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")

            IdParametroEMail = DsChave(0)

            ' A Nothing result skips the local delete but not the sync cleanup further down.
            ParametroEMailBO = ParametroEMailBP._obter(IdParametroEMail)

            If Not ParametroEMailBO Is Nothing Then

                ParametroEMailBO.DefinirBDados(LocalBDados)
                ParametroEMailBO._consultar()

                ParametroEMailBO.IcSincronizando = True

                ParametroEMailBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' On failure the function returns False and `_excluirSincronizacaoServidor` is never
            ' reached, so the sync entry is left in place.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroEMail", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a ParametroCurvaABC row whose key has two fields, company first and parameter
    ''' second.
    ''' </summary>
    Private Function _excluirParametroCurvaABCLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DsChave As String()
            Dim IdEmpresaUsuaria As String
            Dim IdParametroCurvaABC As String
            Dim ParametroCurvaABCBP As New ParametroCurvaABCBP(LocalBDados, usuarioVO)
            Dim ParametroCurvaABCBO As New ParametroCurvaABCBO(LocalBDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")

            ' For DsChave "3;12", IdEmpresaUsuaria is "3" and IdParametroCurvaABC is "12", and
            ' both are passed to `_obter` in that order.
            IdEmpresaUsuaria = DsChave(0)
            ' A key with only one field makes DsChave(1) throw IndexOutOfRangeException, and the
            ' Catch returns False without clearing the sync entry. Fields after the second are
            ' ignored.
            IdParametroCurvaABC = DsChave(1)

            ParametroCurvaABCBO = ParametroCurvaABCBP._obter(IdEmpresaUsuaria, IdParametroCurvaABC)

            If Not ParametroCurvaABCBO Is Nothing Then

                ParametroCurvaABCBO.DefinirBDados(LocalBDados)
                ParametroCurvaABCBO._consultar()

                ParametroCurvaABCBO.IcSincronizando = True

                ParametroCurvaABCBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroCurvaABC", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the ParametroContaGerencial record looked up by the company id alone. That id is the
    ''' first DsChave field, so "5" and "5;anything" select the same record.
    ''' </summary>
    Private Function _excluirParametroContaGerencialLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DsChave As String()
            Dim IdEmpresaUsuaria As String
            Dim ParametroContaGerencialBP As New ParametroContaGerencialBP(LocalBDados, usuarioVO)
            Dim ParametroContaGerencialBO As New ParametroContaGerencialBO(LocalBDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")

            IdEmpresaUsuaria = DsChave(0)

            ParametroContaGerencialBO = ParametroContaGerencialBP._obter(IdEmpresaUsuaria)

            If Not ParametroContaGerencialBO Is Nothing Then

                ParametroContaGerencialBO.DefinirBDados(LocalBDados)
                ParametroContaGerencialBO._consultar()

                ParametroContaGerencialBO.IcSincronizando = True

                ParametroContaGerencialBO._excluir()

            End If

            ' Reached with or without a local row, so a key that finds nothing still counts as a
            ' success.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroContaGerencial", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same single-field flow for ParametroConciliadoraCartao, keyed by IdEmpresaUsuaria from
    ''' DsChave(0).
    ''' </summary>
    Private Function _excluirParametroConciliadoraCartaoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DsChave As String()
            Dim IdEmpresaUsuaria As String
            Dim ParametroConciliadoraCartaoBP As New ParametroConciliadoraCartaoBP(LocalBDados, usuarioVO)
            Dim ParametroConciliadoraCartaoBO As New ParametroConciliadoraCartaoBO(LocalBDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")

            IdEmpresaUsuaria = DsChave(0)

            ParametroConciliadoraCartaoBO = ParametroConciliadoraCartaoBP._obter(IdEmpresaUsuaria)

            If Not ParametroConciliadoraCartaoBO Is Nothing Then

                ParametroConciliadoraCartaoBO.DefinirBDados(LocalBDados)
                ParametroConciliadoraCartaoBO._consultar()

                ParametroConciliadoraCartaoBO.IcSincronizando = True

                ' IcSincronizando is already True when `_excluir` runs, so whatever `_excluir`
                ' does with that flag sees the synchronising state.
                ParametroConciliadoraCartaoBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroConciliadoraCartao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same single-field flow for ParametroColetaDeSangria, keyed by the company id in the first
    ''' DsChave field.
    ''' </summary>
    Private Function _excluirParametroColetaDeSangriaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DsChave As String()
            Dim IdEmpresaUsuaria As String
            Dim ParametroColetaDeSangriaBP As New ParametroColetaDeSangriaBP(LocalBDados, usuarioVO)
            Dim ParametroColetaDeSangriaBO As New ParametroColetaDeSangriaBO(LocalBDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")

            IdEmpresaUsuaria = DsChave(0)

            ParametroColetaDeSangriaBO = ParametroColetaDeSangriaBP._obter(IdEmpresaUsuaria)

            If Not ParametroColetaDeSangriaBO Is Nothing Then

                ParametroColetaDeSangriaBO.DefinirBDados(LocalBDados)
                ParametroColetaDeSangriaBO._consultar()

                ParametroColetaDeSangriaBO.IcSincronizando = True

                ParametroColetaDeSangriaBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' An exception from any step, including the split, lookup, consult, delete or server
            ' cleanup, ends here with False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroColetaDeSangria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same single-field flow for ParametroBoleto. An empty DsChave splits into one empty field, so
    ''' `_obter` is called with an empty id rather than the indexing throwing.
    ''' </summary>
    Private Function _excluirParametroBoletoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DsChave As String()
            Dim IdEmpresaUsuaria As String
            Dim ParametroBoletoBP As New ParametroBoletoBP(LocalBDados, usuarioVO)
            Dim ParametroBoletoBO As New ParametroBoletoBO(LocalBDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")

            IdEmpresaUsuaria = DsChave(0)

            ParametroBoletoBO = ParametroBoletoBP._obter(IdEmpresaUsuaria)

            If Not ParametroBoletoBO Is Nothing Then

                ParametroBoletoBO.DefinirBDados(LocalBDados)
                ParametroBoletoBO._consultar()

                ParametroBoletoBO.IcSincronizando = True

                ParametroBoletoBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroBoleto", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same single-field flow for ParametroAlmoxarifado, keyed by IdEmpresaUsuaria.
    ''' </summary>
    Private Function _excluirParametroAlmoxarifadoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DsChave As String()
            Dim IdEmpresaUsuaria As String
            Dim ParametroAlmoxarifadoBP As New ParametroAlmoxarifadoBP(LocalBDados, usuarioVO)
            Dim ParametroAlmoxarifadoBO As New ParametroAlmoxarifadoBO(LocalBDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")

            IdEmpresaUsuaria = DsChave(0)

            ParametroAlmoxarifadoBO = ParametroAlmoxarifadoBP._obter(IdEmpresaUsuaria)

            If Not ParametroAlmoxarifadoBO Is Nothing Then

                ParametroAlmoxarifadoBO.DefinirBDados(LocalBDados)
                ParametroAlmoxarifadoBO._consultar()

                ParametroAlmoxarifadoBO.IcSincronizando = True

                ' The delete runs only when `_obter` found an object, and `_consultar` has
                ' reloaded it from LocalBDados first.
                ParametroAlmoxarifadoBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroAlmoxarifado", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a PagamentoPorLanCcPessoa row whose key has five fields. DsChave must list
    ''' IdEmpresaUsuaria, IdSeqPagamentoPorLanCcPessoa, DtLancamento, IdParcela and
    ''' IdSeqPagamentoPorLanCcPessoaParcela in that order.
    ''' </summary>
    Private Function _excluirPagamentoPorLanCcPessoaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DsChave As String()
            Dim IdEmpresaUsuaria As String
            Dim IdSeqPagamentoPorLanCcPessoa As String
            Dim DtLancamento As String
            Dim IdParcela As String
            Dim IdSeqPagamentoPorLanCcPessoaParcela As String
            Dim PagamentoPorLanCcPessoaBP As New PagamentoPorLanCcPessoaBP(LocalBDados, usuarioVO)
            Dim PagamentoPorLanCcPessoaBO As New PagamentoPorLanCcPessoaBO(LocalBDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")

            IdEmpresaUsuaria = DsChave(0)
            IdSeqPagamentoPorLanCcPessoa = DsChave(1)
            ' DtLancamento stays the raw text from the key, and no date parsing happens here, so
            ' its format is whatever the sync record carries and `_obter` receives.
            DtLancamento = DsChave(2)
            IdParcela = DsChave(3)
            ' Fewer than five fields makes this index throw, and the record is left pending with a
            ' False result. Any sixth field is ignored.
            IdSeqPagamentoPorLanCcPessoaParcela = DsChave(4)

            PagamentoPorLanCcPessoaBO = PagamentoPorLanCcPessoaBP._obter(IdEmpresaUsuaria, IdSeqPagamentoPorLanCcPessoa, DtLancamento, IdParcela, IdSeqPagamentoPorLanCcPessoaParcela)

            If Not PagamentoPorLanCcPessoaBO Is Nothing Then

                PagamentoPorLanCcPessoaBO.DefinirBDados(LocalBDados)
                PagamentoPorLanCcPessoaBO._consultar()

                PagamentoPorLanCcPessoaBO.IcSincronizando = True

                PagamentoPorLanCcPessoaBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela PagamentoPorLanCcPessoa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a PagamentoPorLanCcBancaria row by a three-field key. For example, DsChave "1;80;5"
    ''' gives IdEmpresaUsuaria "1", IdLancamentoCCB "80" and IdPagamentoPorLanCcBancaria "5".
    ''' </summary>
    Private Function _excluirPagamentoPorLanCcBancariaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DsChave As String()
            Dim IdEmpresaUsuaria As String
            Dim IdLancamentoCCB As String
            Dim IdPagamentoPorLanCcBancaria As String
            Dim PagamentoPorLanCcBancariaBP As New PagamentoPorLanCcBancariaBP(LocalBDados, usuarioVO)
            Dim PagamentoPorLanCcBancariaBO As New PagamentoPorLanCcBancariaBO(LocalBDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")

            IdEmpresaUsuaria = DsChave(0)
            IdLancamentoCCB = DsChave(1)
            IdPagamentoPorLanCcBancaria = DsChave(2)

            PagamentoPorLanCcBancariaBO = PagamentoPorLanCcBancariaBP._obter(IdEmpresaUsuaria, IdLancamentoCCB, IdPagamentoPorLanCcBancaria)

            If Not PagamentoPorLanCcBancariaBO Is Nothing Then

                PagamentoPorLanCcBancariaBO.DefinirBDados(LocalBDados)
                PagamentoPorLanCcBancariaBO._consultar()

                PagamentoPorLanCcBancariaBO.IcSincronizando = True

                PagamentoPorLanCcBancariaBO._excluir()

            End If

            ' Runs once the optional local delete has succeeded. If it runs but throws, True is
            ' never returned.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela PagamentoPorLanCcBancaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a PagamentoPorCNAB240 row by a five-field key. The fields, in order, are
    ''' IdEmpresaUsuaria, IdDetalheCTR, IdPagarReceberCTR, DtPagamento and IdPagamentoPorCNAB240.
    ''' </summary>
    Private Function _excluirPagamentoPorCNAB240Local(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DsChave As String()
            Dim IdEmpresaUsuaria As String
            Dim IdDetalheCTR As String
            Dim IdPagarReceberCTR As String
            Dim DtPagamento As String
            Dim IdPagamentoPorCNAB240 As String
            Dim PagamentoPorCNAB240BP As New PagamentoPorCNAB240BP(LocalBDados, usuarioVO)
            Dim PagamentoPorCNAB240BO As New PagamentoPorCNAB240BO(LocalBDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")

            IdEmpresaUsuaria = DsChave(0)
            IdDetalheCTR = DsChave(1)
            IdPagarReceberCTR = DsChave(2)
            ' DtPagamento is passed on as the unconverted string from the key.
            DtPagamento = DsChave(3)
            IdPagamentoPorCNAB240 = DsChave(4)

            PagamentoPorCNAB240BO = PagamentoPorCNAB240BP._obter(IdEmpresaUsuaria, IdDetalheCTR, IdPagarReceberCTR, DtPagamento, IdPagamentoPorCNAB240)

            If Not PagamentoPorCNAB240BO Is Nothing Then

                PagamentoPorCNAB240BO.DefinirBDados(LocalBDados)
                PagamentoPorCNAB240BO._consultar()

                PagamentoPorCNAB240BO.IcSincronizando = True

                PagamentoPorCNAB240BO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The error is reported under PagamentoPorCNAB240, and nothing deleted before the
            ' exception is undone here.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela PagamentoPorCNAB240", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a PagamentoPorCaixa row by a four-field key ordered IdEmpresaUsuaria,
    ''' DtPagamentoPorCaixa, Parcela, Seq. Only DsChave(3) and below are read.
    ''' </summary>
    Private Function _excluirPagamentoPorCaixaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DsChave As String()
            Dim IdEmpresaUsuaria As String
            Dim DtPagamentoPorCaixa As String
            Dim Parcela As String
            Dim Seq As String
            Dim PagamentoPorCaixaBP As New PagamentoPorCaixaBP(LocalBDados, usuarioVO)
            Dim PagamentoPorCaixaBO As New PagamentoPorCaixaBO(LocalBDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")

            IdEmpresaUsuaria = DsChave(0)
            DtPagamentoPorCaixa = DsChave(1)
            Parcela = DsChave(2)
            Seq = DsChave(3)

            ' All four values reach `_obter` as strings, unchanged from the split.
            PagamentoPorCaixaBO = PagamentoPorCaixaBP._obter(IdEmpresaUsuaria, DtPagamentoPorCaixa, Parcela, Seq)

            If Not PagamentoPorCaixaBO Is Nothing Then

                PagamentoPorCaixaBO.DefinirBDados(LocalBDados)
                PagamentoPorCaixaBO._consultar()

                PagamentoPorCaixaBO.IcSincronizando = True

                PagamentoPorCaixaBO._excluir()

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela PagamentoPorCaixa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a PagamentoDeDespesa row by a three-field key. For example, DsChave "4;300;1" gives
    ''' IdEmpresaUsuaria "4", IdSeqLanPagamentoDespesa "300" and Parcela "1".
    ''' </summary>
    Private Function _excluirPagamentoDeDespesaLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DsChave As String()
            Dim IdEmpresaUsuaria As String
            Dim IdSeqLanPagamentoDespesa As String
            Dim Parcela As String
            Dim PagamentoDeDespesaBP As New PagamentoDeDespesaBP(LocalBDados, usuarioVO)
            Dim PagamentoDeDespesaBO As New PagamentoDeDespesaBO(LocalBDados)

            DsChave = SincronizacaoBO.DsChave.Split(";")

            IdEmpresaUsuaria = DsChave(0)
            IdSeqLanPagamentoDespesa = DsChave(1)
            Parcela = DsChave(2)

            PagamentoDeDespesaBO = PagamentoDeDespesaBP._obter(IdEmpresaUsuaria, IdSeqLanPagamentoDespesa, Parcela)

            If Not PagamentoDeDespesaBO Is Nothing Then

                PagamentoDeDespesaBO.DefinirBDados(LocalBDados)
                PagamentoDeDespesaBO._consultar()

                PagamentoDeDespesaBO.IcSincronizando = True

                PagamentoDeDespesaBO._excluir()

            End If

            ' As in every function here, the sync entry is cleared only when every earlier step
            ' completed without an exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The function returns False after the error has been reported and logged, leaving the
            ' caller to decide whether to continue.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela PagamentoDeDespesa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

End Class
