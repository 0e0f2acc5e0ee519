' Applies deletions recorded in synchronization entries to the local database, with one private
' function per table and the same steps in each. Each function splits the entry's DsChave on
' semicolons into the positional key fields of its table and asks that table's BP for the matching
' record. When a record is found, the function binds it to LocalBDados, reloads it, marks it as
' synchronizing and deletes it. The entry itself is then removed through
' _excluirSincronizacaoServidor by its IdSincronizacao. All functions share the class's
' LocalBDados and usuarioVO, report failures through the Andamento event and LogErrosEmTxt, and
' return True on success or False on any exception.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Serv

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Deletes the local EAN13 row named by the entry, then the entry itself. It returns False
    ''' instead of throwing, so the caller decides how to go on after a failed record.
    ''' QtTotalDeRegistro and QtRegistroProcessado are used only to fill in the error progress
    ''' event.
    ''' </summary>
    Private Function _excluirEAN13Local(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim EAN13BP As New EAN13BP(LocalBDados, usuarioVO)

            Dim EAN13BO As New EAN13BO(LocalBDados)

            ' Key parts are read by position: for DsChave "10;ABC;3" the product is "10", Inmetro
            ' is "ABC" and the company is "3". A key with fewer than three parts makes Chaves(2)
            ' throw IndexOutOfRangeException, which the Catch below handles. Parts after the third
            ' are ignored, and a value that itself contains ";" would shift every later part.
            Dim Chaves() = SincronizacaoBO.DsChave.Split(";")
            Dim CoProduto As String = Chaves(0)
            Dim Inmetro As String = Chaves(1)
            Dim CoCodigoEmpresa As String = Chaves(2)
            ' The BO built above is replaced by whatever _obter returns, so the reference checked
            ' next is always the lookup result.
            EAN13BO = EAN13BP._obter(CoProduto, Inmetro, CoCodigoEmpresa)
            ' When no local row matches, nothing is deleted locally, but the entry is still
            ' removed from the server below, so deleting an already absent record counts as done.
            If EAN13BO IsNot Nothing Then
                ' The order matters: the found object is bound to the local connection before
                ' _consultar reloads it. The synchronizing flag is set after the reload and before
                ' _excluir, so it is in place when the deletion runs.
                EAN13BO.DefinirBDados(LocalBDados)
                EAN13BO._consultar()
                EAN13BO.IcSincronizando = True
                EAN13BO._excluir()
            End If

            ' Reached only when the local deletion succeeded or was skipped; any earlier exception
            ' jumps to the Catch and leaves the server entry in place. An exception here also
            ' returns False, even though the local row is already gone.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The failure is raised as a progress event with the processed count and the total, so
            ' a listener can show which record failed. It is then written to the text log under
            ' "Sincronizacao", and the function returns False rather than rethrowing.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela EAN13", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same steps for DivergenciaCaixa, keyed by company first and cash register second.
    ''' </summary>
    Private Function _excluirDivergenciaCaixaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DivergenciaCaixaBP As New DivergenciaCaixaBP(LocalBDados, usuarioVO)

            Dim DivergenciaCaixaBO As New DivergenciaCaixaBO(LocalBDados)

            ' Needs at least two parts: "3;12" gives company "3" and register "12". A single-part
            ' key throws on Chaves(1) and ends in the Catch.
            Dim Chaves() = SincronizacaoBO.DsChave.Split(";")
            Dim CoCodigoEmpresa As String = Chaves(0)
            Dim CoCaixa As String = Chaves(1)
            DivergenciaCaixaBO = DivergenciaCaixaBP._obter(CoCodigoEmpresa, CoCaixa)
            If DivergenciaCaixaBO IsNot Nothing Then
                DivergenciaCaixaBO.DefinirBDados(LocalBDados)
                DivergenciaCaixaBO._consultar()
                DivergenciaCaixaBO.IcSincronizando = True
                DivergenciaCaixaBO._excluir()
            End If

            ' Runs whether or not a local row was found, so the entry disappears from the server
            ' in both cases.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela DivergenciaCaixa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local Despesa row keyed by company and then expense id; the error handling matches
    ''' the other functions here.
    ''' </summary>
    Private Function _excluirDespesaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DespesaBP As New DespesaBP(LocalBDados, usuarioVO)

            Dim DespesaBO As New DespesaBO(LocalBDados)

            ' For "3;500" the company is "3" and IdDespesa is "500"; the id stays a string when
            ' handed to _obter.
            Dim Chaves() = SincronizacaoBO.DsChave.Split(";")
            Dim CoCodigoEmpresa As String = Chaves(0)
            Dim IdDespesa As String = Chaves(1)
            DespesaBO = DespesaBP._obter(CoCodigoEmpresa, IdDespesa)
            If DespesaBO IsNot Nothing Then
                DespesaBO.DefinirBDados(LocalBDados)
                DespesaBO._consultar()
                DespesaBO.IcSincronizando = True
                DespesaBO._excluir()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Despesa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a loyalty-discount row tied to an outgoing invoice, identified by three key parts:
    ''' company, customer and invoice number.
    ''' </summary>
    Private Function _excluirDescontoFidelidadeAdministradoraNotaSaidaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DescontoFidelidadeAdministradoraNotaSaidaBP As New DescontoFidelidadeAdministradoraNotaSaidaBP(LocalBDados, usuarioVO)

            Dim DescontoFidelidadeAdministradoraNotaSaidaBO As New DescontoFidelidadeAdministradoraNotaSaidaBO(LocalBDados)

            ' "3;77;1234" gives company "3", customer "77" and invoice "1234". A different part
            ' order on the producing side would look up another record or none.
            Dim Chaves() = SincronizacaoBO.DsChave.Split(";")
            Dim CoCodigoEmpresa As String = Chaves(0)
            Dim CoCliente As String = Chaves(1)
            Dim NuNotaFiscal As String = Chaves(2)
            DescontoFidelidadeAdministradoraNotaSaidaBO = DescontoFidelidadeAdministradoraNotaSaidaBP._obter(CoCodigoEmpresa, CoCliente, NuNotaFiscal)
            If DescontoFidelidadeAdministradoraNotaSaidaBO IsNot Nothing Then
                DescontoFidelidadeAdministradoraNotaSaidaBO.DefinirBDados(LocalBDados)
                DescontoFidelidadeAdministradoraNotaSaidaBO._consultar()
                DescontoFidelidadeAdministradoraNotaSaidaBO.IcSincronizando = True
                DescontoFidelidadeAdministradoraNotaSaidaBO._excluir()
            End If

            ' Skipped only when an exception occurred above, in which case the entry stays on the
            ' server.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela DescontoFidelidadeAdministradoraNotaSaida", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles the fueling variant of the loyalty discount, keyed by company and IdAbastecimento.
    ''' </summary>
    Private Function _excluirDescontoFidelidadeAdministradoraAbastecimentoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DescontoFidelidadeAdministradoraAbastecimentoBP As New DescontoFidelidadeAdministradoraAbastecimentoBP(LocalBDados, usuarioVO)

            Dim DescontoFidelidadeAdministradoraAbastecimentoBO As New DescontoFidelidadeAdministradoraAbastecimentoBO(LocalBDados)

            ' Two parts are read: "3;9001" gives company "3" and fueling id "9001". Any extra
            ' parts are ignored.
            Dim Chaves() = SincronizacaoBO.DsChave.Split(";")
            Dim CoCodigoEmpresa As String = Chaves(0)
            Dim IdAbastecimento As String = Chaves(1)
            DescontoFidelidadeAdministradoraAbastecimentoBO = DescontoFidelidadeAdministradoraAbastecimentoBP._obter(CoCodigoEmpresa, IdAbastecimento)
            If DescontoFidelidadeAdministradoraAbastecimentoBO IsNot Nothing Then
                DescontoFidelidadeAdministradoraAbastecimentoBO.DefinirBDados(LocalBDados)
                DescontoFidelidadeAdministradoraAbastecimentoBO._consultar()
                DescontoFidelidadeAdministradoraAbastecimentoBO.IcSincronizando = True
                DescontoFidelidadeAdministradoraAbastecimentoBO._excluir()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela DescontoFidelidadeAdministradoraAbastecimento", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes the plain loyalty-discount record, keyed only by company and invoice number, whereas
    ''' the outgoing-invoice variant also needs the customer.
    ''' </summary>
    Private Function _excluirDescontoFidelidadeAdministradoraLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DescontoFidelidadeAdministradoraBP As New DescontoFidelidadeAdministradoraBP(LocalBDados, usuarioVO)

            Dim DescontoFidelidadeAdministradoraBO As New DescontoFidelidadeAdministradoraBO(LocalBDados)

            ' "3;1234" gives company "3" and invoice "1234"; a missing second part throws on
            ' Chaves(1).
            Dim Chaves() = SincronizacaoBO.DsChave.Split(";")
            Dim CoCodigoEmpresa As String = Chaves(0)
            Dim NuNotaFiscal As String = Chaves(1)
            DescontoFidelidadeAdministradoraBO = DescontoFidelidadeAdministradoraBP._obter(CoCodigoEmpresa, NuNotaFiscal)
            If DescontoFidelidadeAdministradoraBO IsNot Nothing Then
                DescontoFidelidadeAdministradoraBO.DefinirBDados(LocalBDados)
                DescontoFidelidadeAdministradoraBO._consultar()
                DescontoFidelidadeAdministradoraBO.IcSincronizando = True
                DescontoFidelidadeAdministradoraBO._excluir()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela DescontoFidelidadeAdministradora", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local DescontinuidadeEncerranteBico record; this key begins with CoFilial instead
    ''' of CoCodigoEmpresa.
    ''' </summary>
    Private Function _excluirDescontinuidadeEncerranteBicoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DescontinuidadeEncerranteBicoBP As New DescontinuidadeEncerranteBicoBP(LocalBDados, usuarioVO)

            Dim DescontinuidadeEncerranteBicoBO As New DescontinuidadeEncerranteBicoBO(LocalBDados)

            ' "2;45" gives branch "2" and record id "45", both passed as text to _obter.
            Dim Chaves() = SincronizacaoBO.DsChave.Split(";")
            Dim CoFilial As String = Chaves(0)
            Dim IdDescontinuidadeEncerranteBico As String = Chaves(1)
            DescontinuidadeEncerranteBicoBO = DescontinuidadeEncerranteBicoBP._obter(CoFilial, IdDescontinuidadeEncerranteBico)
            If DescontinuidadeEncerranteBicoBO IsNot Nothing Then
                DescontinuidadeEncerranteBicoBO.DefinirBDados(LocalBDados)
                DescontinuidadeEncerranteBicoBO._consultar()
                DescontinuidadeEncerranteBicoBO.IcSincronizando = True
                DescontinuidadeEncerranteBicoBO._excluir()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela DescontinuidadeEncerranteBico", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local Descarga record, which needs three key parts: company, CoFicha and
    ''' CoDescarga.
    ''' </summary>
    Private Function _excluirDescargaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DescargaBP As New DescargaBP(LocalBDados, usuarioVO)

            Dim DescargaBO As New DescargaBO(LocalBDados)

            ' "3;15;2" gives company "3", ficha "15" and descarga "2"; a two-part key throws on
            ' Chaves(2) and the function returns False.
            Dim Chaves() = SincronizacaoBO.DsChave.Split(";")
            Dim CoCodigoEmpresa As String = Chaves(0)
            Dim CoFicha As String = Chaves(1)
            Dim CoDescarga As String = Chaves(2)
            DescargaBO = DescargaBP._obter(CoCodigoEmpresa, CoFicha, CoDescarga)
            If DescargaBO IsNot Nothing Then
                DescargaBO.DefinirBDados(LocalBDados)
                DescargaBO._consultar()
                DescargaBO.IcSincronizando = True
                DescargaBO._excluir()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Descarga", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local DesbloqueioBico record, keyed by branch and then id, like
    ''' DescontinuidadeEncerranteBico.
    ''' </summary>
    Private Function _excluirDesbloqueioBicoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DesbloqueioBicoBP As New DesbloqueioBicoBP(LocalBDados, usuarioVO)

            Dim DesbloqueioBicoBO As New DesbloqueioBicoBO(LocalBDados)

            ' "2;8" gives branch "2" and DesbloqueioBico id "8".
            Dim Chaves() = SincronizacaoBO.DsChave.Split(";")
            Dim CoFilial As String = Chaves(0)
            Dim IdDesbloqueioBico As String = Chaves(1)
            DesbloqueioBicoBO = DesbloqueioBicoBP._obter(CoFilial, IdDesbloqueioBico)
            If DesbloqueioBicoBO IsNot Nothing Then
                DesbloqueioBicoBO.DefinirBDados(LocalBDados)
                DesbloqueioBicoBO._consultar()
                DesbloqueioBicoBO.IcSincronizando = True
                DesbloqueioBicoBO._excluir()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela DesbloqueioBico", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local DepositoCCBancaria record keyed by company and deposit id.
    ''' </summary>
    Private Function _excluirDepositoCCBancariaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim DepositoCCBancariaBP As New DepositoCCBancariaBP(LocalBDados, usuarioVO)

            Dim DepositoCCBancariaBO As New DepositoCCBancariaBO(LocalBDados)

            ' "3;640" gives company "3" and deposit id "640".
            Dim Chaves() = SincronizacaoBO.DsChave.Split(";")
            Dim CoCodigoEmpresa As String = Chaves(0)
            Dim IdDepositoCCBancaria As String = Chaves(1)
            DepositoCCBancariaBO = DepositoCCBancariaBP._obter(CoCodigoEmpresa, IdDepositoCCBancaria)
            If DepositoCCBancariaBO IsNot Nothing Then
                DepositoCCBancariaBO.DefinirBDados(LocalBDados)
                DepositoCCBancariaBO._consultar()
                DepositoCCBancariaBO.IcSincronizando = True
                DepositoCCBancariaBO._excluir()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela DepositoCCBancaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local CupomFiscal record, which uses the longest key in this class: four parts.
    ''' </summary>
    Private Function _excluirCupomFiscalLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim CupomFiscalBP As New CupomFiscalBP(LocalBDados, usuarioVO)

            Dim CupomFiscalBO As New CupomFiscalBO(LocalBDados)

            ' The parts map in order to company, emission date, IdCaixa and IdNesseCaixa.
            ' DtEmissao stays the raw text from the key and is passed to _obter without parsing,
            ' so its text must match what _obter looks up.
            Dim Chaves() = SincronizacaoBO.DsChave.Split(";")
            Dim CoCodigoEmpresa As String = Chaves(0)
            Dim DtEmissao As String = Chaves(1)
            Dim IdCaixa As String = Chaves(2)
            Dim IdNesseCaixa As String = Chaves(3)
            CupomFiscalBO = CupomFiscalBP._obter(CoCodigoEmpresa, DtEmissao, IdCaixa, IdNesseCaixa)
            If CupomFiscalBO IsNot Nothing Then
                CupomFiscalBO.DefinirBDados(LocalBDados)
                CupomFiscalBO._consultar()
                CupomFiscalBO.IcSincronizando = True
                CupomFiscalBO._excluir()
            End If

            ' A found coupon is deleted before this call, so a failure here leaves the coupon gone
            ' locally while the entry stays on the server.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CupomFiscal", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local CTRCEmitido record keyed by company, paying company and CTRC number.
    ''' </summary>
    Private Function _excluirCTRCEmitidoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim CTRCEmitidoBP As New CTRCEmitidoBP(LocalBDados, usuarioVO)

            Dim CTRCEmitidoBO As New CTRCEmitidoBO(LocalBDados)

            ' "3;40;9876" gives company "3", paying company "40" and CTRC "9876".
            Dim Chaves() = SincronizacaoBO.DsChave.Split(";")
            Dim CoCodigoEmpresa As String = Chaves(0)
            Dim CoEmpresaPagadora As String = Chaves(1)
            Dim NuCTRC As String = Chaves(2)
            CTRCEmitidoBO = CTRCEmitidoBP._obter(CoCodigoEmpresa, CoEmpresaPagadora, NuCTRC)
            If CTRCEmitidoBO IsNot Nothing Then
                CTRCEmitidoBO.DefinirBDados(LocalBDados)
                CTRCEmitidoBO._consultar()
                CTRCEmitidoBO.IcSincronizando = True
                CTRCEmitidoBO._excluir()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CTRCEmitido", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes a local CTRC record with a four-part key that begins with IcFilial rather than a
    ''' company code.
    ''' </summary>
    Private Function _excluirCTRCLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try

            Dim CTRCBP As New CTRCBP(LocalBDados, usuarioVO)

            Dim CTRCBO As New CTRCBO(LocalBDados)

            ' Parts map in order to IcFilial, trailer plate, own company and CTRC number; a key
            ' with three parts or fewer throws on Chaves(3).
            Dim Chaves() = SincronizacaoBO.DsChave.Split(";")
            Dim IcFilial As String = Chaves(0)
            Dim NuPlacaReboque As String = Chaves(1)
            Dim CoEmpresaPropria As String = Chaves(2)
            Dim NuCTRC As String = Chaves(3)
            CTRCBO = CTRCBP._obter(IcFilial, NuPlacaReboque, CoEmpresaPropria, NuCTRC)
            If CTRCBO IsNot Nothing Then
                CTRCBO.DefinirBDados(LocalBDados)
                CTRCBO._consultar()
                CTRCBO.IcSincronizando = True
                CTRCBO._excluir()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The message names the CTRC table, which tells this failure apart from the
            ' CTRCEmitido one in progress listeners.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CTRC", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
End Class
