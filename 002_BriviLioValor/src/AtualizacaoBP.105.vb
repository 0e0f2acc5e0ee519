' Deletes records on the server side of a synchronization, one method per table, each driven by a
' SincronizacaoBO whose DsChave holds that table's key as semicolon-separated parts. Every method
' builds the table's BP object on ServidorBDados and usuarioVO, splits the key, and passes the
' parts in order to _obter. If a record comes back, it is given the BP's BDados, loaded with
' _consultar, flagged with IcSincronizando and removed with _excluir. The entry's IdSincronizacao
' then goes to _excluirSincronizacaoLocal, and the method returns True. Any exception instead
' raises Andamento, is written to the text log under "Sincronizacao", and returns False.
Imports System.Net.Mail
Imports Microsoft.VisualBasic.FileIO
Imports BriviLio.Valor.Comum


Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Handles PagamentoPorLanCcBancaria, keyed by three parts. It returns True both when a row was
    ''' found and deleted and when _obter found nothing. It returns False only when an exception was
    ''' caught. QtTotalDeRegistro and QtRegistroProcessado are used only to report progress when
    ''' something fails.
    ''' </summary>
    Private Function _excluirPagamentoPorLanCcBancariaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim PagamentoPorLanCcBancariaBP As New PagamentoPorLanCcBancariaBP(ServidorBDados, usuarioVO)
            Dim PagamentoPorLanCcBancariaBO As New PagamentoPorLanCcBancariaBO(PagamentoPorLanCcBancariaBP.BDados)
            ' Split keeps empty parts and ignores extra ones. "1;;3" gives Campo1 "1", Campo2 ""
            ' and Campo3 "3", and "1;2;3;4" leaves the "4" unused. A key with fewer than three
            ' parts throws IndexOutOfRangeException here, which the Catch below turns into a False
            ' result.
            Dim Campo() = SincronizacaoBO.DsChave.Split(";")
            Dim Campo1 As String = Campo(0)
            Dim Campo2 As String = Campo(1)
            Dim Campo3 As String = Campo(2)

            ' The key parts are passed in the same order they appear in DsChave. The result
            ' replaces the object created above, and Nothing is the case where no matching row
            ' exists on the server.
            PagamentoPorLanCcBancariaBO = PagamentoPorLanCcBancariaBP._obter(Campo1, Campo2, Campo3)
            If PagamentoPorLanCcBancariaBO IsNot Nothing Then
                ' The returned object is attached to the BP's BDados before _consultar and
                ' _excluir, so both of those calls run against ServidorBDados.
                PagamentoPorLanCcBancariaBO.DefinirBDados(PagamentoPorLanCcBancariaBP.BDados)
                PagamentoPorLanCcBancariaBO._consultar()
                ' The flag is set just before _excluir runs, after the record has been loaded.
                PagamentoPorLanCcBancariaBO.IcSincronizando = True
                PagamentoPorLanCcBancariaBO._excluir()
            End If
            ' This runs whether or not a row was found, so a key with no server match still
            ' reaches this call. It is skipped when any earlier step throws. If this call itself
            ' throws, the method returns False even though the server delete has already happened.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The progress event reports the current position, a label naming the table, the
            ' exception text, the Excluindo stage and the total count, in that order.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela PagamentoPorLanCcBancaria", ex.Message, Enumerador.AndamentoProcessamento.Excluindo, QtTotalDeRegistro)
            ' The full exception is written to the text log in addition to the event, and the
            ' failure is signalled to the caller only through the False result.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles PagamentoPorCNAB240, keyed by five parts. For example, "a;b;c;d;e" yields Campo1 "a"
    ''' through Campo5 "e". A key of four parts or fewer fails at the Split step and returns False.
    ''' </summary>
    Private Function _excluirPagamentoPorCNAB240Servidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim PagamentoPorCNAB240BP As New PagamentoPorCNAB240BP(ServidorBDados, usuarioVO)
            Dim PagamentoPorCNAB240BO As New PagamentoPorCNAB240BO(PagamentoPorCNAB240BP.BDados)
            Dim Campo() = SincronizacaoBO.DsChave.Split(";")
            Dim Campo1 As String = Campo(0)
            Dim Campo2 As String = Campo(1)
            Dim Campo3 As String = Campo(2)
            Dim Campo4 As String = Campo(3)
            Dim Campo5 As String = Campo(4)

            ' All five parts are passed to _obter in the same order as in DsChave.
            PagamentoPorCNAB240BO = PagamentoPorCNAB240BP._obter(Campo1, Campo2, Campo3, Campo4, Campo5)
            If PagamentoPorCNAB240BO IsNot Nothing Then
                PagamentoPorCNAB240BO.DefinirBDados(PagamentoPorCNAB240BP.BDados)
                PagamentoPorCNAB240BO._consultar()
                PagamentoPorCNAB240BO.IcSincronizando = True
                PagamentoPorCNAB240BO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela PagamentoPorCNAB240", ex.Message, Enumerador.AndamentoProcessamento.Excluindo, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles PagamentoPorCaixa, keyed by four parts. It uses the same lookup, load, flag, delete
    ''' and local-step sequence as the other methods, and returns False on any exception, including
    ''' a key with fewer than four parts.
    ''' </summary>
    Private Function _excluirPagamentoPorCaixaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim PagamentoPorCaixaBP As New PagamentoPorCaixaBP(ServidorBDados, usuarioVO)
            Dim PagamentoPorCaixaBO As New PagamentoPorCaixaBO(PagamentoPorCaixaBP.BDados)
            Dim Campo() = SincronizacaoBO.DsChave.Split(";")
            Dim Campo1 As String = Campo(0)
            Dim Campo2 As String = Campo(1)
            Dim Campo3 As String = Campo(2)
            Dim Campo4 As String = Campo(3)

            ' If nothing matches the four parts, the method skips straight to the local step and
            ' still returns True.
            PagamentoPorCaixaBO = PagamentoPorCaixaBP._obter(Campo1, Campo2, Campo3, Campo4)
            If PagamentoPorCaixaBO IsNot Nothing Then
                PagamentoPorCaixaBO.DefinirBDados(PagamentoPorCaixaBP.BDados)
                PagamentoPorCaixaBO._consultar()
                PagamentoPorCaixaBO.IcSincronizando = True
                PagamentoPorCaixaBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela PagamentoPorCaixa", ex.Message, Enumerador.AndamentoProcessamento.Excluindo, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles PagamentoDeDespesa, keyed by three parts in the same way as the
    ''' PagamentoPorLanCcBancaria method.
    ''' </summary>
    Private Function _excluirPagamentoDeDespesaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim PagamentoDeDespesaBP As New PagamentoDeDespesaBP(ServidorBDados, usuarioVO)
            Dim PagamentoDeDespesaBO As New PagamentoDeDespesaBO(PagamentoDeDespesaBP.BDados)
            Dim Campo() = SincronizacaoBO.DsChave.Split(";")
            Dim Campo1 As String = Campo(0)
            Dim Campo2 As String = Campo(1)
            Dim Campo3 As String = Campo(2)

            ' _consultar and _excluir below act on the object returned here, not on the one
            ' constructed earlier.
            PagamentoDeDespesaBO = PagamentoDeDespesaBP._obter(Campo1, Campo2, Campo3)
            If PagamentoDeDespesaBO IsNot Nothing Then
                PagamentoDeDespesaBO.DefinirBDados(PagamentoDeDespesaBP.BDados)
                PagamentoDeDespesaBO._consultar()
                PagamentoDeDespesaBO.IcSincronizando = True
                PagamentoDeDespesaBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela PagamentoDeDespesa", ex.Message, Enumerador.AndamentoProcessamento.Excluindo, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles PagamentoDeConta, keyed by three parts. A missing row is not treated as an error,
    ''' and the result is True.
    ''' </summary>
    Private Function _excluirPagamentoDeContaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim PagamentoDeContaBP As New PagamentoDeContaBP(ServidorBDados, usuarioVO)
            Dim PagamentoDeContaBO As New PagamentoDeContaBO(PagamentoDeContaBP.BDados)
            Dim Campo() = SincronizacaoBO.DsChave.Split(";")
            Dim Campo1 As String = Campo(0)
            Dim Campo2 As String = Campo(1)
            Dim Campo3 As String = Campo(2)

            ' The key parts are read in the order they are stored in DsChave.
            PagamentoDeContaBO = PagamentoDeContaBP._obter(Campo1, Campo2, Campo3)
            If PagamentoDeContaBO IsNot Nothing Then
                PagamentoDeContaBO.DefinirBDados(PagamentoDeContaBP.BDados)
                PagamentoDeContaBO._consultar()
                PagamentoDeContaBO.IcSincronizando = True
                PagamentoDeContaBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela PagamentoDeConta", ex.Message, Enumerador.AndamentoProcessamento.Excluindo, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles Pagamento, keyed by two parts. For example, "10;20" gives Campo1 "10" and Campo2
    ''' "20". "10;20;30" behaves the same way, because the third part is never read. A key without a
    ''' semicolon fails and returns False.
    ''' </summary>
    Private Function _excluirPagamentoServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim PagamentoBP As New PagamentoBP(ServidorBDados, usuarioVO)
            Dim PagamentoBO As New PagamentoBO(PagamentoBP.BDados)
            Dim Campo() = SincronizacaoBO.DsChave.Split(";")
            Dim Campo1 As String = Campo(0)
            Dim Campo2 As String = Campo(1)

            ' Only the first two parts reach _obter.
            PagamentoBO = PagamentoBP._obter(Campo1, Campo2)
            If PagamentoBO IsNot Nothing Then
                PagamentoBO.DefinirBDados(PagamentoBP.BDados)
                PagamentoBO._consultar()
                PagamentoBO.IcSincronizando = True
                PagamentoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Pagamento", ex.Message, Enumerador.AndamentoProcessamento.Excluindo, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles PAFECF, keyed by two parts, using the same steps and result rules as the Pagamento
    ''' method.
    ''' </summary>
    Private Function _excluirPAFECFServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim PAFECFBP As New PAFECFBP(ServidorBDados, usuarioVO)
            Dim PAFECFBO As New PAFECFBO(PAFECFBP.BDados)
            Dim Campo() = SincronizacaoBO.DsChave.Split(";")
            Dim Campo1 As String = Campo(0)
            Dim Campo2 As String = Campo(1)

            PAFECFBO = PAFECFBP._obter(Campo1, Campo2)
            If PAFECFBO IsNot Nothing Then
                PAFECFBO.DefinirBDados(PAFECFBP.BDados)
                PAFECFBO._consultar()
                PAFECFBO.IcSincronizando = True
                ' The delete runs only after the record has been loaded and flagged.
                PAFECFBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela PAFECF", ex.Message, Enumerador.AndamentoProcessamento.Excluindo, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles ObservacaoInventarioEstoque, keyed by three parts. The error label in the Catch
    ''' names this table, so a failure can be traced to it in the progress output.
    ''' </summary>
    Private Function _excluirObservacaoInventarioEstoqueServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ObservacaoInventarioEstoqueBP As New ObservacaoInventarioEstoqueBP(ServidorBDados, usuarioVO)
            Dim ObservacaoInventarioEstoqueBO As New ObservacaoInventarioEstoqueBO(ObservacaoInventarioEstoqueBP.BDados)
            Dim Campo() = SincronizacaoBO.DsChave.Split(";")
            Dim Campo1 As String = Campo(0)
            Dim Campo2 As String = Campo(1)
            Dim Campo3 As String = Campo(2)

            ' The lookup uses the BP that was built on ServidorBDados, so the search is made on
            ' the server.
            ObservacaoInventarioEstoqueBO = ObservacaoInventarioEstoqueBP._obter(Campo1, Campo2, Campo3)
            If ObservacaoInventarioEstoqueBO IsNot Nothing Then
                ObservacaoInventarioEstoqueBO.DefinirBDados(ObservacaoInventarioEstoqueBP.BDados)
                ObservacaoInventarioEstoqueBO._consultar()
                ObservacaoInventarioEstoqueBO.IcSincronizando = True
                ObservacaoInventarioEstoqueBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ObservacaoInventarioEstoque", ex.Message, Enumerador.AndamentoProcessamento.Excluindo, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles NotaSaida, keyed by three parts, using the same sequence as the methods above.
    ''' </summary>
    Private Function _excluirNotaSaidaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim NotaSaidaBP As New NotaSaidaBP(ServidorBDados, usuarioVO)
            Dim NotaSaidaBO As New NotaSaidaBO(NotaSaidaBP.BDados)
            Dim Campo() = SincronizacaoBO.DsChave.Split(";")
            Dim Campo1 As String = Campo(0)
            Dim Campo2 As String = Campo(1)
            Dim Campo3 As String = Campo(2)

            NotaSaidaBO = NotaSaidaBP._obter(Campo1, Campo2, Campo3)
            If NotaSaidaBO IsNot Nothing Then
                NotaSaidaBO.DefinirBDados(NotaSaidaBP.BDados)
                NotaSaidaBO._consultar()
                NotaSaidaBO.IcSincronizando = True
                NotaSaidaBO._excluir()
            End If
            ' The same IdSincronizacao is passed on whether the row was deleted or not found.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NotaSaida", ex.Message, Enumerador.AndamentoProcessamento.Excluindo, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles NotaEntrada, keyed by four parts, where NotaSaida uses three. Feeding it a
    ''' three-part key fails at Campo(3) and returns False.
    ''' </summary>
    Private Function _excluirNotaEntradaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim NotaEntradaBP As New NotaEntradaBP(ServidorBDados, usuarioVO)
            Dim NotaEntradaBO As New NotaEntradaBO(NotaEntradaBP.BDados)
            Dim Campo() = SincronizacaoBO.DsChave.Split(";")
            Dim Campo1 As String = Campo(0)
            Dim Campo2 As String = Campo(1)
            Dim Campo3 As String = Campo(2)
            Dim Campo4 As String = Campo(3)

            ' All four parts are passed to _obter in key order.
            NotaEntradaBO = NotaEntradaBP._obter(Campo1, Campo2, Campo3, Campo4)
            If NotaEntradaBO IsNot Nothing Then
                NotaEntradaBO.DefinirBDados(NotaEntradaBP.BDados)
                NotaEntradaBO._consultar()
                NotaEntradaBO.IcSincronizando = True
                NotaEntradaBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NotaEntrada", ex.Message, Enumerador.AndamentoProcessamento.Excluindo, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles NfeMDFe, keyed by three parts.
    ''' </summary>
    Private Function _excluirNfeMDFeServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim NfeMDFeBP As New NfeMDFeBP(ServidorBDados, usuarioVO)
            Dim NfeMDFeBO As New NfeMDFeBO(NfeMDFeBP.BDados)
            Dim Campo() = SincronizacaoBO.DsChave.Split(";")
            Dim Campo1 As String = Campo(0)
            Dim Campo2 As String = Campo(1)
            Dim Campo3 As String = Campo(2)

            NfeMDFeBO = NfeMDFeBP._obter(Campo1, Campo2, Campo3)
            If NfeMDFeBO IsNot Nothing Then
                NfeMDFeBO.DefinirBDados(NfeMDFeBP.BDados)
                NfeMDFeBO._consultar()
                NfeMDFeBO.IcSincronizando = True
                NfeMDFeBO._excluir()
            End If
            ' This step is reached only after the lookup, and the delete if a row was found, have
            ' completed without an exception.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NfeMDFe", ex.Message, Enumerador.AndamentoProcessamento.Excluindo, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles NFeCTe, keyed by five parts like PagamentoPorCNAB240. "a;b;c;d" has only four parts,
    ''' so it fails at Campo(4) and returns False.
    ''' </summary>
    Private Function _excluirNFeCTeServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim NFeCTeBP As New NFeCTeBP(ServidorBDados, usuarioVO)
            Dim NFeCTeBO As New NFeCTeBO(NFeCTeBP.BDados)
            Dim Campo() = SincronizacaoBO.DsChave.Split(";")
            Dim Campo1 As String = Campo(0)
            Dim Campo2 As String = Campo(1)
            Dim Campo3 As String = Campo(2)
            Dim Campo4 As String = Campo(3)
            Dim Campo5 As String = Campo(4)

            ' All five parts are passed to _obter in the order they appear in DsChave.
            NFeCTeBO = NFeCTeBP._obter(Campo1, Campo2, Campo3, Campo4, Campo5)
            If NFeCTeBO IsNot Nothing Then
                NFeCTeBO.DefinirBDados(NFeCTeBP.BDados)
                NFeCTeBO._consultar()
                NFeCTeBO.IcSincronizando = True
                NFeCTeBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The event and log entry are the only trace of a failure, and the caller sees False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NFeCTe", ex.Message, Enumerador.AndamentoProcessamento.Excluindo, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

End Class
