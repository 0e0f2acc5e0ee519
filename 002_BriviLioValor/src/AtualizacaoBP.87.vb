' Applies deletions received as synchronization entries to the local database, with one private
' function per table, all following the same steps. Each function splits the entry's DsChave on
' ';' into its table's key fields by position and looks the record up with that table's BP
' `_obter`. If a record comes back, it binds the BO to LocalBDados, reloads it with `_consultar`,
' sets IcSincronizando and calls `_excluir`. It then removes the entry on the server through
' `_excluirSincronizacaoServidor` and returns True. Any exception, including a key with too few
' fields, raises Andamento as an error, is written to the text log and returns False.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

#Region "Declarações"

#End Region

#Region "Métodos"

#Region "Exclusão"
    ''' <summary>
    ''' Deletes one EstoqueLMC row named by a synchronization entry. QtTotalDeRegistro and
    ''' QtRegistroProcessado are used only to report progress in the Andamento event when something
    ''' fails. Returns True when the lookup, the optional delete and the server cleanup all finish
    ''' without an exception, and False otherwise.
    ''' </summary>
    Private Function _excluirEstoqueLMCLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EstoqueLMCBP As EstoqueLMCBP = New EstoqueLMCBP(LocalBDados, usuarioVO)
            Dim _EstoqueLMCBO As EstoqueLMCBO = New EstoqueLMCBO(LocalBDados)
            ' The key is positional and its field order must match the `_obter` parameters below.
            ' Extra fields are ignored; too few fields make an index read throw, which lands in
            ' the Catch.
            Dim splitedKey As String() = SincronizacaoBO.DsChave.Split(";")


            ' Four fields in the order company, year, month, product. For example, DsChave
            ' "7;2;3;9" gives IdEmpresa "7", anoCompetencia "2", mesCompetencia "3" and Produto
            ' "9". All four stay strings and are passed to `_obter` unconverted.
            Dim IdEmpresa As String = splitedKey(0)
            Dim anoCompetencia As String = splitedKey(1)
            Dim mesCompetencia As String = splitedKey(2)
            Dim Produto As String = splitedKey(3)

            ' Replaces the BO built above with the lookup result. When no row matches, a result of
            ' Nothing skips the delete but still reaches the server cleanup.
            _EstoqueLMCBO = _EstoqueLMCBP._obter(IdEmpresa, anoCompetencia, mesCompetencia, Produto)

            If _EstoqueLMCBO IsNot Nothing Then
                With _EstoqueLMCBO
                    ' Order matters here: the connection is bound first so that `_consultar` and
                    ' `_excluir` run against LocalBDados. IcSincronizando is set just before
                    ' `_excluir`, so the deletion runs with that flag on.
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' Reached whether or not a local row existed, so an entry for a row that is already
            ' gone is still consumed. If this call throws, the local delete has already happened
            ' and the function still returns False.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The step number sent is the caller's processed count and the text names the table,
            ' so the listener can tell which entry failed. The error is also logged under
            ' "Sincronizacao" before returning False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela EstoqueLMC", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same steps as the EstoqueLMC deletion, for EstoqueFisicoCombustivelPAF, but with a
    ''' three-field key.
    ''' </summary>
    Private Function _excluirEstoqueFisicoCombustivelPAFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EstoqueFisicoCombustivelPAFBP As EstoqueFisicoCombustivelPAFBP = New EstoqueFisicoCombustivelPAFBP(LocalBDados, usuarioVO)
            Dim _EstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO = New EstoqueFisicoCombustivelPAFBO(LocalBDados)
            Dim splitedKey As String() = SincronizacaoBO.DsChave.Split(";")


            ' Key order is company, month, product, with no year field. A DsChave with only two
            ' parts throws at splitedKey(2) and returns False, without deleting anything or
            ' touching the server entry.
            Dim IdEmpresa As String = splitedKey(0)
            Dim mesCompetencia As String = splitedKey(1)
            Dim Produto As String = splitedKey(2)

            _EstoqueFisicoCombustivelPAFBO = _EstoqueFisicoCombustivelPAFBP._obter(IdEmpresa, mesCompetencia, Produto)

            If _EstoqueFisicoCombustivelPAFBO IsNot Nothing Then
                With _EstoqueFisicoCombustivelPAFBO
                    ' Binds LocalBDados before reloading and deleting, as in the other functions,
                    ' so the BO returned by `_obter` works on the local connection.
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' Removes the server entry even when `_obter` found nothing locally.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela EstoqueFisicoCombustivelPAF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Removes an EstoqueAlmoxarifado row. It uses the same four-field layout as the Estoque
    ''' deletion below, so entries for either table carry their keys in the same order.
    ''' </summary>
    Private Function _excluirEstoqueAlmoxarifadoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EstoqueAlmoxarifadoBP As EstoqueAlmoxarifadoBP = New EstoqueAlmoxarifadoBP(LocalBDados, usuarioVO)
            Dim _EstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO = New EstoqueAlmoxarifadoBO(LocalBDados)
            Dim splitedKey As String() = SincronizacaoBO.DsChave.Split(";")


            ' Fields are company, product, storeroom, and competence start, taken as text. For
            ' example, "1;40;2;X" gives IdProduto "40" and IdAlmoxarifado "2". Swapping product
            ' and storeroom in the key would look up a different row, or none.
            Dim IdEmpresa As String = splitedKey(0)
            Dim IdProduto As String = splitedKey(1)
            Dim IdAlmoxarifado As String = splitedKey(2)
            Dim dataInicioCompetencia As String = splitedKey(3)

            _EstoqueAlmoxarifadoBO = _EstoqueAlmoxarifadoBP._obter(IdEmpresa, IdProduto, IdAlmoxarifado, dataInicioCompetencia)

            If _EstoqueAlmoxarifadoBO IsNot Nothing Then
                With _EstoqueAlmoxarifadoBO
                    ' The lookup result is rebound, reloaded with `_consultar`, flagged and then
                    ' deleted, in that order.
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' A failure reports the step number and total given by the caller and returns False,
            ' leaving the server entry unless the exception came from its removal.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela EstoqueAlmoxarifado", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Estoque deletion. It mirrors the EstoqueAlmoxarifado function, including the key layout and
    ''' the server cleanup, differing only in the BP and BO types and the table name in the error
    ''' event.
    ''' </summary>
    Private Function _excluirEstoqueLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EstoqueBP As EstoqueBP = New EstoqueBP(LocalBDados, usuarioVO)
            Dim _EstoqueBO As EstoqueBO = New EstoqueBO(LocalBDados)
            Dim splitedKey As String() = SincronizacaoBO.DsChave.Split(";")


            ' Same positional fields as the EstoqueAlmoxarifado key: company, product, storeroom,
            ' and competence start.
            Dim IdEmpresa As String = splitedKey(0)
            Dim IdProduto As String = splitedKey(1)
            Dim IdAlmoxarifado As String = splitedKey(2)
            Dim dataInicioCompetencia As String = splitedKey(3)

            _EstoqueBO = _EstoqueBP._obter(IdEmpresa, IdProduto, IdAlmoxarifado, dataInicioCompetencia)

            ' When no row matches, the function skips straight to the server cleanup and still
            ' returns True.
            If _EstoqueBO IsNot Nothing Then
                With _EstoqueBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Estoque", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' EstadoCivil deletion, the only function here, besides EmpresaUsuaria, whose key has a single
    ''' field.
    ''' </summary>
    Private Function _excluirEstadoCivilLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EstadoCivilBP As EstadoCivilBP = New EstadoCivilBP(LocalBDados, usuarioVO)
            Dim _EstadoCivilBO As EstadoCivilBO = New EstadoCivilBO(LocalBDados)
            Dim splitedKey As String() = SincronizacaoBO.DsChave.Split(";")


            ' Only the first field is read. A key such as "5;8" still resolves to IdEstadoCivil
            ' "5", and the rest of the string is ignored.
            Dim IdEstadoCivil As String = splitedKey(0)

            _EstadoCivilBO = _EstadoCivilBP._obter(IdEstadoCivil)

            If _EstadoCivilBO IsNot Nothing Then
                With _EstadoCivilBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' The entry is consumed on the server after the local step, whether or not a row was
            ' deleted.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela EstadoCivil", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes an ErroAndamentoFechamentoDiario row, identified by company, branch and closing day.
    ''' </summary>
    Private Function _excluirErroAndamentoFechamentoDiarioLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _ErroAndamentoFechamentoDiarioBP As ErroAndamentoFechamentoDiarioBP = New ErroAndamentoFechamentoDiarioBP(LocalBDados, usuarioVO)
            Dim _ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO = New ErroAndamentoFechamentoDiarioBO(LocalBDados)
            Dim splitedKey As String() = SincronizacaoBO.DsChave.Split(";")


            ' For example, DsChave "3;12;D" gives IdEmpresa "3", IdFilial "12" and FechamentoDia
            ' "D". The day is passed to `_obter` as the raw text from the key, with no parsing
            ' here.
            Dim IdEmpresa As String = splitedKey(0)
            Dim IdFilial As String = splitedKey(1)
            Dim FechamentoDia As String = splitedKey(2)

            _ErroAndamentoFechamentoDiarioBO = _ErroAndamentoFechamentoDiarioBP._obter(IdEmpresa, IdFilial, FechamentoDia)

            If _ErroAndamentoFechamentoDiarioBO IsNot Nothing Then
                With _ErroAndamentoFechamentoDiarioBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ErroAndamentoFechamentoDiario", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Entregador deletion with a two-field key, company then delivery person.
    ''' </summary>
    Private Function _excluirEntregadorLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EntregadorBP As EntregadorBP = New EntregadorBP(LocalBDados, usuarioVO)
            Dim _EntregadorBO As EntregadorBO = New EntregadorBO(LocalBDados)
            Dim splitedKey As String() = SincronizacaoBO.DsChave.Split(";")


            Dim IdEmpresa As String = splitedKey(0)
            ' A key without a ';' has only one element, so this read throws and the function
            ' returns False after reporting the error.
            Dim IdEntregador As String = splitedKey(1)

            _EntregadorBO = _EntregadorBP._obter(IdEmpresa, IdEntregador)

            If _EntregadorBO IsNot Nothing Then
                With _EntregadorBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Entregador", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Emprestimo deletion with a two-field key, company then loan id. It follows the same lookup,
    ''' flag, delete and server-cleanup sequence as the others.
    ''' </summary>
    Private Function _excluirEmprestimoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EmprestimoBP As EmprestimoBP = New EmprestimoBP(LocalBDados, usuarioVO)
            Dim _EmprestimoBO As EmprestimoBO = New EmprestimoBO(LocalBDados)
            Dim splitedKey As String() = SincronizacaoBO.DsChave.Split(";")


            Dim IdEmpresa As String = splitedKey(0)
            Dim IdEmprestimo As String = splitedKey(1)

            _EmprestimoBO = _EmprestimoBP._obter(IdEmpresa, IdEmprestimo)

            If _EmprestimoBO IsNot Nothing Then
                With _EmprestimoBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' A successful return means the server entry is gone, so the caller should not expect
            ' to see this entry again.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Emprestimo", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' EmpresaUsuaria deletion, keyed by the company id alone.
    ''' </summary>
    Private Function _excluirEmpresaUsuariaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EmpresaUsuariaBP As EmpresaUsuariaBP = New EmpresaUsuariaBP(LocalBDados, usuarioVO)
            Dim _EmpresaUsuariaBO As EmpresaUsuariaBO = New EmpresaUsuariaBO(LocalBDados)
            Dim splitedKey As String() = SincronizacaoBO.DsChave.Split(";")


            Dim IdEmpresa As String = splitedKey(0)

            ' `_obter` receives only IdEmpresa, so the first field of DsChave alone selects the
            ' row.
            _EmpresaUsuariaBO = _EmpresaUsuariaBP._obter(IdEmpresa)

            If _EmpresaUsuariaBO IsNot Nothing Then
                With _EmpresaUsuariaBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela EmpresaUsuaria", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Empenho deletion, keyed by company, supplier and product.
    ''' </summary>
    Private Function _excluirEmpenhoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _EmpenhoBP As EmpenhoBP = New EmpenhoBP(LocalBDados, usuarioVO)
            Dim _EmpenhoBO As EmpenhoBO = New EmpenhoBO(LocalBDados)
            Dim splitedKey As String() = SincronizacaoBO.DsChave.Split(";")


            Dim IdEmpresa As String = splitedKey(0)
            Dim idFornecedor As String = splitedKey(1)
            ' This third field is read into IcProduto and passed to `_obter` in the third
            ' position.
            Dim IcProduto As String = splitedKey(2)

            _EmpenhoBO = _EmpenhoBP._obter(IdEmpresa, idFornecedor, IcProduto)

            If _EmpenhoBO IsNot Nothing Then
                With _EmpenhoBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Empenho", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' ECFRegistro60Mestre deletion. Its key has the same three-field layout as
    ''' EstoqueFisicoCombustivelPAF: company, month, product.
    ''' </summary>
    Private Function _excluirECFRegistro60MestreLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _ECFRegistro60MestreBP As ECFRegistro60MestreBP = New ECFRegistro60MestreBP(LocalBDados, usuarioVO)
            Dim _ECFRegistro60MestreBO As ECFRegistro60MestreBO = New ECFRegistro60MestreBO(LocalBDados)
            Dim splitedKey As String() = SincronizacaoBO.DsChave.Split(";")


            Dim IdEmpresa As String = splitedKey(0)
            Dim mesCompetencia As String = splitedKey(1)
            Dim Produto As String = splitedKey(2)

            ' The fields are passed in the same order they appear in DsChave.
            _ECFRegistro60MestreBO = _ECFRegistro60MestreBP._obter(IdEmpresa, mesCompetencia, Produto)

            If _ECFRegistro60MestreBO IsNot Nothing Then
                With _ECFRegistro60MestreBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ECFRegistro60Mestre", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' ECFRegistro60Analitico deletion. Its key inserts the ECF reference between the company and
    ''' the month, so it has four fields.
    ''' </summary>
    Private Function _excluirECFRegistro60AnaliticoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _ECFRegistro60AnaliticoBP As ECFRegistro60AnaliticoBP = New ECFRegistro60AnaliticoBP(LocalBDados, usuarioVO)
            Dim _ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO = New ECFRegistro60AnaliticoBO(LocalBDados)
            Dim splitedKey As String() = SincronizacaoBO.DsChave.Split(";")


            Dim IdEmpresa As String = splitedKey(0)
            ' The second field is the ECF reference here, not the month. "1;R;M;P" gives
            ' referenciaECF "R", mesCompetencia "M" and Produto "P", where a three-field key would
            ' fail at splitedKey(3).
            Dim referenciaECF As String = splitedKey(1)
            Dim mesCompetencia As String = splitedKey(2)
            Dim Produto As String = splitedKey(3)

            _ECFRegistro60AnaliticoBO = _ECFRegistro60AnaliticoBP._obter(IdEmpresa, referenciaECF, mesCompetencia, Produto)

            If _ECFRegistro60AnaliticoBO IsNot Nothing Then
                With _ECFRegistro60AnaliticoBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Errors are reported under the ECFRegistro60Analitico table name, both in the event
            ' and in the log.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ECFRegistro60Analitico", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' ECF deletion, keyed by company and ECF reference.
    ''' </summary>
    Private Function _excluirECFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _ECFBP As ECFBP = New ECFBP(LocalBDados, usuarioVO)
            Dim _ECFBO As ECFBO = New ECFBO(LocalBDados)
            Dim splitedKey As String() = SincronizacaoBO.DsChave.Split(";")


            Dim IdEmpresa As String = splitedKey(0)
            Dim referenciaECF As String = splitedKey(1)

            ' The reference is passed as text, exactly as it appears in the second key field.
            _ECFBO = _ECFBP._obter(IdEmpresa, referenciaECF)

            If _ECFBO IsNot Nothing Then
                With _ECFBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If
            ' This runs only if the lookup and delete did not throw. Any earlier exception skips
            ' it, so the server entry remains and the function returns False.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ECF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function




#End Region

#End Region
End Class
