' Applies deletions recorded for synchronisation to the local database, with one private function
' per table and every function following the same steps. Each takes a SincronizacaoBO whose
' DsChave holds the record's key fields joined by semicolons, splits it by position, and looks the
' row up through that table's BP built on LocalBDados and usuarioVO. A row that is found is bound
' to LocalBDados, queried, flagged with IcSincronizando and deleted. Then, found or not, the sync
' entry is removed with _excluirSincronizacaoServidor and True is returned. Any exception instead
' raises Andamento with ComFalha, is written to the text error log under "Sincronizacao" and
' yields False.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' The key has one field, IdGrupoNBM. The two count parameters are never changed here; they
    ''' only fill the Andamento event when something fails.
    ''' </summary>
    Private Function _excluirGrupoNBMLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New GrupoNBMBP(LocalBDados, usuarioVO)
            ' The instance created here is replaced by the result of _Obter below, so only that
            ' result is ever queried or deleted.
            Dim New_GrupoNBMLoc As New GrupoNBMBO(LocalBDados)
            ' Split keeps empty and trailing segments: DsChave "15" gives {"15"} and "15;" gives
            ' {"15", ""}, and only index 0 is read. A DsChave of Nothing throws here and ends in
            ' the Catch.
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdGrupoNBM As String = valores(0)

            New_GrupoNBMLoc = data._Obter(IdGrupoNBM)
            ' Nothing means the row is not in the local database. That is not treated as an error:
            ' the code skips to removing the sync entry and still returns True.
            If New_GrupoNBMLoc IsNot Nothing Then
                With New_GrupoNBMLoc
                    ' The BO is bound to LocalBDados before querying, so _consultar and _excluir
                    ' both work on the local database.
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    ' The flag is set after _consultar and just before _excluir, so it is in place
                    ' when the delete runs; what it changes is decided inside the BO.
                    .IcSincronizando = True

                    ._excluir()
                End With
            End If
            ' This is reached only if the local delete did not throw. A failing delete jumps to
            ' the Catch, and this entry is then not removed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Apart from the BP and BO types and the key layout, this table label is the only
            ' thing that differs between the functions in this class.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela GrupoNBM", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' False is also returned when _excluirSincronizacaoServidor itself throws, even though
            ' the local row was already deleted by then.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has two fields in the order IdGrupo;IdConta. For example, "4;110" gives IdGrupo "4"
    ''' and IdConta "110".
    ''' </summary>
    Private Function _excluirGrupoContaDRELocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New GrupoContaDREBP(LocalBDados, usuarioVO)
            Dim New_GrupoContaDRELoc As New GrupoContaDREBO(LocalBDados)
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdGrupo As String = valores(0)
            ' A key with only one field makes valores(1) throw IndexOutOfRangeException. The Catch
            ' turns that into a logged failure and False before anything is deleted.
            Dim IdConta As String = valores(1)

            ' The key parts reach _Obter as strings, in the same order as they appear in DsChave.
            New_GrupoContaDRELoc = data._Obter(IdGrupo, IdConta)
            If New_GrupoContaDRELoc IsNot Nothing Then
                With New_GrupoContaDRELoc
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True

                    ._excluir()
                End With
            End If
            ' The sync entry is removed by IdSincronizacao, not by the table key, so only this one
            ' entry is cleared.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela GrupoContaDRE", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has a single field; any extra segments in DsChave are ignored.
    ''' </summary>
    Private Function _excluirGrupoContaAReceberLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New GrupoContaAReceberBP(LocalBDados, usuarioVO)
            Dim New_GrupoContaAReceberLoc As New GrupoContaAReceberBO(LocalBDados)
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim id As String = valores(0)

            ' An empty DsChave splits to {""}, so the lookup runs with an empty id rather than
            ' failing at the index.
            New_GrupoContaAReceberLoc = data._Obter(id)
            If New_GrupoContaAReceberLoc IsNot Nothing Then
                With New_GrupoContaAReceberLoc
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True

                    ._excluir()
                End With
            End If
            ' This runs whether the row was deleted or was already absent, so a repeated entry for
            ' the same key is still cleared.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela GrupoContaAReceber", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has a single field, the group id, read from the first segment.
    ''' </summary>
    Private Function _excluirGrupoClienteLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New GrupoClienteBP(LocalBDados, usuarioVO)
            Dim New_GrupoClienteLoc As New GrupoClienteBO(LocalBDados)
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim id As String = valores(0)

            New_GrupoClienteLoc = data._Obter(id)
            If New_GrupoClienteLoc IsNot Nothing Then
                With New_GrupoClienteLoc
                    .DefinirBDados(LocalBDados)
                    ' The row returned by _Obter is queried again on the local database before the
                    ' delete.
                    ._consultar()
                    .IcSincronizando = True

                    ._excluir()
                End With
            End If
            ' The success path does not raise Andamento; only failures are reported from this
            ' function.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela GrupoCliente", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has a single field, IdGrauInstrucao.
    ''' </summary>
    Private Function _excluirGrauInstrucaoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New GrauInstrucaoBP(LocalBDados, usuarioVO)
            Dim New_GrauInstrucaoLoc As New GrauInstrucaoBO(LocalBDados)
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdGrauInstrucao As String = valores(0)

            New_GrauInstrucaoLoc = data._Obter(IdGrauInstrucao)
            If New_GrauInstrucaoLoc IsNot Nothing Then
                With New_GrauInstrucaoLoc
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True

                    ._excluir()
                End With
            End If
            ' The sync entry is cleared after the local delete, so a failed delete never loses it.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela GrauInstrucao", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This is the widest key here, with four fields:
    ''' id;IdPerfilVendedor;IdGrupoCliente;IdFamiliaProduto. For example, "9;2;5;31" gives id "9",
    ''' IdPerfilVendedor "2", IdGrupoCliente "5" and IdFamiliaProduto "31".
    ''' </summary>
    Private Function _excluirGradeComissaoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New GradeComissaoBP(LocalBDados, usuarioVO)
            Dim New_GradeComissaoLoc As New GradeComissaoBO(LocalBDados)
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim id As String = valores(0)
            Dim IdPerfilVendedor As String = valores(1)
            Dim IdGrupoCliente As String = valores(2)
            ' With fewer than four segments, the first missing index throws. An empty segment, as
            ' in "9;;5;31", is passed on as an empty string.
            Dim IdFamiliaProduto As String = valores(3)

            ' The argument order must match the segment order; swapping any two would look up a
            ' different row.
            New_GradeComissaoLoc = data._Obter(id, IdPerfilVendedor, IdGrupoCliente, IdFamiliaProduto)
            If New_GradeComissaoLoc IsNot Nothing Then
                With New_GradeComissaoLoc
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True

                    ._excluir()
                End With
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela GradeComissao", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has two fields with the company first, IdEmpresa;id. For example, "7;12" gives
    ''' IdEmpresa "7" and id "12".
    ''' </summary>
    Private Function _excluirFuncionarioLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New FuncionarioBP(LocalBDados, usuarioVO)
            Dim New_FuncionarioLoc As New FuncionarioBO(LocalBDados)
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdEmpresa As String = valores(0)
            Dim id As String = valores(1)

            ' The arguments go to _Obter in the same company-then-id order as they appear in
            ' DsChave.
            New_FuncionarioLoc = data._Obter(IdEmpresa, id)
            If New_FuncionarioLoc IsNot Nothing Then
                With New_FuncionarioLoc
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True

                    ._excluir()
                End With
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The message of the exception caught here goes both to the progress event and to the
            ' text log.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Funcionario", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has a single field, IdFuncao.
    ''' </summary>
    Private Function _excluirFuncaoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New FuncaoBP(LocalBDados, usuarioVO)
            Dim New_FuncaoLoc As New FuncaoBO(LocalBDados)
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdFuncao As String = valores(0)

            New_FuncaoLoc = data._Obter(IdFuncao)
            If New_FuncaoLoc IsNot Nothing Then
                With New_FuncaoLoc
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True

                    ._excluir()
                End With
            End If
            ' The entry is cleared even when no local row matched the key.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Funcao", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key uses the same IdEmpresa;id order as the Funcionario deletion.
    ''' </summary>
    Private Function _excluirFornecedorLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New FornecedorBP(LocalBDados, usuarioVO)
            Dim New_FornecedorLoc As New FornecedorBO(LocalBDados)
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdEmpresa As String = valores(0)
            Dim id As String = valores(1)

            New_FornecedorLoc = data._Obter(IdEmpresa, id)
            If New_FornecedorLoc IsNot Nothing Then
                With New_FornecedorLoc
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True

                    ' _excluir runs only on a row that _Obter returned and _consultar reloaded.
                    ._excluir()
                End With
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Fornecedor", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has a single field, IdFonteIncidenciaImposto.
    ''' </summary>
    Private Function _excluirFonteIncidenciaImpostoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New FonteIncidenciaImpostoBP(LocalBDados, usuarioVO)
            Dim New_FonteIncidenciaImpostoLoc As New FonteIncidenciaImpostoBO(LocalBDados)
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdFonteIncidenciaImposto As String = valores(0)

            New_FonteIncidenciaImpostoLoc = data._Obter(IdFonteIncidenciaImposto)
            If New_FonteIncidenciaImpostoLoc IsNot Nothing Then
                With New_FonteIncidenciaImpostoLoc
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True

                    ._excluir()
                End With
            End If
            ' When the local delete throws, this line is skipped and the function returns False
            ' from the Catch.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela FonteIncidenciaImposto", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has three fields: IdFolhaDePagamento;IdEmpresa;IdFuncionario. For example, "3;1;20"
    ''' gives IdFolhaDePagamento "3", IdEmpresa "1" and IdFuncionario "20".
    ''' </summary>
    Private Function _excluirFolhaDePagamentoFuncionarioLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New FolhaDePagamentoFuncionarioBP(LocalBDados, usuarioVO)
            Dim New_FolhaDePagamentoFuncionarioLoc As New FolhaDePagamentoFuncionarioBO(LocalBDados)
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdFolhaDePagamento As String = valores(0)
            Dim IdEmpresa As String = valores(1)
            ' A key with only two segments throws at valores(2), which ends in the Catch with
            ' False.
            Dim IdFuncionario As String = valores(2)

            New_FolhaDePagamentoFuncionarioLoc = data._Obter(IdFolhaDePagamento, IdEmpresa, IdFuncionario)
            If New_FolhaDePagamentoFuncionarioLoc IsNot Nothing Then
                With New_FolhaDePagamentoFuncionarioLoc
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True

                    ._excluir()
                End With
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela FolhaDePagamentoFuncionario", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is IdFolhaDePagamento;IdEmpresa, the first two fields of the key layout used for
    ''' FolhaDePagamentoFuncionario.
    ''' </summary>
    Private Function _excluirFolhaDePagamentoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New FolhaDePagamentoBP(LocalBDados, usuarioVO)
            Dim New_FolhaDePagamentoLoc As New FolhaDePagamentoBO(LocalBDados)
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdFolhaDePagamento As String = valores(0)
            Dim IdEmpresa As String = valores(1)

            New_FolhaDePagamentoLoc = data._Obter(IdFolhaDePagamento, IdEmpresa)
            If New_FolhaDePagamentoLoc IsNot Nothing Then
                With New_FolhaDePagamentoLoc
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True

                    ._excluir()
                End With
            End If
            ' The sync entry is cleared after the local delete, the same order as in the other
            ' functions here.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela FolhaDePagamento", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is a single date field. It is kept as the raw DsChave text and passed to _Obter
    ''' unparsed, so its format is whatever _Obter accepts.
    ''' </summary>
    Private Function _excluirFeriadoLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New FeriadoBP(LocalBDados, usuarioVO)
            Dim New_FeriadoLoc As New FeriadoBO(LocalBDados)
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim DtFeriado As String = valores(0)

            New_FeriadoLoc = data._Obter(DtFeriado)
            If New_FeriadoLoc IsNot Nothing Then
                With New_FeriadoLoc
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True

                    ._excluir()
                End With
            End If
            ' This is reached whether or not a holiday row existed for that date.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Feriado", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has a single field, IdFechamentoDiario.
    ''' </summary>
    Private Function _excluirFechamentoDiarioLocal(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim data As New FechamentoDiarioBP(LocalBDados, usuarioVO)
            Dim New_FechamentoDiarioLoc As New FechamentoDiarioBO(LocalBDados)
            Dim valores = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdFechamentoDiario As String = valores(0)

            New_FechamentoDiarioLoc = data._Obter(IdFechamentoDiario)
            If New_FechamentoDiarioLoc IsNot Nothing Then
                With New_FechamentoDiarioLoc
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True

                    ._excluir()
                End With
            End If
            ' As in every function here, True means the local state and the sync entry were both
            ' handled without an exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela FechamentoDiario", ex.Message, Enumerador.AndamentoProcessamento.ComFalha, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

End Class
