' Applies queued deletions during synchronization. Each private function takes one SincronizacaoBO
' entry, splits its semicolon-separated DsChave into the key fields of one table, loads that row
' through the table's BP and deletes it with IcSincronizando set. Functions in the Local region
' work against LocalBDados and then clear the entry with _excluirSincronizacaoServidor. Those in
' the Servidor region work against the BP's BDados, built from ServidorBDados, and clear the entry
' with _excluirSincronizacaoLocal. All share the class's usuarioVO. Each returns True once the
' entry is cleared, or raises Andamento with the Erro state, writes the text log and returns False
' on any exception.
Partial Public Class AtualizacaoBP

#Region "Local"
    ''' <summary>
    ''' Deletes one AcertoAbastecimento row from the local database. DsChave must hold at least two
    ''' numeric fields, company then id; for example "3;17" gives _obter(3, 17), and any fields
    ''' after the second are ignored. With fewer fields, Separador(1) throws
    ''' IndexOutOfRangeException, and non-numeric text makes CInt throw; both land in the Catch and
    ''' return False without clearing the sync entry.
    ''' </summary>
    Private Function _excluirAcertoAbastecimentoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            ' A DsChave of Nothing throws NullReferenceException here, which the Catch also turns
            ' into a False result.
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdEmpresa As String = Separador(0)
            Dim IdAcertoAbastecimento As String = Separador(1)

            Dim AcertoAbastecimentoBP As New AcertoAbastecimentoBP(LocalBDados, usuarioVO)
            Dim AcertoAbastecimentoBO As New AcertoAbastecimentoBO(LocalBDados)
            ' The BO built on the line above is replaced by whatever _obter returns, so the
            ' Nothing check below is what decides whether a deletion happens at all.
            AcertoAbastecimentoBO = AcertoAbastecimentoBP._obter(CInt(IdEmpresa), CInt(IdAcertoAbastecimento))

            If AcertoAbastecimentoBO IsNot Nothing Then
                ' Binds the loaded BO to the local connection and reloads it with _consultar
                ' before the flag is set and _excluir runs, so the delete works on a BO bound to
                ' LocalBDados and refreshed from it.
                AcertoAbastecimentoBO.DefinirBDados(LocalBDados)
                AcertoAbastecimentoBO._consultar()
                AcertoAbastecimentoBO.IcSincronizando = True
                AcertoAbastecimentoBO._excluir()
            End If

            ' Reached whether or not a row was found, so a key whose row is already absent still
            ' has its entry cleared. For a local deletion the entry is cleared through the
            ' server-side call, the opposite store from the one just changed. If this call throws,
            ' the row is already deleted but the method still returns False.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            ' QtRegistroProcessado and QtTotalDeRegistro are only passed through to the event, so
            ' the listener can place this error within the overall progress; the same exception is
            ' then written to the text log under "Sincronizacao".
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela AcertoAbastecimento", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same steps as _excluirAcertoAbastecimentoLocal for an Abastecimento row keyed by company and
    ''' id in the first two DsChave fields; for example "1;250" loads _obter(1, 250). A key with
    ''' fewer than two fields or non-numeric text fails in the Catch and returns False.
    ''' </summary>
    Private Function _excluirAbastecimentoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdEmpresa As String = Separador(0)
            Dim IdAbastecimento As String = Separador(1)

            Dim AbastecimentoBP As New AbastecimentoBP(LocalBDados, usuarioVO)
            Dim AbastecimentoBO As New AbastecimentoBO(LocalBDados)
            AbastecimentoBO = AbastecimentoBP._obter(CInt(IdEmpresa), CInt(IdAbastecimento))

            If AbastecimentoBO IsNot Nothing Then
                AbastecimentoBO.DefinirBDados(LocalBDados)
                AbastecimentoBO._consultar()
                AbastecimentoBO.IcSincronizando = True
                AbastecimentoBO._excluir()
            End If

            ' Runs even when _obter found no row, so the entry is cleared either way; a failure
            ' here returns False after the row may already be gone.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Abastecimento", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function


#End Region

#Region "Servidor"

    ''' <summary>
    ''' Deletes one VendaCartaoPorCupomFiscal row on the server, keyed by six DsChave fields in
    ''' order: company, cupom id, point of sale, operation date, PDV operation number and sequence.
    ''' Every field is converted before _obter is called, so any one that fails its cast stops the
    ''' whole deletion and returns False with the entry left in place.
    ''' </summary>
    Private Function _excluirVendaCartaoPorCupomFiscalServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdEmpresa As String = Separador(0)
            Dim IdCupomFiscal As String = Separador(1)
            Dim NrPontoVenda As String = Separador(2)
            ' Dtoperacao goes through CDate, which parses with the current culture, so the date
            ' text must match the date format of the machine running the sync.
            Dim Dtoperacao As String = Separador(3)
            Dim NrOperacaoPdv As String = Separador(4)
            ' NrSequencialMaster passes through CByte, which accepts only values from 0 to 255;
            ' "300" throws OverflowException and the method returns False.
            Dim NrSequencialMaster As String = Separador(5)

            Dim VendaCartaoPorCupomFiscalBP As New VendaCartaoPorCupomFiscalBP(ServidorBDados, usuarioVO)
            ' Server-side BOs take the BP's own BDados rather than ServidorBDados directly, so BO
            ' and BP share the connection object the BP holds.
            Dim VendaCartaoPorCupomFiscalBO As New VendaCartaoPorCupomFiscalBO(VendaCartaoPorCupomFiscalBP.BDados)
            VendaCartaoPorCupomFiscalBO = VendaCartaoPorCupomFiscalBP._obter(CInt(IdEmpresa), CInt(IdCupomFiscal), CInt(NrPontoVenda), CDate(Dtoperacao), CInt(NrOperacaoPdv), CByte(NrSequencialMaster))

            If VendaCartaoPorCupomFiscalBO IsNot Nothing Then
                VendaCartaoPorCupomFiscalBO.DefinirBDados(VendaCartaoPorCupomFiscalBP.BDados)
                VendaCartaoPorCupomFiscalBO._consultar()
                VendaCartaoPorCupomFiscalBO.IcSincronizando = True
                VendaCartaoPorCupomFiscalBO._excluir()
            End If

            ' Clears the entry on the local side after the server deletion, the mirror of the
            ' Local region's order.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela VendaCartaoPorCupomFiscal", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Deletes a VendaCartao row on the server. DsChave is company then id; for example "2;4410"
    ''' gives _obter(2, 4410), and a missing or non-numeric field returns False.
    ''' </summary>
    Private Function _excluirVendaCartaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdEmpresa As String = Separador(0)
            Dim IdVendaCartao As String = Separador(1)

            Dim VendaCartaoBP As New VendaCartaoBP(ServidorBDados, usuarioVO)
            Dim VendaCartaoBO As New VendaCartaoBO(VendaCartaoBP.BDados)
            VendaCartaoBO = VendaCartaoBP._obter(CInt(IdEmpresa), CInt(IdVendaCartao))

            If VendaCartaoBO IsNot Nothing Then
                VendaCartaoBO.DefinirBDados(VendaCartaoBP.BDados)
                VendaCartaoBO._consultar()
                VendaCartaoBO.IcSincronizando = True
                VendaCartaoBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela VendaCartao", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is a single numeric field with no company part; for example "12" gives _obter(12),
    ''' and any fields after the first are ignored.
    ''' </summary>
    Private Function _excluirVeiculoTransportadorServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdVeiculoTransportador As String = Separador(0)

            Dim VeiculoTransportadorBP As New VeiculoTransportadorBP(ServidorBDados, usuarioVO)
            Dim VeiculoTransportadorBO As New VeiculoTransportadorBO(VeiculoTransportadorBP.BDados)
            VeiculoTransportadorBO = VeiculoTransportadorBP._obter(CInt(IdVeiculoTransportador))

            If VeiculoTransportadorBO IsNot Nothing Then
                VeiculoTransportadorBO.DefinirBDados(VeiculoTransportadorBP.BDados)
                VeiculoTransportadorBO._consultar()
                VeiculoTransportadorBO.IcSincronizando = True
                VeiculoTransportadorBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela VeiculoTransportador", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only the company field is converted. The second field goes to _obter as raw text, so any
    ''' spaces or leading zeros in DsChave reach the lookup unchanged.
    ''' </summary>
    Private Function _excluirVeiculoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdEmpresa As String = Separador(0)
            Dim IdVeiculo As String = Separador(1)

            Dim VeiculoBP As New VeiculoBP(ServidorBDados, usuarioVO)
            Dim VeiculoBO As New VeiculoBO(VeiculoBP.BDados)
            VeiculoBO = VeiculoBP._obter(CInt(IdEmpresa), IdVeiculo)

            If VeiculoBO IsNot Nothing Then
                VeiculoBO.DefinirBDados(VeiculoBP.BDados)
                VeiculoBO._consultar()
                VeiculoBO.IcSincronizando = True
                VeiculoBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Veiculo", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a Vale row on the server, keyed by numeric company and id; for example "1;99" gives
    ''' _obter(1, 99).
    ''' </summary>
    Private Function _excluirValeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdEmpresa As String = Separador(0)
            Dim IdVale As String = Separador(1)

            Dim ValeBP As New ValeBP(ServidorBDados, usuarioVO)
            Dim ValeBO As New ValeBO(ValeBP.BDados)
            ValeBO = ValeBP._obter(CInt(IdEmpresa), CInt(IdVale))

            If ValeBO IsNot Nothing Then
                ValeBO.DefinirBDados(ValeBP.BDados)
                ValeBO._consultar()
                ValeBO.IcSincronizando = True
                ValeBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Vale", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Three-field key: numeric company and user, then IdCliente passed as text without conversion.
    ''' For example "1;8;0045" gives _obter(1, 8, "0045"), keeping the leading zeros.
    ''' </summary>
    Private Function _excluirUsuarioClienteServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdEmpresa As String = Separador(0)
            Dim IdUsuario As String = Separador(1)
            Dim IdCliente As String = Separador(2)

            Dim UsuarioClienteBP As New UsuarioClienteBP(ServidorBDados, usuarioVO)
            Dim UsuarioClienteBO As New UsuarioClienteBO(UsuarioClienteBP.BDados)
            UsuarioClienteBO = UsuarioClienteBP._obter(CInt(IdEmpresa), CInt(IdUsuario), IdCliente)

            If UsuarioClienteBO IsNot Nothing Then
                UsuarioClienteBO.DefinirBDados(UsuarioClienteBP.BDados)
                UsuarioClienteBO._consultar()
                UsuarioClienteBO.IcSincronizando = True
                UsuarioClienteBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela UsuarioCliente", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a Usuario row on the server, keyed by numeric company and user id in the first two
    ''' fields. A cast failure or a short key ends in the Catch with False.
    ''' </summary>
    Private Function _excluirUsuarioServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdEmpresa As String = Separador(0)
            Dim IdUsuario As String = Separador(1)

            Dim UsuarioBP As New UsuarioBP(ServidorBDados, usuarioVO)
            Dim UsuarioBO As New UsuarioBO(UsuarioBP.BDados)
            UsuarioBO = UsuarioBP._obter(CInt(IdEmpresa), CInt(IdUsuario))

            If UsuarioBO IsNot Nothing Then
                UsuarioBO.DefinirBDados(UsuarioBP.BDados)
                UsuarioBO._consultar()
                UsuarioBO.IcSincronizando = True
                UsuarioBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Usuario", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is a single text field, the Abreviatura, passed unchanged. Split always yields at
    ''' least one element, so no index or cast can fail here; only a DsChave of Nothing or a failure
    ''' in the BP or BO calls reaches the Catch.
    ''' </summary>
    Private Function _excluirUnidadeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim Abreviatura As String = Separador(0)

            Dim UnidadeBP As New UnidadeBP(ServidorBDados, usuarioVO)
            Dim UnidadeBO As New UnidadeBO(UnidadeBP.BDados)
            UnidadeBO = UnidadeBP._obter(Abreviatura)

            If UnidadeBO IsNot Nothing Then
                UnidadeBO.DefinirBDados(UnidadeBP.BDados)
                UnidadeBO._consultar()
                UnidadeBO.IcSincronizando = True
                UnidadeBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Unidade", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' SgUf is converted with CInt, so DsChave must hold numeric text such as "35". Letters make
    ''' the cast throw, and the method returns False without clearing the entry.
    ''' </summary>
    Private Function _excluirUFServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim SgUf As String = Separador(0)

            Dim UFBP As New UFBP(ServidorBDados, usuarioVO)
            Dim UFBO As New UFBO(UFBP.BDados)
            UFBO = UFBP._obter(CInt(SgUf))

            If UFBO IsNot Nothing Then
                UFBO.DefinirBDados(UFBP.BDados)
                UFBO._consultar()
                UFBO.IcSincronizando = True
                UFBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela UF", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a TrocaDeCheque row on the server, keyed by numeric company and id; for example
    ''' "4;12" gives _obter(4, 12).
    ''' </summary>
    Private Function _excluirTrocaDeChequeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdEmpresa As String = Separador(0)
            Dim IdTrocaDeCheque As String = Separador(1)

            Dim TrocaDeChequeBP As New TrocaDeChequeBP(ServidorBDados, usuarioVO)
            Dim TrocaDeChequeBO As New TrocaDeChequeBO(TrocaDeChequeBP.BDados)
            TrocaDeChequeBO = TrocaDeChequeBP._obter(CInt(IdEmpresa), CInt(IdTrocaDeCheque))

            If TrocaDeChequeBO IsNot Nothing Then
                TrocaDeChequeBO.DefinirBDados(TrocaDeChequeBP.BDados)
                TrocaDeChequeBO._consultar()
                TrocaDeChequeBO.IcSincronizando = True
                TrocaDeChequeBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TrocaDeCheque", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Five-field key: company, despesa, item, tributo code as text, and the tributo value. The
    ''' value itself is passed to _obter as part of the key, so the text in DsChave must convert to
    ''' the same amount used to identify the row.
    ''' </summary>
    Private Function _excluirTributosDespesaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdEmpresa As String = Separador(0)
            Dim IdDespesa As String = Separador(1)
            Dim IdDespesaItem As String = Separador(2)
            Dim CdTributo As String = Separador(3)
            ' VlTributo goes through CDec, which reads decimal and group separators from the
            ' current culture, so the same text can yield a different amount, or fail to convert,
            ' on machines with other regional settings.
            Dim VlTributo As String = Separador(4)

            Dim TributosDespesaBP As New TributosDespesaBP(ServidorBDados, usuarioVO)
            Dim TributosDespesaBO As New TributosDespesaBO(TributosDespesaBP.BDados)
            TributosDespesaBO = TributosDespesaBP._obter(CInt(IdEmpresa), CInt(IdDespesa), CInt(IdDespesaItem), CdTributo, CDec(VlTributo))

            If TributosDespesaBO IsNot Nothing Then
                TributosDespesaBO.DefinirBDados(TributosDespesaBP.BDados)
                TributosDespesaBO._consultar()
                TributosDespesaBO.IcSincronizando = True
                TributosDespesaBO._excluir()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TributosDespesa", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is a single numeric transporter id with no company part; for example "7" gives
    ''' _obter(7).
    ''' </summary>
    Private Function _excluirTransportadorServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim Separador() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdTransportador As String = Separador(0)

            Dim TransportadorBP As New TransportadorBP(ServidorBDados, usuarioVO)
            Dim TransportadorBO As New TransportadorBO(TransportadorBP.BDados)
            TransportadorBO = TransportadorBP._obter(CInt(IdTransportador))

            If TransportadorBO IsNot Nothing Then
                TransportadorBO.DefinirBDados(TransportadorBP.BDados)
                TransportadorBO._consultar()
                TransportadorBO.IcSincronizando = True
                TransportadorBO._excluir()
            End If

            ' Cleared only after _excluir has returned without throwing; any earlier exception
            ' leaves the local entry untouched.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch Ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Transportador", Ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", Ex.Message, Ex)
            Return False
        End Try
    End Function

#End Region

End Class
