' Deletes server database records whose removal was queued in local synchronization entries, with
' one private function per table, grouped into financial, transport, fiscal and other areas. Every
' function follows the same path: it splits the entry's semicolon-separated key, looks the record
' up through a BP built on ServidorBDados and usuarioVO, rebinds the returned BO to that BP's
' connection, re-reads it, flags it as synchronizing and deletes it. The local synchronization
' entry is then removed whether or not the server record was found, and the function returns True.
' Any exception is reported through the Andamento event as an error, written to the text log under
' "Sincronizacao" and turned into a False result, so callers learn of failures from the Boolean
' and not from an exception.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class AtualizacaoBP

#Region "Exclusao Banco Servidor"

#Region "Financeiro"

    ''' <summary>
    ''' Deletes the server DepositoCCBancaria record named by the entry key, whose first two fields
    ''' are the company code and the current-account number. The two counters are used only in the
    ''' error progress report.
    ''' </summary>
    Private Function _excluirDepositoCCBancariaServidor(ByVal SincronizacaoBO As SincronizacaoBO _
                                                    , ByVal QtTotalDeRegistro As Integer _
                                                    , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            ' The BP is built on the server connection, and every later lookup and deletion in
            ' this function goes through its BDados.
            Dim DepositoCCBancariaBP As New DepositoCCBancariaBP(ServidorBDados, usuarioVO)
            Dim DepositoCCBancariaBO As New DepositoCCBancariaBO(DepositoCCBancariaBP.BDados)

            ' Key fields are read by position. For a DsChave of "1;4501", CodEmpresa is "1" and
            ' NrContaCorrente is "4501". Any fields after index 1 are ignored. A key with only one
            ' field makes dados(1) throw IndexOutOfRangeException, which goes to the Catch and
            ' returns False.
            Dim dados() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim CodEmpresa As String = dados(0)
            Dim NrContaCorrente As String = dados(1)

            ' The variable is reassigned to the result of _obter. Nothing means no server record
            ' matches the key, and the values are passed on as text without conversion here.
            DepositoCCBancariaBO = DepositoCCBancariaBP._obter(CodEmpresa, NrContaCorrente)

            ' A missing server record is not treated as an error. The deletion counts as already
            ' done, and control goes straight to removing the local entry.
            If Not DepositoCCBancariaBO Is Nothing Then
                ' The object returned by _obter is bound to the BP's BDados before _consultar and
                ' _excluir, so both calls use the same server connection as the lookup.
                DepositoCCBancariaBO.DefinirBDados(DepositoCCBancariaBP.BDados)
                DepositoCCBancariaBO._consultar()
                ' The flag is set after _consultar and before _excluir, so the deletion runs with
                ' IcSincronizando True. Keep this order when adding steps.
                DepositoCCBancariaBO.IcSincronizando = True
                DepositoCCBancariaBO._excluir()
            End If
            ' This line is reached only if the server step raised no exception. If the deletion
            ' fails, the local entry stays in place.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The error is reported with the current processed count and the total, and the
            ' message text names the table, so a listener can tell which function failed.
            RaiseEvent Andamento( _
                QtRegistroProcessado, _
                "Exclusao Servidor da Tabela DepositoCCBancaria", _
                ex.Message, _
                AndamentoProcessamento.Erro, _
                QtTotalDeRegistro
            )
            ' The log is written after the event is raised. If an Andamento handler throws, this
            ' write and the False return are skipped, and the handler's exception leaves the
            ' function.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' False means the local entry was not removed. The server record may already be gone
            ' if only _excluirSincronizacaoLocal failed.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the server CupomFiscal record. Its key has four fields in this order: company,
    ''' movement date, ECF number and ECF serial number.
    ''' </summary>
    Private Function _excluirCupomFiscalServidor(ByVal SincronizacaoBO As SincronizacaoBO _
                                                    , ByVal QtTotalDeRegistro As Integer _
                                                    , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim CupomFiscalBP As New CupomFiscalBP(ServidorBDados, usuarioVO)
            Dim CupomFiscalBO As New CupomFiscalBO(CupomFiscalBP.BDados)

            ' The key needs at least four fields; with only three, dados(3) throws and the
            ' function returns False. DataMovimento stays a string here, and _obter receives it as
            ' text.
            Dim dados() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim CodEmpresa As String = dados(0)
            Dim DataMovimento As String = dados(1)
            Dim NrECF As String = dados(2)
            Dim NrSerieECF As String = dados(3)

            CupomFiscalBO = CupomFiscalBP._obter(CodEmpresa, DataMovimento, NrECF, NrSerieECF)

            If Not CupomFiscalBO Is Nothing Then
                CupomFiscalBO.DefinirBDados(CupomFiscalBP.BDados)
                CupomFiscalBO._consultar()
                CupomFiscalBO.IcSincronizando = True
                CupomFiscalBO._excluir()
            End If
            ' The local entry is removed for both outcomes of the Nothing check above.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento( _
                QtRegistroProcessado, _
                "Exclusao Servidor da Tabela CupomFiscal", _
                ex.Message, _
                AndamentoProcessamento.Erro, _
                QtTotalDeRegistro
            )
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function
#End Region


#Region "Transportes"
    ''' <summary>
    ''' Deletes the server CTRCEmitido record. Its key has three fields: company, issue year and
    ''' CTRC number.
    ''' </summary>
    Private Function _excluirCTRCEmitidoServidor(ByVal SincronizacaoBO As SincronizacaoBO _
                                               , ByVal QtTotalDeRegistro As Integer _
                                               , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim CTRCEmitidoBP As New CTRCEmitidoBP(ServidorBDados, usuarioVO)
            Dim CTRCEmitidoBO As New CTRCEmitidoBO(CTRCEmitidoBP.BDados)

            ' For "2;A;77", CodEmpresa is "2", AnoEmissao is "A" and NrCTRC is "77". No field is
            ' checked for format before the lookup.
            Dim dados() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim CodEmpresa As String = dados(0)
            Dim AnoEmissao As String = dados(1)
            Dim NrCTRC As String = dados(2)

            CTRCEmitidoBO = CTRCEmitidoBP._obter(CodEmpresa, AnoEmissao, NrCTRC)

            If Not CTRCEmitidoBO Is Nothing Then
                CTRCEmitidoBO.DefinirBDados(CTRCEmitidoBP.BDados)
                CTRCEmitidoBO._consultar()
                CTRCEmitidoBO.IcSincronizando = True
                CTRCEmitidoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento( _
                QtRegistroProcessado, _
                "Exclusao Servidor da Tabela CTRCEmitido", _
                ex.Message, _
                AndamentoProcessamento.Erro, _
                QtTotalDeRegistro
            )
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the server CTRC record. Its first two key fields match CTRCEmitido, but the third is
    ''' a branch code and the fourth a series number, so the two key layouts must not be mixed.
    ''' </summary>
    Private Function _excluirCTRCServidor(ByVal SincronizacaoBO As SincronizacaoBO _
                                                    , ByVal QtTotalDeRegistro As Integer _
                                                    , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim CTRCBP As New CTRCBP(ServidorBDados, usuarioVO)
            Dim CTRCBO As New CTRCBO(CTRCBP.BDados)

            ' Needs at least four fields; the positions must match the order of the four arguments
            ' passed to _obter below.
            Dim dados() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim CodEmpresa As String = dados(0)
            Dim AnoEmissao As String = dados(1)
            Dim CodFilial As String = dados(2)
            Dim NrSerieCtrc As String = dados(3)

            CTRCBO = CTRCBP._obter(CodEmpresa, AnoEmissao, CodFilial, NrSerieCtrc)

            If Not CTRCBO Is Nothing Then
                CTRCBO.DefinirBDados(CTRCBP.BDados)
                CTRCBO._consultar()
                CTRCBO.IcSincronizando = True
                CTRCBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento( _
                QtRegistroProcessado, _
                "Exclusao Servidor da Tabela CTRC", _
                ex.Message, _
                AndamentoProcessamento.Erro, _
                QtTotalDeRegistro
            )
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the server CteMDFe record. This key is one of the longest in this class, with five
    ''' fields: company, access-key branch, invoice issue year, issuer code and fiscal document
    ''' model code.
    ''' </summary>
    Private Function _excluirCteMDFeServidor(ByVal SincronizacaoBO As SincronizacaoBO _
                                              , ByVal QtTotalDeRegistro As Integer _
                                              , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim CteMDFeBP As New CteMDFeBP(ServidorBDados, usuarioVO)
            Dim CteMDFeBO As New CteMDFeBO(CteMDFeBP.BDados)

            ' A key with four or fewer fields fails at dados(4), and the entry is reported as an
            ' error rather than partly processed.
            Dim dados() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim CodEmpresa As String = dados(0)
            Dim CodFilialChaveAcesso As String = dados(1)
            Dim AnoEmissaoFatura As String = dados(2)
            Dim CodEmitente As String = dados(3)
            Dim CodModeloDocFiscal As String = dados(4)

            CteMDFeBO = CteMDFeBP._obter(CodEmpresa, CodFilialChaveAcesso, AnoEmissaoFatura, CodEmitente, CodModeloDocFiscal)

            If Not CteMDFeBO Is Nothing Then
                CteMDFeBO.DefinirBDados(CteMDFeBP.BDados)
                CteMDFeBO._consultar()
                CteMDFeBO.IcSincronizando = True
                CteMDFeBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento( _
                QtRegistroProcessado, _
                "Exclusao Servidor da Tabela CteMDFe", _
                ex.Message, _
                AndamentoProcessamento.Erro, _
                QtTotalDeRegistro
            )
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes the server CTe record. Its four key fields are company, access-key branch, issue
    ''' year and number.
    ''' </summary>
    Private Function _excluirCTeServidor(ByVal SincronizacaoBO As SincronizacaoBO _
                                                , ByVal QtTotalDeRegistro As Integer _
                                                , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim CTeBP As New CTeBP(ServidorBDados, usuarioVO)
            Dim CTeBO As New CTeBO(CTeBP.BDados)

            ' The field order here differs from CTRC, where the branch comes third. A key written
            ' for one table cannot be reused for the other.
            Dim dados() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim CodEmpresa As String = dados(0)
            Dim FilialChaveAcesso As String = dados(1)
            Dim AnoEmissao As String = dados(2)
            Dim Numero As String = dados(3)

            CTeBO = CTeBP._obter(CodEmpresa, FilialChaveAcesso, AnoEmissao, Numero)

            If Not CTeBO Is Nothing Then
                CTeBO.DefinirBDados(CTeBP.BDados)
                CTeBO._consultar()
                CTeBO.IcSincronizando = True
                CTeBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento( _
                QtRegistroProcessado, _
                "Exclusao Servidor da Tabela CTe", _
                ex.Message, _
                AndamentoProcessamento.Erro, _
                QtTotalDeRegistro
            )
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


#End Region

#Region "Fiscal"
    ''' <summary>
    ''' Deletes the server CreditoPIS record. The five-field key has the same layout as
    ''' CreditoCofins: company, competence, sub-company, credit code and credit type.
    ''' </summary>
    Private Function _excluirCreditoPISServidor(ByVal SincronizacaoBO As SincronizacaoBO _
                                                      , ByVal QtTotalDeRegistro As Integer _
                                                      , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim CreditoPISBP As New CreditoPISBP(ServidorBDados, usuarioVO)
            Dim CreditoPISBO As New CreditoPISBO(CreditoPISBP.BDados)

            ' For "1;X;3;9;T", CodEmpresa is "1", Competencia is "X", CodSubEmpresa is "3",
            ' CodCreditoPIS is "9" and TipoCreditoPIS is "T". A sixth field would be ignored.
            Dim dados() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim CodEmpresa As String = dados(0)
            Dim Competencia As String = dados(1)
            Dim CodSubEmpresa As String = dados(2)
            Dim CodCreditoPIS As String = dados(3)
            Dim TipoCreditoPIS As String = dados(4)

            CreditoPISBO = CreditoPISBP._obter(CodEmpresa, Competencia, CodSubEmpresa, CodCreditoPIS, TipoCreditoPIS)

            If Not CreditoPISBO Is Nothing Then
                CreditoPISBO.DefinirBDados(CreditoPISBP.BDados)
                CreditoPISBO._consultar()
                CreditoPISBO.IcSincronizando = True
                CreditoPISBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento( _
                QtRegistroProcessado, _
                "Exclusao Servidor da Tabela CreditoPIS", _
                ex.Message, _
                AndamentoProcessamento.Erro, _
                QtTotalDeRegistro
            )
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the server CreditoCofins record. It follows the same flow and five-field key order
    ''' as the PIS function above.
    ''' </summary>
    Private Function _excluirCreditoCofinsServidor(ByVal SincronizacaoBO As SincronizacaoBO _
                                                       , ByVal QtTotalDeRegistro As Integer _
                                                       , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim CreditoCofinsBP As New CreditoCofinsBP(ServidorBDados, usuarioVO)
            Dim CreditoCofinsBO As New CreditoCofinsBO(CreditoCofinsBP.BDados)

            ' A missing fifth field throws at dados(4), and the entry stays queued locally.
            Dim dados() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim CodEmpresa As String = dados(0)
            Dim Competencia As String = dados(1)
            Dim CodSubEmpresa As String = dados(2)
            Dim CodCreditoCofins As String = dados(3)
            Dim TipoCreditoCofins As String = dados(4)

            CreditoCofinsBO = CreditoCofinsBP._obter(CodEmpresa, Competencia, CodSubEmpresa, CodCreditoCofins, TipoCreditoCofins)

            If Not CreditoCofinsBO Is Nothing Then
                CreditoCofinsBO.DefinirBDados(CreditoCofinsBP.BDados)
                CreditoCofinsBO._consultar()
                CreditoCofinsBO.IcSincronizando = True
                CreditoCofinsBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento( _
                QtRegistroProcessado, _
                "Exclusao Servidor da Tabela CreditoCofins", _
                ex.Message, _
                AndamentoProcessamento.Erro, _
                QtTotalDeRegistro
            )
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


#End Region

#Region "Outros"

    ''' <summary>
    ''' Deletes the server CorrecaoNotaFiscal record. Its key is a company code followed by a
    ''' correction code.
    ''' </summary>
    Private Function _excluirCorrecaoNotaFiscalServidor(ByVal SincronizacaoBO As SincronizacaoBO _
                                                    , ByVal QtTotalDeRegistro As Integer _
                                                    , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim CorrecaoNotaFiscalBP As New CorrecaoNotaFiscalBP(ServidorBDados, usuarioVO)
            Dim CorrecaoNotaFiscalBO As New CorrecaoNotaFiscalBO(CorrecaoNotaFiscalBP.BDados)

            ' Only two fields are read. A key such as "1" alone fails at dados(1) and returns
            ' False.
            Dim dados() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim CodEmpresa As String = dados(0)
            Dim CodCorrecaoNF As String = dados(1)

            CorrecaoNotaFiscalBO = CorrecaoNotaFiscalBP._obter(CodEmpresa, CodCorrecaoNF)

            If Not CorrecaoNotaFiscalBO Is Nothing Then
                CorrecaoNotaFiscalBO.DefinirBDados(CorrecaoNotaFiscalBP.BDados)
                CorrecaoNotaFiscalBO._consultar()
                CorrecaoNotaFiscalBO.IcSincronizando = True
                CorrecaoNotaFiscalBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento( _
                QtRegistroProcessado, _
                "Exclusao Servidor da Tabela CorrecaoNotaFiscal", _
                ex.Message, _
                AndamentoProcessamento.Erro, _
                QtTotalDeRegistro
            )
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the server CorrecaoCte record. Its key is company and correction code. The BP type
    ''' is spelled CorrecaoCTeBP and the BO type CorrecaoCteBO.
    ''' </summary>
    Private Function _excluirCorrecaoCteServidor(ByVal SincronizacaoBO As SincronizacaoBO _
                                        , ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim CorrecaoCTeBP As New CorrecaoCTeBP(ServidorBDados, usuarioVO)
            Dim CorrecaoCteBO As New CorrecaoCteBO(CorrecaoCTeBP.BDados)

            ' Same two-field layout as CorrecaoNotaFiscal.
            Dim dados() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim CodEmpresa As String = dados(0)
            Dim CodCorrecaoCte As String = dados(1)

            CorrecaoCteBO = CorrecaoCTeBP._obter(CodEmpresa, CodCorrecaoCte)

            If Not CorrecaoCteBO Is Nothing Then
                CorrecaoCteBO.DefinirBDados(CorrecaoCTeBP.BDados)
                CorrecaoCteBO._consultar()
                CorrecaoCteBO.IcSincronizando = True
                CorrecaoCteBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento( _
                QtRegistroProcessado, _
                "Exclusao Servidor da Tabela CorrecaoCte", _
                ex.Message, _
                AndamentoProcessamento.Erro, _
                QtTotalDeRegistro
            )
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#Region "ContratoEDI"
    ''' <summary>
    ''' Deletes the server ContratoEDI record. Its three-field key is read into EmpresaId,
    ''' ContratoEDIId and ItemId.
    ''' </summary>
    Private Function _excluirContratoEDIServidor(ByVal SincronizacaoBO As SincronizacaoBO _
                                        , ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim ContratoEDIBP As New ContratoEDIBP(ServidorBDados, usuarioVO)
            Dim ContratoEDIBO As New ContratoEDIBO(ContratoEDIBP.BDados)

            ' Fields are taken in order company, contract, item. Keys with fewer than three parts
            ' end in the Catch.
            Dim dados() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim EmpresaId As String = dados(0)
            Dim ContratoEDIId As String = dados(1)
            Dim ItemId As String = dados(2)

            ContratoEDIBO = ContratoEDIBP._obter(EmpresaId, ContratoEDIId, ItemId)

            If Not ContratoEDIBO Is Nothing Then
                ContratoEDIBO.DefinirBDados(ContratoEDIBP.BDados)
                ContratoEDIBO._consultar()
                ContratoEDIBO.IcSincronizando = True
                ContratoEDIBO._excluir()
            End If
            ' After the lookup and any deletion, the local entry is removed and True is returned,
            ' as in the other functions.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento( _
                QtRegistroProcessado, _
                "Exclusao Servidor da Tabela ContratoEDI", _
                ex.Message, _
                AndamentoProcessamento.Erro, _
                QtTotalDeRegistro
            )
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the server ContratoAdministradoraCartao record. Its key is a company code followed
    ''' by the administrator contract code.
    ''' </summary>
    Private Function _excluirContratoAdministradoraCartaoServidor(ByVal SincronizacaoBO As SincronizacaoBO _
                                        , ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim ContratoAdministradoraCartaoBP As New ContratoAdministradoraCartaoBP(ServidorBDados, usuarioVO)
            Dim ContratoAdministradoraCartaoBO As New ContratoAdministradoraCartaoBO(ContratoAdministradoraCartaoBP.BDados)

            ' Extra fields after the second are ignored. A single-field key throws at dados(1).
            Dim dados() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim CodEmpresa As String = dados(0)
            Dim codContratoAdministradora As String = dados(1)

            ContratoAdministradoraCartaoBO = ContratoAdministradoraCartaoBP._obter(CodEmpresa, codContratoAdministradora)

            If Not ContratoAdministradoraCartaoBO Is Nothing Then
                ContratoAdministradoraCartaoBO.DefinirBDados(ContratoAdministradoraCartaoBP.BDados)
                ContratoAdministradoraCartaoBO._consultar()
                ContratoAdministradoraCartaoBO.IcSincronizando = True
                ContratoAdministradoraCartaoBO._excluir()
            End If
            ' This local removal is the last step that can fail. If it throws, the server record
            ' is already deleted but the function still returns False.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento( _
                QtRegistroProcessado, _
                "Exclusao Servidor da Tabela ContratoAdministradoraCartao", _
                ex.Message, _
                AndamentoProcessamento.Erro, _
                QtTotalDeRegistro
            )
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The failure is both raised as an event and logged, so the caller needs no extra
            ' handling beyond checking the returned Boolean.
            Return False
        End Try

    End Function

#End Region


#End Region

#End Region


End Class
