' These private functions of AtualizacaoBP each take one pending synchronization entry and delete
' the matching record on the server database. Each one builds a BP from the shared ServidorBDados
' and usuarioVO and splits SincronizacaoBO.DsChave on semicolons into the key fields. It looks the
' record up with _obter and, when found, binds, loads, flags and deletes it. It then calls
' _excluirSincronizacaoLocal with the entry's IdSincronizacao and returns True. Any exception on
' that path raises Andamento with the table name and message, logs to the "Sincronizacao" text log
' and returns False, so the caller learns of the failure from the Boolean, not an exception.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports System.Math
Imports Boleto.Net
Imports BriviLio.Valor.ControleDeEstoque.NotasEntradaControlador
Imports BriviLio.Valor.NotasFiscaisEletronicas.NFeControlador
Imports BriviLio.Valor.OFX

Partial Public Class AtualizacaoBP

#Region "RECEBIMENTO"


    ''' <summary>
    ''' Deletes one RecebimentoPorLanCcPessoa row on the server. DsChave must carry five fields in
    ''' this order: IdRecebimentoPorLanCcPessoa, IdClifor, DtRecebimento, IdEmp, IdLanCcPessoa. The
    ''' same order is passed to _obter, so it must match that method's parameter order. For example,
    ''' "10;5;3;2;8" gives IdRecebimentoPorLanCcPessoa "10", IdClifor "5", DtRecebimento "3", IdEmp
    ''' "2" and IdLanCcPessoa "8".
    ''' </summary>
    Private Function _excluirRecebimentoPorLanCcPessoaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim RecebimentoPorLanCcPessoaBP As New RecebimentoPorLanCcPessoaBP(ServidorBDados, Me.usuarioVO)
            Dim RecebimentoPorLanCcPessoaBO As New RecebimentoPorLanCcPessoaBO(RecebimentoPorLanCcPessoaBP.BDados)

            ' The split keeps empty parts. If there are fewer parts than the indexes below read,
            ' the array access throws inside the Try and the function returns False without
            ' touching the local entry. Any parts after the fifth are ignored. A Nothing DsChave
            ' also ends in the Catch.
            Dim dsChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";")

            Dim IdRecebimentoPorLanCcPessoa As String = dsChavePrimaria(0)
            Dim IdClifor As String = dsChavePrimaria(1)
            ' The date stays a string exactly as written in DsChave. Any conversion is left to
            ' _obter.
            Dim DtRecebimento As String = dsChavePrimaria(2)
            Dim IdEmp As String = dsChavePrimaria(3)
            Dim IdLanCcPessoa As String = dsChavePrimaria(4)

            ' The object built just above is replaced by whatever _obter returns. Only the
            ' returned instance is bound and deleted below.
            RecebimentoPorLanCcPessoaBO = RecebimentoPorLanCcPessoaBP._obter(IdRecebimentoPorLanCcPessoa, IdClifor, DtRecebimento, IdEmp, IdLanCcPessoa)

            ' When no server record matches the key, nothing is deleted, yet the entry is still
            ' cleared below and True is returned. A missing record therefore counts as success.
            If Not RecebimentoPorLanCcPessoaBO Is Nothing Then
                ' Hands the returned object the same BDados the BP was built on, before any call
                ' on the object uses it.
                RecebimentoPorLanCcPessoaBO.DefinirBDados(RecebimentoPorLanCcPessoaBP.BDados)
                RecebimentoPorLanCcPessoaBO._consultar()
                ' The sequence is load, then flag, then delete. IcSincronizando is set after
                ' _consultar and before _excluir, so it holds when _excluir runs.
                RecebimentoPorLanCcPessoaBO.IcSincronizando = True
                RecebimentoPorLanCcPessoaBO._excluir()
            End If

            ' Reached only after the delete step finished without throwing, or after no record was
            ' found. An exception anywhere above skips this call and leaves the local entry in
            ' place.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The progress counters passed to Andamento come from the caller unchanged. This
            ' function raises Andamento only on failure, never on success.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RecebimentoPorLanCcPessoa", ex.Message, Enumerador.AndamentoProcessamento.AcaoServidor, QtTotalDeRegistro)
            ' The exception is logged as well as reported. It is not rethrown, so the Boolean
            ' result is the only signal to the caller.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same flow for RecebimentoPorLanCcBancaria with a three-field key:
    ''' IdRecebimentoPorLanCcBancaria, IdLanCcBancaria, IdParcela. For example, "4;9;1" looks up
    ''' receipt 4 on bank entry 9, installment 1.
    ''' </summary>
    Private Function _excluirRecebimentoPorLanCcBancariaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim RecebimentoPorLanCcBancariaBP As New RecebimentoPorLanCcBancariaBP(ServidorBDados, Me.usuarioVO)
            Dim RecebimentoPorLanCcBancariaBO As New RecebimentoPorLanCcBancariaBO(RecebimentoPorLanCcBancariaBP.BDados)

            Dim dsChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";")

            Dim IdRecebimentoPorLanCcBancaria As String = dsChavePrimaria(0)
            Dim IdLanCcBancaria As String = dsChavePrimaria(1)
            Dim IdParcela As String = dsChavePrimaria(2)

            ' The three strings are passed in key order. Reordering either the split indexes or
            ' these arguments would look up a different record without any error.
            RecebimentoPorLanCcBancariaBO = RecebimentoPorLanCcBancariaBP._obter(IdRecebimentoPorLanCcBancaria, IdLanCcBancaria, IdParcela)

            If Not RecebimentoPorLanCcBancariaBO Is Nothing Then
                RecebimentoPorLanCcBancariaBO.DefinirBDados(RecebimentoPorLanCcBancariaBP.BDados)
                RecebimentoPorLanCcBancariaBO._consultar()
                RecebimentoPorLanCcBancariaBO.IcSincronizando = True
                RecebimentoPorLanCcBancariaBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RecebimentoPorLanCcBancaria", ex.Message, Enumerador.AndamentoProcessamento.AcaoServidor, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Caixa variant with key IdRecebimentoPorCaixa;IdCaixa;IdParcela. It mirrors the bank variant
    ''' above, with IdCaixa taking the place of the bank entry id.
    ''' </summary>
    Private Function _excluirRecebimentoPorCaixaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim RecebimentoPorCaixaBP As New RecebimentoPorCaixaBP(ServidorBDados, Me.usuarioVO)
            Dim RecebimentoPorCaixaBO As New RecebimentoPorCaixaBO(RecebimentoPorCaixaBP.BDados)

            Dim dsChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";")

            Dim IdRecebimentoPorCaixa As String = dsChavePrimaria(0)
            Dim IdCaixa As String = dsChavePrimaria(1)
            Dim IdParcela As String = dsChavePrimaria(2)

            ' A two-field DsChave such as "4;9" fails at index 2 before this lookup, so no server
            ' call is made.
            RecebimentoPorCaixaBO = RecebimentoPorCaixaBP._obter(IdRecebimentoPorCaixa, IdCaixa, IdParcela)

            If Not RecebimentoPorCaixaBO Is Nothing Then
                RecebimentoPorCaixaBO.DefinirBDados(RecebimentoPorCaixaBP.BDados)
                RecebimentoPorCaixaBO._consultar()
                RecebimentoPorCaixaBO.IcSincronizando = True
                RecebimentoPorCaixaBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The table name in this message is the only way the Andamento handler can tell which
            ' deleter failed, since every function here passes the same AcaoServidor action.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RecebimentoPorCaixa", ex.Message, Enumerador.AndamentoProcessamento.AcaoServidor, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ECF receipt key with five fields: IdEmpCupomFiscal, DtCupomFiscal, NuCupomFiscal, IdCaixa,
    ''' IdRecebimentoPeloECF. Here the receipt id comes last, unlike the LanCcPessoa key where it
    ''' comes first.
    ''' </summary>
    Private Function _excluirRecebimentoPeloECFServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim RecebimentoPeloECFBP As New RecebimentoPeloECFBP(ServidorBDados, Me.usuarioVO)
            Dim RecebimentoPeloECFBO As New RecebimentoPeloECFBO(RecebimentoPeloECFBP.BDados)

            Dim dsChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpCupomFiscal As String = dsChavePrimaria(0)
            Dim DtCupomFiscal As String = dsChavePrimaria(1)
            Dim NuCupomFiscal As String = dsChavePrimaria(2)
            Dim IdCaixa As String = dsChavePrimaria(3)
            Dim IdRecebimentoPeloECF As String = dsChavePrimaria(4)

            ' The date and number are passed as raw strings from DsChave. A value that _obter
            ' cannot use surfaces as an exception and a False result.
            RecebimentoPeloECFBO = RecebimentoPeloECFBP._obter(IdEmpCupomFiscal, DtCupomFiscal, NuCupomFiscal, IdCaixa, IdRecebimentoPeloECF)

            If Not RecebimentoPeloECFBO Is Nothing Then
                RecebimentoPeloECFBO.DefinirBDados(RecebimentoPeloECFBP.BDados)
                RecebimentoPeloECFBO._consultar()
                RecebimentoPeloECFBO.IcSincronizando = True
                RecebimentoPeloECFBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RecebimentoPeloECF", ex.Message, Enumerador.AndamentoProcessamento.AcaoServidor, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Four-field key: IdEmpNotaSaida, IdDocumentoFiscal, IdNotaSaida, IdRecebimentoNotaSaida. Only
    ''' the last field names the receipt. The first three locate the outgoing note it belongs to.
    ''' </summary>
    Private Function _excluirRecebimentoNotaSaidaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim RecebimentoNotaSaidaBP As New RecebimentoNotaSaidaBP(ServidorBDados, Me.usuarioVO)
            Dim RecebimentoNotaSaidaBO As New RecebimentoNotaSaidaBO(RecebimentoNotaSaidaBP.BDados)

            Dim dsChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpNotaSaida As String = dsChavePrimaria(0)
            Dim IdDocumentoFiscal As String = dsChavePrimaria(1)
            Dim IdNotaSaida As String = dsChavePrimaria(2)
            Dim IdRecebimentoNotaSaida As String = dsChavePrimaria(3)

            ' With key "2;7;30;1" this asks for receipt 1 of note 30, fiscal document 7, company
            ' 2.
            RecebimentoNotaSaidaBO = RecebimentoNotaSaidaBP._obter(IdEmpNotaSaida, IdDocumentoFiscal, IdNotaSaida, IdRecebimentoNotaSaida)

            If Not RecebimentoNotaSaidaBO Is Nothing Then
                RecebimentoNotaSaidaBO.DefinirBDados(RecebimentoNotaSaidaBP.BDados)
                RecebimentoNotaSaidaBO._consultar()
                RecebimentoNotaSaidaBO.IcSincronizando = True
                RecebimentoNotaSaidaBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RecebimentoNotaSaida", ex.Message, Enumerador.AndamentoProcessamento.AcaoServidor, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The key has the same shape and order as RecebimentoNotaSaida above, but it targets
    ''' RecebimentoFiscalNotaSaida. An entry routed to the wrong one of these two functions would
    ''' parse cleanly and act on the other table.
    ''' </summary>
    Private Function _excluirRecebimentoFiscalNotaSaidaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim RecebimentoFiscalNotaSaidaBP As New RecebimentoFiscalNotaSaidaBP(ServidorBDados, Me.usuarioVO)
            Dim RecebimentoFiscalNotaSaidaBO As New RecebimentoFiscalNotaSaidaBO(RecebimentoFiscalNotaSaidaBP.BDados)

            Dim dsChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpNotaSaida As String = dsChavePrimaria(0)
            Dim IdDocumentoFiscal As String = dsChavePrimaria(1)
            Dim IdNotaSaida As String = dsChavePrimaria(2)
            Dim IdRecebimentoFiscalNotaSaida As String = dsChavePrimaria(3)

            RecebimentoFiscalNotaSaidaBO = RecebimentoFiscalNotaSaidaBP._obter(IdEmpNotaSaida, IdDocumentoFiscal, IdNotaSaida, IdRecebimentoFiscalNotaSaida)

            If Not RecebimentoFiscalNotaSaidaBO Is Nothing Then
                RecebimentoFiscalNotaSaidaBO.DefinirBDados(RecebimentoFiscalNotaSaidaBP.BDados)
                RecebimentoFiscalNotaSaidaBO._consultar()
                RecebimentoFiscalNotaSaidaBO.IcSincronizando = True
                RecebimentoFiscalNotaSaidaBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The failure is reported, logged and turned into False here, as in every other
            ' function. A caller looping over entries can continue past this one.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RecebimentoFiscalNotaSaida", ex.Message, Enumerador.AndamentoProcessamento.AcaoServidor, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Shortest receipt key in this region, with two fields: IdDocumentoFiscal,
    ''' IdRecebimentoFiscal. No company id is part of it. For example, "7;3" targets receipt 3 of
    ''' fiscal document 7.
    ''' </summary>
    Private Function _excluirRecebimentoFiscalServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim RecebimentoFiscalBP As New RecebimentoFiscalBP(ServidorBDados, Me.usuarioVO)
            Dim RecebimentoFiscalBO As New RecebimentoFiscalBO(RecebimentoFiscalBP.BDados)

            Dim dsChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";")

            Dim IdDocumentoFiscal As String = dsChavePrimaria(0)
            Dim IdRecebimentoFiscal As String = dsChavePrimaria(1)

            RecebimentoFiscalBO = RecebimentoFiscalBP._obter(IdDocumentoFiscal, IdRecebimentoFiscal)

            If Not RecebimentoFiscalBO Is Nothing Then
                RecebimentoFiscalBO.DefinirBDados(RecebimentoFiscalBP.BDados)
                ' _consultar runs on the object _obter returned, after DefinirBDados. Keep the
                ' binding step first if this sequence is reordered.
                RecebimentoFiscalBO._consultar()
                RecebimentoFiscalBO.IcSincronizando = True
                RecebimentoFiscalBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RecebimentoFiscal", ex.Message, Enumerador.AndamentoProcessamento.AcaoServidor, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Three-field key: IdEmpReceita, IdDocumentoFiscal, IdRecebimentoDeReceita. The company id
    ''' leads here, while the RecebimentoFiscal key above has no company field at all.
    ''' </summary>
    Private Function _excluirRecebimentoDeReceitaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim RecebimentoDeReceitaBP As New RecebimentoDeReceitaBP(ServidorBDados, Me.usuarioVO)
            Dim RecebimentoDeReceitaBO As New RecebimentoDeReceitaBO(RecebimentoDeReceitaBP.BDados)

            Dim dsChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpReceita As String = dsChavePrimaria(0)
            Dim IdDocumentoFiscal As String = dsChavePrimaria(1)
            Dim IdRecebimentoDeReceita As String = dsChavePrimaria(2)

            RecebimentoDeReceitaBO = RecebimentoDeReceitaBP._obter(IdEmpReceita, IdDocumentoFiscal, IdRecebimentoDeReceita)

            If Not RecebimentoDeReceitaBO Is Nothing Then
                RecebimentoDeReceitaBO.DefinirBDados(RecebimentoDeReceitaBP.BDados)
                RecebimentoDeReceitaBO._consultar()
                RecebimentoDeReceitaBO.IcSincronizando = True
                RecebimentoDeReceitaBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RecebimentoDeReceita", ex.Message, Enumerador.AndamentoProcessamento.AcaoServidor, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Cupom key in the same five-field order as the ECF variant: IdEmpCupom, DtCupom, NuCupom,
    ''' IdCaixa, IdRecebimentoCupom. The receipt id is the last field.
    ''' </summary>
    Private Function _excluirRecebimentoCupomServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim RecebimentoCupomBP As New RecebimentoCupomBP(ServidorBDados, Me.usuarioVO)
            Dim RecebimentoCupomBO As New RecebimentoCupomBO(RecebimentoCupomBP.BDados)

            Dim dsChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmpCupom As String = dsChavePrimaria(0)
            Dim DtCupom As String = dsChavePrimaria(1)
            Dim NuCupom As String = dsChavePrimaria(2)
            Dim IdCaixa As String = dsChavePrimaria(3)
            Dim IdRecebimentoCupom As String = dsChavePrimaria(4)

            ' All five values go to _obter in DsChave order. If that method expects a different
            ' order, the wrong record would be looked up without any error.
            RecebimentoCupomBO = RecebimentoCupomBP._obter(IdEmpCupom, DtCupom, NuCupom, IdCaixa, IdRecebimentoCupom)

            If Not RecebimentoCupomBO Is Nothing Then
                RecebimentoCupomBO.DefinirBDados(RecebimentoCupomBP.BDados)
                RecebimentoCupomBO._consultar()
                RecebimentoCupomBO.IcSincronizando = True
                RecebimentoCupomBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RecebimentoCupom", ex.Message, Enumerador.AndamentoProcessamento.AcaoServidor, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Base receipt record keyed by IdEmp;IdRecebimento, with the company first. For example,
    ''' "2;15" deletes receipt 15 of company 2.
    ''' </summary>
    Private Function _excluirRecebimentoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim RecebimentoBP As New RecebimentoBP(ServidorBDados, Me.usuarioVO)
            Dim RecebimentoBO As New RecebimentoBO(RecebimentoBP.BDados)

            Dim dsChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmp As String = dsChavePrimaria(0)
            Dim IdRecebimento As String = dsChavePrimaria(1)

            RecebimentoBO = RecebimentoBP._obter(IdEmp, IdRecebimento)

            If Not RecebimentoBO Is Nothing Then
                RecebimentoBO.DefinirBDados(RecebimentoBP.BDados)
                RecebimentoBO._consultar()
                RecebimentoBO.IcSincronizando = True
                RecebimentoBO._excluir()
            End If

            ' Clearing the local entry only after the server delete means a failed delete leaves
            ' the entry recorded under its IdSincronizacao.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Recebimento", ex.Message, Enumerador.AndamentoProcessamento.AcaoServidor, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

#Region "Promoção"

    ''' <summary>
    ''' Promotion delete with a two-field key, IdEmp;IdPromocao, in the same order as the base
    ''' receipt key. Flow and failure handling match the receipt functions above.
    ''' </summary>
    Private Function _excluirPromocaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim PromocaoBP As New PromocaoBP(ServidorBDados, Me.usuarioVO)
            Dim PromocaoBO As New PromocaoBO(PromocaoBP.BDados)

            Dim dsChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";")

            Dim IdEmp As String = dsChavePrimaria(0)
            Dim IdPromocao As String = dsChavePrimaria(1)

            PromocaoBO = PromocaoBP._obter(IdEmp, IdPromocao)

            If Not PromocaoBO Is Nothing Then
                PromocaoBO.DefinirBDados(PromocaoBP.BDados)
                PromocaoBO._consultar()
                PromocaoBO.IcSincronizando = True
                PromocaoBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Only the table name in the message differs from the other handlers. The counters and
            ' the AcaoServidor action are the same.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Promocao", ex.Message, Enumerador.AndamentoProcessamento.AcaoServidor, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

#Region " CAMPANHAS DE FIDELIDADE "

    ''' <summary>
    ''' Loyalty-program administrator delete. Here the key order is IdProgramaFidelidade;IdEmp, with
    ''' the company second, which is the reverse of Promocao and Recebimento. For example, "6;2"
    ''' targets program 6 of company 2.
    ''' </summary>
    Private Function _excluirProgramaFidelidadeAdministradoraServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ProgramaFidelidadeAdministradoraBP As New ProgramaFidelidadeAdministradoraBP(ServidorBDados, Me.usuarioVO)
            Dim ProgramaFidelidadeAdministradoraBO As New ProgramaFidelidadeAdministradoraBO(ProgramaFidelidadeAdministradoraBP.BDados)

            Dim dsChavePrimaria As String() = SincronizacaoBO.DsChave.Split(";")

            Dim IdProgramaFidelidade As String = dsChavePrimaria(0)
            Dim IdEmp As String = dsChavePrimaria(1)

            ' The arguments follow the reversed key order above. Swapping them would look up a
            ' different pair without any error.
            ProgramaFidelidadeAdministradoraBO = ProgramaFidelidadeAdministradoraBP._obter(IdProgramaFidelidade, IdEmp)

            If Not ProgramaFidelidadeAdministradoraBO Is Nothing Then
                ProgramaFidelidadeAdministradoraBO.DefinirBDados(ProgramaFidelidadeAdministradoraBP.BDados)
                ProgramaFidelidadeAdministradoraBO._consultar()
                ProgramaFidelidadeAdministradoraBO.IcSincronizando = True
                ProgramaFidelidadeAdministradoraBO._excluir()
            End If

            ' This runs only if the steps above finished without an exception, which matches every
            ' other function in this file.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' This function also ends in False rather than an exception. The entry stays recorded
            ' for whatever the caller does next.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ProgramaFidelidadeAdministradora", ex.Message, Enumerador.AndamentoProcessamento.AcaoServidor, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

End Class
