' Pulls single records from the server database into the local database, with one private function
' per table. Each function is driven by a SincronizacaoBO entry whose DsChave carries that
' record's key fields joined by semicolons. It splits the key, reads the record through a BP built
' on ServidorBDados, marks the returned BO with IcSincronizando, rebinds it to LocalBDados and
' calls _salvar, then removes the entry on the server with _excluirSincronizacaoServidor. A record
' the server no longer returns is skipped, but its entry is still removed and True is returned. On
' an exception the function raises Andamento in the error state and writes the text log. It
' rethrows only when the message reports a closed or forcibly cancelled connection, and returns
' False for any other failure.
Imports BriviLio.ValorNFe
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

#Region "Variaveis"

#End Region


#Region "Partial"
#End Region

    ''' <summary>
    ''' Receives one LacreBomba row. DsChave must hold at least three semicolon-separated parts,
    ''' read in order as inscription, pump and seal number, so "12;4;887" becomes _obter("12", "4",
    ''' "887"). Any parts after the third are ignored.
    ''' </summary>
    Private Function _receberLacreBomba(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LacreBombaBOLocal As LacreBombaBO = Nothing

        Try
            Dim LacreBombaBPRE As New LacreBombaBP(ServidorBDados, usuarioVO)
            Dim LacreBombaBPLocal As New LacreBombaBP(LocalBDados, usuarioVO)

            LacreBombaBOLocal = New LacreBombaBO(LocalBDados)
            ' Split keeps empty parts, so "12;;887" still yields three parts with an empty pump
            ' number. A key with fewer than three parts makes varChave(2) throw
            ' IndexOutOfRangeException, which lands in the Catch and returns False.
            Dim varChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})

            Dim NrInscricao As String = varChave(0)
            Dim NrBomba As String = varChave(1)
            Dim NrLacreBomba As String = varChave(2)
            ' The record is read through the BP built on ServidorBDados. Whatever database the
            ' returned BO carries, DefinirBDados below switches it to LocalBDados before it is
            ' saved.
            LacreBombaBOLocal = LacreBombaBPRE._obter(NrInscricao, NrBomba, NrLacreBomba)

            If LacreBombaBOLocal IsNot Nothing Then
                ' IcSincronizando and DefinirBDados are both set before _salvar, so the save runs
                ' against LocalBDados with the sync flag already on. Moving _salvar above either
                ' line would save with the object's earlier settings.
                LacreBombaBOLocal.IcSincronizando = True
                LacreBombaBOLocal.DefinirBDados(LocalBDados)
                LacreBombaBOLocal._salvar()
            End If


            ' Reached only when the fetch and the save did not throw, including when the server
            ' returned Nothing. An entry is therefore removed from the server only after its
            ' record was written locally or found absent.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch en As Exception
            ' Reports the failure with QtRegistroProcessado and QtTotalDeRegistro exactly as
            ' passed in. This function never changes either count, so keeping count is left to the
            ' caller.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LacreBomba", en.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", en.Message, en)

            ' Only two connection-level messages are rethrown, matched as literal Portuguese
            ' substrings of en.Message. An error with other wording, including the same fault
            ' reported in another language, falls through to Return False. Rethrowing carries a
            ' lost connection out of this function instead of reporting it as one failed record.
            If en.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not en.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw en
            Else
                ' False marks a per-record failure that has already been reported and logged. The
                ' delete step was either not reached or did not complete, so the server entry
                ' stays in place.
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives one LacresMDFe row. The key parts are, in order, MDFe code, seal series and seal
    ''' number, so "301;1;44" becomes _obter("301", "1", "44").
    ''' </summary>
    Private Function _receberLacresMDFe(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LacresMDFeBOLocal As LacresMDFeBO = Nothing

        Try
            Dim LacresMDFeBPRE As New LacresMDFeBP(ServidorBDados, usuarioVO)
            Dim LacresMDFeBPLocal As New LacresMDFeBP(LocalBDados, usuarioVO)

            LacresMDFeBOLocal = New LacresMDFeBO(LocalBDados)
            ' Key parts go to _obter as strings exactly as split, with no trimming or numeric
            ' conversion. A space after a semicolon therefore stays part of the value.
            Dim varChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})

            Dim iCdMDFe As String = varChave(0)
            Dim NrSerieLacre As String = varChave(1)
            Dim NrLacre As String = varChave(2)
            LacresMDFeBOLocal = LacresMDFeBPRE._obter(iCdMDFe, NrSerieLacre, NrLacre)

            If LacresMDFeBOLocal IsNot Nothing Then
                LacresMDFeBOLocal.IcSincronizando = True
                LacresMDFeBOLocal.DefinirBDados(LocalBDados)
                LacresMDFeBOLocal._salvar()
            End If


            ' Same ordering rule as the other receivers: the server entry is deleted only after
            ' the local save, or after a Nothing result.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch en As Exception
            ' The stage text names the table, which is the only thing that tells apart the
            ' Andamento error reports of the different receivers.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LacresMDFe", en.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", en.Message, en)

            If en.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not en.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw en
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives one LanBancoHoras row from a four-part key: company, entry code, entry date and
    ''' line item. A key with only three parts fails on varChave(3) and returns False.
    ''' </summary>
    Private Function _receberLanBancoHoras(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LanBancoHorasBOLocal As LanBancoHorasBO = Nothing

        Try
            Dim LanBancoHorasBPRE As New LanBancoHorasBP(ServidorBDados, usuarioVO)
            Dim LanBancoHorasBPLocal As New LanBancoHorasBP(LocalBDados, usuarioVO)

            LanBancoHorasBOLocal = New LanBancoHorasBO(LocalBDados)
            Dim varChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})

            Dim CdEmpresa As String = varChave(0)
            Dim CdLancamento As String = varChave(1)
            ' The date stays text and is passed to _obter unparsed, so its format is whatever was
            ' written into DsChave.
            Dim DtLancamento As String = varChave(2)
            Dim NrItemLinha As String = varChave(3)
            LanBancoHorasBOLocal = LanBancoHorasBPRE._obter(CdEmpresa, CdLancamento, DtLancamento, NrItemLinha)

            If LanBancoHorasBOLocal IsNot Nothing Then
                LanBancoHorasBOLocal.IcSincronizando = True
                LanBancoHorasBOLocal.DefinirBDados(LocalBDados)
                LanBancoHorasBOLocal._salvar()
            End If


            ' If this delete throws after a successful local save, the Catch still returns False
            ' or rethrows, even though the local row has already been written.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch en As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LanBancoHoras", en.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", en.Message, en)

            If en.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not en.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw en
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives one LanCaixaGeral row from a two-part key of company and cash number, so "5;17"
    ''' becomes _obter("5", "17").
    ''' </summary>
    Private Function _receberLanCaixaGeral(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LanCaixaGeralBOLocal As LanCaixaGeralBO = Nothing

        Try
            Dim LanCaixaGeralBPRE As New LanCaixaGeralBP(ServidorBDados, usuarioVO)
            Dim LanCaixaGeralBPLocal As New LanCaixaGeralBP(LocalBDados, usuarioVO)

            LanCaixaGeralBOLocal = New LanCaixaGeralBO(LocalBDados)
            Dim varChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})

            Dim CdEmpresa As String = varChave(0)
            Dim NrCaixa As String = varChave(1)
            LanCaixaGeralBOLocal = LanCaixaGeralBPRE._obter(CdEmpresa, NrCaixa)

            ' A Nothing result leaves the local database untouched but still falls through to the
            ' delete and True.
            If LanCaixaGeralBOLocal IsNot Nothing Then
                LanCaixaGeralBOLocal.IcSincronizando = True
                LanCaixaGeralBOLocal.DefinirBDados(LocalBDados)
                LanCaixaGeralBOLocal._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch en As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LanCaixaGeral", en.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", en.Message, en)

            If en.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not en.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw en
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives one LancamentoFluxoCaixa row from a two-part key: company first, then the cash-flow
    ''' entry code.
    ''' </summary>
    Private Function _receberLancamentoFluxoCaixa(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LancamentoFluxoCaixaBOLocal As LancamentoFluxoCaixaBO = Nothing

        Try
            Dim LancamentoFluxoCaixaBPRE As New LancamentoFluxoCaixaBP(ServidorBDados, usuarioVO)
            Dim LancamentoFluxoCaixaBPLocal As New LancamentoFluxoCaixaBP(LocalBDados, usuarioVO)

            LancamentoFluxoCaixaBOLocal = New LancamentoFluxoCaixaBO(LocalBDados)
            Dim varChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})

            Dim CdEmpresa As String = varChave(0)
            Dim CdLancamentoFluxoCaixa As String = varChave(1)
            LancamentoFluxoCaixaBOLocal = LancamentoFluxoCaixaBPRE._obter(CdEmpresa, CdLancamentoFluxoCaixa)

            If LancamentoFluxoCaixaBOLocal IsNot Nothing Then
                LancamentoFluxoCaixaBOLocal.IcSincronizando = True
                LancamentoFluxoCaixaBOLocal.DefinirBDados(LocalBDados)
                LancamentoFluxoCaixaBOLocal._salvar()
            End If


            ' Deleting here keeps the server from holding an entry whose record has already been
            ' brought into the local database.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch en As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LancamentoFluxoCaixa", en.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", en.Message, en)

            If en.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not en.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw en
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives one LancamentoPontoProgramaFidelidade row keyed by a single id. A key without a
    ''' semicolon is used whole, and "9051;x" still passes only "9051".
    ''' </summary>
    Private Function _receberLancamentoPontoProgramaFidelidade(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LancamentoPontoProgramaFidelidadeBOLocal As LancamentoPontoProgramaFidelidadeBO = Nothing

        Try
            Dim LancamentoPontoProgramaFidelidadeBPRE As New LancamentoPontoProgramaFidelidadeBP(ServidorBDados, usuarioVO)
            Dim LancamentoPontoProgramaFidelidadeBPLocal As New LancamentoPontoProgramaFidelidadeBP(LocalBDados, usuarioVO)

            LancamentoPontoProgramaFidelidadeBOLocal = New LancamentoPontoProgramaFidelidadeBO(LocalBDados)
            Dim varChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})

            ' Split returns at least one element for any non-null string, so this receiver cannot
            ' fail on key length. A Nothing DsChave still fails at Split with
            ' NullReferenceException and returns False.
            Dim IdLancamentoPontoProgramaFidelidade As String = varChave(0)
            LancamentoPontoProgramaFidelidadeBOLocal = LancamentoPontoProgramaFidelidadeBPRE._obter(IdLancamentoPontoProgramaFidelidade)

            If LancamentoPontoProgramaFidelidadeBOLocal IsNot Nothing Then
                LancamentoPontoProgramaFidelidadeBOLocal.IcSincronizando = True
                LancamentoPontoProgramaFidelidadeBOLocal.DefinirBDados(LocalBDados)
                LancamentoPontoProgramaFidelidadeBOLocal._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch en As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LancamentoPontoProgramaFidelidade", en.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", en.Message, en)

            If en.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not en.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw en
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives one LanCcBancaria row from a two-part key. Unlike LanCaixaGeral and
    ''' LancamentoFluxoCaixa, the company code is the second part here, so "88;5" becomes
    ''' _obter("88", "5").
    ''' </summary>
    Private Function _receberLanCcBancaria(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LanCcBancariaBOLocal As LanCcBancariaBO = Nothing

        Try
            Dim LanCcBancariaBPRE As New LanCcBancariaBP(ServidorBDados, usuarioVO)
            Dim LanCcBancariaBPLocal As New LanCcBancariaBP(LocalBDados, usuarioVO)

            LanCcBancariaBOLocal = New LanCcBancariaBO(LocalBDados)
            Dim varChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})

            Dim iCdLCBancaria As String = varChave(0)
            Dim CdEmpresa As String = varChave(1)
            ' Arguments go in the same order as the split parts, so a key written with the company
            ' first would look up the wrong record rather than fail.
            LanCcBancariaBOLocal = LanCcBancariaBPRE._obter(iCdLCBancaria, CdEmpresa)

            If LanCcBancariaBOLocal IsNot Nothing Then
                LanCcBancariaBOLocal.IcSincronizando = True
                LanCcBancariaBOLocal.DefinirBDados(LocalBDados)
                LanCcBancariaBOLocal._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch en As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LanCcBancaria", en.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", en.Message, en)

            If en.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not en.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw en
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives one LanCCPessoa row. As in LanCcBancaria, the entry code comes first and the
    ''' company second.
    ''' </summary>
    Private Function _receberLanCCPessoa(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LanCCPessoaBOLocal As LanCCPessoaBO = Nothing

        Try
            Dim LanCCPessoaBPRE As New LanCCPessoaBP(ServidorBDados, usuarioVO)
            Dim LanCCPessoaBPLocal As New LanCCPessoaBP(LocalBDados, usuarioVO)

            LanCCPessoaBOLocal = New LanCCPessoaBO(LocalBDados)
            Dim varChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})

            Dim CdLancamentoPessoa As String = varChave(0)
            Dim CdEmpresa As String = varChave(1)
            LanCCPessoaBOLocal = LanCCPessoaBPRE._obter(CdLancamentoPessoa, CdEmpresa)

            If LanCCPessoaBOLocal IsNot Nothing Then
                LanCCPessoaBOLocal.IcSincronizando = True
                LanCCPessoaBOLocal.DefinirBDados(LocalBDados)
                LanCCPessoaBOLocal._salvar()
            End If


            ' The entry is removed by its IdSincronizacao, not by DsChave, so two entries sharing
            ' one key are each deleted only when processed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch en As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LanCCPessoa", en.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", en.Message, en)

            If en.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not en.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw en
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives one LanContaGerencial row from a three-part key of company, entry code and line
    ''' item.
    ''' </summary>
    Private Function _receberLanContaGerencial(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LanContaGerencialBOLocal As LanContaGerencialBO = Nothing

        Try
            Dim LanContaGerencialBPRE As New LanContaGerencialBP(ServidorBDados, usuarioVO)
            Dim LanContaGerencialBPLocal As New LanContaGerencialBP(LocalBDados, usuarioVO)

            LanContaGerencialBOLocal = New LanContaGerencialBO(LocalBDados)
            Dim varChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})

            Dim CdEmpresa As String = varChave(0)
            Dim CdLancamento As String = varChave(1)
            Dim NrItemLinha As String = varChave(2)
            LanContaGerencialBOLocal = LanContaGerencialBPRE._obter(CdEmpresa, CdLancamento, NrItemLinha)

            If LanContaGerencialBOLocal IsNot Nothing Then
                LanContaGerencialBOLocal.IcSincronizando = True
                LanContaGerencialBOLocal.DefinirBDados(LocalBDados)
                LanContaGerencialBOLocal._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch en As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LanContaGerencial", en.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", en.Message, en)

            If en.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not en.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw en
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives one LanContaGerencialConsolidado row from a five-part key: company, entry code,
    ''' line item, year-month and complementary plan code. A three-part key shaped for
    ''' LanContaGerencial fails at varChave(3) and returns False.
    ''' </summary>
    Private Function _receberLanContaGerencialConsolidado(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LanContaGerencialConsolidadoBOLocal As LanContaGerencialConsolidadoBO = Nothing

        Try
            Dim LanContaGerencialConsolidadoBPRE As New LanContaGerencialConsolidadoBP(ServidorBDados, usuarioVO)
            Dim LanContaGerencialConsolidadoBPLocal As New LanContaGerencialConsolidadoBP(LocalBDados, usuarioVO)

            LanContaGerencialConsolidadoBOLocal = New LanContaGerencialConsolidadoBO(LocalBDados)
            Dim varChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})

            Dim CdEmpresa As String = varChave(0)
            Dim CdLancamento As String = varChave(1)
            Dim NrItemLinha As String = varChave(2)
            Dim AnoMesLancamento As String = varChave(3)
            Dim iCdPlComplementar As String = varChave(4)
            ' All five parts go to _obter in split order, so the year-month and plan code must sit
            ' in the fourth and fifth positions.
            LanContaGerencialConsolidadoBOLocal = LanContaGerencialConsolidadoBPRE._obter(CdEmpresa, CdLancamento, NrItemLinha, AnoMesLancamento, iCdPlComplementar)

            If LanContaGerencialConsolidadoBOLocal IsNot Nothing Then
                LanContaGerencialConsolidadoBOLocal.IcSincronizando = True
                LanContaGerencialConsolidadoBOLocal.DefinirBDados(LocalBDados)
                LanContaGerencialConsolidadoBOLocal._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch en As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LanContaGerencialConsolidado", en.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", en.Message, en)

            If en.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not en.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw en
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Receives one LayOutCamposNotaFiscalSaida row from a two-part key of format id and field
    ''' code, so "3;12" becomes _obter("3", "12").
    ''' </summary>
    Private Function _receberLayOutCamposNotaFiscalSaida(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LayOutCamposNotaFiscalSaidaBOLocal As LayOutCamposNotaFiscalSaidaBO = Nothing

        Try
            Dim LayOutCamposNotaFiscalSaidaBPRE As New LayOutCamposNotaFiscalSaidaBP(ServidorBDados, usuarioVO)
            Dim LayOutCamposNotaFiscalSaidaBPLocal As New LayOutCamposNotaFiscalSaidaBP(LocalBDados, usuarioVO)

            LayOutCamposNotaFiscalSaidaBOLocal = New LayOutCamposNotaFiscalSaidaBO(LocalBDados)
            Dim varChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})

            Dim IdFormato As String = varChave(0)
            Dim CdCampo As String = varChave(1)
            LayOutCamposNotaFiscalSaidaBOLocal = LayOutCamposNotaFiscalSaidaBPRE._obter(IdFormato, CdCampo)

            If LayOutCamposNotaFiscalSaidaBOLocal IsNot Nothing Then
                LayOutCamposNotaFiscalSaidaBOLocal.IcSincronizando = True
                LayOutCamposNotaFiscalSaidaBOLocal.DefinirBDados(LocalBDados)
                LayOutCamposNotaFiscalSaidaBOLocal._salvar()
            End If


            ' As in every receiver here, this delete runs inside the Try, so its own failure is
            ' handled by the Catch below.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch en As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LayOutCamposNotaFiscalSaida", en.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", en.Message, en)

            ' The same two connection messages are rethrown here, so a dropped connection escapes
            ' this receiver while any other error is reduced to False.
            If en.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not en.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw en
            Else
                Return False
            End If
        End Try
    End Function

End Class
