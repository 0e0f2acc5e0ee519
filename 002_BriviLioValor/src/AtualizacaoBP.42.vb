' Copies single pending sync entries from the local database to the server, one method per table.
' Each method splits the entry's semicolon-separated DsChave into key parts and loads the matching
' row through a BP built on LocalBDados. It then flags the row as synchronizing, rebinds it to the
' BDados of a BP built on ServidorBDados, saves it there, and deletes the local sync entry. All
' methods share LocalBDados, ServidorBDados, usuarioVO, the Andamento event and
' _excluirSincronizacaoLocal. On failure each one reports and logs the error. Two connection-loss
' messages propagate to the caller; any other error returns False and leaves the entry in place.
Imports FirebirdSql.Data.FirebirdClient
Imports Newtonsoft
Imports Newtonsoft.Json
Imports BriviLio.Valor.Comum.Enumerador
Imports Npgsql

Partial Public Class AtualizacaoBP

#Region "Enviar"

#Region "Enviar Servidor"

    ''' <summary>
    ''' Sends one DescontoFidelidadeAdministradoraNotaSaida row to the server. Returns True when the
    ''' row was saved or no local row matched. Returns False on any other failure whose message is
    ''' not one of the two connection-loss texts. QtTotalDeRegistro and QtRegistroProcessado are
    ''' only passed to Andamento when an error occurs.
    ''' </summary>
    Private Function _enviarDescontoFidelidadeAdministradoraNotaSaida(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim DescontoFidelidadeAdministradoraNotaSaidaBO As DescontoFidelidadeAdministradoraNotaSaidaBO = Nothing
        Try
            Dim LocalDescontoFidelidadeAdministradoraNotaSaidaBP As New DescontoFidelidadeAdministradoraNotaSaidaBP(LocalBDados, usuarioVO)
            Dim ServidorDescontoFidelidadeAdministradoraNotaSaidaBP As New DescontoFidelidadeAdministradoraNotaSaidaBP(ServidorBDados, usuarioVO)
            DescontoFidelidadeAdministradoraNotaSaidaBO = New DescontoFidelidadeAdministradoraNotaSaidaBO(ServidorDescontoFidelidadeAdministradoraNotaSaidaBP.BDados)

            ' DsChave is split on ';' and read by position, so its parts must come as
            ' DsNDICECNPJBaseOperacao;CdNDICENTIpoNotaSaida;CdNDICENofloat. A key with only two
            ' parts makes reading index 2 throw IndexOutOfRangeException, which the Catch turns
            ' into False. Parts beyond the third are ignored. Example: "A;B;C" yields "A", "B" and
            ' "C", passed to _obter as strings.
            Dim ONDICESincronizacaoBO = SincronizacaoBO.DsChave.Split(";"c)
            Dim DsNDICECNPJBaseOperacao = ONDICESincronizacaoBO(0)
            Dim CdNDICENTIpoNotaSaida = ONDICESincronizacaoBO(1)
            Dim CdNDICENofloat = ONDICESincronizacaoBO(2)

            ' The row is read from the local database, with the key parts passed to _obter in the
            ' order they were split.
            DescontoFidelidadeAdministradoraNotaSaidaBO = LocalDescontoFidelidadeAdministradoraNotaSaidaBP._obter(DsNDICECNPJBaseOperacao, CdNDICENTIpoNotaSaida, CdNDICENofloat)
            ' When no local row matches, nothing is sent. The sync entry below is still deleted
            ' and True is returned.
            If DescontoFidelidadeAdministradoraNotaSaidaBO IsNot Nothing Then
                ' IcSincronizando is set before rebinding and saving, so it is already set when
                ' _salvar runs against the server connection.
                DescontoFidelidadeAdministradoraNotaSaidaBO.IcSincronizando = True
                ' The object was loaded through the local BP. Rebinding it to the server BP's
                ' BDados is what directs the following _salvar to the server.
                DescontoFidelidadeAdministradoraNotaSaidaBO.DefinirBDados(ServidorDescontoFidelidadeAdministradoraNotaSaidaBP.BDados)
                DescontoFidelidadeAdministradoraNotaSaidaBO._salvar()
            End If
            ' Deletion runs only after _salvar returned. If the save throws, this line is skipped
            ' and the entry stays for a later run. If the deletion itself throws, the row is
            ' already on the server but False is returned and the entry remains, so a later run
            ' saves it again.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Every failure is reported through Andamento with category outro and then logged,
            ' before the rethrow checks. Errors that are rethrown below are therefore reported and
            ' logged too.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela DescontoFidelidadeAdministradoraNotaSaida", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.outro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Matching is by substring of the exception message, so these texts must stay exactly
            ' as the driver words them, accents included. A message in another language would not
            ' match, and the method would return False instead of rethrowing.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            End If

            ' The second connection-loss text is also rethrown rather than turned into False.
            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            ' Any other error, including a key with too few parts, leaves the sync entry in place
            ' and returns False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same send path for Despesa, keyed by CdNDICEDespesa;CdNDICEEmpresaFilial.
    ''' </summary>
    Private Function _enviarDespesa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim DespesaBO As DespesaBO = Nothing
        Try
            Dim LocalDespesaBP As New DespesaBP(LocalBDados, usuarioVO)
            Dim ServidorDespesaBP As New DespesaBP(ServidorBDados, usuarioVO)
            DespesaBO = New DespesaBO(ServidorDespesaBP.BDados)

            ' Two positions are read, so a key without ';' fails at index 1 and returns False.
            ' Example: "10;2" gives CdNDICEDespesa "10" and CdNDICEEmpresaFilial "2".
            Dim ONDICESincronizacaoBO = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdNDICEDespesa = ONDICESincronizacaoBO(0)
            Dim CdNDICEEmpresaFilial = ONDICESincronizacaoBO(1)

            DespesaBO = LocalDespesaBP._obter(CdNDICEDespesa, CdNDICEEmpresaFilial)
            If DespesaBO IsNot Nothing Then
                DespesaBO.IcSincronizando = True
                DespesaBO.DefinirBDados(ServidorDespesaBP.BDados)
                DespesaBO._salvar()
            End If
            ' Reached both after a successful save and when _obter returned Nothing.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Despesa", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.outro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            End If

            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same send path for DivergenciaCaixa, keyed by CdNDICEUsuario;CdNDICENofloat.
    ''' </summary>
    Private Function _enviarDivergenciaCaixa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim DivergenciaCaixaBO As DivergenciaCaixaBO = Nothing
        Try
            Dim LocalDivergenciaCaixaBP As New DivergenciaCaixaBP(LocalBDados, usuarioVO)
            Dim ServidorDivergenciaCaixaBP As New DivergenciaCaixaBP(ServidorBDados, usuarioVO)
            DivergenciaCaixaBO = New DivergenciaCaixaBO(ServidorDivergenciaCaixaBP.BDados)

            ' The user part comes first. Example: "7;150" gives CdNDICEUsuario "7" and
            ' CdNDICENofloat "150", and swapping them in DsChave would look up a different row.
            Dim ONDICESincronizacaoBO = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdNDICEUsuario = ONDICESincronizacaoBO(0)
            Dim CdNDICENofloat = ONDICESincronizacaoBO(1)

            DivergenciaCaixaBO = LocalDivergenciaCaixaBP._obter(CdNDICEUsuario, CdNDICENofloat)
            If DivergenciaCaixaBO IsNot Nothing Then
                DivergenciaCaixaBO.IcSincronizando = True
                DivergenciaCaixaBO.DefinirBDados(ServidorDivergenciaCaixaBP.BDados)
                DivergenciaCaixaBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela DivergenciaCaixa", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.outro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            End If

            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            ' Reached for errors other than the two connection-loss texts; the entry stays for
            ' retry.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same send path for EAN13, keyed by the code itself, then product, then filial.
    ''' </summary>
    Private Function _enviarEAN13(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim EAN13BO As EAN13BO = Nothing
        Try
            Dim LocalEAN13BP As New EAN13BP(LocalBDados, usuarioVO)
            Dim ServidorEAN13BP As New EAN13BP(ServidorBDados, usuarioVO)
            EAN13BO = New EAN13BO(ServidorEAN13BP.BDados)

            ' The EAN13 code is the first part, so a ';' inside it would shift product and filial
            ' one position right. Example: "789;55;1" gives CdEAN13 "789", CdNDICEProduto "55" and
            ' CdNDICEEmpresaFilial "1".
            Dim ONDICESincronizacaoBO = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdEAN13 = ONDICESincronizacaoBO(0)
            Dim CdNDICEProduto = ONDICESincronizacaoBO(1)
            Dim CdNDICEEmpresaFilial = ONDICESincronizacaoBO(2)

            EAN13BO = LocalEAN13BP._obter(CdEAN13, CdNDICEProduto, CdNDICEEmpresaFilial)
            If EAN13BO IsNot Nothing Then
                EAN13BO.IcSincronizando = True
                EAN13BO.DefinirBDados(ServidorEAN13BP.BDados)
                EAN13BO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela EAN13", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.outro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            End If

            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same send path for ECF, keyed by CdNDICEEmpresaFilial;CdNDICEImpressoraFiscal.
    ''' </summary>
    Private Function _enviarECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ECFBO As ECFBO = Nothing
        Try
            Dim LocalECFBP As New ECFBP(LocalBDados, usuarioVO)
            Dim ServidorECFBP As New ECFBP(ServidorBDados, usuarioVO)
            ECFBO = New ECFBO(ServidorECFBP.BDados)

            ' Here the filial comes first, the reverse of the Despesa, Emprestimo and Entregador
            ' keys, where it is second.
            Dim ONDICESincronizacaoBO = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdNDICEEmpresaFilial = ONDICESincronizacaoBO(0)
            Dim CdNDICEImpressoraFiscal = ONDICESincronizacaoBO(1)

            ECFBO = LocalECFBP._obter(CdNDICEEmpresaFilial, CdNDICEImpressoraFiscal)
            If ECFBO IsNot Nothing Then
                ECFBO.IcSincronizando = True
                ECFBO.DefinirBDados(ServidorECFBP.BDados)
                ECFBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ECF", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.outro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            End If

            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same send path for ECFRegistro60Analitico, which uses a four-part key.
    ''' </summary>
    Private Function _enviarECFRegistro60Analitico(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO = Nothing
        Try
            Dim LocalECFRegistro60AnaliticoBP As New ECFRegistro60AnaliticoBP(LocalBDados, usuarioVO)
            Dim ServidorECFRegistro60AnaliticoBP As New ECFRegistro60AnaliticoBP(ServidorBDados, usuarioVO)
            ECFRegistro60AnaliticoBO = New ECFRegistro60AnaliticoBO(ServidorECFRegistro60AnaliticoBP.BDados)

            ' Here CdNDICEReducaoZ precedes DtNDICEMovimento, the opposite of the
            ' ECFRegistro60Mestre key. The date stays the raw string taken from the key and is not
            ' parsed here. Example: "3;12;D;5" gives ECF "3", ReducaoZ "12", date "D" and record
            ' "5".
            Dim ONDICESincronizacaoBO = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdNDICEECF = ONDICESincronizacaoBO(0)
            Dim CdNDICEReducaoZ = ONDICESincronizacaoBO(1)
            Dim DtNDICEMovimento = ONDICESincronizacaoBO(2)
            Dim CdNDICEECFRegistro60Analitico = ONDICESincronizacaoBO(3)

            ECFRegistro60AnaliticoBO = LocalECFRegistro60AnaliticoBP._obter(CdNDICEECF, CdNDICEReducaoZ, DtNDICEMovimento, CdNDICEECFRegistro60Analitico)
            If ECFRegistro60AnaliticoBO IsNot Nothing Then
                ECFRegistro60AnaliticoBO.IcSincronizando = True
                ECFRegistro60AnaliticoBO.DefinirBDados(ServidorECFRegistro60AnaliticoBP.BDados)
                ECFRegistro60AnaliticoBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ECFRegistro60Analitico", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.outro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            End If

            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            ' A key with fewer than four parts ends here with False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same send path for ECFRegistro60Mestre, keyed by ECF, movement date, then ReducaoZ.
    ''' </summary>
    Private Function _enviarECFRegistro60Mestre(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ECFRegistro60MestreBO As ECFRegistro60MestreBO = Nothing
        Try
            Dim LocalECFRegistro60MestreBP As New ECFRegistro60MestreBP(LocalBDados, usuarioVO)
            Dim ServidorECFRegistro60MestreBP As New ECFRegistro60MestreBP(ServidorBDados, usuarioVO)
            ECFRegistro60MestreBO = New ECFRegistro60MestreBO(ServidorECFRegistro60MestreBP.BDados)

            ' The order is ECF;date;ReducaoZ, so a DsChave built in the Analitico order would pass
            ' the ReducaoZ value as the date.
            Dim ONDICESincronizacaoBO = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdNDICEECF = ONDICESincronizacaoBO(0)
            Dim DtNDICEMovimento = ONDICESincronizacaoBO(1)
            Dim CdNDICEReducaoZ = ONDICESincronizacaoBO(2)

            ECFRegistro60MestreBO = LocalECFRegistro60MestreBP._obter(CdNDICEECF, DtNDICEMovimento, CdNDICEReducaoZ)
            If ECFRegistro60MestreBO IsNot Nothing Then
                ECFRegistro60MestreBO.IcSincronizando = True
                ECFRegistro60MestreBO.DefinirBDados(ServidorECFRegistro60MestreBP.BDados)
                ECFRegistro60MestreBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ECFRegistro60Mestre", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.outro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            End If

            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same send path for Empenho, with the CNPJ base part last in its key.
    ''' </summary>
    Private Function _enviarEmpenho(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim EmpenhoBO As EmpenhoBO = Nothing
        Try
            Dim LocalEmpenhoBP As New EmpenhoBP(LocalBDados, usuarioVO)
            Dim ServidorEmpenhoBP As New EmpenhoBP(ServidorBDados, usuarioVO)
            EmpenhoBO = New EmpenhoBO(ServidorEmpenhoBP.BDados)

            ' The three parts map in order to CdNITENdComoNdDaTabela,
            ' CdNITENdComoNdDaTabelaCliente and DsNDICECNPJBaseOperacao. Example: "1;2;X" passes
            ' "1", "2", "X" to _obter.
            Dim ONDICESincronizacaoBO = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdNITENdComoNdDaTabela = ONDICESincronizacaoBO(0)
            Dim CdNITENdComoNdDaTabelaCliente = ONDICESincronizacaoBO(1)
            Dim DsNDICECNPJBaseOperacao = ONDICESincronizacaoBO(2)

            EmpenhoBO = LocalEmpenhoBP._obter(CdNITENdComoNdDaTabela, CdNITENdComoNdDaTabelaCliente, DsNDICECNPJBaseOperacao)
            If EmpenhoBO IsNot Nothing Then
                EmpenhoBO.IcSincronizando = True
                EmpenhoBO.DefinirBDados(ServidorEmpenhoBP.BDados)
                EmpenhoBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Empenho", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.outro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            End If

            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same send path for EmpresaUsuaria, whose key has a single part.
    ''' </summary>
    Private Function _enviarEmpresaUsuaria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim EmpresaUsuariaBO As EmpresaUsuariaBO = Nothing
        Try
            Dim LocalEmpresaUsuariaBP As New EmpresaUsuariaBP(LocalBDados, usuarioVO)
            Dim ServidorEmpresaUsuariaBP As New EmpresaUsuariaBP(ServidorBDados, usuarioVO)
            EmpresaUsuariaBO = New EmpresaUsuariaBO(ServidorEmpresaUsuariaBP.BDados)

            ' Only index 0 is read. A key without ';' is used whole, and with extra parts only the
            ' text before the first ';' counts.
            Dim ONDICESincronizacaoBO = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdNDICEEmpresaUsuaria = ONDICESincronizacaoBO(0)

            EmpresaUsuariaBO = LocalEmpresaUsuariaBP._obter(CdNDICEEmpresaUsuaria)
            If EmpresaUsuariaBO IsNot Nothing Then
                EmpresaUsuariaBO.IcSincronizando = True
                EmpresaUsuariaBO.DefinirBDados(ServidorEmpresaUsuariaBP.BDados)
                EmpresaUsuariaBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela EmpresaUsuaria", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.outro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            End If

            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same send path for Emprestimo, keyed by CdNDICEEmprestimo;CdNDICEEmpresaFilial.
    ''' </summary>
    Private Function _enviarEmprestimo(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim EmprestimoBO As EmprestimoBO = Nothing
        Try
            Dim LocalEmprestimoBP As New EmprestimoBP(LocalBDados, usuarioVO)
            Dim ServidorEmprestimoBP As New EmprestimoBP(ServidorBDados, usuarioVO)
            EmprestimoBO = New EmprestimoBO(ServidorEmprestimoBP.BDados)

            ' Example: "40;2" gives CdNDICEEmprestimo "40" and CdNDICEEmpresaFilial "2"; a
            ' single-part key fails at index 1 and returns False.
            Dim ONDICESincronizacaoBO = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdNDICEEmprestimo = ONDICESincronizacaoBO(0)
            Dim CdNDICEEmpresaFilial = ONDICESincronizacaoBO(1)

            EmprestimoBO = LocalEmprestimoBP._obter(CdNDICEEmprestimo, CdNDICEEmpresaFilial)
            If EmprestimoBO IsNot Nothing Then
                EmprestimoBO.IcSincronizando = True
                EmprestimoBO.DefinirBDados(ServidorEmprestimoBP.BDados)
                EmprestimoBO._salvar()
            End If
            ' Runs after a save or when no local Emprestimo matched; either way True follows.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Emprestimo", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.outro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            End If

            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same send path for Entregador, keyed by CdNDICEEntregador;CdNDICEEmpresaFilial.
    ''' </summary>
    Private Function _enviarEntregador(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim EntregadorBO As EntregadorBO = Nothing
        Try
            Dim LocalEntregadorBP As New EntregadorBP(LocalBDados, usuarioVO)
            Dim ServidorEntregadorBP As New EntregadorBP(ServidorBDados, usuarioVO)
            EntregadorBO = New EntregadorBO(ServidorEntregadorBP.BDados)

            ' Example: "8;1" gives CdNDICEEntregador "8" and CdNDICEEmpresaFilial "1".
            Dim ONDICESincronizacaoBO = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdNDICEEntregador = ONDICESincronizacaoBO(0)
            Dim CdNDICEEmpresaFilial = ONDICESincronizacaoBO(1)

            EntregadorBO = LocalEntregadorBP._obter(CdNDICEEntregador, CdNDICEEmpresaFilial)
            If EntregadorBO IsNot Nothing Then
                EntregadorBO.IcSincronizando = True
                EntregadorBO.DefinirBDados(ServidorEntregadorBP.BDados)
                EntregadorBO._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Entregador", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.outro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            End If

            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            ' Only non-connection errors reach this point; the sync entry is kept.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same send path for ErroAndamentoFechamentoDiario, keyed by CNPJ base, point of sale and
    ''' till.
    ''' </summary>
    Private Function _enviarErroAndamentoFechamentoDiario(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO = Nothing
        Try
            Dim LocalErroAndamentoFechamentoDiarioBP As New ErroAndamentoFechamentoDiarioBP(LocalBDados, usuarioVO)
            Dim ServidorErroAndamentoFechamentoDiarioBP As New ErroAndamentoFechamentoDiarioBP(ServidorBDados, usuarioVO)
            ErroAndamentoFechamentoDiarioBO = New ErroAndamentoFechamentoDiarioBO(ServidorErroAndamentoFechamentoDiarioBP.BDados)

            ' The parts are DsNDICECNPJBaseOperacao;CdNDICENPontoVenda;CdNDICENCaixa in that
            ' order. Example: "B;4;2" gives "B", "4" and "2", passed unchanged to _obter.
            Dim ONDICESincronizacaoBO = SincronizacaoBO.DsChave.Split(";"c)
            Dim DsNDICECNPJBaseOperacao = ONDICESincronizacaoBO(0)
            Dim CdNDICENPontoVenda = ONDICESincronizacaoBO(1)
            Dim CdNDICENCaixa = ONDICESincronizacaoBO(2)

            ErroAndamentoFechamentoDiarioBO = LocalErroAndamentoFechamentoDiarioBP._obter(DsNDICECNPJBaseOperacao, CdNDICENPontoVenda, CdNDICENCaixa)
            If ErroAndamentoFechamentoDiarioBO IsNot Nothing Then
                ErroAndamentoFechamentoDiarioBO.IcSincronizando = True
                ErroAndamentoFechamentoDiarioBO.DefinirBDados(ServidorErroAndamentoFechamentoDiarioBP.BDados)
                ErroAndamentoFechamentoDiarioBO._salvar()
            End If
            ' Deleting the entry after the save means a save failure leaves it for the next run.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ErroAndamentoFechamentoDiario", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.outro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            End If

            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            ' A failed save or a short key leaves the entry and returns False, unless the message
            ' matched one of the two connection-loss texts.
            Return False
        End Try
    End Function

#End Region


#End Region

End Class
