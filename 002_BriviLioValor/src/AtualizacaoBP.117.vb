' Applies deletions recorded in synchronization entries to the server database, with one method
' per entity type. Each method builds that entity's BP from ServidorBDados and usuarioVO and
' splits the entry's DsChave on ';' into key parts, in the order its _obter overload takes them.
' If a row is found, it is bound to the BP's BDados, loaded with _consultar, flagged
' IcSincronizando and deleted with _excluir. Whether or not a row was found, the local entry is
' then removed and True returned. Any exception raises Andamento as Cancelado, writes to the text
' log and returns False.
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum
Imports System.Transactions
Partial Public Class AtualizacaoBP

#Region "Componentes nuvem"

#Region "Banco de Dados"

    ''' <summary>
    ''' Removes the server's ConferenciaDeColetaDeSangria row named by the entry. The key has two
    ''' parts: company id, then coleta id. True means the entry was settled, either by deleting the
    ''' row or by finding none to delete.
    ''' </summary>
    Private Function _excluirConferenciaDeColetaDeSangriaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ConferenciaDeColetaDeSangriaBP = New ConferenciaDeColetaDeSangriaBP(ServidorBDados, usuarioVO)
            Dim ConferenciaDeColetaDeSangriaBO = New ConferenciaDeColetaDeSangriaBO(ConferenciaDeColetaDeSangriaBP.BDados)

            ' Split keeps the parts as strings in DsChave order, so "3;120" gives pIdEmpresa "3"
            ' and pIdColetaDeSangria "120". A key with only one part makes Chave(1) throw
            ' IndexOutOfRangeException, which ends in the Catch and a False result. Parts after
            ' the second are ignored.
            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdEmpresa = Chave(0)
            Dim pIdColetaDeSangria = Chave(1)

            ' Nothing here means no matching row exists on the server. The If below then skips the
            ' delete, but the local entry is still removed.
            ConferenciaDeColetaDeSangriaBO = ConferenciaDeColetaDeSangriaBP._obter(pIdEmpresa, pIdColetaDeSangria)

            If Not ConferenciaDeColetaDeSangriaBO Is Nothing Then
                ' Binds the fetched object to the same BDados the BP was built on, so _consultar
                ' and _excluir act on the server database and not on a local one.
                ConferenciaDeColetaDeSangriaBO.DefinirBDados(ConferenciaDeColetaDeSangriaBP.BDados)
                ConferenciaDeColetaDeSangriaBO._consultar()
                ' The flag is set after _consultar and before _excluir, so it is in place when the
                ' delete runs. What it changes is decided inside the BO's _excluir.
                ConferenciaDeColetaDeSangriaBO.IcSincronizando = True
                ConferenciaDeColetaDeSangriaBO._excluir()
            End If
            ' Reached only when the fetch and delete did not throw. After any failure the local
            ' entry is kept, and the caller sees False.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Progress reports the processed and total counts, a text naming the table, and the
            ' exception message with state Cancelado. The same exception is then written to the
            ' "Sincronizacao" text log.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ConferenciaDeColetaDeSangria", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow for CondicaoDeUsoCorrecaoCte, keyed by company id and condition id.
    ''' </summary>
    Private Function _excluirCondicaoDeUsoCorrecaoCteServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CondicaoDeUsoCorrecaoCteBP = New CondicaoDeUsoCorrecaoCteBP(ServidorBDados, usuarioVO)
            Dim CondicaoDeUsoCorrecaoCteBO = New CondicaoDeUsoCorrecaoCteBO(CondicaoDeUsoCorrecaoCteBP.BDados)

            ' Two parts are required, e.g. "1;7" gives company "1" and condition "7". A shorter
            ' key fails at Chave(1) and returns False.
            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdEmpresa = Chave(0)
            Dim pIdCondicaoDeUsoCorrecaoCte = Chave(1)

            CondicaoDeUsoCorrecaoCteBO = CondicaoDeUsoCorrecaoCteBP._obter(pIdEmpresa, pIdCondicaoDeUsoCorrecaoCte)

            If Not CondicaoDeUsoCorrecaoCteBO Is Nothing Then
                CondicaoDeUsoCorrecaoCteBO.DefinirBDados(CondicaoDeUsoCorrecaoCteBP.BDados)
                CondicaoDeUsoCorrecaoCteBO._consultar()
                CondicaoDeUsoCorrecaoCteBO.IcSincronizando = True
                CondicaoDeUsoCorrecaoCteBO._excluir()
            End If
            ' The entry is cleared whether or not a row existed, so a repeat deletion of a row
            ' that is already gone still succeeds.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela CondicaoDeUsoCorrecaoCte", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a ConciliadoraCartao row. Unlike most methods here, its key has no company part.
    ''' </summary>
    Private Function _excluirConciliadoraCartaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ConciliadoraCartaoBP = New ConciliadoraCartaoBP(ServidorBDados, usuarioVO)
            Dim ConciliadoraCartaoBO = New ConciliadoraCartaoBO(ConciliadoraCartaoBP.BDados)

            ' Only Chave(0) is read, so "9" and "9;5" address the same row. Extra parts never
            ' cause a failure.
            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdConciliadoraCartao = Chave(0)

            ConciliadoraCartaoBO = ConciliadoraCartaoBP._obter(pIdConciliadoraCartao)

            If Not ConciliadoraCartaoBO Is Nothing Then
                ConciliadoraCartaoBO.DefinirBDados(ConciliadoraCartaoBP.BDados)
                ConciliadoraCartaoBO._consultar()
                ConciliadoraCartaoBO.IcSincronizando = True
                ConciliadoraCartaoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ConciliadoraCartao", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow for ConciliacaoOFX, keyed by company id and reconciliation id in that order.
    ''' </summary>
    Private Function _excluirConciliacaoOFXServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ConciliacaoOFXBP = New ConciliacaoOFXBP(ServidorBDados, usuarioVO)
            Dim ConciliacaoOFXBO = New ConciliacaoOFXBO(ConciliacaoOFXBP.BDados)

            ' "2;15" gives pIdEmpresa "2" and pIdConciliacaoOFX "15". A key without a second part
            ' throws and returns False.
            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdEmpresa = Chave(0)
            Dim pIdConciliacaoOFX = Chave(1)

            ConciliacaoOFXBO = ConciliacaoOFXBP._obter(pIdEmpresa, pIdConciliacaoOFX)

            If Not ConciliacaoOFXBO Is Nothing Then
                ConciliacaoOFXBO.DefinirBDados(ConciliacaoOFXBP.BDados)
                ConciliacaoOFXBO._consultar()
                ConciliacaoOFXBO.IcSincronizando = True
                ConciliacaoOFXBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ConciliacaoOFX", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a ConciliacaoEstoqueTanques row identified by three parts: company, conciliation
    ''' date and product number.
    ''' </summary>
    Private Function _excluirConciliacaoEstoqueTanquesServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ConciliacaoEstoqueTanquesBP = New ConciliacaoEstoqueTanquesBP(ServidorBDados, usuarioVO)
            Dim ConciliacaoEstoqueTanquesBO = New ConciliacaoEstoqueTanquesBO(ConciliacaoEstoqueTanquesBP.BDados)

            ' The date part is passed to _obter as the raw key string. Any parsing of it happens
            ' there, so the writer of DsChave and _obter must agree on its format.
            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdEmpresa = Chave(0)
            Dim pDtConciliacao = Chave(1)
            Dim pNuProduto = Chave(2)

            ' Argument order matches the key order: company, date, product.
            ConciliacaoEstoqueTanquesBO = ConciliacaoEstoqueTanquesBP._obter(pIdEmpresa, pDtConciliacao, pNuProduto)

            If Not ConciliacaoEstoqueTanquesBO Is Nothing Then
                ConciliacaoEstoqueTanquesBO.DefinirBDados(ConciliacaoEstoqueTanquesBP.BDados)
                ConciliacaoEstoqueTanquesBO._consultar()
                ConciliacaoEstoqueTanquesBO.IcSincronizando = True
                ConciliacaoEstoqueTanquesBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ConciliacaoEstoqueTanques", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a ConciliacaoEstoqueSisTubulacao row, keyed by company, pipe number and date.
    ''' </summary>
    Private Function _excluirConciliacaoEstoqueSisTubulacaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ConciliacaoEstoqueSisTubulacaoBP = New ConciliacaoEstoqueSisTubulacaoBP(ServidorBDados, usuarioVO)
            Dim ConciliacaoEstoqueSisTubulacaoBO = New ConciliacaoEstoqueSisTubulacaoBO(ConciliacaoEstoqueSisTubulacaoBP.BDados)

            ' The order differs from the tank method above: here the number comes before the date.
            ' Swapping the parts would look up a different row or none.
            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdEmpresa = Chave(0)
            Dim pNuTubulacao = Chave(1)
            Dim pDtConciliacao = Chave(2)

            ' If nothing matches, the entry is still removed below. A key written in the wrong
            ' order is therefore discarded silently, not reported.
            ConciliacaoEstoqueSisTubulacaoBO = ConciliacaoEstoqueSisTubulacaoBP._obter(pIdEmpresa, pNuTubulacao, pDtConciliacao)

            If Not ConciliacaoEstoqueSisTubulacaoBO Is Nothing Then
                ConciliacaoEstoqueSisTubulacaoBO.DefinirBDados(ConciliacaoEstoqueSisTubulacaoBP.BDados)
                ConciliacaoEstoqueSisTubulacaoBO._consultar()
                ConciliacaoEstoqueSisTubulacaoBO.IcSincronizando = True
                ConciliacaoEstoqueSisTubulacaoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ConciliacaoEstoqueSisTubulacao", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a ConBan row, which has the longest key here: four parts.
    ''' </summary>
    Private Function _excluirConBanServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ConBanBP = New ConBanBP(ServidorBDados, usuarioVO)
            Dim ConBanBO = New ConBanBO(ConBanBP.BDados)

            ' Order is company, client, bank account, sequence. For example, "1;20;3;5" gives
            ' pIdEmpresa "1", pIdCliente "20", pIdContaBancaria "3" and pNuSequencia "5". Fewer
            ' than four parts fails at Chave(3).
            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdEmpresa = Chave(0)
            Dim pIdCliente = Chave(1)
            Dim pIdContaBancaria = Chave(2)
            Dim pNuSequencia = Chave(3)

            ' All four strings go to _obter in the same order they were split.
            ConBanBO = ConBanBP._obter(pIdEmpresa, pIdCliente, pIdContaBancaria, pNuSequencia)

            If Not ConBanBO Is Nothing Then
                ConBanBO.DefinirBDados(ConBanBP.BDados)
                ConBanBO._consultar()
                ConBanBO.IcSincronizando = True
                ConBanBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ConBan", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a Computador row identified by company, host serial and IP/MAC value.
    ''' </summary>
    Private Function _excluirComputadorServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ComputadorBP = New ComputadorBP(ServidorBDados, usuarioVO)
            Dim ComputadorBO = New ComputadorBO(ComputadorBP.BDados)

            ' The host and address parts are taken verbatim from the key. Any ';' inside them
            ' would shift the later parts and point _obter at the wrong values.
            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdEmpresa = Chave(0)
            Dim pHostSerial = Chave(1)
            Dim pIpMacComputador = Chave(2)

            ' The lookup uses all three parts, so a row is found only when the serial and address
            ' match exactly as stored.
            ComputadorBO = ComputadorBP._obter(pIdEmpresa, pHostSerial, pIpMacComputador)

            If Not ComputadorBO Is Nothing Then
                ComputadorBO.DefinirBDados(ComputadorBP.BDados)
                ComputadorBO._consultar()
                ComputadorBO.IcSincronizando = True
                ComputadorBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Computador", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow for ComboProduto, keyed by company id and combo id.
    ''' </summary>
    Private Function _excluirComboProdutoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ComboProdutoBP = New ComboProdutoBP(ServidorBDados, usuarioVO)
            Dim ComboProdutoBO = New ComboProdutoBO(ComboProdutoBP.BDados)

            ' "4;33" gives pIdEmpresa "4" and pIdCombo "33". A one-part key throws at Chave(1) and
            ' returns False.
            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdEmpresa = Chave(0)
            Dim pIdCombo = Chave(1)

            ComboProdutoBO = ComboProdutoBP._obter(pIdEmpresa, pIdCombo)

            If Not ComboProdutoBO Is Nothing Then
                ComboProdutoBO.DefinirBDados(ComboProdutoBP.BDados)
                ComboProdutoBO._consultar()
                ComboProdutoBO.IcSincronizando = True
                ComboProdutoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ComboProduto", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow for ComandaEletronica, keyed by company id and comanda id.
    ''' </summary>
    Private Function _excluirComandaEletronicaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ComandaEletronicaBP = New ComandaEletronicaBP(ServidorBDados, usuarioVO)
            Dim ComandaEletronicaBO = New ComandaEletronicaBO(ComandaEletronicaBP.BDados)

            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdEmpresa = Chave(0)
            Dim pIdComandaEletronica = Chave(1)

            ' A Nothing result skips the delete, but the entry below is still cleared.
            ComandaEletronicaBO = ComandaEletronicaBP._obter(pIdEmpresa, pIdComandaEletronica)

            If Not ComandaEletronicaBO Is Nothing Then
                ComandaEletronicaBO.DefinirBDados(ComandaEletronicaBP.BDados)
                ComandaEletronicaBO._consultar()
                ComandaEletronicaBO.IcSincronizando = True
                ComandaEletronicaBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ComandaEletronica", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a ColetaDeSangria row. The key shape is the same as the conferencia method at the
    ''' top: company, then coleta id.
    ''' </summary>
    Private Function _excluirColetaDeSangriaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ColetaDeSangriaBP = New ColetaDeSangriaBP(ServidorBDados, usuarioVO)
            Dim ColetaDeSangriaBO = New ColetaDeSangriaBO(ColetaDeSangriaBP.BDados)

            ' Each sync entry is handled on its own. Deleting a coleta here does nothing to any
            ' conferencia entry for the same ids, which must arrive as its own entry.
            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdEmpresa = Chave(0)
            Dim pIdColetaDeSangria = Chave(1)

            ColetaDeSangriaBO = ColetaDeSangriaBP._obter(pIdEmpresa, pIdColetaDeSangria)

            If Not ColetaDeSangriaBO Is Nothing Then
                ColetaDeSangriaBO.DefinirBDados(ColetaDeSangriaBP.BDados)
                ColetaDeSangriaBO._consultar()
                ColetaDeSangriaBO.IcSincronizando = True
                ColetaDeSangriaBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ColetaDeSangria", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a CodRegSaida row using a four-part key.
    ''' </summary>
    Private Function _excluirCodRegSaidaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CodRegSaidaBP = New CodRegSaidaBP(ServidorBDados, usuarioVO)
            Dim CodRegSaidaBO = New CodRegSaidaBO(CodRegSaidaBP.BDados)

            ' Here the first part is CoLanctoEstoque, not the company. For "E;1;50;2",
            ' pCoLanctoEstoque is "E", pIdEmpresa "1", pIdItem "50" and pIdCodRegSaida "2".
            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pCoLanctoEstoque = Chave(0)
            Dim pIdEmpresa = Chave(1)
            Dim pIdItem = Chave(2)
            Dim pIdCodRegSaida = Chave(3)

            ' Arguments follow the key order exactly, and fewer than four parts makes the method
            ' return False.
            CodRegSaidaBO = CodRegSaidaBP._obter(pCoLanctoEstoque, pIdEmpresa, pIdItem, pIdCodRegSaida)

            If Not CodRegSaidaBO Is Nothing Then
                CodRegSaidaBO.DefinirBDados(CodRegSaidaBP.BDados)
                CodRegSaidaBO._consultar()
                CodRegSaidaBO.IcSincronizando = True
                CodRegSaidaBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela CodRegSaida", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a ClienteFidelidade row. Like ConciliadoraCartao, it uses a single-part key with no
    ''' company.
    ''' </summary>
    Private Function _excluirClienteFidelidadeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ClienteFidelidadeBP = New ClienteFidelidadeBP(ServidorBDados, usuarioVO)
            Dim ClienteFidelidadeBO = New ClienteFidelidadeBO(ClienteFidelidadeBP.BDados)

            ' Only the first part is used, so trailing parts have no effect on which row is
            ' deleted.
            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdClienteFidelidade = Chave(0)

            ClienteFidelidadeBO = ClienteFidelidadeBP._obter(pIdClienteFidelidade)

            If Not ClienteFidelidadeBO Is Nothing Then
                ClienteFidelidadeBO.DefinirBDados(ClienteFidelidadeBP.BDados)
                ClienteFidelidadeBO._consultar()
                ClienteFidelidadeBO.IcSincronizando = True
                ClienteFidelidadeBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ClienteFidelidade", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a Cliente row, keyed by company id then client id.
    ''' </summary>
    Private Function _excluirClienteServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ClienteBP = New ClienteBP(ServidorBDados, usuarioVO)
            Dim ClienteBO = New ClienteBO(ClienteBP.BDados)

            ' "1;250" gives pIdEmpresa "1" and pIdCliente "250". Fewer parts sends control to the
            ' Catch, which returns False.
            Dim Chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim pIdEmpresa = Chave(0)
            Dim pIdCliente = Chave(1)

            ' Nothing means the client is already absent on the server, which still counts as
            ' success.
            ClienteBO = ClienteBP._obter(pIdEmpresa, pIdCliente)

            If Not ClienteBO Is Nothing Then
                ClienteBO.DefinirBDados(ClienteBP.BDados)
                ClienteBO._consultar()
                ClienteBO.IcSincronizando = True
                ClienteBO._excluir()
            End If
            ' As in the other methods, this runs only after the optional delete finishes without
            ' an exception.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Cliente", ex.Message, AndamentoProcessamento.Cancelado, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

#End Region

End Class
