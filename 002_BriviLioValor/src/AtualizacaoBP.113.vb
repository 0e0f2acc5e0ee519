' Deletes records on the server database in response to pending entries in the synchronization
' queue, one function per table. Each function splits the entry's semicolon-separated DsChave into
' key fields in a fixed per-table order and passes them to the table's BP `_obter` to fetch the
' row. When a row is found, it binds the row to the BP's server connection, reloads it, marks it
' as synchronizing and deletes it. Only after that does it remove the queue entry through
' `_excluirSincronizacaoLocal`. Any exception raises `Andamento` with an error status, writes to
' the text log and returns False, and the queue entry is left in place.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.DFe
Imports FirebirdSql.Data.FirebirdClient
Imports Npgsql
Imports System.Drawing.Printing
Imports BriviLio.Valor.OFX

Partial Public Class AtualizacaoBP

#Region "Metodos"


    ''' <summary>
    ''' Removes one EventoFolhaDePagamentoFuncionario row whose key is company, year, month and
    ''' employee, in that order inside DsChave. It returns True both when the row was deleted and
    ''' when `_obter` found nothing. It returns False only when an exception was raised.
    ''' QtTotalDeRegistro and QtRegistroProcessado are not used for the work itself; they are passed
    ''' through to the `Andamento` event so the caller's progress display can place the error.
    ''' </summary>
    Private Function _excluirEventoFolhaDePagamentoFuncionarioServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim lEventoFolhaDePagamentoFuncionarioBP As New EventoFolhaDePagamentoFuncionarioBP(ServidorBDados, usuarioVO)
            Dim lEventoFolhaDePagamentoFuncionarioBO As New EventoFolhaDePagamentoFuncionarioBO(lEventoFolhaDePagamentoFuncionarioBP.BDados)
            ' With DsChave "E1;A1;M1;F1" the split gives four fields, taken by index 0 to 3.
            ' Fields beyond index 3 are ignored. A key with fewer than four fields makes the index
            ' access throw, which ends in the Catch block with a False result.
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim lsCdEmpresa As String = lsChave(0)
            Dim lsCdAno As String = lsChave(1)
            Dim lsCdMes As String = lsChave(2)
            Dim lsCdFuncionario As String = lsChave(3)
            ' The object created on the previous lines is replaced here by whatever `_obter`
            ' returns. Nothing means no row matched the four key values.
            lEventoFolhaDePagamentoFuncionarioBO = lEventoFolhaDePagamentoFuncionarioBP._obter(lsCdEmpresa, lsCdAno, lsCdMes, lsCdFuncionario)
            ' A missing row is not treated as an error: execution falls through to removing the
            ' queue entry, so a delete for a row that is already gone still clears that entry.
            If lEventoFolhaDePagamentoFuncionarioBO IsNot Nothing Then
                With lEventoFolhaDePagamentoFuncionarioBO
                    ' Binds the fetched object to the BDados of the BP built on ServidorBDados, so
                    ' the reload and delete below use the same connection the lookup used.
                    .DefinirBDados(lEventoFolhaDePagamentoFuncionarioBP.BDados)
                    ._consultar()
                    ' The flag is set after `_consultar` and before `_excluir`. If it were set
                    ' earlier, the reload could overwrite it; if it were set later, the delete
                    ' would run without it.
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' This is reached only when no exception occurred. A failed lookup or delete therefore
            ' leaves the queue entry untouched.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The error event carries the caller's counters unchanged, together with a fixed
            ' description that names the table and the exception message. The log call that
            ' follows records the full exception.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela EventoFolhaDePagamentoFuncionario", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the function above, for EventoFolhaDePagamento. The key has two fields, company
    ''' then event. For example, "E1;V9" yields lsCdEmpresa "E1" and lsCdEvento "V9". A DsChave
    ''' without a semicolon throws at index 1 and returns False.
    ''' </summary>
    Private Function _excluirEventoFolhaDePagamentoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim lEventoFolhaDePagamentoBP As New EventoFolhaDePagamentoBP(ServidorBDados, usuarioVO)
            Dim lEventoFolhaDePagamentoBO As New EventoFolhaDePagamentoBO(lEventoFolhaDePagamentoBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim lsCdEmpresa As String = lsChave(0)
            Dim lsCdEvento As String = lsChave(1)
            lEventoFolhaDePagamentoBO = lEventoFolhaDePagamentoBP._obter(lsCdEmpresa, lsCdEvento)
            If lEventoFolhaDePagamentoBO IsNot Nothing Then
                With lEventoFolhaDePagamentoBO
                    .DefinirBDados(lEventoFolhaDePagamentoBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela EventoFolhaDePagamento", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes an EstoqueSisTubulacao row keyed by company, EstoquePV sequence and movement date,
    ''' in that order. The date is passed to `_obter` as the raw string from DsChave, so its format
    ''' is whatever the producer of the queue entry wrote.
    ''' </summary>
    Private Function _excluirEstoqueSisTubulacaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim lEstoqueSisTubulacaoBP As New EstoqueSisTubulacaoBP(ServidorBDados, usuarioVO)
            Dim lEstoqueSisTubulacaoBO As New EstoqueSisTubulacaoBO(lEstoqueSisTubulacaoBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim lsCdEmpresa As String = lsChave(0)
            Dim lsSqEstoquePV As String = lsChave(1)
            Dim lsDtMovimento As String = lsChave(2)
            lEstoqueSisTubulacaoBO = lEstoqueSisTubulacaoBP._obter(lsCdEmpresa, lsSqEstoquePV, lsDtMovimento)
            If lEstoqueSisTubulacaoBO IsNot Nothing Then
                With lEstoqueSisTubulacaoBO
                    .DefinirBDados(lEstoqueSisTubulacaoBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela EstoqueSisTubulacao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes an EstoquePV row using five key fields: company, warehouse, item, movement date and
    ''' movement sequence. For example, "E1;W2;I3;D4;S5" maps position by position to those five
    ''' variables. Four or fewer fields throw at index 4, and the queue entry is kept.
    ''' </summary>
    Private Function _excluirEstoquePVServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim lEstoquePVBP As New EstoquePVBP(ServidorBDados, usuarioVO)
            Dim lEstoquePVBO As New EstoquePVBO(lEstoquePVBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim lsCdEmpresa As String = lsChave(0)
            Dim lsCdAlmoxarifado As String = lsChave(1)
            Dim lsCdItem As String = lsChave(2)
            Dim lsDtMovimentacao As String = lsChave(3)
            Dim lsSqMovimentacao As String = lsChave(4)
            lEstoquePVBO = lEstoquePVBP._obter(lsCdEmpresa, lsCdAlmoxarifado, lsCdItem, lsDtMovimentacao, lsSqMovimentacao)
            If lEstoquePVBO IsNot Nothing Then
                With lEstoquePVBO
                    .DefinirBDados(lEstoquePVBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela EstoquePV", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes an EstoqueLMC row. The key order here is company, item, LMC movement date and tank.
    ''' The item comes before the date, unlike the date-then-item order used for
    ''' EstoqueFisicoCombustivelPAF below. Swapping fields in either producer or consumer would
    ''' silently look up the wrong row or none at all.
    ''' </summary>
    Private Function _excluirEstoqueLMCServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim lEstoqueLMCBP As New EstoqueLMCBP(ServidorBDados, usuarioVO)
            Dim lEstoqueLMCBO As New EstoqueLMCBO(lEstoqueLMCBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim lsCdEmpresa As String = lsChave(0)
            Dim lsCdItem As String = lsChave(1)
            Dim lsDtMovimentoLMC As String = lsChave(2)
            Dim lsCdTanque As String = lsChave(3)
            lEstoqueLMCBO = lEstoqueLMCBP._obter(lsCdEmpresa, lsCdItem, lsDtMovimentoLMC, lsCdTanque)
            If lEstoqueLMCBO IsNot Nothing Then
                With lEstoqueLMCBO
                    .DefinirBDados(lEstoqueLMCBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela EstoqueLMC", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes an EstoqueFisicoCombustivelPAF row with a three-field key: company, movement date,
    ''' then item. If `_obter` returns Nothing, the queue entry is still removed and True is
    ''' returned.
    ''' </summary>
    Private Function _excluirEstoqueFisicoCombustivelPAFServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim lEstoqueFisicoCombustivelPAFBP As New EstoqueFisicoCombustivelPAFBP(ServidorBDados, usuarioVO)
            Dim lEstoqueFisicoCombustivelPAFBO As New EstoqueFisicoCombustivelPAFBO(lEstoqueFisicoCombustivelPAFBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim lsCdEmpresa As String = lsChave(0)
            Dim lsDtMovimento As String = lsChave(1)
            Dim lsCdItem As String = lsChave(2)
            lEstoqueFisicoCombustivelPAFBO = lEstoqueFisicoCombustivelPAFBP._obter(lsCdEmpresa, lsDtMovimento, lsCdItem)
            If lEstoqueFisicoCombustivelPAFBO IsNot Nothing Then
                With lEstoqueFisicoCombustivelPAFBO
                    .DefinirBDados(lEstoqueFisicoCombustivelPAFBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela EstoqueFisicoCombustivelPAF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes an EstoqueAlmoxarifado row keyed by company, item, warehouse and lot expiry date.
    ''' Item precedes warehouse here, whereas EstoquePV above puts warehouse before item. DsChave
    ''' must follow this function's own order.
    ''' </summary>
    Private Function _excluirEstoqueAlmoxarifadoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim lEstoqueAlmoxarifadoBP As New EstoqueAlmoxarifadoBP(ServidorBDados, usuarioVO)
            Dim lEstoqueAlmoxarifadoBO As New EstoqueAlmoxarifadoBO(lEstoqueAlmoxarifadoBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim lsCdEmpresa As String = lsChave(0)
            Dim lsCdItem As String = lsChave(1)
            Dim lsCdAlmoxarifado As String = lsChave(2)
            Dim lsDtValidadeLote As String = lsChave(3)
            lEstoqueAlmoxarifadoBO = lEstoqueAlmoxarifadoBP._obter(lsCdEmpresa, lsCdItem, lsCdAlmoxarifado, lsDtValidadeLote)
            If lEstoqueAlmoxarifadoBO IsNot Nothing Then
                With lEstoqueAlmoxarifadoBO
                    .DefinirBDados(lEstoqueAlmoxarifadoBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela EstoqueAlmoxarifado", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes an Estoque row keyed by company, stock store, item and movement date. Four fields
    ''' are read. Extra trailing fields in DsChave are ignored, and missing ones cause an exception
    ''' and a False result.
    ''' </summary>
    Private Function _excluirEstoqueServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim lEstoqueBP As New EstoqueBP(ServidorBDados, usuarioVO)
            Dim lEstoqueBO As New EstoqueBO(lEstoqueBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim lsCdEmpresa As String = lsChave(0)
            Dim lsCdLojaEstoque As String = lsChave(1)
            Dim lsCdItem As String = lsChave(2)
            Dim lsDtMovimento As String = lsChave(3)
            lEstoqueBO = lEstoqueBP._obter(lsCdEmpresa, lsCdLojaEstoque, lsCdItem, lsDtMovimento)
            If lEstoqueBO IsNot Nothing Then
                With lEstoqueBO
                    .DefinirBDados(lEstoqueBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Estoque", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes an EstadoCivil row using only the first DsChave field; there is no company field for
    ''' this table. Because splitting always yields at least one element, even an empty DsChave
    ''' reaches `_obter`, with an empty code.
    ''' </summary>
    Private Function _excluirEstadoCivilServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim lEstadoCivilBP As New EstadoCivilBP(ServidorBDados, usuarioVO)
            Dim lEstadoCivilBO As New EstadoCivilBO(lEstadoCivilBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim lsCdEstadoCivil As String = lsChave(0)
            lEstadoCivilBO = lEstadoCivilBP._obter(lsCdEstadoCivil)
            If lEstadoCivilBO IsNot Nothing Then
                With lEstadoCivilBO
                    .DefinirBDados(lEstadoCivilBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela EstadoCivil", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes an ErroAndamentoFechamentoDiario row. The first key field is a branch code rather
    ''' than a company code, followed by the daily closing progress code and the error sequence. For
    ''' example, "F1;P2;S3" selects branch "F1", progress "P2" and sequence "S3".
    ''' </summary>
    Private Function _excluirErroAndamentoFechamentoDiarioServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim lErroAndamentoFechamentoDiarioBP As New ErroAndamentoFechamentoDiarioBP(ServidorBDados, usuarioVO)
            Dim lErroAndamentoFechamentoDiarioBO As New ErroAndamentoFechamentoDiarioBO(lErroAndamentoFechamentoDiarioBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim lsCdFilial As String = lsChave(0)
            Dim lsCdAndamentoFechamentoDiario As String = lsChave(1)
            Dim lsSqErro As String = lsChave(2)
            lErroAndamentoFechamentoDiarioBO = lErroAndamentoFechamentoDiarioBP._obter(lsCdFilial, lsCdAndamentoFechamentoDiario, lsSqErro)
            If lErroAndamentoFechamentoDiarioBO IsNot Nothing Then
                With lErroAndamentoFechamentoDiarioBO
                    .DefinirBDados(lErroAndamentoFechamentoDiarioBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ErroAndamentoFechamentoDiario", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes an Entregador row keyed by company and courier code. On an exception, `Andamento`
    ''' reports the table name Entregador, `LogErrosEmTxt` is written under the "Sincronizacao"
    ''' category and False is returned.
    ''' </summary>
    Private Function _excluirEntregadorServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim lEntregadorBP As New EntregadorBP(ServidorBDados, usuarioVO)
            Dim lEntregadorBO As New EntregadorBO(lEntregadorBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim lsCdEmpresa As String = lsChave(0)
            Dim lsCdEntregador As String = lsChave(1)
            lEntregadorBO = lEntregadorBP._obter(lsCdEmpresa, lsCdEntregador)
            If lEntregadorBO IsNot Nothing Then
                With lEntregadorBO
                    .DefinirBDados(lEntregadorBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Entregador", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes an Emprestimo row keyed by company and loan code, following the same fetch, bind,
    ''' reload, flag and delete sequence. The queue entry is removed only after that sequence
    ''' completes or the row is found missing.
    ''' </summary>
    Private Function _excluirEmprestimoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim lEmprestimoBP As New EmprestimoBP(ServidorBDados, usuarioVO)
            Dim lEmprestimoBO As New EmprestimoBO(lEmprestimoBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim lsCdEmpresa As String = lsChave(0)
            Dim lsCdEmprestimo As String = lsChave(1)
            lEmprestimoBO = lEmprestimoBP._obter(lsCdEmpresa, lsCdEmprestimo)
            If lEmprestimoBO IsNot Nothing Then
                With lEmprestimoBO
                    .DefinirBDados(lEmprestimoBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Emprestimo", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes an EmpresaUsuaria row identified only by the company code in the first DsChave
    ''' field. As with the other functions, a True result means either the row was deleted or no row
    ''' matched that code.
    ''' </summary>
    Private Function _excluirEmpresaUsuariaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim lEmpresaUsuariaBP As New EmpresaUsuariaBP(ServidorBDados, usuarioVO)
            Dim lEmpresaUsuariaBO As New EmpresaUsuariaBO(lEmpresaUsuariaBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim lsCdEmpresa As String = lsChave(0)
            lEmpresaUsuariaBO = lEmpresaUsuariaBP._obter(lsCdEmpresa)
            If lEmpresaUsuariaBO IsNot Nothing Then
                With lEmpresaUsuariaBO
                    .DefinirBDados(lEmpresaUsuariaBP.BDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela EmpresaUsuaria", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

End Class
