' Applies pending deletions from sync entries to the server database, with one private method per
' table, and all of them follow the same steps. Each method takes a SincronizacaoBO whose DsChave
' holds the record's key fields joined by semicolons. It splits that key and loads the record
' through the table's BP, which is built on ServidorBDados and usuarioVO. If the record exists,
' the method rebinds it, consults it, flags it as synchronizing and deletes it; then it removes
' the local sync entry by IdSincronizacao. Any exception raises Andamento, writes the error to the
' text log and returns False, and the sync entry is not removed in that case.
Imports BriviLio.Valor.Comum
Imports FirebirdSql.Data.FirebirdClient
Imports System.Data.Common
Imports BriviLio.Valor.Controlador
Imports Npgsql

Partial Public Class AtualizacaoBP



#Region "Metodos Private"

    ''' <summary>
    ''' Deletes on the server the CartaFrete record named by the sync entry, then drops that entry.
    ''' Returns True once both steps finish and False if any step threw. The other methods in this
    ''' region repeat these steps; only the table and the layout of the key differ.
    ''' </summary>
    Private Function _excluirCartaFreteServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            ' The BP carries the server connection (ServidorBDados) and the current usuarioVO, and
            ' every lookup and delete below goes through it.
            Dim CartaFreteBP As CartaFreteBP = New CartaFreteBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CartaFreteBO As CartaFreteBO = New CartaFreteBO(CartaFreteBP.BDados)

            Dim aux As String()
            ' DsChave holds the key fields in a fixed order, separated by semicolons. For
            ' CartaFrete the id comes first and the filial code second, so "10;3" gives IdCFrete
            ' "10" and CdFili "3". A key with only one part makes aux(1) throw
            ' IndexOutOfRangeException, which the Catch turns into False. Parts after the second
            ' are ignored.
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdCFrete As String = aux(0)
            Dim CdFili As String = aux(1)
            ' The key parts are passed as strings; any conversion to column types happens inside
            ' _obter.
            CartaFreteBO = CartaFreteBP._obter(IdCFrete, CdFili)

            ' A record that is not found is not treated as an error: nothing is deleted, and the
            ' sync entry is still removed below.
            If Not CartaFreteBO Is Nothing Then
                ' Points the loaded object at the BP's BDados so that the consult and the delete
                ' run on the same server connection as the lookup.
                CartaFreteBO.DefinirBDados(CartaFreteBP.BDados)
                ' In every method here the object is consulted before it is deleted; keep this
                ' order when adding a table.
                CartaFreteBO._consultar()
                ' The synchronizing flag is set after _consultar and right before _excluir, so the
                ' delete runs with the flag on. What the flag changes is handled inside the BO.
                CartaFreteBO.IcSincronizando = True
                CartaFreteBO._excluir()
            End If

            ' This line runs only if nothing above threw, so a failed server delete leaves the
            ' sync entry stored. Reaching it removes the entry even when the record was not found.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Reports the failure through Andamento with the processed count, a label naming the
            ' table, the exception text, the code 3 that every method here passes, and the total
            ' count.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela CartaFrete", ex.Message, 3, QtTotalDeRegistro)
            ' Also writes the message and the exception to the text error log under
            ' "Sincronizacao", so the failure is recorded even when no handler is attached to
            ' Andamento.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The exception is swallowed here, not rethrown; False is the only signal the caller
            ' gets that this entry was not applied.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same steps to CargaFila; its key is the emission number followed by the filial
    ''' code.
    ''' </summary>
    Private Function _excluirCargaFilaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim CargaFilaBP As CargaFilaBP = New CargaFilaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CargaFilaBO As CargaFilaBO = New CargaFilaBO(CargaFilaBP.BDados)

            Dim aux As String()
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            ' The layout is NrEmis;CdFili, so "120;4" gives NrEmis "120" and CdFili "4".
            Dim NrEmis As String = aux(0)
            Dim CdFili As String = aux(1)
            CargaFilaBO = CargaFilaBP._obter(NrEmis, CdFili)

            If Not CargaFilaBO Is Nothing Then
                CargaFilaBO.DefinirBDados(CargaFilaBP.BDados)
                CargaFilaBO._consultar()
                CargaFilaBO.IcSincronizando = True
                CargaFilaBO._excluir()
            End If

            ' As in the other methods, the entry is removed only after the delete has succeeded or
            ' the record was absent.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela CargaFila", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same steps to CarCob; its key puts the filial code first.
    ''' </summary>
    Private Function _excluirCarCobServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim CarCobBP As CarCobBP = New CarCobBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CarCobBO As CarCobBO = New CarCobBO(CarCobBP.BDados)

            Dim aux As String()
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            ' The order is reversed compared with CartaFrete and CargaFila: "7;2" yields CdFili
            ' "7" and NrSeqCarCob "2". Swapping them would look up, and possibly delete, a
            ' different record.
            Dim CdFili As String = aux(0)
            Dim NrSeqCarCob As String = aux(1)
            CarCobBO = CarCobBP._obter(CdFili, NrSeqCarCob)

            If Not CarCobBO Is Nothing Then
                CarCobBO.DefinirBDados(CarCobBP.BDados)
                CarCobBO._consultar()
                CarCobBO.IcSincronizando = True
                CarCobBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela CarCob", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same steps to Caixa, which takes a four-part key; BandeiraCartaoContratoEDI is
    ''' the only other method here with that many parts.
    ''' </summary>
    Private Function _excluirCaixaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim CaixaBP As CaixaBP = New CaixaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CaixaBO As CaixaBO = New CaixaBO(CaixaBP.BDados)

            Dim aux As String()
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            ' The layout is CdFili;CdCaixa;DtCaixa;IcTurno. All four parts must be present,
            ' because a key with three parts throws at aux(3) and the method returns False.
            ' DtCaixa is passed on as raw text, so its format must be one that _obter accepts.
            Dim CdFili As String = aux(0)
            Dim CdCaixa As String = aux(1)
            Dim DtCaixa As String = aux(2)
            Dim IcTurno As String = aux(3)
            CaixaBO = CaixaBP._obter(CdFili, CdCaixa, DtCaixa, IcTurno)

            If Not CaixaBO Is Nothing Then
                CaixaBO.DefinirBDados(CaixaBP.BDados)
                CaixaBO._consultar()
                CaixaBO.IcSincronizando = True
                CaixaBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Only the label text distinguishes this table from the others in the Andamento
            ' report.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Caixa", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same steps to BrindeFidelidade, which is identified by a single field.
    ''' </summary>
    Private Function _excluirBrindeFidelidadeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim BrindeFidelidadeBP As BrindeFidelidadeBP = New BrindeFidelidadeBP(Me.ServidorBDados, Me.usuarioVO)
            Dim BrindeFidelidadeBO As BrindeFidelidadeBO = New BrindeFidelidadeBO(BrindeFidelidadeBP.BDados)

            Dim aux As String()
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            ' Only aux(0) is read, so a key without a semicolon works: "8" gives CdBrinde "8".
            ' Anything after the first semicolon is ignored.
            Dim CdBrinde As String = aux(0)
            BrindeFidelidadeBO = BrindeFidelidadeBP._obter(CdBrinde)

            If Not BrindeFidelidadeBO Is Nothing Then
                BrindeFidelidadeBO.DefinirBDados(BrindeFidelidadeBP.BDados)
                BrindeFidelidadeBO._consultar()
                BrindeFidelidadeBO.IcSincronizando = True
                BrindeFidelidadeBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela BrindeFidelidade", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same steps to BrindeConcedido; its key is the granted-item id followed by the
    ''' filial code.
    ''' </summary>
    Private Function _excluirBrindeConcedidoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim BrindeConcedidoBP As BrindeConcedidoBP = New BrindeConcedidoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim BrindeConcedidoBO As BrindeConcedidoBO = New BrindeConcedidoBO(BrindeConcedidoBP.BDados)

            Dim aux As String()
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            ' The layout is IdBrindeConcedido;CdFili, so "31;2" gives IdBrindeConcedido "31" and
            ' CdFili "2".
            Dim IdBrindeConcedido As String = aux(0)
            Dim CdFili As String = aux(1)
            BrindeConcedidoBO = BrindeConcedidoBP._obter(IdBrindeConcedido, CdFili)

            If Not BrindeConcedidoBO Is Nothing Then
                BrindeConcedidoBO.DefinirBDados(BrindeConcedidoBP.BDados)
                BrindeConcedidoBO._consultar()
                BrindeConcedidoBO.IcSincronizando = True
                BrindeConcedidoBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela BrindeConcedido", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same steps to Brinde; like BrindeConcedido, the id comes before the filial code.
    ''' </summary>
    Private Function _excluirBrindeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim BrindeBP As BrindeBP = New BrindeBP(Me.ServidorBDados, Me.usuarioVO)
            Dim BrindeBO As BrindeBO = New BrindeBO(BrindeBP.BDados)

            Dim aux As String()
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            ' "5;1" gives IdBrinde "5" and CdFili "1"; a key with only one part throws at aux(1).
            Dim IdBrinde As String = aux(0)
            Dim CdFili As String = aux(1)
            BrindeBO = BrindeBP._obter(IdBrinde, CdFili)

            If Not BrindeBO Is Nothing Then
                BrindeBO.DefinirBDados(BrindeBP.BDados)
                BrindeBO._consultar()
                BrindeBO.IcSincronizando = True
                BrindeBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Brinde", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same steps to Bomba; its key is the pump code followed by the filial code.
    ''' </summary>
    Private Function _excluirBombaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim BombaBP As BombaBP = New BombaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim BombaBO As BombaBO = New BombaBO(BombaBP.BDados)

            Dim aux As String()
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            ' "3;1" gives CdBomba "3" and CdFili "1".
            Dim CdBomba As String = aux(0)
            Dim CdFili As String = aux(1)
            BombaBO = BombaBP._obter(CdBomba, CdFili)

            If Not BombaBO Is Nothing Then
                BombaBO.DefinirBDados(BombaBP.BDados)
                BombaBO._consultar()
                BombaBO.IcSincronizando = True
                BombaBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Bomba", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same steps to Boleto; like CarCob, it puts the filial code first.
    ''' </summary>
    Private Function _excluirBoletoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim BoletoBP As BoletoBP = New BoletoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim BoletoBO As BoletoBO = New BoletoBO(BoletoBP.BDados)

            Dim aux As String()
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            ' The layout is CdFili;NrSeqBoleto, so "1;900" gives CdFili "1" and NrSeqBoleto "900".
            Dim CdFili As String = aux(0)
            Dim NrSeqBoleto As String = aux(1)
            BoletoBO = BoletoBP._obter(CdFili, NrSeqBoleto)

            If Not BoletoBO Is Nothing Then
                BoletoBO.DefinirBDados(BoletoBP.BDados)
                BoletoBO._consultar()
                BoletoBO.IcSincronizando = True
                BoletoBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Boleto", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same steps to Bico; its key is the nozzle code followed by the filial code.
    ''' </summary>
    Private Function _excluirBicoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim BicoBP As BicoBP = New BicoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim BicoBO As BicoBO = New BicoBO(BicoBP.BDados)

            Dim aux As String()
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            ' "12;1" gives CdBico "12" and CdFili "1"; the order matches Bomba, not Boleto.
            Dim CdBico As String = aux(0)
            Dim CdFili As String = aux(1)
            BicoBO = BicoBP._obter(CdBico, CdFili)

            If Not BicoBO Is Nothing Then
                BicoBO.DefinirBDados(BicoBP.BDados)
                BicoBO._consultar()
                BicoBO.IcSincronizando = True
                BicoBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Bico", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same steps to BandeiraCartaoEDI, which is identified by a single id; parts after
    ''' the first are ignored.
    ''' </summary>
    Private Function _excluirBandeiraCartaoEDIServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim BandeiraCartaoEDIBP As BandeiraCartaoEDIBP = New BandeiraCartaoEDIBP(Me.ServidorBDados, Me.usuarioVO)
            Dim BandeiraCartaoEDIBO As BandeiraCartaoEDIBO = New BandeiraCartaoEDIBO(BandeiraCartaoEDIBP.BDados)

            Dim aux As String()
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim IdBandeiraCartaoEDI As String = aux(0)
            BandeiraCartaoEDIBO = BandeiraCartaoEDIBP._obter(IdBandeiraCartaoEDI)

            If Not BandeiraCartaoEDIBO Is Nothing Then
                BandeiraCartaoEDIBO.DefinirBDados(BandeiraCartaoEDIBP.BDados)
                BandeiraCartaoEDIBO._consultar()
                BandeiraCartaoEDIBO.IcSincronizando = True
                BandeiraCartaoEDIBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela BandeiraCartaoEDI", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same steps to BandeiraCartaoContratoEDI, which takes a four-part key.
    ''' </summary>
    Private Function _excluirBandeiraCartaoContratoEDIServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim BandeiraCartaoContratoEDIBP As BandeiraCartaoContratoEDIBP = New BandeiraCartaoContratoEDIBP(Me.ServidorBDados, Me.usuarioVO)
            Dim BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO = New BandeiraCartaoContratoEDIBO(BandeiraCartaoContratoEDIBP.BDados)

            Dim aux As String()
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            ' The layout is CdRede;CdSetor;CdTipoPagamento;IdBandeira, so "1;2;3;4" maps to those
            ' four fields in that order. A key with three parts throws at aux(3), and the method
            ' returns False with the sync entry kept.
            Dim CdRede As String = aux(0)
            Dim CdSetor As String = aux(1)
            Dim CdTipoPagamento As String = aux(2)
            Dim IdBandeira As String = aux(3)
            BandeiraCartaoContratoEDIBO = BandeiraCartaoContratoEDIBP._obter(CdRede, CdSetor, CdTipoPagamento, IdBandeira)

            If Not BandeiraCartaoContratoEDIBO Is Nothing Then
                BandeiraCartaoContratoEDIBO.DefinirBDados(BandeiraCartaoContratoEDIBP.BDados)
                BandeiraCartaoContratoEDIBO._consultar()
                BandeiraCartaoContratoEDIBO.IcSincronizando = True
                BandeiraCartaoContratoEDIBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela BandeiraCartaoContratoEDI", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same steps to BandeiraCartao; here the bandeira id comes first, whereas
    ''' BandeiraCartaoContratoEDI leads with the rede code.
    ''' </summary>
    Private Function _excluirBandeiraCartaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim BandeiraCartaoBP As BandeiraCartaoBP = New BandeiraCartaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim BandeiraCartaoBO As BandeiraCartaoBO = New BandeiraCartaoBO(BandeiraCartaoBP.BDados)

            Dim aux As String()
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            ' The layout is IdBandeira;IdRede, so "6;2" gives IdBandeira "6" and IdRede "2".
            Dim IdBandeira As String = aux(0)
            Dim IdRede As String = aux(1)
            BandeiraCartaoBO = BandeiraCartaoBP._obter(IdBandeira, IdRede)

            If Not BandeiraCartaoBO Is Nothing Then
                BandeiraCartaoBO.DefinirBDados(BandeiraCartaoBP.BDados)
                BandeiraCartaoBO._consultar()
                BandeiraCartaoBO.IcSincronizando = True
                BandeiraCartaoBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela BandeiraCartao", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same steps to Banco, which is identified by a single code.
    ''' </summary>
    Private Function _excluirBancoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim BancoBP As BancoBP = New BancoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim BancoBO As BancoBO = New BancoBO(BancoBP.BDados)

            Dim aux As String()
            aux = SincronizacaoBO.DsChave.Split(CChar(";"))
            ' Only aux(0) is read, so "341" and "341;x" both give CdBanco "341".
            Dim CdBanco As String = aux(0)
            BancoBO = BancoBP._obter(CdBanco)

            If Not BancoBO Is Nothing Then
                BancoBO.DefinirBDados(BancoBP.BDados)
                BancoBO._consultar()
                BancoBO.IcSincronizando = True
                BancoBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The arguments follow the same order as in every other method here: processed count,
            ' label, exception text, code 3, total count.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Banco", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region


End Class
