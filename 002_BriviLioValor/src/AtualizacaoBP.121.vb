' Deletes on the server database the records named by synchronization entries, then removes each
' matching entry from the local database. Each server delete method splits the entry's DsChave on
' semicolons into key parts, loads the record through its BP on ServidorBDados, rebinds and
' re-reads it, sets IcSincronizando and calls _excluir, and only then calls
' _excluirSincronizacaoLocal with the entry's IdSincronizacao. ServidorBDados, LocalBDados and
' usuarioVO are shared by every method here. A failed server delete raises Andamento with the Erro
' status, writes the exception to the "Sincronizacao" text log and returns False. The single-entry
' helpers and the old-log purges report failure only through their return value or not at all.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Extensao
Imports BriviLio.Valor.DFe

Partial Public Class AtualizacaoBP


#Region "Variaveis"

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Signature of the progress event. The delete methods pass the processed count as NoAndamento,
    ''' the total as QtRegistro, and Ex.Message as DsErro when NoStatus is Erro.
    ''' </summary>
    Public Delegate Sub AndamentoEventHandler(ByVal NoAndamento As Integer, ByVal DsAndamento As String, ByVal DsErro As String, ByVal NoStatus As BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento, ByVal QtRegistro As Integer)
    ''' <summary>
    ''' The five delegates from here on each carry only a description text, one per kind of step:
    ''' sending, generic, local delete, server delete and receiving.
    ''' </summary>
    Public Delegate Sub AndamentoRegistroEnviarEventHandler(ByVal DsAndamento As String)
    Public Delegate Sub AndamentoRegistroEventHandler(ByVal DsAndamento As String)
    Public Delegate Sub AndamentoRegistroExcluirLocalEventHandler(ByVal DsAndamento As String)
    Public Delegate Sub AndamentoRegistroExcluirServidorEventHandler(ByVal DsAndamento As String)
    Public Delegate Sub AndamentoRegistroReceberEventHandler(ByVal DsAndamento As String)

#End Region

#Region "Propriedades"

#End Region

#Region "Metodos"

#Region "Exclusao"

#Region "Exclusao Servidor"

    ''' <summary>
    ''' DsChave holds IdEmpresa;IdAcumuloFidelidadeAdministradora;NuItemDaNota;CodigoAdministradora.
    ''' For example "1;25;3;7" gives the four parts "1", "25", "3" and "7", passed as strings to
    ''' _obter. If no record is found, the server step is skipped, but the local entry is still
    ''' deleted and True is returned. A key with fewer than four parts throws inside the Try, so it
    ''' is reported as an error and the local entry is kept.
    ''' </summary>
    Private Function _excluirAcumuloFidelidadeAdministradoraNotaSaidaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim AcumuloFidelidadeAdministradoraNotaSaidaBP As New AcumuloFidelidadeAdministradoraNotaSaidaBP(ServidorBDados, usuarioVO)
            Dim AcumuloFidelidadeAdministradoraNotaSaidaBO As New AcumuloFidelidadeAdministradoraNotaSaidaBO(AcumuloFidelidadeAdministradoraNotaSaidaBP.BDados)

            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = Chave(0)
            Dim IdAcumuloFidelidadeAdministradora As String = Chave(1)
            Dim NuItemDaNota As String = Chave(2)
            Dim CodigoAdministradora As String = Chave(3)

            AcumuloFidelidadeAdministradoraNotaSaidaBO = AcumuloFidelidadeAdministradoraNotaSaidaBP._obter(IdEmpresa, IdAcumuloFidelidadeAdministradora, NuItemDaNota, CodigoAdministradora)

            If AcumuloFidelidadeAdministradoraNotaSaidaBO IsNot Nothing Then
                ' Binds the loaded object to the BP's server connection, so the re-read and the
                ' delete below run on ServidorBDados.
                AcumuloFidelidadeAdministradoraNotaSaidaBO.DefinirBDados(AcumuloFidelidadeAdministradoraNotaSaidaBP.BDados)
                AcumuloFidelidadeAdministradoraNotaSaidaBO._consultar()
                ' Set after the re-read and before _excluir, so the delete call sees the flag on
                ' this object.
                AcumuloFidelidadeAdministradoraNotaSaidaBO.IcSincronizando = True
                AcumuloFidelidadeAdministradoraNotaSaidaBO._excluir()
            End If

            ' Reached only when the server delete did not throw, so a failed delete leaves the
            ' local entry in place. The helper returns False on its own failure, but that result
            ' is ignored here and the method still returns True.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception

            ' QtRegistroProcessado and QtTotalDeRegistro are only forwarded to the event. Nothing
            ' here changes them.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela AcumuloFidelidadeAdministradoraNotaSaida", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' The key has five parts:
    ''' IdEmpresa;IdAcumuloFidelidadeAdministradora;DtOperacao;NuCupom;CodigoAdministradora.
    ''' DtOperacao stays the raw text from the key and is handed to _obter unparsed, so its format
    ''' must match what _obter expects. The flow, the missing-record case and the error handling
    ''' match the note-item variant above.
    ''' </summary>
    Private Function _excluirAcumuloFidelidadeAdministradoraCupomFiscalServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim AcumuloFidelidadeAdministradoraCupomFiscalBP As New AcumuloFidelidadeAdministradoraCupomFiscalBP(ServidorBDados, usuarioVO)
            Dim AcumuloFidelidadeAdministradoraCupomFiscalBO As New AcumuloFidelidadeAdministradoraCupomFiscalBO(AcumuloFidelidadeAdministradoraCupomFiscalBP.BDados)

            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = Chave(0)
            Dim IdAcumuloFidelidadeAdministradora As String = Chave(1)
            Dim DtOperacao As String = Chave(2)
            Dim NuCupom As String = Chave(3)
            Dim CodigoAdministradora As String = Chave(4)

            AcumuloFidelidadeAdministradoraCupomFiscalBO = AcumuloFidelidadeAdministradoraCupomFiscalBP._obter(IdEmpresa, IdAcumuloFidelidadeAdministradora, DtOperacao, NuCupom, CodigoAdministradora)

            If AcumuloFidelidadeAdministradoraCupomFiscalBO IsNot Nothing Then
                AcumuloFidelidadeAdministradoraCupomFiscalBO.DefinirBDados(AcumuloFidelidadeAdministradoraCupomFiscalBP.BDados)
                AcumuloFidelidadeAdministradoraCupomFiscalBO._consultar()
                AcumuloFidelidadeAdministradoraCupomFiscalBO.IcSincronizando = True
                AcumuloFidelidadeAdministradoraCupomFiscalBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela AcumuloFidelidadeAdministradoraCupomFiscal", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Three-part key: IdEmpresa;IdAcumuloFidelidadeAdministradora;CodigoAdministradora. Any extra
    ''' parts are ignored. Fewer parts throw inside the Try and are reported as an error.
    ''' </summary>
    Private Function _excluirAcumuloFidelidadeAdministradoraAbastecimentoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim AcumuloFidelidadeAdministradoraAbastecimentoBP As New AcumuloFidelidadeAdministradoraAbastecimentoBP(ServidorBDados, usuarioVO)
            Dim AcumuloFidelidadeAdministradoraAbastecimentoBO As New AcumuloFidelidadeAdministradoraAbastecimentoBO(AcumuloFidelidadeAdministradoraAbastecimentoBP.BDados)

            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = Chave(0)
            Dim IdAcumuloFidelidadeAdministradora As String = Chave(1)
            Dim CodigoAdministradora As String = Chave(2)

            AcumuloFidelidadeAdministradoraAbastecimentoBO = AcumuloFidelidadeAdministradoraAbastecimentoBP._obter(IdEmpresa, IdAcumuloFidelidadeAdministradora, CodigoAdministradora)

            If AcumuloFidelidadeAdministradoraAbastecimentoBO IsNot Nothing Then
                AcumuloFidelidadeAdministradoraAbastecimentoBO.DefinirBDados(AcumuloFidelidadeAdministradoraAbastecimentoBP.BDados)
                AcumuloFidelidadeAdministradoraAbastecimentoBO._consultar()
                AcumuloFidelidadeAdministradoraAbastecimentoBO.IcSincronizando = True
                AcumuloFidelidadeAdministradoraAbastecimentoBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela AcumuloFidelidadeAdministradoraAbastecimento", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes the header record, keyed by IdEmpresa;IdAcumuloFidelidadeAdministradora. This method
    ''' does nothing itself to the note, coupon or fueling item rows handled by the methods above.
    ''' Any effect on them is up to _excluir.
    ''' </summary>
    Private Function _excluirAcumuloFidelidadeAdministradoraServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim AcumuloFidelidadeAdministradoraBP As New AcumuloFidelidadeAdministradoraBP(ServidorBDados, usuarioVO)
            Dim AcumuloFidelidadeAdministradoraBO As New AcumuloFidelidadeAdministradoraBO(AcumuloFidelidadeAdministradoraBP.BDados)

            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = Chave(0)
            Dim IdAcumuloFidelidadeAdministradora As String = Chave(1)

            AcumuloFidelidadeAdministradoraBO = AcumuloFidelidadeAdministradoraBP._obter(IdEmpresa, IdAcumuloFidelidadeAdministradora)

            If AcumuloFidelidadeAdministradoraBO IsNot Nothing Then
                AcumuloFidelidadeAdministradoraBO.DefinirBDados(AcumuloFidelidadeAdministradoraBP.BDados)
                AcumuloFidelidadeAdministradoraBO._consultar()
                AcumuloFidelidadeAdministradoraBO.IcSincronizando = True
                AcumuloFidelidadeAdministradoraBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela AcumuloFidelidadeAdministradora", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Two-part key, IdEmpresa;IdAcertoAbastecimento. It follows the same load, rebind, re-read,
    ''' flag, delete, then clear-local-entry order as the other server deletes.
    ''' </summary>
    Private Function _excluirAcertoAbastecimentoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim AcertoAbastecimentoBP As New AcertoAbastecimentoBP(ServidorBDados, usuarioVO)
            Dim AcertoAbastecimentoBO As New AcertoAbastecimentoBO(AcertoAbastecimentoBP.BDados)

            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = Chave(0)
            Dim IdAcertoAbastecimento As String = Chave(1)

            AcertoAbastecimentoBO = AcertoAbastecimentoBP._obter(IdEmpresa, IdAcertoAbastecimento)

            If AcertoAbastecimentoBO IsNot Nothing Then
                AcertoAbastecimentoBO.DefinirBDados(AcertoAbastecimentoBP.BDados)
                AcertoAbastecimentoBO._consultar()
                AcertoAbastecimentoBO.IcSincronizando = True
                AcertoAbastecimentoBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela AcertoAbastecimento", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Two-part key, IdEmpresa;IdAbastecimento. A record already gone from the server still counts
    ''' as success, and the local entry is removed.
    ''' </summary>
    Private Function _excluirAbastecimentoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim AbastecimentoBP As New AbastecimentoBP(ServidorBDados, usuarioVO)
            Dim AbastecimentoBO As New AbastecimentoBO(AbastecimentoBP.BDados)

            Dim Chave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = Chave(0)
            Dim IdAbastecimento As String = Chave(1)

            AbastecimentoBO = AbastecimentoBP._obter(IdEmpresa, IdAbastecimento)

            If AbastecimentoBO IsNot Nothing Then
                AbastecimentoBO.DefinirBDados(AbastecimentoBP.BDados)
                AbastecimentoBO._consultar()
                AbastecimentoBO.IcSincronizando = True
                AbastecimentoBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Abastecimento", Ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes one synchronization entry from LocalBDados by its id. It sets the id, re-reads the
    ''' entry with _consultar, sets IcSincronizando and deletes. Any exception yields False, with no
    ''' Andamento event and no text log, unlike the server delete methods.
    ''' </summary>
    Private Function _excluirSincronizacaoLocal(ByVal IdSincronizacao As Integer) As Boolean

        Try

            Dim SincronizacaoBP As New SincronizacaoBP(Me.LocalBDados, usuarioVO)
            Dim SincronizacaoBO As New SincronizacaoBO(Me.LocalBDados)
            SincronizacaoBO.IdSincronizacao = IdSincronizacao
            SincronizacaoBO._consultar()
            SincronizacaoBO.IcSincronizando = True
            SincronizacaoBO._excluir()

            Return True

        Catch Ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Server-side counterpart of the method above. It builds the entry on ServidorBDados and
    ''' follows the same id, re-read, flag, delete steps. Any failure is reported only as False.
    ''' </summary>
    Private Function _excluirSincronizacaoServidor(ByVal IdSincronizacao As Integer) As Boolean

        Try

            Dim SincronizacaoBP As New SincronizacaoBP(Me.ServidorBDados, usuarioVO)
            Dim SincronizacaoBO As New SincronizacaoBO(Me.ServidorBDados)
            SincronizacaoBO.IdSincronizacao = IdSincronizacao
            SincronizacaoBO._consultar()
            SincronizacaoBO.IcSincronizando = True
            SincronizacaoBO._excluir()

            Return True

        Catch Ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Purges old rows from the local synchronization log. Which rows count as old is decided by
    ''' LogSincronizacaoBP.ExcluirLogSincronizacaoAntigos. Every exception is discarded, so a failed
    ''' purge neither stops the caller nor shows up anywhere.
    ''' </summary>
    Private Sub _excluirLogSincronizacaoLocalAntigo()

        Try

            Dim LogSincronizacaoBP As New LogSincronizacaoBP(LocalBDados, usuarioVO)

            LogSincronizacaoBP.ExcluirLogSincronizacaoAntigos()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same purge run against ServidorBDados. Errors are discarded in the same way, so the local
    ''' and server purges succeed or fail independently.
    ''' </summary>
    Private Sub _excluirLogSincronizacaoServidorAntigo()

        Try

            Dim LogSincronizacaoBP As New LogSincronizacaoBP(ServidorBDados, usuarioVO)

            LogSincronizacaoBP.ExcluirLogSincronizacaoAntigos()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Deletes one integration entry from LocalBDados. It sets IdIntegracao, re-reads with
    ''' _consultar, then sets IcSincronizando before _excluir. It returns True on success and False
    ''' on any exception, without logging.
    ''' </summary>
    Private Function _excluirIntegracaoLocal(ByVal IdIntegracao As Integer) As Boolean

        Try

            Dim IntegracaoBP As New IntegracaoBP(LocalBDados, usuarioVO)
            Dim IntegracaoBO As New IntegracaoBO(LocalBDados)

            IntegracaoBO.IdIntegracao = IdIntegracao

            IntegracaoBO._consultar()

            IntegracaoBO.IcSincronizando = True
            IntegracaoBO._excluir()

            Return True

        Catch Ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes one fidelity-administrator synchronization entry from LocalBDados by
    ''' IdSincronizacaoAdministradoraFidelidade, in the same re-read, flag, delete order. Failure is
    ''' reported only as False.
    ''' </summary>
    Private Function _excluirSincronizacaoAdministradoraFidelidadeLocal(ByVal IdSincronizacaoAdministradoraFidelidade As Integer) As Boolean

        Try

            Dim SincronizacaoAdministradoraFidelidadeBP As New SincronizacaoAdministradoraFidelidadeBP(LocalBDados, usuarioVO)
            Dim SincronizacaoAdministradoraFidelidadeBO As New SincronizacaoAdministradoraFidelidadeBO(LocalBDados)
            SincronizacaoAdministradoraFidelidadeBO.IdSincronizacaoAdministradoraFidelidade = IdSincronizacaoAdministradoraFidelidade
            SincronizacaoAdministradoraFidelidadeBO._consultar()
            SincronizacaoAdministradoraFidelidadeBO.IcSincronizando = True
            SincronizacaoAdministradoraFidelidadeBO._excluir()

            Return True

        Catch Ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Server-side counterpart of the local fidelity entry delete, working on ServidorBDados.
    ''' Failure is reported only as False.
    ''' </summary>
    Private Function _excluirSincronizacaoAdministradoraFidelidadeServidor(ByVal IdSincronizacaoAdministradoraFidelidade As Integer) As Boolean

        Try

            Dim SincronizacaoAdministradoraFidelidadeBP As New SincronizacaoAdministradoraFidelidadeBP(ServidorBDados, usuarioVO)
            Dim SincronizacaoAdministradoraFidelidadeBO As New SincronizacaoAdministradoraFidelidadeBO(ServidorBDados)
            SincronizacaoAdministradoraFidelidadeBO.IdSincronizacaoAdministradoraFidelidade = IdSincronizacaoAdministradoraFidelidade
            SincronizacaoAdministradoraFidelidadeBO._consultar()
            SincronizacaoAdministradoraFidelidadeBO.IcSincronizando = True
            SincronizacaoAdministradoraFidelidadeBO._excluir()

            Return True

        Catch Ex As Exception

            Return False

        End Try

    End Function

#End Region

#End Region

#End Region

#Region "Funcoes"

#End Region

End Class
