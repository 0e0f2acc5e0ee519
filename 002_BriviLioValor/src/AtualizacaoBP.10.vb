' Copies single records from the server database into the local database, one pending
' synchronization entry at a time, for a group of tables. Each function takes a SincronizacaoBO
' whose DsChave holds the record's key fields joined by semicolons, and splits it in a fixed
' positional order that differs by table. It loads the record through a BP bound to
' ServidorBDados. When the record is found, it rebinds the object to LocalBDados and saves it
' there, then deletes the server's synchronization entry. Every function returns True on success
' and False after reporting and logging an ordinary failure, but rethrows when the message shows a
' lost connection, so that failure reaches the caller instead of becoming False.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.InfraServico

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Receives one DescontoFidelidadeAdministradoraNotaSaida record. QtTotalDeRegistro and
    ''' QtRegistroProcessado are read only by the error progress event. The key is
    ''' filial;caixa;cupom, so "10;3;4512" gives CdFilial "10", CdCaixa "3" and CdCupomFiscal
    ''' "4512".
    ''' </summary>
    Private Function _receberDescontoFidelidadeAdministradoraNotaSaida(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Keys As String()

        Dim CdFilial As String
        Dim CdCaixa As String
        Dim CdCupomFiscal As String

        Dim DescontoFidelidadeAdministradoraNotaSaidaBO As DescontoFidelidadeAdministradoraNotaSaidaBO = Nothing
        Try
            Dim DescontoFidelidadeAdministradoraNotaSaidaBPServidor As New DescontoFidelidadeAdministradoraNotaSaidaBP(ServidorBDados, usuarioVO)
            Dim DescontoFidelidadeAdministradoraNotaSaidaBPLocal As New DescontoFidelidadeAdministradoraNotaSaidaBP(LocalBDados, usuarioVO)

            DescontoFidelidadeAdministradoraNotaSaidaBO = New DescontoFidelidadeAdministradoraNotaSaidaBO(LocalBDados)

            ' A key with fewer than three parts makes Keys(2) throw IndexOutOfRangeException,
            ' which the Catch turns into a False result. Parts beyond the third are ignored. A
            ' Nothing DsChave throws here and also ends as False.
            Keys = SincronizacaoBO.DsChave.Split(";")

            CdFilial = Keys(0)
            CdCaixa = Keys(1)
            CdCupomFiscal = Keys(2)

            ' The lookup runs against ServidorBDados, and its result replaces the object built
            ' just above. A Nothing result means the server has no row for this key, so nothing is
            ' written locally.
            DescontoFidelidadeAdministradoraNotaSaidaBO = DescontoFidelidadeAdministradoraNotaSaidaBPServidor._obter(CdFilial, CdCaixa, CdCupomFiscal)
            If Not DescontoFidelidadeAdministradoraNotaSaidaBO Is Nothing Then
                ' The flag is set before the save, so it is already on the object when _salvar
                ' runs.
                DescontoFidelidadeAdministradoraNotaSaidaBO.IcSincronizando = True
                ' The object was loaded through the server-bound BP. Rebinding it to LocalBDados
                ' before _salvar makes the save go to the local database rather than back to the
                ' server.
                DescontoFidelidadeAdministradoraNotaSaidaBO.DefinirBDados(LocalBDados)
                DescontoFidelidadeAdministradoraNotaSaidaBO._salvar()
            End If
            ' This runs whether or not the record was found, so a key that no longer exists on the
            ' server still clears its pending entry. It comes after the save, so a failed save
            ' leaves the entry on the server. If this call itself throws, the local save has
            ' already happened.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Reports the failing record's position and the run total, together with the table
            ' name, so progress listeners can tell which record failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela DescontoFidelidadeAdministradoraNotaSaida", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' These two checks match the Portuguese message text for a closed connection and for a
            ' connection cancelled by the remote host. Only these cases are rethrown. The same
            ' failures reported in other wording fall through to Return False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1)) Then
                Throw ex
            End If
            ' Any other failure ends here, after it has been reported and logged, so the caller
            ' sees one failed record rather than an exception.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Follows the same receive sequence for Despesa, with a two-part key of filial;despesa.
    ''' "10;775" gives CdFilial "10" and NuDespesa "775". A key with one part fails at Keys(1) and
    ''' returns False.
    ''' </summary>
    Private Function _receberDespesa(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Keys As String()

        Dim CdFilial As String
        Dim NuDespesa As String

        Dim DespesaBO As DespesaBO = Nothing
        Try
            Dim DespesaBPServidor As New DespesaBP(ServidorBDados, usuarioVO)
            Dim DespesaBPLocal As New DespesaBP(LocalBDados, usuarioVO)

            DespesaBO = New DespesaBO(LocalBDados)

            Keys = SincronizacaoBO.DsChave.Split(";")

            CdFilial = Keys(0)
            NuDespesa = Keys(1)

            DespesaBO = DespesaBPServidor._obter(CdFilial, NuDespesa)
            If Not DespesaBO Is Nothing Then
                DespesaBO.IcSincronizando = True
                DespesaBO.DefinirBDados(LocalBDados)
                DespesaBO._salvar()
            End If
            ' The entry is deleted even when _obter returned Nothing. A missing server row
            ' therefore counts as a successful receive.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Despesa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1)) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives a DivergenciaCaixa record keyed by IdFechamentoDiario;IdDivergencia, with no filial
    ''' part. Both ids stay strings and reach _obter unchanged. "88;2" fetches divergence "2" of
    ''' closing "88".
    ''' </summary>
    Private Function _receberDivergenciaCaixa(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Keys As String()

        Dim IdFechamentoDiario As String
        Dim IdDivergencia As String

        Dim DivergenciaCaixaBO As DivergenciaCaixaBO = Nothing
        Try
            Dim DivergenciaCaixaBPServidor As New DivergenciaCaixaBP(ServidorBDados, usuarioVO)
            Dim DivergenciaCaixaBPLocal As New DivergenciaCaixaBP(LocalBDados, usuarioVO)

            DivergenciaCaixaBO = New DivergenciaCaixaBO(LocalBDados)

            Keys = SincronizacaoBO.DsChave.Split(";")

            IdFechamentoDiario = Keys(0)
            IdDivergencia = Keys(1)

            ' Any conversion of these string ids to another type happens inside _obter. A
            ' non-numeric part that fails there is caught below and gives False.
            DivergenciaCaixaBO = DivergenciaCaixaBPServidor._obter(IdFechamentoDiario, IdDivergencia)
            If Not DivergenciaCaixaBO Is Nothing Then
                DivergenciaCaixaBO.IcSincronizando = True
                DivergenciaCaixaBO.DefinirBDados(LocalBDados)
                DivergenciaCaixaBO._salvar()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela DivergenciaCaixa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1)) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives an EAN13 record. Here the item code comes first and the filial second, unlike the
    ''' tables that start with CdFilial. "5001;10;123" gives CdItem "5001", CdFilial "10" and CdEAN
    ''' "123". Swapping the first two parts would fetch a different row or none.
    ''' </summary>
    Private Function _receberEAN13(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Keys As String()

        Dim CdItem As String
        Dim CdFilial As String
        Dim CdEAN As String

        Dim EAN13BO As EAN13BO = Nothing
        Try
            Dim EAN13BPServidor As New EAN13BP(ServidorBDados, usuarioVO)
            Dim EAN13BPLocal As New EAN13BP(LocalBDados, usuarioVO)

            EAN13BO = New EAN13BO(LocalBDados)

            Keys = SincronizacaoBO.DsChave.Split(";")

            CdItem = Keys(0)
            CdFilial = Keys(1)
            CdEAN = Keys(2)

            ' The three values are passed in the same order they were split. Changing the order of
            ' either the split or the _obter arguments alone breaks the match.
            EAN13BO = EAN13BPServidor._obter(CdItem, CdFilial, CdEAN)
            If Not EAN13BO Is Nothing Then
                EAN13BO.IcSincronizando = True
                EAN13BO.DefinirBDados(LocalBDados)
                EAN13BO._salvar()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela EAN13", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1)) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives an ECF record keyed by filial;caixa. "10;3" gives CdFilial "10" and CdCaixa "3".
    ''' Any third part is ignored.
    ''' </summary>
    Private Function _receberECF(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Keys As String()

        Dim CdFilial As String
        Dim CdCaixa As String

        Dim ECFBO As ECFBO = Nothing
        Try
            Dim ECFBPServidor As New ECFBP(ServidorBDados, usuarioVO)
            Dim ECFBPLocal As New ECFBP(LocalBDados, usuarioVO)

            ECFBO = New ECFBO(LocalBDados)

            Keys = SincronizacaoBO.DsChave.Split(";")

            CdFilial = Keys(0)
            CdCaixa = Keys(1)

            ECFBO = ECFBPServidor._obter(CdFilial, CdCaixa)
            If Not ECFBO Is Nothing Then
                ECFBO.IcSincronizando = True
                ECFBO.DefinirBDados(LocalBDados)
                ECFBO._salvar()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ECF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1)) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives an ECFRegistro60Analitico record with the longest key here: four parts, in the
    ''' order master id, model, usage date, base code. A key with three parts fails at Keys(3) and
    ''' returns False.
    ''' </summary>
    Private Function _receberECFRegistro60Analitico(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Keys As String()

        Dim IdECFRegistro60Mestre As String
        Dim CdECFModelo As String
        Dim DtUsoECF As String
        Dim CdECFBase As String

        Dim ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO = Nothing
        Try
            Dim ECFRegistro60AnaliticoBPServidor As New ECFRegistro60AnaliticoBP(ServidorBDados, usuarioVO)
            Dim ECFRegistro60AnaliticoBPLocal As New ECFRegistro60AnaliticoBP(LocalBDados, usuarioVO)

            ECFRegistro60AnaliticoBO = New ECFRegistro60AnaliticoBO(LocalBDados)

            Keys = SincronizacaoBO.DsChave.Split(";")

            IdECFRegistro60Mestre = Keys(0)
            CdECFModelo = Keys(1)
            ' DtUsoECF stays the raw text from the key, with no date parsing at this point. Its
            ' format has to match whatever _obter accepts for this part.
            DtUsoECF = Keys(2)
            CdECFBase = Keys(3)

            ECFRegistro60AnaliticoBO = ECFRegistro60AnaliticoBPServidor._obter(IdECFRegistro60Mestre, CdECFModelo, DtUsoECF, CdECFBase)
            If Not ECFRegistro60AnaliticoBO Is Nothing Then
                ECFRegistro60AnaliticoBO.IcSincronizando = True
                ECFRegistro60AnaliticoBO.DefinirBDados(LocalBDados)
                ECFRegistro60AnaliticoBO._salvar()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ECFRegistro60Analitico", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1)) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives an ECFRegistro60Mestre record keyed by filial;movimento;caixa. The movement date
    ''' sits in the middle and, like the other parts, is passed as text.
    ''' </summary>
    Private Function _receberECFRegistro60Mestre(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Keys As String()

        Dim CdFilial As String
        Dim DtMovimento As String
        Dim CdCaixa As String

        Dim ECFRegistro60MestreBO As ECFRegistro60MestreBO = Nothing
        Try
            Dim ECFRegistro60MestreBPServidor As New ECFRegistro60MestreBP(ServidorBDados, usuarioVO)
            Dim ECFRegistro60MestreBPLocal As New ECFRegistro60MestreBP(LocalBDados, usuarioVO)

            ECFRegistro60MestreBO = New ECFRegistro60MestreBO(LocalBDados)

            Keys = SincronizacaoBO.DsChave.Split(";")

            CdFilial = Keys(0)
            DtMovimento = Keys(1)
            CdCaixa = Keys(2)

            ' The argument order mirrors the split order: CdFilial, DtMovimento, CdCaixa.
            ECFRegistro60MestreBO = ECFRegistro60MestreBPServidor._obter(CdFilial, DtMovimento, CdCaixa)
            If Not ECFRegistro60MestreBO Is Nothing Then
                ECFRegistro60MestreBO.IcSincronizando = True
                ECFRegistro60MestreBO.DefinirBDados(LocalBDados)
                ECFRegistro60MestreBO._salvar()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ECFRegistro60Mestre", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1)) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives an Empenho record keyed by item;empenho;filial, with the filial last. "5001;9;10"
    ''' gives CdItem "5001", NuEmpenho "9" and CdFilial "10".
    ''' </summary>
    Private Function _receberEmpenho(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Keys As String()

        Dim CdItem As String
        Dim NuEmpenho As String
        Dim CdFilial As String

        Dim EmpenhoBO As EmpenhoBO = Nothing
        Try
            Dim EmpenhoBPServidor As New EmpenhoBP(ServidorBDados, usuarioVO)
            Dim EmpenhoBPLocal As New EmpenhoBP(LocalBDados, usuarioVO)

            EmpenhoBO = New EmpenhoBO(LocalBDados)

            Keys = SincronizacaoBO.DsChave.Split(";")

            CdItem = Keys(0)
            NuEmpenho = Keys(1)
            CdFilial = Keys(2)

            EmpenhoBO = EmpenhoBPServidor._obter(CdItem, NuEmpenho, CdFilial)
            If Not EmpenhoBO Is Nothing Then
                EmpenhoBO.IcSincronizando = True
                EmpenhoBO.DefinirBDados(LocalBDados)
                EmpenhoBO._salvar()
            End If
            ' The deletion uses IdSincronizacao, not the split key, so it removes exactly the
            ' entry being processed even when two entries carry the same DsChave.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Empenho", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1)) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives an EmpresaUsuaria record identified by one key part. Only Keys(0) is read, so any
    ''' extra semicolon-separated text is ignored rather than rejected.
    ''' </summary>
    Private Function _receberEmpresaUsuaria(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Keys As String()

        Dim idEmpresaUsuaria As String

        Dim EmpresaUsuariaBO As EmpresaUsuariaBO = Nothing
        Try
            Dim EmpresaUsuariaBPServidor As New EmpresaUsuariaBP(ServidorBDados, usuarioVO)
            Dim EmpresaUsuariaBPLocal As New EmpresaUsuariaBP(LocalBDados, usuarioVO)

            EmpresaUsuariaBO = New EmpresaUsuariaBO(LocalBDados)

            Keys = SincronizacaoBO.DsChave.Split(";")

            idEmpresaUsuaria = Keys(0)

            ' With a single-part key, the length check at Keys(0) can never fail. An unusable id
            ' can only show up as a Nothing result or an exception from _obter.
            EmpresaUsuariaBO = EmpresaUsuariaBPServidor._obter(idEmpresaUsuaria)
            If Not EmpresaUsuariaBO Is Nothing Then
                EmpresaUsuariaBO.IcSincronizando = True
                EmpresaUsuariaBO.DefinirBDados(LocalBDados)
                EmpresaUsuariaBO._salvar()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela EmpresaUsuaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1)) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives an Emprestimo record keyed by filial;emprestimo. "10;42" gives CdFilial "10" and
    ''' NuEmprestimo "42".
    ''' </summary>
    Private Function _receberEmprestimo(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Keys As String()

        Dim CdFilial As String
        Dim NuEmprestimo As String

        Dim EmprestimoBO As EmprestimoBO = Nothing
        Try
            Dim EmprestimoBPServidor As New EmprestimoBP(ServidorBDados, usuarioVO)
            Dim EmprestimoBPLocal As New EmprestimoBP(LocalBDados, usuarioVO)

            EmprestimoBO = New EmprestimoBO(LocalBDados)

            Keys = SincronizacaoBO.DsChave.Split(";")

            CdFilial = Keys(0)
            NuEmprestimo = Keys(1)

            EmprestimoBO = EmprestimoBPServidor._obter(CdFilial, NuEmprestimo)
            If Not EmprestimoBO Is Nothing Then
                EmprestimoBO.IcSincronizando = True
                EmprestimoBO.DefinirBDados(LocalBDados)
                EmprestimoBO._salvar()
            End If
            ' As in the other functions, True is returned only after the entry deletion succeeds.
            ' An exception from the deletion goes through the same Catch and connection checks.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Emprestimo", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1)) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives an Entregador record keyed by filial;entregador. "10;7" gives CdFilial "10" and
    ''' CdEntregador "7".
    ''' </summary>
    Private Function _receberEntregador(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Keys As String()

        Dim CdFilial As String
        Dim CdEntregador As String

        Dim EntregadorBO As EntregadorBO = Nothing
        Try
            Dim EntregadorBPServidor As New EntregadorBP(ServidorBDados, usuarioVO)
            Dim EntregadorBPLocal As New EntregadorBP(LocalBDados, usuarioVO)

            EntregadorBO = New EntregadorBO(LocalBDados)

            Keys = SincronizacaoBO.DsChave.Split(";")

            CdFilial = Keys(0)
            CdEntregador = Keys(1)

            EntregadorBO = EntregadorBPServidor._obter(CdFilial, CdEntregador)
            If Not EntregadorBO Is Nothing Then
                EntregadorBO.IcSincronizando = True
                EntregadorBO.DefinirBDados(LocalBDados)
                EntregadorBO._salvar()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Entregador", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1)) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives an ErroAndamentoFechamentoDiario record keyed by date;filial;caixa. The date comes
    ''' first here, while ECFRegistro60Mestre puts the filial before the date. "&lt;date&gt;;10;3"
    ''' gives DtFechamento, CdFilial "10" and CdCaixa "3".
    ''' </summary>
    Private Function _receberErroAndamentoFechamentoDiario(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim Keys As String()

        Dim DtFechamento As String
        Dim CdFilial As String
        Dim CdCaixa As String

        Dim ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO = Nothing
        Try
            Dim ErroAndamentoFechamentoDiarioBPServidor As New ErroAndamentoFechamentoDiarioBP(ServidorBDados, usuarioVO)
            Dim ErroAndamentoFechamentoDiarioBPLocal As New ErroAndamentoFechamentoDiarioBP(LocalBDados, usuarioVO)

            ErroAndamentoFechamentoDiarioBO = New ErroAndamentoFechamentoDiarioBO(LocalBDados)

            Keys = SincronizacaoBO.DsChave.Split(";")

            DtFechamento = Keys(0)
            CdFilial = Keys(1)
            CdCaixa = Keys(2)

            ErroAndamentoFechamentoDiarioBO = ErroAndamentoFechamentoDiarioBPServidor._obter(DtFechamento, CdFilial, CdCaixa)
            If Not ErroAndamentoFechamentoDiarioBO Is Nothing Then
                ErroAndamentoFechamentoDiarioBO.IcSincronizando = True
                ErroAndamentoFechamentoDiarioBO.DefinirBDados(LocalBDados)
                ErroAndamentoFechamentoDiarioBO._salvar()
            End If
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The table name in the message is the only thing that tells this function's error
            ' events apart from those of the other receive functions, since the state and counters
            ' are passed the same way.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ErroAndamentoFechamentoDiario", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1)) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
End Class
