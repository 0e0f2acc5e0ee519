' Copies single rows from the server database into the local database, one private function per
' table, each driven by one synchronization entry. Each function splits the entry's DsChave on
' semicolons into key parts and reads the row through a BP bound to ServidorBDados. If the row is
' found, it moves the returned BO to LocalBDados and saves it with IcSincronizando set, then
' deletes the entry on the server through _excluirSincronizacaoServidor. Errors are reported
' through the Andamento event and LogErrosEmTxt and become a False result, except two
' connection-loss messages, which are rethrown to the caller. The functions share only the class's
' connection, user and event members, so they can run in any order.
Imports System.Transactions
Imports Newtonsoft.Json
Imports Boleto.Net
Imports BriviLio.Valor.DataBase
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.ERP
Imports NReco.PdfGenerator
Imports Brushes = System.Drawing.Brushes
Imports BriviLio.Valor.NFe
Imports BriviLio.Valor.CTe
Imports System.ServiceModel

Partial Public Class AtualizacaoBP

#Region "Tabelas"

#Region "Receber"

    ''' <summary>
    ''' Returns True once the entry is handled, which includes the case where the row no longer
    ''' exists on the server. Returns False when any other error is caught. QtTotalDeRegistro and
    ''' QtRegistroProcessado are used only in the error report.
    ''' </summary>
    Private Function _receberEstadoCivil(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oEstadoCivilBO As EstadoCivilBO = Nothing

        Try
            Dim oEstadoCivilBPNuvem As New EstadoCivilBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oEstadoCivilBPLocal As New EstadoCivilBP(Me.LocalBDados, Me.usuarioVO)

            oEstadoCivilBO = New EstadoCivilBO(Me.LocalBDados)

            With SincronizacaoBO

                ' EstadoCivil uses only the first key part. For DsChave "3" or "3;x",
                ' DsCdEstadoCivil is "3" and any extra parts are ignored.
                Dim arrayDsChave() As String = .DsChave.Split(";")
                Dim DsCdEstadoCivil As String = arrayDsChave(0)

                '' Servidor
                oEstadoCivilBO = oEstadoCivilBPNuvem._obter(DsCdEstadoCivil)

                ' When the server returns Nothing, nothing is written locally, yet the entry below
                ' is still deleted, so a row missing on the server counts as done.
                If oEstadoCivilBO IsNot Nothing Then

                    '' Local
                    oEstadoCivilBO.IcSincronizando = True
                    ' The object read from the server is rebound to the local connection so that
                    ' _salvar writes locally. IcSincronizando is set before the save so the save
                    ' runs with the flag on.
                    oEstadoCivilBO.DefinirBDados(Me.LocalBDados)
                    oEstadoCivilBO._salvar()

                End If

                ' The entry is deleted only after the save. If _salvar throws, control jumps to
                ' Catch, the entry stays on the server and can be processed again.
                Me._excluirSincronizacaoServidor(.IdSincronizacao)

            End With

            Return True

        Catch ex As System.Exception
            ' The progress event carries the record position QtRegistroProcessado out of
            ' QtTotalDeRegistro, the exception text and the ERRO status. Logging follows, so
            ' connection failures are also reported and logged once before being rethrown.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela EstadoCivil", ex.Message, AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only these two connection-loss messages propagate, ending the caller's run instead
            ' of marking one record as failed. Any other exception falls through to False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _receberEstadoCivil, for Estoque rows named by a four-part key.
    ''' </summary>
    Private Function _receberEstoque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oEstoqueBO As EstoqueBO = Nothing

        Try
            Dim oEstoqueBPNuvem As New EstoqueBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oEstoqueBPLocal As New EstoqueBP(Me.LocalBDados, Me.usuarioVO)

            oEstoqueBO = New EstoqueBO(Me.LocalBDados)

            With SincronizacaoBO

                ' The key needs at least four parts in the order estoque, empresa, EAN, date. With
                ' "5;2;789", reading arrayDsChave(3) throws IndexOutOfRangeException, and the
                ' Catch returns False without deleting the entry.
                Dim arrayDsChave() As String = .DsChave.Split(";")
                Dim dsCdEstoque As String = arrayDsChave(0)
                Dim DsCdEmpresa As String = arrayDsChave(1)
                Dim DsEAN As String = arrayDsChave(2)
                ' DtEstoque stays a string and reaches _obter exactly as written in the key; no
                ' date parsing happens here.
                Dim DtEstoque As String = arrayDsChave(3)

                '' Servidor
                oEstoqueBO = oEstoqueBPNuvem._obter(dsCdEstoque, DsCdEmpresa, DsEAN, DtEstoque)

                If oEstoqueBO IsNot Nothing Then

                    '' Local
                    oEstoqueBO.IcSincronizando = True
                    oEstoqueBO.DefinirBDados(Me.LocalBDados)
                    oEstoqueBO._salvar()

                End If

                ' Runs even when the server had no row for this key, so such entries are cleared
                ' rather than retried.
                Me._excluirSincronizacaoServidor(.IdSincronizacao)

            End With

            Return True

        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Estoque", ex.Message, AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' The test is a plain IndexOf on the message, so it depends on the exact wording and
            ' language of the provider's text; a differently worded connection error returns False
            ' instead of stopping the run.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Mirrors _receberEstoque for the per-almoxarifado stock table.
    ''' </summary>
    Private Function _receberEstoqueAlmoxarifado(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oEstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO = Nothing

        Try
            Dim oEstoqueAlmoxarifadoBPNuvem As New EstoqueAlmoxarifadoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oEstoqueAlmoxarifadoBPLocal As New EstoqueAlmoxarifadoBP(Me.LocalBDados, Me.usuarioVO)

            oEstoqueAlmoxarifadoBO = New EstoqueAlmoxarifadoBO(Me.LocalBDados)

            With SincronizacaoBO

                ' The layout matches _receberEstoque except that the first part is an almoxarifado
                ' code. Parts go to _obter by position, so a key written in another order reads a
                ' different row or none.
                Dim arrayDsChave() As String = .DsChave.Split(";")
                Dim DsCdAlmoxarifado As String = arrayDsChave(0)
                Dim DsCdEmpresa As String = arrayDsChave(1)
                Dim DsEAN As String = arrayDsChave(2)
                Dim DtEstoque As String = arrayDsChave(3)

                '' Servidor
                oEstoqueAlmoxarifadoBO = oEstoqueAlmoxarifadoBPNuvem._obter(DsCdAlmoxarifado, DsCdEmpresa, DsEAN, DtEstoque)

                ' On a found row, the BO from the server is saved locally. Nothing from the local
                ' BP enters this path.
                If oEstoqueAlmoxarifadoBO IsNot Nothing Then

                    '' Local
                    oEstoqueAlmoxarifadoBO.IcSincronizando = True
                    oEstoqueAlmoxarifadoBO.DefinirBDados(Me.LocalBDados)
                    oEstoqueAlmoxarifadoBO._salvar()

                End If

                Me._excluirSincronizacaoServidor(.IdSincronizacao)

            End With

            Return True

        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela EstoqueAlmoxarifado", ex.Message, AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Any failure inside the With block, whether a short key, a read, a save or the
            ' delete, lands here and is treated the same way.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow for EstoqueFisicoCombustivelPAF, with a three-part key.
    ''' </summary>
    Private Function _receberEstoqueFisicoCombustivelPAF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oEstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO = Nothing

        Try
            Dim oEstoqueFisicoCombustivelPAFBPNuvem As New EstoqueFisicoCombustivelPAFBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oEstoqueFisicoCombustivelPAFBPLocal As New EstoqueFisicoCombustivelPAFBP(Me.LocalBDados, Me.usuarioVO)

            oEstoqueFisicoCombustivelPAFBO = New EstoqueFisicoCombustivelPAFBO(Me.LocalBDados)

            With SincronizacaoBO

                ' The order is estoque, date, tanque, so the date sits in the middle, unlike the
                ' stock tables above where it is fourth. For example, "E1;d;T2" sends DtEstoque
                ' "d" and DsCdTanque "T2".
                Dim arrayDsChave() As String = .DsChave.Split(";")
                Dim DsCdEstoque As String = arrayDsChave(0)
                Dim DtEstoque As String = arrayDsChave(1)
                Dim DsCdTanque As String = arrayDsChave(2)

                '' Servidor
                oEstoqueFisicoCombustivelPAFBO = oEstoqueFisicoCombustivelPAFBPNuvem._obter(DsCdEstoque, DtEstoque, DsCdTanque)

                If oEstoqueFisicoCombustivelPAFBO IsNot Nothing Then

                    '' Local
                    oEstoqueFisicoCombustivelPAFBO.IcSincronizando = True
                    oEstoqueFisicoCombustivelPAFBO.DefinirBDados(Me.LocalBDados)
                    oEstoqueFisicoCombustivelPAFBO._salvar()

                End If

                ' Deleting the server entry after a successful local save keeps each entry applied
                ' once in the normal path.
                Me._excluirSincronizacaoServidor(.IdSincronizacao)

            End With

            Return True

        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela EstoqueFisicoCombustivelPAF", ex.Message, AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow for EstoqueLMC rows, named by four key parts.
    ''' </summary>
    Private Function _receberEstoqueLMC(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oEstoqueLMCBO As EstoqueLMCBO = Nothing

        Try
            Dim oEstoqueLMCBPNuvem As New EstoqueLMCBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oEstoqueLMCBPLocal As New EstoqueLMCBP(Me.LocalBDados, Me.usuarioVO)

            oEstoqueLMCBO = New EstoqueLMCBO(Me.LocalBDados)

            With SincronizacaoBO

                ' This key has no stock code. The parts are empresa, EAN, date and tanque, so the
                ' first part here is an empresa code, not a stock code as in _receberEstoque.
                Dim arrayDsChave() As String = .DsChave.Split(";")
                Dim DsCdEmpresa As String = arrayDsChave(0)
                Dim DsEAN As String = arrayDsChave(1)
                Dim DtEstoque As String = arrayDsChave(2)
                Dim DsCdTanque As String = arrayDsChave(3)

                '' Servidor
                oEstoqueLMCBO = oEstoqueLMCBPNuvem._obter(DsCdEmpresa, DsEAN, DtEstoque, DsCdTanque)

                If oEstoqueLMCBO IsNot Nothing Then

                    '' Local
                    oEstoqueLMCBO.IcSincronizando = True
                    oEstoqueLMCBO.DefinirBDados(Me.LocalBDados)
                    oEstoqueLMCBO._salvar()

                End If

                ' Reached only if the lookup and any local save completed without an exception.
                Me._excluirSincronizacaoServidor(.IdSincronizacao)

            End With

            Return True

        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela EstoqueLMC", ex.Message, AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow for EstoquePV, which has the widest key in this region.
    ''' </summary>
    Private Function _receberEstoquePV(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oEstoquePVBO As EstoquePVBO = Nothing

        Try
            Dim oEstoquePVBPNuvem As New EstoquePVBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oEstoquePVBPLocal As New EstoquePVBP(Me.LocalBDados, Me.usuarioVO)

            oEstoquePVBO = New EstoquePVBO(Me.LocalBDados)

            With SincronizacaoBO

                ' Five parts are required: estoque, sistema, PDV, date, loja. With "1;2;3;4",
                ' reading arrayDsChave(4) throws, and the method returns False while keeping the
                ' entry.
                Dim arrayDsChave() As String = .DsChave.Split(";")
                Dim DsCdEstoque As String = arrayDsChave(0)
                Dim DsCdSistema As String = arrayDsChave(1)
                Dim DsCdPDV As String = arrayDsChave(2)
                Dim DtEstoque As String = arrayDsChave(3)
                Dim DsCdLoja As String = arrayDsChave(4)

                '' Servidor
                oEstoquePVBO = oEstoquePVBPNuvem._obter(DsCdEstoque, DsCdSistema, DsCdPDV, DtEstoque, DsCdLoja)

                If oEstoquePVBO IsNot Nothing Then

                    '' Local
                    oEstoquePVBO.IcSincronizando = True
                    oEstoquePVBO.DefinirBDados(Me.LocalBDados)
                    oEstoquePVBO._salvar()

                End If

                Me._excluirSincronizacaoServidor(.IdSincronizacao)

            End With

            ' True tells the caller that this entry is finished and needs no retry.
            Return True

        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela EstoquePV", ex.Message, AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow for EstoqueSisTubulacao, with three key parts.
    ''' </summary>
    Private Function _receberEstoqueSisTubulacao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oEstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO = Nothing

        Try
            Dim oEstoqueSisTubulacaoBPNuvem As New EstoqueSisTubulacaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oEstoqueSisTubulacaoBPLocal As New EstoqueSisTubulacaoBP(Me.LocalBDados, Me.usuarioVO)

            oEstoqueSisTubulacaoBO = New EstoqueSisTubulacaoBO(Me.LocalBDados)

            With SincronizacaoBO

                ' The parts are estoque, bomba and date, in that order. A key with only two parts
                ' fails at arrayDsChave(2).
                Dim arrayDsChave() As String = .DsChave.Split(";")
                Dim DsCdEstoque As String = arrayDsChave(0)
                Dim DsCdBomba As String = arrayDsChave(1)
                Dim DtEstoque As String = arrayDsChave(2)

                '' Servidor
                oEstoqueSisTubulacaoBO = oEstoqueSisTubulacaoBPNuvem._obter(DsCdEstoque, DsCdBomba, DtEstoque)

                If oEstoqueSisTubulacaoBO IsNot Nothing Then

                    '' Local
                    oEstoqueSisTubulacaoBO.IcSincronizando = True
                    oEstoqueSisTubulacaoBO.DefinirBDados(Me.LocalBDados)
                    oEstoqueSisTubulacaoBO._salvar()

                End If

                Me._excluirSincronizacaoServidor(.IdSincronizacao)

            End With

            Return True

        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela EstoqueSisTubulacao", ex.Message, AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Connection-loss messages are rethrown after the event and log, so the caller sees
            ' the original exception object.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow for EventoFolhaDePagamento rows.
    ''' </summary>
    Private Function _receberEventoFolhaDePagamento(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oEventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO = Nothing

        Try
            Dim oEventoFolhaDePagamentoBPNuvem As New EventoFolhaDePagamentoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oEventoFolhaDePagamentoBPLocal As New EventoFolhaDePagamentoBP(Me.LocalBDados, Me.usuarioVO)

            oEventoFolhaDePagamentoBO = New EventoFolhaDePagamentoBO(Me.LocalBDados)

            With SincronizacaoBO

                ' A two-part key of grupo then evento. "G1;E7" reads group "G1", event "E7".
                Dim arrayDsChave() As String = .DsChave.Split(";")
                Dim DsCdGrupo As String = arrayDsChave(0)
                Dim DsCdEvento As String = arrayDsChave(1)

                '' Servidor
                oEventoFolhaDePagamentoBO = oEventoFolhaDePagamentoBPNuvem._obter(DsCdGrupo, DsCdEvento)

                If oEventoFolhaDePagamentoBO IsNot Nothing Then

                    '' Local
                    oEventoFolhaDePagamentoBO.IcSincronizando = True
                    oEventoFolhaDePagamentoBO.DefinirBDados(Me.LocalBDados)
                    oEventoFolhaDePagamentoBO._salvar()

                End If

                Me._excluirSincronizacaoServidor(.IdSincronizacao)

            End With

            Return True

        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela EventoFolhaDePagamento", ex.Message, AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow for per-employee payroll events, with a four-part key.
    ''' </summary>
    Private Function _receberEventoFolhaDePagamentoFuncionario(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oEventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO = Nothing

        Try
            Dim oEventoFolhaDePagamentoFuncionarioBPNuvem As New EventoFolhaDePagamentoFuncionarioBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oEventoFolhaDePagamentoFuncionarioBPLocal As New EventoFolhaDePagamentoFuncionarioBP(Me.LocalBDados, Me.usuarioVO)

            oEventoFolhaDePagamentoFuncionarioBO = New EventoFolhaDePagamentoFuncionarioBO(Me.LocalBDados)

            With SincronizacaoBO

                ' The parts are grupo, evento, crachá and month number. All are passed as strings,
                ' with no numeric check on NuNrMes here.
                Dim arrayDsChave() As String = .DsChave.Split(";")
                Dim DsCdGrupo As String = arrayDsChave(0)
                Dim DsCdEvento As String = arrayDsChave(1)
                Dim CdCracha As String = arrayDsChave(2)
                Dim NuNrMes As String = arrayDsChave(3)

                '' Servidor
                oEventoFolhaDePagamentoFuncionarioBO = oEventoFolhaDePagamentoFuncionarioBPNuvem._obter(DsCdGrupo, DsCdEvento, CdCracha, NuNrMes)

                ' The row is saved locally only if the server still has it for that employee and
                ' month.
                If oEventoFolhaDePagamentoFuncionarioBO IsNot Nothing Then

                    '' Local
                    oEventoFolhaDePagamentoFuncionarioBO.IcSincronizando = True
                    oEventoFolhaDePagamentoFuncionarioBO.DefinirBDados(Me.LocalBDados)
                    oEventoFolhaDePagamentoFuncionarioBO._salvar()

                End If

                Me._excluirSincronizacaoServidor(.IdSincronizacao)

            End With

            Return True

        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela EventoFolhaDePagamentoFuncionario", ex.Message, AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow for EventoNFe rows.
    ''' </summary>
    Private Function _receberEventoNFe(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oEventoNFeBO As EventoNFeBO = Nothing

        Try
            Dim oEventoNFeBPNuvem As New EventoNFeBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oEventoNFeBPLocal As New EventoNFeBP(Me.LocalBDados, Me.usuarioVO)

            oEventoNFeBO = New EventoNFeBO(Me.LocalBDados)

            With SincronizacaoBO

                ' A two-part key of empresa then evento. Extra parts after the second are ignored.
                Dim arrayDsChave() As String = .DsChave.Split(";")
                Dim DsCdEmpresa As String = arrayDsChave(0)
                Dim DsCdEvento As String = arrayDsChave(1)

                '' Servidor
                oEventoNFeBO = oEventoNFeBPNuvem._obter(DsCdEmpresa, DsCdEvento)

                If oEventoNFeBO IsNot Nothing Then

                    '' Local
                    oEventoNFeBO.IcSincronizando = True
                    oEventoNFeBO.DefinirBDados(Me.LocalBDados)
                    oEventoNFeBO._salvar()

                End If

                ' The entry is removed on the server whether or not a row was copied.
                Me._excluirSincronizacaoServidor(.IdSincronizacao)

            End With

            Return True

        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela EventoNFe", ex.Message, AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow for ExtratoEletronicoCartaoEDI rows.
    ''' </summary>
    Private Function _receberExtratoEletronicoCartaoEDI(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim oExtratoEletronicoCartaoEDIBO As ExtratoEletronicoCartaoEDIBO = Nothing

        Try
            Dim oExtratoEletronicoCartaoEDIBPNuvem As New ExtratoEletronicoCartaoEDIBP(Me.ServidorBDados, Me.usuarioVO)
            Dim oExtratoEletronicoCartaoEDIBPLocal As New ExtratoEletronicoCartaoEDIBP(Me.LocalBDados, Me.usuarioVO)

            oExtratoEletronicoCartaoEDIBO = New ExtratoEletronicoCartaoEDIBO(Me.LocalBDados)

            With SincronizacaoBO

                ' Three parts: empresa, cartão and the EDI sequence number, kept as text and
                ' passed to _obter in that order.
                Dim arrayDsChave() As String = .DsChave.Split(";")
                Dim DsCdEmpresa As String = arrayDsChave(0)
                Dim CdCartao As String = arrayDsChave(1)
                Dim NuSequencialDoEDI As String = arrayDsChave(2)

                '' Servidor
                oExtratoEletronicoCartaoEDIBO = oExtratoEletronicoCartaoEDIBPNuvem._obter(DsCdEmpresa, CdCartao, NuSequencialDoEDI)

                If oExtratoEletronicoCartaoEDIBO IsNot Nothing Then

                    '' Local
                    oExtratoEletronicoCartaoEDIBO.IcSincronizando = True
                    oExtratoEletronicoCartaoEDIBO.DefinirBDados(Me.LocalBDados)
                    oExtratoEletronicoCartaoEDIBO._salvar()

                End If

                Me._excluirSincronizacaoServidor(.IdSincronizacao)

            End With

            ' Reached after the local save, if any, and the server delete have both completed.
            Return True

        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ExtratoEletronicoCartaoEDI", ex.Message, AndamentoProcessamento.ERRO, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            ' Returning False instead of throwing lets the caller go on to the next entry; this
            ' entry stays on the server for a later attempt.
            Return False

        End Try

    End Function

#End Region

#End Region

End Class
