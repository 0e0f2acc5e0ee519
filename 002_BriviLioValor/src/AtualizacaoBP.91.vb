' Deletes records from fourteen local tables, one function per table, each driven by a
' SincronizacaoBO whose DsChave holds the record's key parts separated by semicolons. Every
' function follows the same chain: split DsChave, look the record up through the table's BP on
' LocalBDados with _obter, rebind the result, reload it with _consultar, set IcSincronizando, call
' _excluir, then pass IdSincronizacao to _excluirSincronizacaoServidor. Any exception along that
' chain is caught, raised through the Andamento event as Erro with the processed and total counts,
' written by LogErrosEmTxt under "Sincronizacao", and turned into False. No exception escapes
' these functions, so callers learn of a failure only from the Boolean result.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Extensoes
Imports BriviLio.Valor.Comum.Utilidades
Imports Newtonsoft
Imports BriviLio.Valor.Comum.Http

Partial Public Class AtualizacaoBP

#Region "Métodos"


#Region "Privados"

    ''' <summary>
    ''' Deletes one ConciliacaoEstoqueSisTubulacao record located by a three-part key. It returns
    ''' True when the lookup, the optional delete and the server call all complete, and False as
    ''' soon as any of them throws.
    ''' </summary>
    Private Function _excluirConciliacaoEstoqueSisTubulacaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1, chave2, chave3 As String
            Dim conciliacaoBP As ConciliacaoEstoqueSisTubulacaoBP
            Dim conciliacaoBO As ConciliacaoEstoqueSisTubulacaoBO

            ' Only the BP's binding to LocalBDados and usuarioVO matters for the lookup, because
            ' the BO built on the next line is replaced by the result of _obter.
            conciliacaoBP = New ConciliacaoEstoqueSisTubulacaoBP(Me.LocalBDados, Me.usuarioVO)
            conciliacaoBO = New ConciliacaoEstoqueSisTubulacaoBO(Me.LocalBDados)

            ' DsChave must have at least three parts. For "7;2;15", chave1 is "7", chave2 is "2"
            ' and chave3 is "15". With only "7;2", reading arrChave(2) throws
            ' IndexOutOfRangeException, which lands in the Catch and yields False. Any parts
            ' beyond the third are ignored.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)

            ' When _obter returns Nothing, the delete is skipped but execution still reaches
            ' _excluirSincronizacaoServidor. A key with no local match therefore still counts as
            ' success.
            conciliacaoBO = conciliacaoBP._obter(chave1, chave2, chave3)
            If conciliacaoBO IsNot Nothing Then
                ' The found object is rebound to LocalBDados and reloaded with _consultar before
                ' it is flagged, so _excluir is called on the reloaded object with IcSincronizando
                ' already True.
                conciliacaoBO.DefinirBDados(Me.LocalBDados)
                conciliacaoBO._consultar()
                conciliacaoBO.IcSincronizando = True
                conciliacaoBO._excluir()
            End If
            ' This line is reached only after _excluir returns normally or is skipped; if _excluir
            ' throws, it is never called. If this call itself throws, the local row has already
            ' been processed, yet the function still returns False.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The processed and total counts are only passed through to Andamento for progress
            ' reporting. The table name in the text identifies which step failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ConciliacaoEstoqueSisTubulacao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same chain as ConciliacaoEstoqueSisTubulacao, but with a four-part key. For "1;2;3;4",
    ''' chave1 through chave4 become "1" through "4".
    ''' </summary>
    Private Function _excluirConBanLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1, chave2, chave3, chave4 As String
            Dim conBanBP As ConBanBP
            Dim conBanBO As ConBanBO

            conBanBP = New ConBanBP(Me.LocalBDados, Me.usuarioVO)
            conBanBO = New ConBanBO(Me.LocalBDados)

            ' A three-part value such as "1;2;3" fails when reading arrChave(3), so Andamento
            ' reports an error instead of the lookup running with a missing key.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)
            chave4 = arrChave(3)

            ' The parts are passed in split order, so their order inside DsChave must match the
            ' parameter order of ConBanBP._obter.
            conBanBO = conBanBP._obter(chave1, chave2, chave3, chave4)
            If conBanBO IsNot Nothing Then
                conBanBO.DefinirBDados(Me.LocalBDados)
                conBanBO._consultar()
                conBanBO.IcSincronizando = True
                conBanBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ConBan", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a Computador record by a three-part key, using the same lookup, flag and delete
    ''' order as the other functions here.
    ''' </summary>
    Private Function _excluirComputadorLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1, chave2, chave3 As String
            Dim computadorBP As ComputadorBP
            Dim computadorBO As ComputadorBO

            computadorBP = New ComputadorBP(Me.LocalBDados, Me.usuarioVO)
            computadorBO = New ComputadorBO(Me.LocalBDados)

            ' A trailing semicolon, as in "a;b;c;", splits into four elements and still works,
            ' because the fourth element is never read.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)

            computadorBO = computadorBP._obter(chave1, chave2, chave3)
            If computadorBO IsNot Nothing Then
                computadorBO.DefinirBDados(Me.LocalBDados)
                computadorBO._consultar()
                computadorBO.IcSincronizando = True
                computadorBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' When the exception comes before _excluirSincronizacaoServidor, the IdSincronizacao
            ' of this entry is never passed to it.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Computador", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a ComboProduto record by a two-part key.
    ''' </summary>
    Private Function _excluirComboProdutoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1, chave2 As String
            Dim comboProdutoBP As ComboProdutoBP
            Dim comboProdutoBO As ComboProdutoBO

            comboProdutoBP = New ComboProdutoBP(Me.LocalBDados, Me.usuarioVO)
            comboProdutoBO = New ComboProdutoBO(Me.LocalBDados)

            ' For "5;9", chave1 is "5" and chave2 is "9". A single value such as "5" throws at
            ' arrChave(1) and is reported as an error, not treated as a missing record.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)

            comboProdutoBO = comboProdutoBP._obter(chave1, chave2)
            ' Nothing from _obter is the only path that skips the delete without an error; False
            ' is returned only for exceptions.
            If comboProdutoBO IsNot Nothing Then
                comboProdutoBO.DefinirBDados(Me.LocalBDados)
                comboProdutoBO._consultar()
                comboProdutoBO.IcSincronizando = True
                comboProdutoBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ComboProduto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a ComandaEletronica record by a two-part key.
    ''' </summary>
    Private Function _excluirComandaEletronicaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1, chave2 As String
            Dim comandaBP As ComandaEletronicaBP
            Dim comandaBO As ComandaEletronicaBO

            comandaBP = New ComandaEletronicaBP(Me.LocalBDados, Me.usuarioVO)
            comandaBO = New ComandaEletronicaBO(Me.LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)

            ' The keys stay strings with no parsing or trimming, so spaces around a semicolon, as
            ' in "3; 4", reach _obter unchanged.
            comandaBO = comandaBP._obter(chave1, chave2)
            If comandaBO IsNot Nothing Then
                comandaBO.DefinirBDados(Me.LocalBDados)
                comandaBO._consultar()
                comandaBO.IcSincronizando = True
                comandaBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ComandaEletronica", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a ColetaDeSangria record by a two-part key. Every exception is caught here, so the
    ''' caller sees only the Boolean result.
    ''' </summary>
    Private Function _excluirColetaDeSangriaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1, chave2 As String
            Dim coletaBP As ColetaDeSangriaBP
            Dim coletaBO As ColetaDeSangriaBO

            coletaBP = New ColetaDeSangriaBP(Me.LocalBDados, Me.usuarioVO)
            coletaBO = New ColetaDeSangriaBO(Me.LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)

            coletaBO = coletaBP._obter(chave1, chave2)
            If coletaBO IsNot Nothing Then
                coletaBO.DefinirBDados(Me.LocalBDados)
                coletaBO._consultar()
                ' Setting the flag after _consultar keeps it True at the moment _excluir is
                ' called, whatever _consultar loads.
                coletaBO.IcSincronizando = True
                coletaBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ColetaDeSangria", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a CodRegSaida record by a four-part key, which has the same shape as ConBan.
    ''' </summary>
    Private Function _excluirCodRegSaidaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1, chave2, chave3, chave4 As String
            Dim codRegSaidaBP As CodRegSaidaBP
            Dim codRegSaidaBO As CodRegSaidaBO

            codRegSaidaBP = New CodRegSaidaBP(Me.LocalBDados, Me.usuarioVO)
            codRegSaidaBO = New CodRegSaidaBO(Me.LocalBDados)

            ' For "01;5;2;A", chave1 through chave4 become "01", "5", "2" and "A". Leading zeros
            ' survive because no conversion happens here.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)
            chave4 = arrChave(3)

            codRegSaidaBO = codRegSaidaBP._obter(chave1, chave2, chave3, chave4)
            If codRegSaidaBO IsNot Nothing Then
                codRegSaidaBO.DefinirBDados(Me.LocalBDados)
                codRegSaidaBO._consultar()
                codRegSaidaBO.IcSincronizando = True
                codRegSaidaBO._excluir()
            End If
            ' Like the other functions, this call is made even when no CodRegSaida record matched
            ' the key.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CodRegSaida", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a ClienteFidelidade record by a single-part key.
    ''' </summary>
    Private Function _excluirClienteFidelidadeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1 As String
            Dim clienteFidelidadeBP As ClienteFidelidadeBP
            Dim clienteFidelidadeBO As ClienteFidelidadeBO

            clienteFidelidadeBP = New ClienteFidelidadeBP(Me.LocalBDados, Me.usuarioVO)
            clienteFidelidadeBO = New ClienteFidelidadeBO(Me.LocalBDados)

            ' Only the first part is read, so "42" and "42;x" both look up "42". An empty DsChave
            ' splits into one empty element, so this line does not throw.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)

            clienteFidelidadeBO = clienteFidelidadeBP._obter(chave1)
            If clienteFidelidadeBO IsNot Nothing Then
                clienteFidelidadeBO.DefinirBDados(Me.LocalBDados)
                clienteFidelidadeBO._consultar()
                clienteFidelidadeBO.IcSincronizando = True
                clienteFidelidadeBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ClienteFidelidade", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a Cliente record by a two-part key.
    ''' </summary>
    Private Function _excluirClienteLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1, chave2 As String
            Dim clienteBP As ClienteBP
            Dim clienteBO As ClienteBO

            clienteBP = New ClienteBP(Me.LocalBDados, Me.usuarioVO)
            clienteBO = New ClienteBO(Me.LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)

            ' A two-part lookup. DsChave must carry both parts, in the order ClienteBP._obter
            ' expects them.
            clienteBO = clienteBP._obter(chave1, chave2)
            If clienteBO IsNot Nothing Then
                clienteBO.DefinirBDados(Me.LocalBDados)
                clienteBO._consultar()
                clienteBO.IcSincronizando = True
                clienteBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Cliente", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a Cidade record by a single-part key; any extra parts in DsChave are ignored.
    ''' </summary>
    Private Function _excluirCidadeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1 As String
            Dim cidadeBP As CidadeBP
            Dim cidadeBO As CidadeBO

            cidadeBP = New CidadeBP(Me.LocalBDados, Me.usuarioVO)
            cidadeBO = New CidadeBO(Me.LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)

            ' Here, a DsChave with no semicolon is enough to reach the lookup.
            cidadeBO = cidadeBP._obter(chave1)
            If cidadeBO IsNot Nothing Then
                cidadeBO.DefinirBDados(Me.LocalBDados)
                cidadeBO._consultar()
                cidadeBO.IcSincronizando = True
                cidadeBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Cidade", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a ChequeTroco record by a two-part key. A one-part DsChave fails at arrChave(1) and
    ''' returns False.
    ''' </summary>
    Private Function _excluirChequeTrocoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1, chave2 As String
            Dim chequeTrocoBP As ChequeTrocoBP
            Dim chequeTrocoBO As ChequeTrocoBO

            chequeTrocoBP = New ChequeTrocoBP(Me.LocalBDados, Me.usuarioVO)
            chequeTrocoBO = New ChequeTrocoBO(Me.LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)

            chequeTrocoBO = chequeTrocoBP._obter(chave1, chave2)
            If chequeTrocoBO IsNot Nothing Then
                chequeTrocoBO.DefinirBDados(Me.LocalBDados)
                chequeTrocoBO._consultar()
                chequeTrocoBO.IcSincronizando = True
                chequeTrocoBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ChequeTroco", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a ChequeReapresentado record by a two-part key, following the same order of
    ''' _consultar, flag and _excluir.
    ''' </summary>
    Private Function _excluirChequeReapresentadoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1, chave2 As String
            Dim chequeReapresentadoBP As ChequeReapresentadoBP
            Dim chequeReapresentadoBO As ChequeReapresentadoBO

            chequeReapresentadoBP = New ChequeReapresentadoBP(Me.LocalBDados, Me.usuarioVO)
            chequeReapresentadoBO = New ChequeReapresentadoBO(Me.LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)

            chequeReapresentadoBO = chequeReapresentadoBP._obter(chave1, chave2)
            If chequeReapresentadoBO IsNot Nothing Then
                chequeReapresentadoBO.DefinirBDados(Me.LocalBDados)
                chequeReapresentadoBO._consultar()
                chequeReapresentadoBO.IcSincronizando = True
                chequeReapresentadoBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ChequeReapresentado", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a ChequeEmDepositoCCBancaria record by a three-part key. A two-part DsChave fails at
    ''' arrChave(2) and returns False after Andamento and logging.
    ''' </summary>
    Private Function _excluirChequeEmDepositoCCBancariaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1, chave2, chave3 As String
            Dim chequeDepositoBP As ChequeEmDepositoCCBancariaBP
            Dim chequeDepositoBO As ChequeEmDepositoCCBancariaBO

            chequeDepositoBP = New ChequeEmDepositoCCBancariaBP(Me.LocalBDados, Me.usuarioVO)
            chequeDepositoBO = New ChequeEmDepositoCCBancariaBO(Me.LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)
            chave2 = arrChave(1)
            chave3 = arrChave(2)

            chequeDepositoBO = chequeDepositoBP._obter(chave1, chave2, chave3)
            If chequeDepositoBO IsNot Nothing Then
                chequeDepositoBO.DefinirBDados(Me.LocalBDados)
                chequeDepositoBO._consultar()
                chequeDepositoBO.IcSincronizando = True
                chequeDepositoBO._excluir()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ChequeEmDepositoCCBancaria", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a ChaveLiberacao record by a single-part key.
    ''' </summary>
    Private Function _excluirChaveLiberacaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim arrChave() As String
            Dim chave1 As String
            Dim chaveLiberacaoBP As ChaveLiberacaoBP
            Dim chaveLiberacaoBO As ChaveLiberacaoBO

            chaveLiberacaoBP = New ChaveLiberacaoBP(Me.LocalBDados, Me.usuarioVO)
            chaveLiberacaoBO = New ChaveLiberacaoBO(Me.LocalBDados)

            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            chave1 = arrChave(0)

            chaveLiberacaoBO = chaveLiberacaoBP._obter(chave1)
            If chaveLiberacaoBO IsNot Nothing Then
                chaveLiberacaoBO.DefinirBDados(Me.LocalBDados)
                chaveLiberacaoBO._consultar()
                chaveLiberacaoBO.IcSincronizando = True
                chaveLiberacaoBO._excluir()
            End If
            ' This call is reached after the delete or after a Nothing lookup; a failure here
            ' still produces False through the Catch below.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ChaveLiberacao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region


#End Region

End Class
