' Pushes locally recorded changes to the server database, one method per table, within the partial
' class AtualizacaoBP. Each method receives a synchronization entry whose DsChave holds the
' record's key fields joined by semicolons. It reads that record through a business-process object
' bound to LocalBDados, rebinds the record to the connection of a second business-process object
' built on ServidorBDados, and saves it there. After a successful save, or when the record no
' longer exists locally, the local entry is removed through _excluirSincronizacaoLocal and True is
' returned. Failures are reported through the Andamento event and the text log and yield False,
' except connection-loss errors, which are rethrown to the caller.
Imports BriviLio.Valor.cte
Imports BriviLio.ValorNFe
Imports Boleto.Net
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports System.Drawing.Imaging
Imports NReco.PdfGenerator
Imports System.Windows.Forms
Imports System.Transactions
Imports DFe
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Xml.XPath
Imports BriviLio.Valor.DFe
Imports BriviLio.Valor.Comum.ConfiguracaoValor


Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Sends one EstadoCivil record to the server and returns True once its entry has been handled,
    ''' or False on an error that is not a lost connection. QtTotalDeRegistro and
    ''' QtRegistroProcessado are only passed on to the Andamento event when something fails.
    ''' </summary>
    Private Function _enviarEstadoCivil(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim EstadoCivilBO As EstadoCivilBO = Nothing

        Try


            ' Two BP instances of the same type are built. The local one reads the record, and the
            ' server one is used only to supply the BDados connection for the save.
            Dim EstadoCivilBP As New EstadoCivilBP(LocalBDados, usuarioVO)
            Dim bpServ As New EstadoCivilBP(ServidorBDados, usuarioVO)
            EstadoCivilBO = New EstadoCivilBO(bpServ.BDados)

            ' The key holds one field here. For example, "3" splits into a single element, so
            ' CodigoEstadoCivil is "3". Anything after a further semicolon is ignored.
            Dim CaseProperty() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CodigoEstadoCivil As String = CaseProperty(0)

            ' This assignment replaces the object created just above with the one read from the
            ' local database.
            EstadoCivilBO = EstadoCivilBP._obter(CodigoEstadoCivil)

            ' A record missing locally is not treated as an error. Nothing is sent, but the entry
            ' is still deleted below and True is returned.
            If Not EstadoCivilBO Is Nothing Then
                EstadoCivilBO.IcSincronizando = True
                ' DefinirBDados must come before _salvar so the save goes through the server
                ' connection instead of the one the record was read with.
                EstadoCivilBO.DefinirBDados(bpServ.BDados)
                EstadoCivilBO._salvar()
            End If

            ' This line is reached only if the read and the save did not throw. A failed send
            ' therefore leaves the entry in place, to be tried again on a later pass.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception
            ' The processed and total counts are sent with the error so a listener can show at
            ' which point of the run this table failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela EstadoCivil", Ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            ' Both tests check whether the message contains the given text, because IndexOf
            ' returns -1 only when it is absent. The match relies on the exact localized wording,
            ' so the same connection errors worded in another language fall through to Return
            ' False.
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw Ex
            End If

            ' Every other error ends here, including a DsChave with too few fields, which makes
            ' the array index throw. The entry is kept.
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Sends one Estoque record, keyed by company, product, deposit and date. It follows the same
    ''' read, rebind, save and delete sequence as _enviarEstadoCivil.
    ''' </summary>
    Private Function _enviarEstoque(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim EstoqueBO As EstoqueBO = Nothing

        Try


            Dim EstoqueBP As New EstoqueBP(LocalBDados, usuarioVO)
            Dim bpServ As New EstoqueBP(ServidorBDados, usuarioVO)
            EstoqueBO = New EstoqueBO(bpServ.BDados)

            ' Example: "1;250;4;X" gives CodigoEmpresa "1", IdProdutoServico "250", IdDeposito "4"
            ' and DtEstoque "X". All four are passed to _obter as strings in that order. With only
            ' three fields, reading index 3 throws and the method returns False.
            Dim CaseProperty() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CodigoEmpresa As String = CaseProperty(0)
            Dim IdProdutoServico As String = CaseProperty(1)
            Dim IdDeposito As String = CaseProperty(2)
            Dim DtEstoque As String = CaseProperty(3)

            EstoqueBO = EstoqueBP._obter(CodigoEmpresa, IdProdutoServico, IdDeposito, DtEstoque)

            If Not EstoqueBO Is Nothing Then
                EstoqueBO.IcSincronizando = True
                EstoqueBO.DefinirBDados(bpServ.BDados)
                EstoqueBO._salvar()
            End If

            ' The entry is removed even when _obter found nothing, so a record deleted locally is
            ' not sent again.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Estoque", Ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            ' Only a closed-connection or forcibly-cancelled TCP error escapes. Any other failure
            ' is logged and the loop calling this method can carry on.
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw Ex
            End If

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Sends one EstoqueAlmoxarifado record, keyed by four positional fields.
    ''' </summary>
    Private Function _enviarEstoqueAlmoxarifado(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim EstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO = Nothing

        Try


            Dim EstoqueAlmoxarifadoBP As New EstoqueAlmoxarifadoBP(LocalBDados, usuarioVO)
            Dim bpServ As New EstoqueAlmoxarifadoBP(ServidorBDados, usuarioVO)
            EstoqueAlmoxarifadoBO = New EstoqueAlmoxarifadoBO(bpServ.BDados)

            ' The field order differs from _enviarEstoque: the stock identifier comes before the
            ' product. "1;8;250;X" gives Codigoempresa "1", IdEstoqueAlmoxarifado "8",
            ' IdProdutoServico "250" and DtEstoque "X". Swapping positions would fetch a different
            ' record or none.
            Dim CaseProperty() As String = SincronizacaoBO.DsChave.Split(";")
            Dim Codigoempresa As String = CaseProperty(0)
            Dim IdEstoqueAlmoxarifado As String = CaseProperty(1)
            Dim IdProdutoServico As String = CaseProperty(2)
            Dim DtEstoque As String = CaseProperty(3)

            EstoqueAlmoxarifadoBO = EstoqueAlmoxarifadoBP._obter(Codigoempresa, IdEstoqueAlmoxarifado, IdProdutoServico, DtEstoque)

            If Not EstoqueAlmoxarifadoBO Is Nothing Then
                EstoqueAlmoxarifadoBO.IcSincronizando = True
                EstoqueAlmoxarifadoBO.DefinirBDados(bpServ.BDados)
                ' The save runs on the server connection set on the previous line.
                EstoqueAlmoxarifadoBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela EstoqueAlmoxarifado", Ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw Ex
            End If

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Sends one EstoqueFisicoCombustivelPAF record, keyed by three fields with no company code.
    ''' </summary>
    Private Function _enviarEstoqueFisicoCombustivelPAF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim EstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO = Nothing

        Try


            Dim EstoqueFisicoCombustivelPAFBP As New EstoqueFisicoCombustivelPAFBP(LocalBDados, usuarioVO)
            Dim bpServ As New EstoqueFisicoCombustivelPAFBP(ServidorBDados, usuarioVO)
            EstoqueFisicoCombustivelPAFBO = New EstoqueFisicoCombustivelPAFBO(bpServ.BDados)

            ' Example: "5;X;2" gives IdCombustivel "5", DtEstoque "X" and NuLMCClasses "2". A
            ' fourth field, if present, is ignored.
            Dim CaseProperty() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdCombustivel As String = CaseProperty(0)
            Dim DtEstoque As String = CaseProperty(1)
            Dim NuLMCClasses As String = CaseProperty(2)

            EstoqueFisicoCombustivelPAFBO = EstoqueFisicoCombustivelPAFBP._obter(IdCombustivel, DtEstoque, NuLMCClasses)

            If Not EstoqueFisicoCombustivelPAFBO Is Nothing Then
                EstoqueFisicoCombustivelPAFBO.IcSincronizando = True
                EstoqueFisicoCombustivelPAFBO.DefinirBDados(bpServ.BDados)
                EstoqueFisicoCombustivelPAFBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception
            ' The table name in the message is the only thing that tells this failure apart from
            ' the other methods' failures in the progress event.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela EstoqueFisicoCombustivelPAF", Ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw Ex
            End If

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Sends one EstoqueLMC record, keyed by company, stock, stock date and LMC number.
    ''' </summary>
    Private Function _enviarEstoqueLMC(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim EstoqueLMCBO As EstoqueLMCBO = Nothing

        Try


            Dim EstoqueLMCBP As New EstoqueLMCBP(LocalBDados, usuarioVO)
            Dim bpServ As New EstoqueLMCBP(ServidorBDados, usuarioVO)
            EstoqueLMCBO = New EstoqueLMCBO(bpServ.BDados)

            ' Example: "1;30;X;12" gives Codigoempresa "1", EstoqueLMC "30", EstoqueLMCData "X"
            ' and NumeroLMC "12". These are passed to _obter in the same order.
            Dim CaseProperty() As String = SincronizacaoBO.DsChave.Split(";")
            Dim Codigoempresa As String = CaseProperty(0)
            Dim EstoqueLMC As String = CaseProperty(1)
            Dim EstoqueLMCData As String = CaseProperty(2)
            Dim NumeroLMC As String = CaseProperty(3)

            EstoqueLMCBO = EstoqueLMCBP._obter(Codigoempresa, EstoqueLMC, EstoqueLMCData, NumeroLMC)

            If Not EstoqueLMCBO Is Nothing Then
                EstoqueLMCBO.IcSincronizando = True
                EstoqueLMCBO.DefinirBDados(bpServ.BDados)
                EstoqueLMCBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela EstoqueLMC", Ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw Ex
            End If

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Sends one EstoquePV record. It takes the longest key in this class, five fields.
    ''' </summary>
    Private Function _enviarEstoquePV(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim EstoquePVBO As EstoquePVBO = Nothing

        Try


            Dim EstoquePVBP As New EstoquePVBP(LocalBDados, usuarioVO)
            Dim bpServ As New EstoquePVBP(ServidorBDados, usuarioVO)
            EstoquePVBO = New EstoquePVBO(bpServ.BDados)

            ' Example: "1;4;30;X;S" gives codigoEMpresa "1", NumeroPV "4", EstoquePV "30",
            ' EstoquePVDATA "X" and ExecutadoFechamento "S". All five fields must be present, or
            ' index 4 throws and the method returns False.
            Dim CaseProperty() As String = SincronizacaoBO.DsChave.Split(";")
            Dim codigoEMpresa As String = CaseProperty(0)
            Dim NumeroPV As String = CaseProperty(1)
            Dim EstoquePV As String = CaseProperty(2)
            Dim EstoquePVDATA As String = CaseProperty(3)
            Dim ExecutadoFechamento As String = CaseProperty(4)

            EstoquePVBO = EstoquePVBP._obter(codigoEMpresa, NumeroPV, EstoquePV, EstoquePVDATA, ExecutadoFechamento)

            If Not EstoquePVBO Is Nothing Then
                EstoquePVBO.IcSincronizando = True
                EstoquePVBO.DefinirBDados(bpServ.BDados)
                EstoquePVBO._salvar()
            End If

            ' The deletion uses IdSincronizacao from the entry, not the key fields, so only this
            ' one entry is removed.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela EstoquePV", Ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw Ex
            End If

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Sends one EstoqueSisTubulacao record, keyed by LMC number, deposit and reading date.
    ''' </summary>
    Private Function _enviarEstoqueSisTubulacao(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim EstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO = Nothing

        Try


            Dim EstoqueSisTubulacaoBP As New EstoqueSisTubulacaoBP(LocalBDados, usuarioVO)
            Dim bpServ As New EstoqueSisTubulacaoBP(ServidorBDados, usuarioVO)
            EstoqueSisTubulacaoBO = New EstoqueSisTubulacaoBO(bpServ.BDados)

            ' Unlike most keys here, the LMC number comes first. "12;4;X" gives NumeroLMC "12",
            ' IdDeposito "4" and DtLeitura "X".
            Dim CaseProperty() As String = SincronizacaoBO.DsChave.Split(";")
            Dim NumeroLMC As String = CaseProperty(0)
            Dim IdDeposito As String = CaseProperty(1)
            Dim DtLeitura As String = CaseProperty(2)

            EstoqueSisTubulacaoBO = EstoqueSisTubulacaoBP._obter(NumeroLMC, IdDeposito, DtLeitura)

            If Not EstoqueSisTubulacaoBO Is Nothing Then
                EstoqueSisTubulacaoBO.IcSincronizando = True
                EstoqueSisTubulacaoBO.DefinirBDados(bpServ.BDados)
                EstoqueSisTubulacaoBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela EstoqueSisTubulacao", Ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw Ex
            End If

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Sends one EventoFolhaDePagamento record, keyed by code and company id.
    ''' </summary>
    Private Function _enviarEventoFolhaDePagamento(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim EventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO = Nothing

        Try


            Dim EventoFolhaDePagamentoBP As New EventoFolhaDePagamentoBP(LocalBDados, usuarioVO)
            Dim bpServ As New EventoFolhaDePagamentoBP(ServidorBDados, usuarioVO)
            EventoFolhaDePagamentoBO = New EventoFolhaDePagamentoBO(bpServ.BDados)

            ' Example: "101;1" gives Codigo "101" and IdEmpresa "1". The code comes before the
            ' company here, the reverse of the order used by most other keys in this class.
            Dim CaseProperty() As String = SincronizacaoBO.DsChave.Split(";")
            Dim Codigo As String = CaseProperty(0)
            Dim IdEmpresa As String = CaseProperty(1)

            EventoFolhaDePagamentoBO = EventoFolhaDePagamentoBP._obter(Codigo, IdEmpresa)

            If Not EventoFolhaDePagamentoBO Is Nothing Then
                EventoFolhaDePagamentoBO.IcSincronizando = True
                EventoFolhaDePagamentoBO.DefinirBDados(bpServ.BDados)
                EventoFolhaDePagamentoBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela EventoFolhaDePagamento", Ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw Ex
            End If

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Sends one EventoFolhaDePagamentoFuncionario record. Its key carries both a company code and
    ''' a company id.
    ''' </summary>
    Private Function _enviarEventoFolhaDePagamentoFuncionario(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO = Nothing

        Try


            Dim EventoFolhaDePagamentoFuncionarioBP As New EventoFolhaDePagamentoFuncionarioBP(LocalBDados, usuarioVO)
            Dim bpServ As New EventoFolhaDePagamentoFuncionarioBP(ServidorBDados, usuarioVO)
            EventoFolhaDePagamentoFuncionarioBO = New EventoFolhaDePagamentoFuncionarioBO(bpServ.BDados)

            ' Example: "1;101;1;77" gives CodigoEmpresa "1", Codigo "101", IdEmpresa "1" and
            ' IdFuncionario "77". The middle two fields match the key layout of
            ' _enviarEventoFolhaDePagamento.
            Dim CaseProperty() As String = SincronizacaoBO.DsChave.Split(";")
            Dim CodigoEmpresa As String = CaseProperty(0)
            Dim Codigo As String = CaseProperty(1)
            Dim IdEmpresa As String = CaseProperty(2)
            Dim IdFuncionario As String = CaseProperty(3)

            EventoFolhaDePagamentoFuncionarioBO = EventoFolhaDePagamentoFuncionarioBP._obter(CodigoEmpresa, Codigo, IdEmpresa, IdFuncionario)

            If Not EventoFolhaDePagamentoFuncionarioBO Is Nothing Then
                EventoFolhaDePagamentoFuncionarioBO.IcSincronizando = True
                EventoFolhaDePagamentoFuncionarioBO.DefinirBDados(bpServ.BDados)
                EventoFolhaDePagamentoFuncionarioBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela EventoFolhaDePagamentoFuncionario", Ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw Ex
            End If

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Sends one EventoNFe record, keyed by document number and event id.
    ''' </summary>
    Private Function _enviarEventoNFe(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim EventoNFeBO As EventoNFeBO = Nothing

        Try


            Dim EventoNFeBP As New EventoNFeBP(LocalBDados, usuarioVO)
            Dim bpServ As New EventoNFeBP(ServidorBDados, usuarioVO)
            EventoNFeBO = New EventoNFeBO(bpServ.BDados)

            ' Example: "5501;2" gives NuDocumento "5501" and IdEvento "2". A key with no semicolon
            ' leaves index 1 out of range, so the method returns False and keeps the entry.
            Dim CaseProperty() As String = SincronizacaoBO.DsChave.Split(";")
            Dim NuDocumento As String = CaseProperty(0)
            Dim IdEvento As String = CaseProperty(1)

            EventoNFeBO = EventoNFeBP._obter(NuDocumento, IdEvento)

            If Not EventoNFeBO Is Nothing Then
                EventoNFeBO.IcSincronizando = True
                EventoNFeBO.DefinirBDados(bpServ.BDados)
                EventoNFeBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela EventoNFe", Ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw Ex
            End If

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Sends one ExtratoEletronicoCartaoEDI record, keyed by statement id, file id and order.
    ''' </summary>
    Private Function _enviarExtratoEletronicoCartaoEDI(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ExtratoEletronicoCartaoEDIBO As ExtratoEletronicoCartaoEDIBO = Nothing

        Try


            Dim ExtratoEletronicoCartaoEDIBP As New ExtratoEletronicoCartaoEDIBP(LocalBDados, usuarioVO)
            Dim bpServ As New ExtratoEletronicoCartaoEDIBP(ServidorBDados, usuarioVO)
            ExtratoEletronicoCartaoEDIBO = New ExtratoEletronicoCartaoEDIBO(bpServ.BDados)

            ' Example: "900;15;3" gives IdExtratoEletronicoCartaoEDI "900", IdArquivoEDI "15" and
            ' Ordem "3". The order value is passed as a string like the other fields.
            Dim CaseProperty() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdExtratoEletronicoCartaoEDI As String = CaseProperty(0)
            Dim IdArquivoEDI As String = CaseProperty(1)
            Dim Ordem As String = CaseProperty(2)

            ExtratoEletronicoCartaoEDIBO = ExtratoEletronicoCartaoEDIBP._obter(IdExtratoEletronicoCartaoEDI, IdArquivoEDI, Ordem)

            If Not ExtratoEletronicoCartaoEDIBO Is Nothing Then
                ExtratoEletronicoCartaoEDIBO.IcSincronizando = True
                ExtratoEletronicoCartaoEDIBO.DefinirBDados(bpServ.BDados)
                ExtratoEletronicoCartaoEDIBO._salvar()
            End If

            ' The local entry is cleared only after the server save returns. If deleting the entry
            ' itself throws, the method returns False even though the record was already saved,
            ' and the same record is sent again on the next pass.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ExtratoEletronicoCartaoEDI", Ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            ' The same two message checks as in every method here. Any change to this rule has to
            ' be repeated in each of them to keep the behaviour uniform.
            If Ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not Ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw Ex
            End If

            Return False

        End Try
    End Function

End Class
