' Deletes from the local database the records that synchronisation entries mark as removed, with
' one private function per table and the same sequence in each. Each function splits the entry's
' DsChave on semicolons into its table's key columns and asks that table's BP for the record. If a
' record comes back, the function rebinds it to LocalBDados, reloads it, flags it as syncing and
' deletes it. The server-side sync entry is then removed through _excluirSincronizacaoServidor,
' and the function returns True. Any exception on the way raises Andamento with the Erro status,
' writes to the text log under "Sincronizacao" and returns False, so no exception reaches the
' caller.
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class AtualizacaoBP

#Region " Propriedades "
#End Region

#Region " Métodos Públicos "
    ''' <summary>
    ''' The key is a single integer, so DsChave "15" leads to _obter(15). QtTotalDeRegistro and
    ''' QtRegistroProcessado are used only to fill the Andamento event on failure; the success path
    ''' reports no progress.
    ''' </summary>
    Private Function _excluirLayOutNotaFiscalSaidaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LayOutNotaFiscalSaidaBP As New LayOutNotaFiscalSaidaBP(LocalBDados, usuarioVO)
            Dim LayOutNotaFiscalSaidaBO As New LayOutNotaFiscalSaidaBO(LocalBDados)
            ' Any parts after the first are ignored. A DsChave with fewer parts than a function
            ' reads raises IndexOutOfRangeException when the array is indexed, and the catch turns
            ' it into False.
            Dim vSincronizado As String() = SincronizacaoBO.DsChave.Split(";")
            Dim idLayOutNotaFiscalSaida = vSincronizado(0)
            ' The result is tested for Nothing below, so a record that is not present locally
            ' counts as already deleted rather than as an error.
            LayOutNotaFiscalSaidaBO = LayOutNotaFiscalSaidaBP._obter(CInt(idLayOutNotaFiscalSaida))
            If LayOutNotaFiscalSaidaBO IsNot Nothing Then
                ' The BO returned by the BP is pointed at LocalBDados again before it is reloaded,
                ' so _consultar and _excluir act on the local database.
                LayOutNotaFiscalSaidaBO.DefinirBDados(LocalBDados)
                LayOutNotaFiscalSaidaBO._consultar()
                LayOutNotaFiscalSaidaBO.IcSincronizando = True
                ' The order is load, raise IcSincronizando, then delete, so _excluir runs with the
                ' flag already set on the freshly loaded record.
                LayOutNotaFiscalSaidaBO._excluir()
            End If
            ' This runs whether or not a local record was found, so the server entry is cleared
            ' even when there was nothing to delete. If this call throws, the local delete above
            ' has already happened, yet the function returns False.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            _excluirLayOutNotaFiscalSaidaLocal = True
        Catch ex As Exception
            ' Failure progress carries the processed and total counts the caller passed in, the
            ' table name in the description and the exception message.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LayOutNotaFiscalSaida", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' False tells the caller that this entry was not completed.
            Return False
        End Try
    End Function ' _excluirLayOutNotaFiscalSaidaLocal
    ''' <summary>
    ''' Uses the same single-integer key as the layout function above, so DsChave "7" becomes
    ''' _obter(7).
    ''' </summary>
    Private Function _excluirLayoutChequeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LayoutChequeBP As New LayoutChequeBP(LocalBDados, usuarioVO)
            Dim LayoutChequeBO As New LayoutChequeBO(LocalBDados)
            Dim vSincronizado As String() = SincronizacaoBO.DsChave.Split(";")
            Dim idLayoutCheque = vSincronizado(0)
            ' A non-numeric key part makes CInt throw InvalidCastException, which the catch
            ' reports as a failure.
            LayoutChequeBO = LayoutChequeBP._obter(CInt(idLayoutCheque))
            If LayoutChequeBO IsNot Nothing Then
                LayoutChequeBO.DefinirBDados(LocalBDados)
                LayoutChequeBO._consultar()
                LayoutChequeBO.IcSincronizando = True
                LayoutChequeBO._excluir()
            End If
            ' Server cleanup comes only after the local delete, so a failing delete leaves the
            ' server entry in place.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            _excluirLayoutChequeLocal = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LayoutCheque", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function ' _excluirLayoutChequeLocal
    ''' <summary>
    ''' The key has two parts: the layout id, converted with CInt, and the field code, passed
    ''' through as text. "3;NUMNF" becomes _obter(3, "NUMNF").
    ''' </summary>
    Private Function _excluirLayOutCamposNotaFiscalSaidaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LayOutCamposNotaFiscalSaidaBP As New LayOutCamposNotaFiscalSaidaBP(LocalBDados, usuarioVO)
            Dim LayOutCamposNotaFiscalSaidaBO As New LayOutCamposNotaFiscalSaidaBO(LocalBDados)
            Dim vSincronizado As String() = SincronizacaoBO.DsChave.Split(";")
            Dim idLayOutNotaFiscalSaida = vSincronizado(0)
            ' A DsChave without a second part throws IndexOutOfRangeException here, and the
            ' function returns False.
            Dim Codigo = vSincronizado(1)
            LayOutCamposNotaFiscalSaidaBO = LayOutCamposNotaFiscalSaidaBP._obter(CInt(idLayOutNotaFiscalSaida), Codigo)
            If LayOutCamposNotaFiscalSaidaBO IsNot Nothing Then
                LayOutCamposNotaFiscalSaidaBO.DefinirBDados(LocalBDados)
                LayOutCamposNotaFiscalSaidaBO._consultar()
                LayOutCamposNotaFiscalSaidaBO.IcSincronizando = True
                LayOutCamposNotaFiscalSaidaBO._excluir()
            End If
            ' As with the other tables, this runs whether or not the field was found locally.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            _excluirLayOutCamposNotaFiscalSaidaLocal = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LayOutCamposNotaFiscalSaida", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function ' _excluirLayOutCamposNotaFiscalSaidaLocal
    ''' <summary>
    ''' The key has five parts, each converted with CInt in this order: entity, tenant, base
    ''' month-year, management account, business unit. "1;2;3;40;5" becomes _obter(1, 2, 3, 40, 5).
    ''' </summary>
    Private Function _excluirLanContaGerencialConsolidadoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LanContaGerencialConsolidadoBP As New LanContaGerencialConsolidadoBP(LocalBDados, usuarioVO)
            Dim LanContaGerencialConsolidadoBO As New LanContaGerencialConsolidadoBO(LocalBDados)
            Dim vSincronizado As String() = SincronizacaoBO.DsChave.Split(";")
            Dim CdEntidade = vSincronizado(0)
            Dim CdTenant = vSincronizado(1)
            Dim CdMesAnoBase = vSincronizado(2)
            Dim CdContaGerencial = vSincronizado(3)
            Dim IDUNIDADENEGOCIO = vSincronizado(4)
            ' The base month-year goes through CInt like the other parts, so it must be purely
            ' numeric text. Fewer than five parts throws earlier, at the array index.
            LanContaGerencialConsolidadoBO = LanContaGerencialConsolidadoBP._obter(CInt(CdEntidade), CInt(CdTenant), CInt(CdMesAnoBase), CInt(CdContaGerencial), CInt(IDUNIDADENEGOCIO))
            If LanContaGerencialConsolidadoBO IsNot Nothing Then
                LanContaGerencialConsolidadoBO.DefinirBDados(LocalBDados)
                LanContaGerencialConsolidadoBO._consultar()
                LanContaGerencialConsolidadoBO.IcSincronizando = True
                LanContaGerencialConsolidadoBO._excluir()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            _excluirLanContaGerencialConsolidadoLocal = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LanContaGerencialConsolidado", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function ' _excluirLanContaGerencialConsolidadoLocal
    ''' <summary>
    ''' The key has three parts: entity, tenant and the CCM entry. "1;2;900" becomes _obter(1, 2,
    ''' 900).
    ''' </summary>
    Private Function _excluirLanContaGerencialLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LanContaGerencialBP As New LanContaGerencialBP(LocalBDados, usuarioVO)
            Dim LanContaGerencialBO As New LanContaGerencialBO(LocalBDados)
            Dim vSincronizado As String() = SincronizacaoBO.DsChave.Split(";")
            Dim CdEntidade = vSincronizado(0)
            Dim CdTenant = vSincronizado(1)
            Dim CdPartidaCCM = vSincronizado(2)
            ' All three parts must be integer text. Any extra parts are ignored.
            LanContaGerencialBO = LanContaGerencialBP._obter(CInt(CdEntidade), CInt(CdTenant), CInt(CdPartidaCCM))
            If LanContaGerencialBO IsNot Nothing Then
                LanContaGerencialBO.DefinirBDados(LocalBDados)
                LanContaGerencialBO._consultar()
                LanContaGerencialBO.IcSincronizando = True
                LanContaGerencialBO._excluir()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            _excluirLanContaGerencialLocal = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LanContaGerencial", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function ' _excluirLanContaGerencialLocal
    ''' <summary>
    ''' The key has two parts, person then entry number, and both are converted with CInt.
    ''' </summary>
    Private Function _excluirLanCCPessoaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LanCCPessoaBP As New LanCCPessoaBP(LocalBDados, usuarioVO)
            Dim LanCCPessoaBO As New LanCCPessoaBO(LocalBDados)
            Dim vSincronizado As String() = SincronizacaoBO.DsChave.Split(";")
            Dim CdPessoa = vSincronizado(0)
            Dim CdLanCCPessoa = vSincronizado(1)
            LanCCPessoaBO = LanCCPessoaBP._obter(CInt(CdPessoa), CInt(CdLanCCPessoa))
            If LanCCPessoaBO IsNot Nothing Then
                LanCCPessoaBO.DefinirBDados(LocalBDados)
                LanCCPessoaBO._consultar()
                LanCCPessoaBO.IcSincronizando = True
                LanCCPessoaBO._excluir()
            End If
            ' Reached only after the local delete succeeds or the record turns out to be absent.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            _excluirLanCCPessoaLocal = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LanCCPessoa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function ' _excluirLanCCPessoaLocal
    ''' <summary>
    ''' The key has two parts, company then bank-account entry, so "4;210" becomes _obter(4, 210).
    ''' </summary>
    Private Function _excluirLanCcBancariaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LanCcBancariaBP As New LanCcBancariaBP(LocalBDados, usuarioVO)
            Dim LanCcBancariaBO As New LanCcBancariaBO(LocalBDados)
            Dim vSincronizado As String() = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpresa = vSincronizado(0)
            Dim CdLanCcBancaria = vSincronizado(1)
            LanCcBancariaBO = LanCcBancariaBP._obter(CInt(CdEmpresa), CInt(CdLanCcBancaria))
            If LanCcBancariaBO IsNot Nothing Then
                LanCcBancariaBO.DefinirBDados(LocalBDados)
                LanCcBancariaBO._consultar()
                LanCcBancariaBO.IcSincronizando = True
                LanCcBancariaBO._excluir()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            _excluirLanCcBancariaLocal = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LanCcBancaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function ' _excluirLanCcBancariaLocal
    ''' <summary>
    ''' The key is a single integer: the loyalty-point entry id.
    ''' </summary>
    Private Function _excluirLancamentoPontoProgramaFidelidadeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LancamentoPontoProgramaFidelidadeBP As New LancamentoPontoProgramaFidelidadeBP(LocalBDados, usuarioVO)
            Dim LancamentoPontoProgramaFidelidadeBO As New LancamentoPontoProgramaFidelidadeBO(LocalBDados)
            Dim vSincronizado As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdLancamentoPontoProgramaFidelidade = vSincronizado(0)
            LancamentoPontoProgramaFidelidadeBO = LancamentoPontoProgramaFidelidadeBP._obter(CInt(IdLancamentoPontoProgramaFidelidade))
            If LancamentoPontoProgramaFidelidadeBO IsNot Nothing Then
                LancamentoPontoProgramaFidelidadeBO.DefinirBDados(LocalBDados)
                LancamentoPontoProgramaFidelidadeBO._consultar()
                LancamentoPontoProgramaFidelidadeBO.IcSincronizando = True
                LancamentoPontoProgramaFidelidadeBO._excluir()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            _excluirLancamentoPontoProgramaFidelidadeLocal = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LancamentoPontoProgramaFidelidade", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function ' _excluirLancamentoPontoProgramaFidelidadeLocal
    ''' <summary>
    ''' The key holds the general cash entry id followed by the cash-flow entry id, and _obter
    ''' receives them in that order.
    ''' </summary>
    Private Function _excluirLancamentoFluxoCaixaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LancamentoFluxoCaixaBP As New LancamentoFluxoCaixaBP(LocalBDados, usuarioVO)
            Dim LancamentoFluxoCaixaBO As New LancamentoFluxoCaixaBO(LocalBDados)
            Dim vSincronizado As String() = SincronizacaoBO.DsChave.Split(";")
            Dim idLanCaixaGeral = vSincronizado(0)
            Dim IdLancamentoFluxoCaixa = vSincronizado(1)
            LancamentoFluxoCaixaBO = LancamentoFluxoCaixaBP._obter(CInt(idLanCaixaGeral), CInt(IdLancamentoFluxoCaixa))
            If LancamentoFluxoCaixaBO IsNot Nothing Then
                LancamentoFluxoCaixaBO.DefinirBDados(LocalBDados)
                LancamentoFluxoCaixaBO._consultar()
                LancamentoFluxoCaixaBO.IcSincronizando = True
                LancamentoFluxoCaixaBO._excluir()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            _excluirLancamentoFluxoCaixaLocal = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LancamentoFluxoCaixa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function ' _excluirLancamentoFluxoCaixaLocal
    ''' <summary>
    ''' Here the entry id comes first and the business unit second, the reverse of the ordering used
    ''' for the consolidated management accounts.
    ''' </summary>
    Private Function _excluirLanCaixaGeralLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LanCaixaGeralBP As New LanCaixaGeralBP(LocalBDados, usuarioVO)
            Dim LanCaixaGeralBO As New LanCaixaGeralBO(LocalBDados)
            Dim vSincronizado As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdLanCaixaGeral = vSincronizado(0)
            Dim IdUnidadeNegocio = vSincronizado(1)
            LanCaixaGeralBO = LanCaixaGeralBP._obter(CInt(IdLanCaixaGeral), CInt(IdUnidadeNegocio))
            If LanCaixaGeralBO IsNot Nothing Then
                LanCaixaGeralBO.DefinirBDados(LocalBDados)
                LanCaixaGeralBO._consultar()
                LanCaixaGeralBO.IcSincronizando = True
                LanCaixaGeralBO._excluir()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            _excluirLanCaixaGeralLocal = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LanCaixaGeral", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function ' _excluirLanCaixaGeralLocal
    ''' <summary>
    ''' The key has four parts, and the third is parsed with CDate. That part must be in a form
    ''' CDate accepts under the current culture. Text it cannot read throws InvalidCastException,
    ''' and the function returns False.
    ''' </summary>
    Private Function _excluirLanBancoHorasLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LanBancoHorasBP As New LanBancoHorasBP(LocalBDados, usuarioVO)
            Dim LanBancoHorasBO As New LanBancoHorasBO(LocalBDados)
            Dim vSincronizado As String() = SincronizacaoBO.DsChave.Split(";")
            Dim idEmpresa = vSincronizado(0)
            Dim idFuncionario = vSincronizado(1)
            Dim DtLancamento = vSincronizado(2)
            Dim LinhaFuncionario = vSincronizado(3)
            ' The call passes company, employee, entry date and the employee's line number.
            ' Leftover characters in the date part can make CDate fail for that reason alone.
            LanBancoHorasBO = LanBancoHorasBP._obter(CInt(idEmpresa), CInt(idFuncionario), CDate(DtLancamento), CInt(LinhaFuncionario))
            If LanBancoHorasBO IsNot Nothing Then
                LanBancoHorasBO.DefinirBDados(LocalBDados)
                LanBancoHorasBO._consultar()
                LanBancoHorasBO.IcSincronizando = True
                LanBancoHorasBO._excluir()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            _excluirLanBancoHorasLocal = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LanBancoHoras", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function ' _excluirLanBancoHorasLocal
    ''' <summary>
    ''' The key has three parts. The seal number in the middle goes to _obter as text without
    ''' conversion, while the first and third parts go through CInt.
    ''' </summary>
    Private Function _excluirLacresMDFeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LacresMDFeBP As New LacresMDFeBP(LocalBDados, usuarioVO)
            Dim LacresMDFeBO As New LacresMDFeBO(LocalBDados)
            Dim vSincronizado As String() = SincronizacaoBO.DsChave.Split(";")
            Dim idLacresMDFe = vSincronizado(0)
            Dim numero = vSincronizado(1)
            Dim mDFe_Id = vSincronizado(2)
            ' Only the seal id and the MDFe id must be numeric here; the seal number may contain
            ' any characters except the separator.
            LacresMDFeBO = LacresMDFeBP._obter(CInt(idLacresMDFe), numero, CInt(mDFe_Id))
            If LacresMDFeBO IsNot Nothing Then
                LacresMDFeBO.DefinirBDados(LocalBDados)
                LacresMDFeBO._consultar()
                LacresMDFeBO.IcSincronizando = True
                LacresMDFeBO._excluir()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            _excluirLacresMDFeLocal = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LacresMDFe", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function ' _excluirLacresMDFeLocal
    ''' <summary>
    ''' All three parts, including the seal, are converted with CInt. Unlike the MDFe seals above, a
    ''' non-numeric seal here fails the conversion and the function returns False.
    ''' </summary>
    Private Function _excluirLacreBombaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim LacreBombaBP As New LacreBombaBP(LocalBDados, usuarioVO)
            Dim LacreBombaBO As New LacreBombaBO(LocalBDados)
            Dim vSincronizado As String() = SincronizacaoBO.DsChave.Split(";")
            Dim idAbastecimento = vSincronizado(0)
            Dim lacre = vSincronizado(1)
            Dim sequencia = vSincronizado(2)
            LacreBombaBO = LacreBombaBP._obter(CInt(idAbastecimento), CInt(lacre), CInt(sequencia))
            If LacreBombaBO IsNot Nothing Then
                LacreBombaBO.DefinirBDados(LocalBDados)
                LacreBombaBO._consultar()
                LacreBombaBO.IcSincronizando = True
                ' As in every function here, _excluir runs only on a record that _obter found and
                ' _consultar reloaded from the local database.
                LacreBombaBO._excluir()
            End If
            ' The sync entry is cleared after the seal is removed or found absent. A failure in
            ' this call is caught below, just like a failure in the delete.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            _excluirLacreBombaLocal = True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LacreBomba", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A False result leaves the sync entry on the server unless its removal was the step
            ' that threw.
            Return False
        End Try
    End Function ' _excluirLacreBombaLocal
#End Region

End Class ' AtualizacaoBP
