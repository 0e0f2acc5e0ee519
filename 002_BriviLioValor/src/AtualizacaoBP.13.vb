' Copies single master-data records from the server database into the local database, one queued
' synchronization entry at a time. Each _receber function splits the entry's DsChave on semicolons
' into the key parts its entity's _obter expects. It fetches the record through a BP built on
' ServidorBDados, and if a record comes back it flags it IcSincronizando, rebinds it to
' LocalBDados and saves it there. Only after that does it delete the entry on the server through
' _excluirSincronizacaoServidor, so a failure before that point leaves the entry in place. Every
' error raises Andamento and is logged; the two connection-loss messages are rethrown, and any
' other error makes the function return False.
Imports Newtonsoft.Json

Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum
Imports System.Xml.Serialization
Imports System.Net.WebSockets
Imports System.Data.SqlClient
Imports Microsoft.Win32

Partial Public Class AtualizacaoBP

#Region "Receber"

    ''' <summary>
    ''' Receives one Fornecedor. DsChave holds the company code and then the supplier code, so
    ''' "1;250" gives cdEmpresaBD "1" and cdFornecedor "250", and any parts after the second are
    ''' ignored. A key with fewer than two parts makes arrChave(1) throw IndexOutOfRangeException,
    ''' which lands in the Catch and returns False. True means the entry was deleted on the server,
    ''' whether or not a record was found to save.
    ''' </summary>
    Private Function _receberFornecedor(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim FornecedorClienteBO As FornecedorBO = Nothing

        Try
            ' The fetch runs through a BP over the server database, while the write happens on the
            ' fetched BO itself once it has been rebound to the local database.
            Dim FornecedorServidorBP As New FornecedorBP(Me.ServidorBDados, Me.usuarioVO)
            Dim FornecedorClienteBP As New FornecedorBP(Me.LocalBDados, Me.usuarioVO)
            FornecedorClienteBO = New FornecedorBO(Me.LocalBDados)

            ' Key positions are fixed, so the order of the parts in DsChave must match the
            ' argument order of _obter below.
            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cdEmpresaBD As String = arrChave(0)
            Dim cdFornecedor As String = arrChave(1)

            Dim pFornecedor As FornecedorBO = FornecedorServidorBP._obter(cdEmpresaBD, cdFornecedor)

            FornecedorClienteBO = pFornecedor

            ' A Nothing result from the server skips the save, but execution still reaches the
            ' deletion and returns True. A record missing on the server is therefore treated as
            ' done, not as an error.
            If FornecedorClienteBO IsNot Nothing Then
                ' The flag is set on this object before _salvar runs, so that save sees it.
                FornecedorClienteBO.IcSincronizando = True
                ' The object comes from _obter on the server connection. Rebinding it to
                ' LocalBDados before _salvar is what points that save at the local database.
                FornecedorClienteBO.DefinirBDados(Me.LocalBDados)
                FornecedorClienteBO._salvar()
            End If

            ' The deletion sits after the save inside the same Try. If fetching or saving throws,
            ' this line is skipped and the entry stays on the server. If the deletion itself
            ' throws, the local save has already happened and the Catch still runs.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Both counters are reported exactly as received. This function never advances
            ' QtRegistroProcessado, so the caller keeps the progress count.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Fornecedor", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' The check matches message text, so only a closed-connection message or a remote-host
            ' cancellation message, worded exactly as here, reaches the caller. Any other error,
            ' including a connection error worded differently, is logged and turned into False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' Rethrowing hands a lost connection to the caller, which then decides what
                ' happens to the remaining entries. The event and the log entry have already been
                ' written by this point.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one Funcao keyed by a single part. DsChave "7" gives cdFuncao "7", and extra parts
    ''' do no harm because only arrChave(0) is read. Unlike the Fornecedor key there is no company
    ''' part. The fetch, rebind, save and delete sequence and the error handling are the same as in
    ''' _receberFornecedor.
    ''' </summary>
    Private Function _receberFuncao(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim FuncaoClienteBO As FuncaoBO = Nothing

        Try
            Dim FuncaoServidorBP As New FuncaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim FuncaoClienteBP As New FuncaoBP(Me.LocalBDados, Me.usuarioVO)
            FuncaoClienteBO = New FuncaoBO(Me.LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cdFuncao As String = arrChave(0)

            ' _obter here takes only the function code, so the server record is found without any
            ' company scope.
            Dim pFuncao As FuncaoBO = FuncaoServidorBP._obter(cdFuncao)

            FuncaoClienteBO = pFuncao

            If FuncaoClienteBO IsNot Nothing Then
                FuncaoClienteBO.IcSincronizando = True
                FuncaoClienteBO.DefinirBDados(Me.LocalBDados)
                FuncaoClienteBO._salvar()
            End If

            ' This is reached only when the fetch and any save succeeded, so a failed save keeps
            ' the entry on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Funcao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one Funcionario with a two-part key of company code and employee code: "3;1024"
    ''' gives cdEmpresaBD "3" and cdFuncionario "1024". A single-part key throws on arrChave(1) and
    ''' returns False with the entry kept.
    ''' </summary>
    Private Function _receberFuncionario(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim FuncionarioClienteBO As FuncionarioBO = Nothing

        Try
            Dim FuncionarioServidorBP As New FuncionarioBP(Me.ServidorBDados, Me.usuarioVO)
            Dim FuncionarioClienteBP As New FuncionarioBP(Me.LocalBDados, Me.usuarioVO)
            FuncionarioClienteBO = New FuncionarioBO(Me.LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cdEmpresaBD As String = arrChave(0)
            Dim cdFuncionario As String = arrChave(1)

            ' Nothing here still leads to deleting the entry and returning True.
            Dim pFuncionario As FuncionarioBO = FuncionarioServidorBP._obter(cdEmpresaBD, cdFuncionario)

            FuncionarioClienteBO = pFuncionario

            If FuncionarioClienteBO IsNot Nothing Then
                FuncionarioClienteBO.IcSincronizando = True
                FuncionarioClienteBO.DefinirBDados(Me.LocalBDados)
                FuncionarioClienteBO._salvar()
            End If

            ' The deletion follows the local save, so an entry is removed only after its record
            ' reached the local database or was absent on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Funcionario", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one GradeComissao, the only entity in this group with a four-part key of company,
    ''' commission type, initial percentage and grade code. "1;2;5;3" gives cdEmpresaBD "1",
    ''' cdTipoComissao "2", pcComissaoInicial "5" and cdGradeComissao "3". Fewer than four parts
    ''' throws on the missing index and returns False.
    ''' </summary>
    Private Function _receberGradeComissao(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim GradeComissaoClienteBO As GradeComissaoBO = Nothing

        Try
            Dim GradeComissaoServidorBP As New GradeComissaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim GradeComissaoClienteBP As New GradeComissaoBP(Me.LocalBDados, Me.usuarioVO)
            GradeComissaoClienteBO = New GradeComissaoBO(Me.LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cdEmpresaBD As String = arrChave(0)
            Dim cdTipoComissao As String = arrChave(1)
            ' The initial percentage stays the raw text from the key and is handed to _obter as a
            ' string. Its formatting in DsChave must therefore be what _obter accepts.
            Dim pcComissaoInicial As String = arrChave(2)
            Dim cdGradeComissao As String = arrChave(3)

            Dim pGradeComissao As GradeComissaoBO = GradeComissaoServidorBP._obter(cdEmpresaBD, cdTipoComissao, pcComissaoInicial, cdGradeComissao)

            GradeComissaoClienteBO = pGradeComissao

            If GradeComissaoClienteBO IsNot Nothing Then
                GradeComissaoClienteBO.IcSincronizando = True
                GradeComissaoClienteBO.DefinirBDados(Me.LocalBDados)
                GradeComissaoClienteBO._salvar()
            End If

            ' As in the other receivers, the entry is deleted only after the save succeeded or no
            ' record was found.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela GradeComissao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one GrauInstrucao keyed only by cdGrauInstrucao from the first part of DsChave. It
    ''' follows the same fetch, flag, rebind, save, delete and error-handling sequence as the other
    ''' receivers.
    ''' </summary>
    Private Function _receberGrauInstrucao(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim GrauInstrucaoClienteBO As GrauInstrucaoBO = Nothing

        Try
            Dim GrauInstrucaoServidorBP As New GrauInstrucaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim GrauInstrucaoClienteBP As New GrauInstrucaoBP(Me.LocalBDados, Me.usuarioVO)
            GrauInstrucaoClienteBO = New GrauInstrucaoBO(Me.LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cdGrauInstrucao As String = arrChave(0)

            Dim pGrauInstrucao As GrauInstrucaoBO = GrauInstrucaoServidorBP._obter(cdGrauInstrucao)

            GrauInstrucaoClienteBO = pGrauInstrucao

            If GrauInstrucaoClienteBO IsNot Nothing Then
                GrauInstrucaoClienteBO.IcSincronizando = True
                GrauInstrucaoClienteBO.DefinirBDados(Me.LocalBDados)
                GrauInstrucaoClienteBO._salvar()
            End If

            ' Deleting the entry here, after the save, means a failed save leaves it on the
            ' server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela GrauInstrucao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only the two connection-loss messages propagate. Every other failure of this record
            ' is logged and returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one GrupoCliente using a single-part key, cdGrupoCliente from arrChave(0). The
    ''' server lookup has no company part, so the record is found by group code alone.
    ''' </summary>
    Private Function _receberGrupoCliente(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim GrupoClienteClienteBO As GrupoClienteBO = Nothing

        Try
            Dim GrupoClienteServidorBP As New GrupoClienteBP(Me.ServidorBDados, Me.usuarioVO)
            Dim GrupoClienteClienteBP As New GrupoClienteBP(Me.LocalBDados, Me.usuarioVO)
            GrupoClienteClienteBO = New GrupoClienteBO(Me.LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cdGrupoCliente As String = arrChave(0)

            Dim pGrupoCliente As GrupoClienteBO = GrupoClienteServidorBP._obter(cdGrupoCliente)

            GrupoClienteClienteBO = pGrupoCliente

            If GrupoClienteClienteBO IsNot Nothing Then
                GrupoClienteClienteBO.IcSincronizando = True
                GrupoClienteClienteBO.DefinirBDados(Me.LocalBDados)
                GrupoClienteClienteBO._salvar()
            End If

            ' This is reached whether or not the server returned a record, so a missing group
            ' still clears its entry.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela GrupoCliente", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one GrupoContaAReceber with a single-part key. Apart from the type and table name
    ''' in the progress message, it is identical to the other single-key receivers.
    ''' </summary>
    Private Function _receberGrupoContaAReceber(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim GrupoContaAReceberClienteBO As GrupoContaAReceberBO = Nothing

        Try
            Dim GrupoContaAReceberServidorBP As New GrupoContaAReceberBP(Me.ServidorBDados, Me.usuarioVO)
            Dim GrupoContaAReceberClienteBP As New GrupoContaAReceberBP(Me.LocalBDados, Me.usuarioVO)
            GrupoContaAReceberClienteBO = New GrupoContaAReceberBO(Me.LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cdGrupoContaAReceber As String = arrChave(0)

            Dim pGrupoContaAReceber As GrupoContaAReceberBO = GrupoContaAReceberServidorBP._obter(cdGrupoContaAReceber)

            GrupoContaAReceberClienteBO = pGrupoContaAReceber

            If GrupoContaAReceberClienteBO IsNot Nothing Then
                GrupoContaAReceberClienteBO.IcSincronizando = True
                GrupoContaAReceberClienteBO.DefinirBDados(Me.LocalBDados)
                GrupoContaAReceberClienteBO._salvar()
            End If

            ' The entry is removed only after the save step completed without an exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela GrupoContaAReceber", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Matching on message text makes the rethrow depend on the exact wording of these two
            ' messages.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one GrupoContaDRE with a two-part key of group code and decimal code, with no
    ''' company part. "4;1.2" gives cdGrupoContaDRE "4" and cdGrupoContaDecimal "1.2". A single-part
    ''' key throws on arrChave(1) and returns False.
    ''' </summary>
    Private Function _receberGrupoContaDRE(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim GrupoContaDREClienteBO As GrupoContaDREBO = Nothing

        Try
            Dim GrupoContaDREServidorBP As New GrupoContaDREBP(Me.ServidorBDados, Me.usuarioVO)
            Dim GrupoContaDREClienteBP As New GrupoContaDREBP(Me.LocalBDados, Me.usuarioVO)
            GrupoContaDREClienteBO = New GrupoContaDREBO(Me.LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cdGrupoContaDRE As String = arrChave(0)
            Dim cdGrupoContaDecimal As String = arrChave(1)

            ' Both parts go to _obter as strings in key order, so swapping them in DsChave would
            ' look up a different record.
            Dim pGrupoContaDRE As GrupoContaDREBO = GrupoContaDREServidorBP._obter(cdGrupoContaDRE, cdGrupoContaDecimal)

            GrupoContaDREClienteBO = pGrupoContaDRE

            If GrupoContaDREClienteBO IsNot Nothing Then
                GrupoContaDREClienteBO.IcSincronizando = True
                GrupoContaDREClienteBO.DefinirBDados(Me.LocalBDados)
                GrupoContaDREClienteBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela GrupoContaDRE", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one GrupoNBM keyed by the first part of DsChave alone. A Nothing result from the
    ''' server is not saved, but the entry is still deleted and True returned.
    ''' </summary>
    Private Function _receberGrupoNBM(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim GrupoNBMClienteBO As GrupoNBMBO = Nothing

        Try
            Dim GrupoNBMServidorBP As New GrupoNBMBP(Me.ServidorBDados, Me.usuarioVO)
            Dim GrupoNBMClienteBP As New GrupoNBMBP(Me.LocalBDados, Me.usuarioVO)
            GrupoNBMClienteBO = New GrupoNBMBO(Me.LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cdGrupoNBM As String = arrChave(0)

            Dim pGrupoNBM As GrupoNBMBO = GrupoNBMServidorBP._obter(cdGrupoNBM)

            GrupoNBMClienteBO = pGrupoNBM

            If GrupoNBMClienteBO IsNot Nothing Then
                GrupoNBMClienteBO.IcSincronizando = True
                GrupoNBMClienteBO.DefinirBDados(Me.LocalBDados)
                GrupoNBMClienteBO._salvar()
            End If

            ' A failure in _obter or _salvar skips this line, so the entry survives for the failed
            ' record.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela GrupoNBM", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one GrupoProduto keyed by cdGrupoProduto from arrChave(0). The flow and the return
    ''' values are the same as in the other single-key receivers.
    ''' </summary>
    Private Function _receberGrupoProduto(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim GrupoProdutoClienteBO As GrupoProdutoBO = Nothing

        Try
            Dim GrupoProdutoServidorBP As New GrupoProdutoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim GrupoProdutoClienteBP As New GrupoProdutoBP(Me.LocalBDados, Me.usuarioVO)
            GrupoProdutoClienteBO = New GrupoProdutoBO(Me.LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cdGrupoProduto As String = arrChave(0)

            Dim pGrupoProduto As GrupoProdutoBO = GrupoProdutoServidorBP._obter(cdGrupoProduto)

            GrupoProdutoClienteBO = pGrupoProduto

            If GrupoProdutoClienteBO IsNot Nothing Then
                GrupoProdutoClienteBO.IcSincronizando = True
                GrupoProdutoClienteBO.DefinirBDados(Me.LocalBDados)
                ' The save runs against LocalBDados because the object was rebound just before it.
                GrupoProdutoClienteBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela GrupoProduto", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one GrupoProdutoTef. Its single key part is read into cdGrupoProdutoTefEmpr and
    ''' passed unchanged to _obter, so DsChave must hold exactly the value that _obter looks up by.
    ''' </summary>
    Private Function _receberGrupoProdutoTef(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim GrupoProdutoTefClienteBO As GrupoProdutoTefBO = Nothing

        Try
            Dim GrupoProdutoTefServidorBP As New GrupoProdutoTefBP(Me.ServidorBDados, Me.usuarioVO)
            Dim GrupoProdutoTefClienteBP As New GrupoProdutoTefBP(Me.LocalBDados, Me.usuarioVO)
            GrupoProdutoTefClienteBO = New GrupoProdutoTefBO(Me.LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cdGrupoProdutoTefEmpr As String = arrChave(0)

            Dim pGrupoProdutoTef As GrupoProdutoTefBO = GrupoProdutoTefServidorBP._obter(cdGrupoProdutoTefEmpr)

            GrupoProdutoTefClienteBO = pGrupoProdutoTef

            If GrupoProdutoTefClienteBO IsNot Nothing Then
                GrupoProdutoTefClienteBO.IcSincronizando = True
                GrupoProdutoTefClienteBO.DefinirBDados(Me.LocalBDados)
                GrupoProdutoTefClienteBO._salvar()
            End If

            ' As elsewhere, the entry is deleted only after a successful save or an empty lookup.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela GrupoProdutoTef", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one GrupoTipoRecebimento keyed by the first part of DsChave. It follows the same
    ''' server-fetch, local-save and entry-deletion order.
    ''' </summary>
    Private Function _receberGrupoTipoRecebimento(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim GrupoTipoRecebimentoClienteBO As GrupoTipoRecebimentoBO = Nothing

        Try
            Dim GrupoTipoRecebimentoServidorBP As New GrupoTipoRecebimentoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim GrupoTipoRecebimentoClienteBP As New GrupoTipoRecebimentoBP(Me.LocalBDados, Me.usuarioVO)
            GrupoTipoRecebimentoClienteBO = New GrupoTipoRecebimentoBO(Me.LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cdGrupoTipoRecebimento As String = arrChave(0)

            Dim pGrupoTipoRecebimento As GrupoTipoRecebimentoBO = GrupoTipoRecebimentoServidorBP._obter(cdGrupoTipoRecebimento)

            GrupoTipoRecebimentoClienteBO = pGrupoTipoRecebimento

            If GrupoTipoRecebimentoClienteBO IsNot Nothing Then
                GrupoTipoRecebimentoClienteBO.IcSincronizando = True
                GrupoTipoRecebimentoClienteBO.DefinirBDados(Me.LocalBDados)
                GrupoTipoRecebimentoClienteBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela GrupoTipoRecebimento", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Any error other than the two connection messages is logged and becomes False, and
            ' the entry stays on the server.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Receives one GrupoTributacaoPIS keyed only by cdGrupoTributacaoPIS. True means the entry was
    ''' deleted. False means an error other than connection loss occurred, the error was logged and
    ''' reported through Andamento, and the entry was left in place.
    ''' </summary>
    Private Function _receberGrupoTributacaoPIS(ByVal SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim GrupoTributacaoPISClienteBO As GrupoTributacaoPISBO = Nothing

        Try
            Dim GrupoTributacaoPISServidorBP As New GrupoTributacaoPISBP(Me.ServidorBDados, Me.usuarioVO)
            Dim GrupoTributacaoPISClienteBP As New GrupoTributacaoPISBP(Me.LocalBDados, Me.usuarioVO)
            GrupoTributacaoPISClienteBO = New GrupoTributacaoPISBO(Me.LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim cdGrupoTributacaoPIS As String = arrChave(0)

            Dim pGrupoTributacaoPIS As GrupoTributacaoPISBO = GrupoTributacaoPISServidorBP._obter(cdGrupoTributacaoPIS)

            GrupoTributacaoPISClienteBO = pGrupoTributacaoPIS

            If GrupoTributacaoPISClienteBO IsNot Nothing Then
                GrupoTributacaoPISClienteBO.IcSincronizando = True
                GrupoTributacaoPISClienteBO.DefinirBDados(Me.LocalBDados)
                GrupoTributacaoPISClienteBO._salvar()
            End If

            ' This deletion is the last step, reached only when the lookup and any local save
            ' raised no exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela GrupoTributacaoPIS", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' A lost connection is rethrown after the progress event and the log write, so the
                ' caller still sees the original exception.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

#End Region

End Class
