Imports System.Data.Common
Imports AR = ativo.Relatorio
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Biblioteca
Imports BriviLio.Valor.Comum.Enumerador
Imports DFe.Classes
Imports DFe.Classes.Entidades
Imports DFe.Classes.Flags
Imports Newtonsoft
Imports Newtonsoft.Json

Partial Public Class AtualizacaoBP

#Region "Sincronizacao"

#Region "Envio"

#Region "Envio Cadastros"

    ''' <summary>
    ''' Envia a versão modificada para o servidor do BO salvo localmente
    ''' </summary>
    ''' <param name="SincronizacaoBO">Objeto BO da sincronização contendo em método DsChave.</param>
    ''' <param name="QtTotalDeRegistro">Total de registros que serão analisados AndamentoEvent</param>
    ''' <param name="QtRegistroProcessado">Total de registros analisados AndamentoEvent</param>
    Private Function _enviarCartaoFidelidade( _
            ByVal SincronizacaoBO As SincronizacaoBO, _
            ByVal QtTotalDeRegistro As Integer, _
            ByVal QtRegistroProcessado As Integer _
        ) As Boolean

        Dim CartaoFidelidadeBO As CartaoFidelidadeBO = Nothing

        Try

            'Local
            Dim CartaoFidelidadeLocalBP = New CartaoFidelidadeBP(Me.LocalBDados, Me.usuarioVO)

            'Servidor
            Dim CartaoFidelidadeServidorBP = New CartaoFidelidadeBP(Me.ServidorBDados, Me.usuarioVO)
            CartaoFidelidadeBO = New CartaoFidelidadeBO(CartaoFidelidadeServidorBP.BDados)

            ' DsChave holds the record key as semicolon-separated fields in a fixed order that
            ' differs per table. Here only the first field, the card number, is used. A key with
            ' no ';' comes back whole as element 0, so a single-field key needs no separator.
            Dim ArrChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim NrRecebido As String = ArrChave(0)

            ' The record is always read from the local database. The object built just above is
            ' replaced here, so the server copy is never consulted before sending.
            CartaoFidelidadeBO = CartaoFidelidadeLocalBP._obter(NrRecebido)

            ' Nothing means the record is no longer in the local database. Nothing is sent, yet
            ' the sync entry below is still deleted, so the entry is consumed either way.
            If CartaoFidelidadeBO IsNot Nothing Then

                ' Set before the save so the flag is already on the object when _salvar runs
                ' against the server.
                CartaoFidelidadeBO.IcSincronizando = True
                ' Points the locally read object at the server connection. This must come after
                ' _obter and before _salvar, or the save would write back to the local database
                ' instead.
                CartaoFidelidadeBO.DefinirBDados(CartaoFidelidadeServidorBP.BDados)
                ' If the save throws, the sync entry is kept and the record is tried again on a
                ' later run. If the save succeeds but deleting the entry then throws, the same
                ' record is saved to the server again next time.
                CartaoFidelidadeBO._salvar()

            End If

            'Excluir sincronização local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            ' Reached only when the read, the save and the deletion of the sync entry all finished
            ' without an exception.
            Return True

        Catch ex As Exception

            ' The processed count is passed on as received. This method never advances it, so the
            ' caller owns the counter.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CartaoFidelidade", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            ' Every failure is written to the text log, including the connection failures that are
            ' rethrown below.
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            'É um erro de conexao que nao encontrou o banco de dados
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' Connection loss is recognised only by message text, either a closed connection
                ' or a connection cancelled by the remote host, in the wording shown. A message
                ' with any other wording or language falls through to Return False. Rethrowing
                ' lets the caller stop the whole send, since every remaining record would fail the
                ' same way.
                Throw ex

            End If

            ' Any other failure only skips this record and keeps its sync entry for a later run,
            ' so the caller can go on with the next entry. This includes a key with too few
            ' fields, where reading ArrChave throws IndexOutOfRangeException.
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Envia a versão modificada para o servidor do BO salvo localmente
    ''' </summary>
    ''' <param name="SincronizacaoBO">Objeto BO da sincronização contendo em método DsChave.</param>
    ''' <param name="QtTotalDeRegistro">Total de registros que serão analisados AndamentoEvent</param>
    ''' <param name="QtRegistroProcessado">Total de registros analisados AndamentoEvent</param>
    Private Function _enviarCartaoRfId( _
            ByVal SincronizacaoBO As SincronizacaoBO, _
            ByVal QtTotalDeRegistro As Integer, _
            ByVal QtRegistroProcessado As Integer _
        ) As Boolean

        Dim CartaoRfIdBO As CartaoRfIdBO = Nothing

        Try

            'Local
            Dim CartaoRfIdLocalBP = New CartaoRfIdBP(Me.LocalBDados, Me.usuarioVO)

            'Servidor
            Dim CartaoRfIdServidorBP = New CartaoRfIdBP(Me.ServidorBDados, Me.usuarioVO)
            CartaoRfIdBO = New CartaoRfIdBO(CartaoRfIdServidorBP.BDados)

            Dim ArrChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim NrRecebido As String = ArrChave(0)
            ' For this table the card number comes first and the company second. For example,
            ' "123;1" gives NrRecebido "123" and idEmpresa "1". A key with only one field throws
            ' here and the sync entry is kept.
            Dim idEmpresa As String = ArrChave(1)

            CartaoRfIdBO = CartaoRfIdLocalBP._obter(NrRecebido, idEmpresa)

            ' As with loyalty cards, a record missing locally still has its sync entry cleared
            ' below.
            If CartaoRfIdBO IsNot Nothing Then

                CartaoRfIdBO.IcSincronizando = True
                CartaoRfIdBO.DefinirBDados(CartaoRfIdServidorBP.BDados)
                CartaoRfIdBO._salvar()

            End If

            'Excluir sincronização local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CartaoRfId", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            'É um erro de conexao que nao encontrou o banco de dados
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' Same rule as the other sends: only the two connection messages stop the caller;
                ' everything else returns False.
                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Envia a versão modificada para o servidor do BO salvo localmente
    ''' </summary>
    ''' <param name="SincronizacaoBO">Objeto BO da sincronização contendo em método DsChave.</param>
    ''' <param name="QtTotalDeRegistro">Total de registros que serão analisados AndamentoEvent</param>
    ''' <param name="QtRegistroProcessado">Total de registros analisados AndamentoEvent</param>
    Private Function _enviarCarteiraBoleto( _
            ByVal SincronizacaoBO As SincronizacaoBO, _
            ByVal QtTotalDeRegistro As Integer, _
            ByVal QtRegistroProcessado As Integer _
        ) As Boolean

        Dim CarteiraBoletoBO As CarteiraBoletoBO = Nothing

        Try

            'Local
            Dim CarteiraBoletoLocalBP = New CarteiraBoletoBP(Me.LocalBDados, Me.usuarioVO)

            'Servidor
            Dim CarteiraBoletoServidorBP = New CarteiraBoletoBP(Me.ServidorBDados, Me.usuarioVO)
            CarteiraBoletoBO = New CarteiraBoletoBO(CarteiraBoletoServidorBP.BDados)

            ' Five fields in this order: company, bank, branch, current account, portfolio. For
            ' example, "1;10;200;3000;7" gives idEmpresa "1", idBanco "10", nrAgencia "200",
            ' nrContaCorrente "3000" and idCarteiraBoleto "7". All stay strings and go to _obter
            ' in the same order.
            Dim ArrChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim idEmpresa As String = ArrChave(0)
            Dim idBanco As String = ArrChave(1)
            Dim nrAgencia As String = ArrChave(2)
            Dim nrContaCorrente As String = ArrChave(3)
            Dim idCarteiraBoleto As String = ArrChave(4)

            ' Fewer than five fields throws before this lookup, so the record is skipped and its
            ' sync entry kept.
            CarteiraBoletoBO = CarteiraBoletoLocalBP._obter(idEmpresa, idBanco, nrAgencia, nrContaCorrente, idCarteiraBoleto)

            If CarteiraBoletoBO IsNot Nothing Then

                CarteiraBoletoBO.IcSincronizando = True
                CarteiraBoletoBO.DefinirBDados(CarteiraBoletoServidorBP.BDados)
                CarteiraBoletoBO._salvar()

            End If

            'Excluir sincronização local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CarteiraBoleto", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            'É um erro de conexao que nao encontrou o banco de dados
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Envia a versão modificada para o servidor do BO salvo localmente
    ''' </summary>
    ''' <param name="SincronizacaoBO">Objeto BO da sincronização contendo em método DsChave.</param>
    ''' <param name="QtTotalDeRegistro">Total de registros que serão analisados AndamentoEvent</param>
    ''' <param name="QtRegistroProcessado">Total de registros analisados AndamentoEvent</param>
    Private Function _enviarCentroDeCustoCliente( _
            ByVal SincronizacaoBO As SincronizacaoBO, _
            ByVal QtTotalDeRegistro As Integer, _
            ByVal QtRegistroProcessado As Integer _
        ) As Boolean

        Dim CentroDeCustoClienteBO As CentroDeCustoClienteBO = Nothing

        Try

            'Local
            Dim CentroDeCustoClienteLocalBP = New CentroDeCustoClienteBP(Me.LocalBDados, Me.usuarioVO)

            'Servidor
            Dim CentroDeCustoClienteServidorBP = New CentroDeCustoClienteBP(Me.ServidorBDados, Me.usuarioVO)
            CentroDeCustoClienteBO = New CentroDeCustoClienteBO(CentroDeCustoClienteServidorBP.BDados)

            ' Three fields: company, cost centre, person. They are passed to _obter in that same
            ' order.
            Dim ArrChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim idEmpresa As String = ArrChave(0)
            Dim idCentroDeCustoCliente As String = ArrChave(1)
            Dim idPessoa As String = ArrChave(2)

            ' A record missing locally still clears its sync entry, as in the other sends.
            CentroDeCustoClienteBO = CentroDeCustoClienteLocalBP._obter(idEmpresa, idCentroDeCustoCliente, idPessoa)

            If CentroDeCustoClienteBO IsNot Nothing Then

                CentroDeCustoClienteBO.IcSincronizando = True
                CentroDeCustoClienteBO.DefinirBDados(CentroDeCustoClienteServidorBP.BDados)
                CentroDeCustoClienteBO._salvar()

            End If

            'Excluir sincronização local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CentroDeCustoCliente", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            'É um erro de conexao que nao encontrou o banco de dados
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Envia a versão modificada para o servidor do BO salvo localmente
    ''' </summary>
    ''' <param name="SincronizacaoBO">Objeto BO da sincronização contendo em método DsChave.</param>
    ''' <param name="QtTotalDeRegistro">Total de registros que serão analisados AndamentoEvent</param>
    ''' <param name="QtRegistroProcessado">Total de registros analisados AndamentoEvent</param>
    Private Function _enviarCentroDeResultado( _
            ByVal SincronizacaoBO As SincronizacaoBO, _
            ByVal QtTotalDeRegistro As Integer, _
            ByVal QtRegistroProcessado As Integer _
        ) As Boolean

        Dim CentroDeResultadoBO As CentroDeResultadoBO = Nothing

        Try

            'Local
            Dim CentroDeResultadoLocalBP = New CentroDeResultadoBP(Me.LocalBDados, Me.usuarioVO)

            'Servidor
            Dim CentroDeResultadoServidorBP = New CentroDeResultadoBP(Me.ServidorBDados, Me.usuarioVO)
            CentroDeResultadoBO = New CentroDeResultadoBO(CentroDeResultadoServidorBP.BDados)

            Dim ArrChave As String() = SincronizacaoBO.DsChave.Split(";")
            ' Company first, then result centre.
            Dim idEmpresa As String = ArrChave(0)
            Dim idCentroDeResultado As String = ArrChave(1)

            CentroDeResultadoBO = CentroDeResultadoLocalBP._obter(idEmpresa, idCentroDeResultado)

            If CentroDeResultadoBO IsNot Nothing Then

                CentroDeResultadoBO.IcSincronizando = True
                CentroDeResultadoBO.DefinirBDados(CentroDeResultadoServidorBP.BDados)
                CentroDeResultadoBO._salvar()

            End If

            'Excluir sincronização local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CentroDeResultado", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            'É um erro de conexao que nao encontrou o banco de dados
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Envia a versão modificada para o servidor do BO salvo localmente
    ''' </summary>
    ''' <param name="SincronizacaoBO">Objeto BO da sincronização contendo em método DsChave.</param>
    ''' <param name="QtTotalDeRegistro">Total de registros que serão analisados AndamentoEvent</param>
    ''' <param name="QtRegistroProcessado">Total de registros analisados AndamentoEvent</param>
    Private Function _enviarCEP( _
            ByVal SincronizacaoBO As SincronizacaoBO, _
            ByVal QtTotalDeRegistro As Integer, _
            ByVal QtRegistroProcessado As Integer _
        ) As Boolean

        Dim CEPBO As CEPBO = Nothing

        Try

            'Local
            Dim CEPLocalBP = New CEPBP(Me.LocalBDados, Me.usuarioVO)

            'Servidor
            Dim CEPServidorBP = New CEPBP(Me.ServidorBDados, Me.usuarioVO)
            CEPBO = New CEPBO(CEPServidorBP.BDados)

            Dim ArrChave As String() = SincronizacaoBO.DsChave.Split(";")
            ' A single field. The postal code is looked up exactly as stored in the key, with no
            ' formatting or padding here.
            Dim NrCEP As String = ArrChave(0)

            CEPBO = CEPLocalBP._obter(NrCEP)

            If CEPBO IsNot Nothing Then

                CEPBO.IcSincronizando = True
                CEPBO.DefinirBDados(CEPServidorBP.BDados)
                CEPBO._salvar()

            End If

            'Excluir sincronização local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CEP", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            'É um erro de conexao que nao encontrou o banco de dados
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Envia a versão modificada para o servidor do BO salvo localmente
    ''' </summary>
    ''' <param name="SincronizacaoBO">Objeto BO da sincronização contendo em método DsChave.</param>
    ''' <param name="QtTotalDeRegistro">Total de registros que serão analisados AndamentoEvent</param>
    ''' <param name="QtRegistroProcessado">Total de registros analisados AndamentoEvent</param>
    Private Function _enviarCertificado( _
            ByVal SincronizacaoBO As SincronizacaoBO, _
            ByVal QtTotalDeRegistro As Integer, _
            ByVal QtRegistroProcessado As Integer _
        ) As Boolean

        Dim CertificadoBO As CertificadoBO = Nothing

        Try

            'Local
            Dim CertificadoLocalBP = New CertificadoBP(Me.LocalBDados, Me.usuarioVO)

            'Servidor
            Dim CertificadoServidorBP = New CertificadoBP(Me.ServidorBDados, Me.usuarioVO)
            CertificadoBO = New CertificadoBO(CertificadoServidorBP.BDados)

            Dim ArrChave As String() = SincronizacaoBO.DsChave.Split(";")
            ' The certificate id comes first and the company second, the reverse of most
            ' company-keyed tables here. Swapping them would look up a different record or none.
            Dim IdCertificado As String = ArrChave(0)
            Dim idEmpresa As String = ArrChave(1)

            ' When no local certificate matches, nothing reaches the server, but the sync entry is
            ' still deleted.
            CertificadoBO = CertificadoLocalBP._obter(IdCertificado, idEmpresa)

            If CertificadoBO IsNot Nothing Then

                CertificadoBO.IcSincronizando = True
                CertificadoBO.DefinirBDados(CertificadoServidorBP.BDados)
                CertificadoBO._salvar()

            End If

            'Excluir sincronização local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Certificado", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            'É um erro de conexao que nao encontrou o banco de dados
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Envia a versão modificada para o servidor do BO salvo localmente
    ''' </summary>
    ''' <param name="SincronizacaoBO">Objeto BO da sincronização contendo em método DsChave.</param>
    ''' <param name="QtTotalDeRegistro">Total de registros que serão analisados AndamentoEvent</param>
    ''' <param name="QtRegistroProcessado">Total de registros analisados AndamentoEvent</param>
    Private Function _enviarCEST( _
            ByVal SincronizacaoBO As SincronizacaoBO, _
            ByVal QtTotalDeRegistro As Integer, _
            ByVal QtRegistroProcessado As Integer _
        ) As Boolean

        Dim CESTBO As CESTBO = Nothing

        Try

            'Local
            Dim CESTLocalBP = New CESTBP(Me.LocalBDados, Me.usuarioVO)

            'Servidor
            Dim CESTServidorBP = New CESTBP(Me.ServidorBDados, Me.usuarioVO)
            CESTBO = New CESTBO(CESTServidorBP.BDados)

            Dim ArrChave As String() = SincronizacaoBO.DsChave.Split(";")
            ' A single field holding the CEST code as text.
            Dim CdCEST As String = ArrChave(0)

            CESTBO = CESTLocalBP._obter(CdCEST)

            If CESTBO IsNot Nothing Then

                CESTBO.IcSincronizando = True
                CESTBO.DefinirBDados(CESTServidorBP.BDados)
                CESTBO._salvar()

            End If

            'Excluir sincronização local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CEST", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            'É um erro de conexao que nao encontrou o banco de dados
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Envia a versão modificada para o servidor do BO salvo localmente
    ''' </summary>
    ''' <param name="SincronizacaoBO">Objeto BO da sincronização contendo em método DsChave.</param>
    ''' <param name="QtTotalDeRegistro">Total de registros que serão analisados AndamentoEvent</param>
    ''' <param name="QtRegistroProcessado">Total de registros analisados AndamentoEvent</param>
    Private Function _enviarCFOP( _
            ByVal SincronizacaoBO As SincronizacaoBO, _
            ByVal QtTotalDeRegistro As Integer, _
            ByVal QtRegistroProcessado As Integer _
        ) As Boolean

        Dim CFOPBO As CFOPBO = Nothing

        Try

            'Local
            Dim CFOPLocalBP = New CFOPBP(Me.LocalBDados, Me.usuarioVO)

            'Servidor
            Dim CFOPServidorBP = New CFOPBP(Me.ServidorBDados, Me.usuarioVO)
            CFOPBO = New CFOPBO(CFOPServidorBP.BDados)

            Dim ArrChave As String() = SincronizacaoBO.DsChave.Split(";")
            ' A single field holding the CFOP number as text.
            Dim NrCFOP As String = ArrChave(0)

            CFOPBO = CFOPLocalBP._obter(NrCFOP)

            If CFOPBO IsNot Nothing Then

                CFOPBO.IcSincronizando = True
                CFOPBO.DefinirBDados(CFOPServidorBP.BDados)
                CFOPBO._salvar()

            End If

            'Excluir sincronização local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CFOP", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            'É um erro de conexao que nao encontrou o banco de dados
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Envia a versão modificada para o servidor do BO salvo localmente
    ''' </summary>
    ''' <param name="SincronizacaoBO">Objeto BO da sincronização contendo em método DsChave.</param>
    ''' <param name="QtTotalDeRegistro">Total de registros que serão analisados AndamentoEvent</param>
    ''' <param name="QtRegistroProcessado">Total de registros analisados AndamentoEvent</param>
    Private Function _enviarChaveLiberacao( _
            ByVal SincronizacaoBO As SincronizacaoBO, _
            ByVal QtTotalDeRegistro As Integer, _
            ByVal QtRegistroProcessado As Integer _
        ) As Boolean

        Dim ChaveLiberacaoBO As ChaveLiberacaoBO = Nothing

        Try

            'Local
            Dim ChaveLiberacaoLocalBP = New ChaveLiberacaoBP(Me.LocalBDados, Me.usuarioVO)

            'Servidor
            Dim ChaveLiberacaoServidorBP = New ChaveLiberacaoBP(Me.ServidorBDados, Me.usuarioVO)
            ChaveLiberacaoBO = New ChaveLiberacaoBO(ChaveLiberacaoServidorBP.BDados)

            Dim ArrChave As String() = SincronizacaoBO.DsChave.Split(";")
            ' The release key is only the text before the first ';'. A key containing ';' would be
            ' cut short and looked up with the shortened value.
            Dim ChaveLiberacao As String = ArrChave(0)

            ChaveLiberacaoBO = ChaveLiberacaoLocalBP._obter(ChaveLiberacao)

            If ChaveLiberacaoBO IsNot Nothing Then

                ChaveLiberacaoBO.IcSincronizando = True
                ChaveLiberacaoBO.DefinirBDados(ChaveLiberacaoServidorBP.BDados)
                ChaveLiberacaoBO._salvar()

            End If

            'Excluir sincronização local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ChaveLiberacao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            'É um erro de conexao que nao encontrou o banco de dados
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Envia a versão modificada para o servidor do BO salvo localmente
    ''' </summary>
    ''' <param name="SincronizacaoBO">Objeto BO da sincronização contendo em método DsChave.</param>
    ''' <param name="QtTotalDeRegistro">Total de registros que serão analisados AndamentoEvent</param>
    ''' <param name="QtRegistroProcessado">Total de registros analisados AndamentoEvent</param>
    Private Function _enviarChequeEmDepositoCCBancaria( _
            ByVal SincronizacaoBO As SincronizacaoBO, _
            ByVal QtTotalDeRegistro As Integer, _
            ByVal QtRegistroProcessado As Integer _
        ) As Boolean

        Dim ChequeEmDepositoCCBancariaBO As ChequeEmDepositoCCBancariaBO = Nothing

        Try

            'Local
            Dim ChequeEmDepositoCCBancariaLocalBP = New ChequeEmDepositoCCBancariaBP(Me.LocalBDados, Me.usuarioVO)

            'Servidor
            Dim ChequeEmDepositoCCBancariaServidorBP = New ChequeEmDepositoCCBancariaBP(Me.ServidorBDados, Me.usuarioVO)
            ChequeEmDepositoCCBancariaBO = New ChequeEmDepositoCCBancariaBO(ChequeEmDepositoCCBancariaServidorBP.BDados)

            Dim ArrChave As String() = SincronizacaoBO.DsChave.Split(";")
            ' Three fields: company, cheque id, IdLancamento. All three are needed to find the
            ' local record.
            Dim idEmpresa As String = ArrChave(0)
            Dim IdChequeEmDepositoCCBancaria As String = ArrChave(1)
            Dim IdLancamento As String = ArrChave(2)

            ' With a fourth or later field present, the extras are ignored. With fewer than three
            ' fields, the send fails and the entry stays.
            ChequeEmDepositoCCBancariaBO = ChequeEmDepositoCCBancariaLocalBP._obter(idEmpresa, IdChequeEmDepositoCCBancaria, IdLancamento)

            If ChequeEmDepositoCCBancariaBO IsNot Nothing Then

                ChequeEmDepositoCCBancariaBO.IcSincronizando = True
                ChequeEmDepositoCCBancariaBO.DefinirBDados(ChequeEmDepositoCCBancariaServidorBP.BDados)
                ChequeEmDepositoCCBancariaBO._salvar()

            End If

            'Excluir sincronização local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ChequeEmDepositoCCBancaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            'É um erro de conexao que nao encontrou o banco de dados
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Envia a versão modificada para o servidor do BO salvo localmente
    ''' </summary>
    ''' <param name="SincronizacaoBO">Objeto BO da sincronização contendo em método DsChave.</param>
    ''' <param name="QtTotalDeRegistro">Total de registros que serão analisados AndamentoEvent</param>
    ''' <param name="QtRegistroProcessado">Total de registros analisados AndamentoEvent</param>
    Private Function _enviarChequeReapresentado( _
            ByVal SincronizacaoBO As SincronizacaoBO, _
            ByVal QtTotalDeRegistro As Integer, _
            ByVal QtRegistroProcessado As Integer _
        ) As Boolean

        Dim ChequeReapresentadoBO As ChequeReapresentadoBO = Nothing

        Try

            'Local
            Dim ChequeReapresentadoLocalBP = New ChequeReapresentadoBP(Me.LocalBDados, Me.usuarioVO)

            'Servidor
            Dim ChequeReapresentadoServidorBP = New ChequeReapresentadoBP(Me.ServidorBDados, Me.usuarioVO)
            ChequeReapresentadoBO = New ChequeReapresentadoBO(ChequeReapresentadoServidorBP.BDados)

            Dim ArrChave As String() = SincronizacaoBO.DsChave.Split(";")
            ' Company first, then the re-presented cheque id.
            Dim idEmpresa As String = ArrChave(0)
            Dim IdChequeReapresentado As String = ArrChave(1)

            ChequeReapresentadoBO = ChequeReapresentadoLocalBP._obter(idEmpresa, IdChequeReapresentado)

            If ChequeReapresentadoBO IsNot Nothing Then

                ChequeReapresentadoBO.IcSincronizando = True
                ChequeReapresentadoBO.DefinirBDados(ChequeReapresentadoServidorBP.BDados)
                ChequeReapresentadoBO._salvar()

            End If

            'Excluir sincronização local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ChequeReapresentado", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            'É um erro de conexao que nao encontrou o banco de dados
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Envia a versão modificada para o servidor do BO salvo localmente
    ''' </summary>
    ''' <param name="SincronizacaoBO">Objeto BO da sincronização contendo em método DsChave.</param>
    ''' <param name="QtTotalDeRegistro">Total de registros que serão analisados AndamentoEvent</param>
    ''' <param name="QtRegistroProcessado">Total de registros analisados AndamentoEvent</param>
    Private Function _enviarChequeTroco( _
            ByVal SincronizacaoBO As SincronizacaoBO, _
            ByVal QtTotalDeRegistro As Integer, _
            ByVal QtRegistroProcessado As Integer _
        ) As Boolean

        Dim ChequeTrocoBO As ChequeTrocoBO = Nothing

        Try

            'Local
            Dim ChequeTrocoLocalBP = New ChequeTrocoBP(Me.LocalBDados, Me.usuarioVO)

            'Servidor
            Dim ChequeTrocoServidorBP = New ChequeTrocoBP(Me.ServidorBDados, Me.usuarioVO)
            ChequeTrocoBO = New ChequeTrocoBO(ChequeTrocoServidorBP.BDados)

            Dim ArrChave As String() = SincronizacaoBO.DsChave.Split(";")
            ' Company first, then the change cheque id.
            Dim idEmpresa As String = ArrChave(0)
            Dim IdChequeTroco As String = ArrChave(1)

            ' A missing local cheque still clears its sync entry, so it is not retried.
            ChequeTrocoBO = ChequeTrocoLocalBP._obter(idEmpresa, IdChequeTroco)

            If ChequeTrocoBO IsNot Nothing Then

                ChequeTrocoBO.IcSincronizando = True
                ChequeTrocoBO.DefinirBDados(ChequeTrocoServidorBP.BDados)
                ChequeTrocoBO._salvar()

            End If

            'Excluir sincronização local
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ChequeTroco", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            'É um erro de conexao que nao encontrou o banco de dados
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex

            End If

            Return False

        End Try

    End Function

#End Region

#End Region

#End Region

End Class
