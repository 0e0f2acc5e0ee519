' Applies queued delete entries to the database held in Me.ServidorBDados, with one method per
' table. Each method splits the entry's DsChave on semicolons into positional key fields and
' passes them, still as strings, to that table's BP _obter lookup. When a record comes back, it is
' bound to the BP's BDados, reloaded, flagged with IcSincronizando and deleted. Whether or not a
' record was found, the queue entry is then removed through _excluirSincronizacaoLocal and the
' method returns True. Any exception is reported through the Andamento event, written to the text
' log under "Sincronizacao", and turned into a False result with the queue entry left in place.
Imports System.Xml.Serialization
Imports System.Net.Mail
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Properties
Imports System.ServiceModel
Imports Newtonsoft.Json
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.ValorNFe

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Handles a Cidade delete entry whose DsChave carries the city id in its first field. It
    ''' returns True once the queue entry is removed and False after any exception raised inside the
    ''' Try.
    ''' </summary>
    Private Function _excluirCidadeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ArrRegistro As String()
            Dim StrIdCidade As String
            Dim CidadeBP As New CidadeBP(Me.ServidorBDados, Me.usuarioVO)

            Dim CidadeBO As New CidadeBO(CidadeBP.BDados)

            ' Split keeps every field, so "7;x" still works here because only index 0 is read. A
            ' DsChave of Nothing throws on Split and lands in the Catch.
            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrIdCidade = ArrRegistro(0)

            ' The lookup result replaces the instance built just above. It can be Nothing when the
            ' record is no longer present, which the If below allows for.
            CidadeBO = CidadeBP._obter(StrIdCidade)
            If CidadeBO IsNot Nothing Then
                ' DefinirBDados binds the object to the BP's BDados before _consultar and _excluir
                ' run, so both use the same BDados as the lookup.
                CidadeBO.DefinirBDados(CidadeBP.BDados)
                CidadeBO._consultar()
                CidadeBO.IcSincronizando = True
                CidadeBO._excluir()
            End If
            ' This runs after the If, so an entry whose city was not found is still removed and
            ' counted as a success.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' The failure goes out as an AndamentoProcessamento.Mensagem progress event carrying
            ' the current and total counts, and only then is the exception written to the text
            ' log.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Cidade", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key layout is account;cheque. For example, "3;1001" gives StrIdContaBancaria "3" and
    ''' StrIdCheque "1001".
    ''' </summary>
    Private Function _excluirChequeTrocoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ArrRegistro As String()
            Dim StrIdContaBancaria As String
            Dim StrIdCheque As String
            Dim ChequeTrocoBP As New ChequeTrocoBP(Me.ServidorBDados, Me.usuarioVO)

            Dim ChequeTrocoBO As New ChequeTrocoBO(ChequeTrocoBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrIdContaBancaria = ArrRegistro(0)
            ' A DsChave with only one field makes index 1 throw IndexOutOfRangeException. The
            ' Catch then returns False and the queue entry is not removed.
            StrIdCheque = ArrRegistro(1)

            ChequeTrocoBO = ChequeTrocoBP._obter(StrIdContaBancaria, StrIdCheque)
            If ChequeTrocoBO IsNot Nothing Then
                ChequeTrocoBO.DefinirBDados(ChequeTrocoBP.BDados)
                ChequeTrocoBO._consultar()
                ' The flag is set on the freshly reloaded object immediately before _excluir, so
                ' the delete call sees it set.
                ChequeTrocoBO.IcSincronizando = True
                ChequeTrocoBO._excluir()
            End If
            ' This call sits inside the same Try as the delete. If it fails, the method returns
            ' False even though the cheque may already be deleted.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' This reports the table name ChequeTroco, so log readers can tell which handler
            ' failed among the otherwise identical messages.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ChequeTroco", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the same two-field account;cheque key as the ChequeTroco handler, but resolves it
    ''' through ChequeReapresentadoBP, so it deletes from a different table.
    ''' </summary>
    Private Function _excluirChequeReapresentadoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ArrRegistro As String()
            Dim StrIdContaBancaria As String
            Dim StrIdCheque As String
            Dim ChequeReapresentadoBP As New ChequeReapresentadoBP(Me.ServidorBDados, Me.usuarioVO)

            Dim ChequeReapresentadoBO As New ChequeReapresentadoBO(ChequeReapresentadoBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrIdContaBancaria = ArrRegistro(0)
            StrIdCheque = ArrRegistro(1)

            ChequeReapresentadoBO = ChequeReapresentadoBP._obter(StrIdContaBancaria, StrIdCheque)
            If ChequeReapresentadoBO IsNot Nothing Then
                ChequeReapresentadoBO.DefinirBDados(ChequeReapresentadoBP.BDados)
                ' The reload comes after binding and before flagging, so the object deleted is the
                ' state read from BDados rather than the object returned by _obter.
                ChequeReapresentadoBO._consultar()
                ChequeReapresentadoBO.IcSincronizando = True
                ChequeReapresentadoBO._excluir()
            End If
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ChequeReapresentado", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has three positional fields: account, cheque and movement. For example, "3;1001;55"
    ''' yields "3", "1001" and "55".
    ''' </summary>
    Private Function _excluirChequeEmDepositoCCBancariaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ArrRegistro As String()
            Dim StrIdContaBancaria As String
            Dim StrIdCheque As String
            Dim StrIdMovimentacao As String
            Dim ChequeEmDepositoCCBancariaBP As New ChequeEmDepositoCCBancariaBP(Me.ServidorBDados, Me.usuarioVO)

            Dim ChequeEmDepositoCCBancariaBO As New ChequeEmDepositoCCBancariaBO(ChequeEmDepositoCCBancariaBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrIdContaBancaria = ArrRegistro(0)
            StrIdCheque = ArrRegistro(1)
            ' Index 2 needs at least three fields, and any fields after the third are ignored.
            StrIdMovimentacao = ArrRegistro(2)

            ChequeEmDepositoCCBancariaBO = ChequeEmDepositoCCBancariaBP._obter(StrIdContaBancaria, StrIdCheque, StrIdMovimentacao)
            If ChequeEmDepositoCCBancariaBO IsNot Nothing Then
                ChequeEmDepositoCCBancariaBO.DefinirBDados(ChequeEmDepositoCCBancariaBP.BDados)
                ChequeEmDepositoCCBancariaBO._consultar()
                ChequeEmDepositoCCBancariaBO.IcSincronizando = True
                ChequeEmDepositoCCBancariaBO._excluir()
            End If
            ' A missing deposit record still reaches this line, so stale entries are cleared
            ' rather than kept.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ChequeEmDepositoCCBancaria", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A single-field key holding the release key code. Only the first field is read.
    ''' </summary>
    Private Function _excluirChaveLiberacaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim StrCdChaveLiberacao As String
            Dim ArrRegistro As String()
            Dim ChaveLiberacaoBP As New ChaveLiberacaoBP(Me.ServidorBDados, Me.usuarioVO)

            Dim ChaveLiberacaoBO As New ChaveLiberacaoBO(ChaveLiberacaoBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrCdChaveLiberacao = ArrRegistro(0)

            ' The code string is passed unchanged to _obter. No trimming or conversion happens
            ' here.
            ChaveLiberacaoBO = ChaveLiberacaoBP._obter(StrCdChaveLiberacao)
            If ChaveLiberacaoBO IsNot Nothing Then
                ChaveLiberacaoBO.DefinirBDados(ChaveLiberacaoBP.BDados)
                ChaveLiberacaoBO._consultar()
                ChaveLiberacaoBO.IcSincronizando = True
                ChaveLiberacaoBO._excluir()
            End If
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' The table name in the message is ChaveLiberacao. The counters are passed through
            ' untouched from the caller.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ChaveLiberacao", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A single-field key with the CFOP id at index 0.
    ''' </summary>
    Private Function _excluirCFOPServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ArrRegistro As String()
            Dim StrIdCFOP As String
            Dim CFOPBP As New CFOPBP(Me.ServidorBDados, Me.usuarioVO)

            Dim CFOPBO As New CFOPBO(CFOPBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrIdCFOP = ArrRegistro(0)

            ' A Nothing result skips the delete, but the queue entry is still removed below.
            CFOPBO = CFOPBP._obter(StrIdCFOP)
            If CFOPBO IsNot Nothing Then
                CFOPBO.DefinirBDados(CFOPBP.BDados)
                CFOPBO._consultar()
                CFOPBO.IcSincronizando = True
                CFOPBO._excluir()
            End If
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela CFOP", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A single-field key holding the CEST code at index 0.
    ''' </summary>
    Private Function _excluirCESTServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim StrCdCodigoCEST As String
            Dim ArrRegistro As String()
            Dim CESTBP As New CESTBP(Me.ServidorBDados, Me.usuarioVO)

            Dim CESTBO As New CESTBO(CESTBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrCdCodigoCEST = ArrRegistro(0)

            CESTBO = CESTBP._obter(StrCdCodigoCEST)
            If CESTBO IsNot Nothing Then
                CESTBO.DefinirBDados(CESTBP.BDados)
                CESTBO._consultar()
                CESTBO.IcSincronizando = True
                ' The delete runs only after the reload and the flag have both been applied to
                ' this object.
                CESTBO._excluir()
            End If
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela CEST", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is company;apelido. For example, "2;principal" gives StrIdEmpresa "2" and NmApelido
    ''' "principal", and both are passed to _obter in that order.
    ''' </summary>
    Private Function _excluirCertificadoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim NmApelido As String
            Dim ArrRegistro As String()
            Dim StrIdEmpresa As String

            Dim CertificadoBP As New CertificadoBP(Me.ServidorBDados, Me.usuarioVO)

            Dim CertificadoBO As New CertificadoBO(CertificadoBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrIdEmpresa = ArrRegistro(0)
            ' A one-field key throws at this index, so no lookup or queue removal happens for it.
            NmApelido = ArrRegistro(1)
            CertificadoBO = CertificadoBP._obter(StrIdEmpresa, NmApelido)
            If CertificadoBO IsNot Nothing Then
                CertificadoBO.DefinirBDados(CertificadoBP.BDados)
                CertificadoBO._consultar()
                CertificadoBO.IcSincronizando = True
                CertificadoBO._excluir()
            End If
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Certificado", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A single-field key holding the CEP number. It stays a string, so any leading zeros reach
    ''' _obter unchanged.
    ''' </summary>
    Private Function _excluirCEPServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim NrCEP As String
            Dim ArrRegistro As String()
            Dim CEPBP As New CEPBP(Me.ServidorBDados, Me.usuarioVO)

            Dim CEPBO As New CEPBO(CEPBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            NrCEP = ArrRegistro(0)

            CEPBO = CEPBP._obter(NrCEP)
            If CEPBO IsNot Nothing Then
                CEPBO.DefinirBDados(CEPBP.BDados)
                CEPBO._consultar()
                CEPBO.IcSincronizando = True
                CEPBO._excluir()
            End If
            ' This is reached both after a delete and when no CEP record was found.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela CEP", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is company;result center. For example, "1;40" gives StrIdEmpresa "1" and
    ''' StrIdCentroResultado "40".
    ''' </summary>
    Private Function _excluirCentroDeResultadoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ArrRegistro As String()
            Dim StrIdEmpresa As String
            Dim StrIdCentroResultado As String
            Dim CentroDeResultadoBP As New CentroDeResultadoBP(Me.ServidorBDados, Me.usuarioVO)

            Dim CentroDeResultadoBO As New CentroDeResultadoBO(CentroDeResultadoBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrIdEmpresa = ArrRegistro(0)
            StrIdCentroResultado = ArrRegistro(1)

            ' The two parts are passed to _obter in key order, company first.
            CentroDeResultadoBO = CentroDeResultadoBP._obter(StrIdEmpresa, StrIdCentroResultado)
            If CentroDeResultadoBO IsNot Nothing Then
                CentroDeResultadoBO.DefinirBDados(CentroDeResultadoBP.BDados)
                CentroDeResultadoBO._consultar()
                CentroDeResultadoBO.IcSincronizando = True
                CentroDeResultadoBO._excluir()
            End If
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela CentroDeResultado", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has three fields: company, client and result center. For example, "1;250;40" maps to
    ''' StrIdEmpresa, StrIdCliente and StrIdCentroResultado in that order.
    ''' </summary>
    Private Function _excluirCentroDeCustoClienteServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ArrRegistro As String()
            Dim StrIdEmpresa As String
            Dim StrIdCliente As String
            Dim StrIdCentroResultado As String
            Dim CentroDeCustoClienteBP As New CentroDeCustoClienteBP(Me.ServidorBDados, Me.usuarioVO)

            Dim CentroDeCustoClienteBO As New CentroDeCustoClienteBO(CentroDeCustoClienteBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrIdEmpresa = ArrRegistro(0)
            StrIdCliente = ArrRegistro(1)
            StrIdCentroResultado = ArrRegistro(2)
            ' All three parts must line up with _obter's parameter order. Swapping fields in
            ' DsChave would look up a different record without raising an error.
            CentroDeCustoClienteBO = CentroDeCustoClienteBP._obter(StrIdEmpresa, StrIdCliente, StrIdCentroResultado)
            If CentroDeCustoClienteBO IsNot Nothing Then
                CentroDeCustoClienteBO.DefinirBDados(CentroDeCustoClienteBP.BDados)
                CentroDeCustoClienteBO._consultar()
                CentroDeCustoClienteBO.IcSincronizando = True
                CentroDeCustoClienteBO._excluir()
            End If
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela CentroDeCustoCliente", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has five fields: company, bank, agency, account and carteira. For example,
    ''' "1;237;0123;45678;09" fills the five variables in that order.
    ''' </summary>
    Private Function _excluirCarteiraBoletoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ArrRegistro As String()
            Dim StrIdEmpresa As String
            Dim StrIdBanco As String
            Dim StrIdAgencia As String
            Dim StrIdConta As String
            Dim StrCdCarteira As String
            Dim CarteiraBoletoBP As New CarteiraBoletoBP(Me.ServidorBDados, Me.usuarioVO)

            Dim CarteiraBoletoBO As New CarteiraBoletoBO(CarteiraBoletoBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrIdEmpresa = ArrRegistro(0)
            StrIdBanco = ArrRegistro(1)
            StrIdAgencia = ArrRegistro(2)
            StrIdConta = ArrRegistro(3)
            ' Index 4 means a DsChave with fewer than five fields throws here, before any lookup,
            ' and the entry stays queued.
            StrCdCarteira = ArrRegistro(4)
            CarteiraBoletoBO = CarteiraBoletoBP._obter(StrIdEmpresa, StrIdBanco, StrIdAgencia, StrIdConta, StrCdCarteira)
            If CarteiraBoletoBO IsNot Nothing Then
                CarteiraBoletoBO.DefinirBDados(CarteiraBoletoBP.BDados)
                CarteiraBoletoBO._consultar()
                CarteiraBoletoBO.IcSincronizando = True
                ' This deletes the carteira reloaded through CarteiraBoletoBP.BDados, which was
                ' built from Me.ServidorBDados and Me.usuarioVO.
                CarteiraBoletoBO._excluir()
            End If
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela CarteiraBoleto", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is person;card number. For example, "20;0099" gives StrIdPessoa "20" and NrCartao
    ''' "0099", kept as strings.
    ''' </summary>
    Private Function _excluirCartaoRfIdServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim NrCartao As String
            Dim ArrRegistro As String()
            Dim StrIdPessoa As String

            Dim CartaoRfIdBP As New CartaoRfIdBP(Me.ServidorBDados, Me.usuarioVO)

            Dim CartaoRfIdBO As New CartaoRfIdBO(CartaoRfIdBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrIdPessoa = ArrRegistro(0)
            NrCartao = ArrRegistro(1)
            ' The person id is passed first, matching its position in DsChave.
            CartaoRfIdBO = CartaoRfIdBP._obter(StrIdPessoa, NrCartao)
            If CartaoRfIdBO IsNot Nothing Then
                CartaoRfIdBO.DefinirBDados(CartaoRfIdBP.BDados)
                CartaoRfIdBO._consultar()
                CartaoRfIdBO.IcSincronizando = True
                CartaoRfIdBO._excluir()
            End If
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela CartaoRfId", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A single-field key with the loyalty card id at index 0.
    ''' </summary>
    Private Function _excluirCartaoFidelidadeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ArrRegistro As String()
            Dim StrIdCartao As String
            Dim CartaoFidelidadeBP As New CartaoFidelidadeBP(Me.ServidorBDados, Me.usuarioVO)

            Dim CartaoFidelidadeBO As New CartaoFidelidadeBO(CartaoFidelidadeBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrIdCartao = ArrRegistro(0)

            CartaoFidelidadeBO = CartaoFidelidadeBP._obter(StrIdCartao)
            If CartaoFidelidadeBO IsNot Nothing Then
                CartaoFidelidadeBO.DefinirBDados(CartaoFidelidadeBP.BDados)
                CartaoFidelidadeBO._consultar()
                CartaoFidelidadeBO.IcSincronizando = True
                CartaoFidelidadeBO._excluir()
            End If
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' True here only means that no exception occurred. It does not say whether a card
            ' record was actually deleted.
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela CartaoFidelidade", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has three fields: company, person and card. For example, "1;20;300" yields
    ''' StrIdEmpresa "1", StrIdPessoa "20" and StrIdCartao "300".
    ''' </summary>
    Private Function _excluirCartaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim ArrRegistro As String()
            Dim StrIdEmpresa As String
            Dim StrIdPessoa As String
            Dim StrIdCartao As String
            Dim CartaoBP As New CartaoBP(Me.ServidorBDados, Me.usuarioVO)

            Dim CartaoBO As New CartaoBO(CartaoBP.BDados)

            ArrRegistro = SincronizacaoBO.DsChave.Split(";"c)
            StrIdEmpresa = ArrRegistro(0)
            StrIdPessoa = ArrRegistro(1)
            StrIdCartao = ArrRegistro(2)
            CartaoBO = CartaoBP._obter(StrIdEmpresa, StrIdPessoa, StrIdCartao)
            If CartaoBO IsNot Nothing Then
                CartaoBO.DefinirBDados(CartaoBP.BDados)
                CartaoBO._consultar()
                CartaoBO.IcSincronizando = True
                ' The flag and the delete apply to the reloaded card from CartaoBP.BDados.
                CartaoBO._excluir()
            End If
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' As in every handler here, the event is raised before logging, and the method then
            ' returns False with the queue entry still present.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Cartao", ex.Message, AndamentoProcessamento.Mensagem, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

End Class
