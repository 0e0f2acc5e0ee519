Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.ValorNFe.Controlador
Imports FirebirdSql.Data.FirebirdClient
Imports System.Transactions


Partial Public Class AtualizacaoBP

#Region "Sincronizacao Servidor"

    ''' <summary>
    ''' Copies one BandeiraCartaoEDI record named by a pending sync entry from the server database
    ''' to the local one. Returns True when the entry was consumed and False when it failed and
    ''' stays pending. A lost connection is rethrown instead of returning.
    ''' </summary>
    Private Function _receberBandeiraCartaoEDI(SincronizacaoBO As Controlador.ObjetosBO.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BandeiraCartaoEDIBP As Controlador.ObjetosBP.BandeiraCartaoEDIBP
        Dim _BandeiraCartaoEDIBPLocal As Controlador.ObjetosBP.BandeiraCartaoEDIBP
        Dim _BandeiraCartaoEDIBO As Controlador.ObjetosBO.BandeiraCartaoEDIBO = Nothing
        Try
            _BandeiraCartaoEDIBP = New Controlador.ObjetosBP.BandeiraCartaoEDIBP(ServidorBDados, usuarioVO)
            _BandeiraCartaoEDIBPLocal = New Controlador.ObjetosBP.BandeiraCartaoEDIBP(LocalBDados, usuarioVO)
            _BandeiraCartaoEDIBO = New Controlador.ObjetosBO.BandeiraCartaoEDIBO(LocalBDados)

            ' DsChave holds the record's key fields in a fixed order, separated by semicolons.
            ' This table reads only field 0, so "12" gives IdBandeiraCartaoEDI 12, and any further
            ' fields are ignored.
            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdBandeiraCartaoEDI As Integer
            ' The conversion from String to Integer is implicit. A non-numeric or out-of-range
            ' field throws and lands in the Catch, which returns False, so an entry with a
            ' malformed key is never deleted here. An empty DsChave still splits into one empty
            ' field and fails the same way.
            IdBandeiraCartaoEDI = DsChaveSeparadaPorPontoevirgula(0)
            _BandeiraCartaoEDIBO = _BandeiraCartaoEDIBP._obter(IdBandeiraCartaoEDI)

            ' When the server no longer has the record, nothing is written locally. The entry is
            ' still deleted below and True is returned.
            If _BandeiraCartaoEDIBO IsNot Nothing Then
                _BandeiraCartaoEDIBO.IcSincronizando = True
                ' The object was read through the server connection. Pointing it at LocalBDados
                ' makes _salvar write to the local database. The IcSincronizando flag is already
                ' set at that point.
                _BandeiraCartaoEDIBO.DefinirBDados(LocalBDados)
                _BandeiraCartaoEDIBO._salvar()
            End If


            ' The entry is deleted only after the local save has succeeded. If the save throws,
            ' the entry survives and is picked up again on a later run. If the delete itself fails
            ' after a good save, False is returned and the same record can be saved again next
            ' time.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' Every failure is first reported as an Erro progress step with the current and total
            ' counters, then written to the text log. Only after that is the choice made between
            ' rethrowing and returning.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela BandeiraCartaoEDI", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The two connection-lost cases are recognised only by their exact Portuguese message
            ' text. A message worded differently falls into the Return False branch, and the
            ' caller moves on to the next entry. Throw without an argument keeps the original
            ' stack trace.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _receberBandeiraCartaoEDI for the Bico table. The key is "IdTanque;IdBico", so
    ''' "3;7" reads tank 3, nozzle 7.
    ''' </summary>
    Private Function _receberBico(SincronizacaoBO As Controlador.ObjetosBO.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BicoBP As Controlador.ObjetosBP.BicoBP
        Dim _BicoBPLocal As Controlador.ObjetosBP.BicoBP
        Dim _BicoBO As Controlador.ObjetosBO.BicoBO = Nothing
        Try
            _BicoBP = New Controlador.ObjetosBP.BicoBP(ServidorBDados, usuarioVO)
            _BicoBPLocal = New Controlador.ObjetosBP.BicoBP(LocalBDados, usuarioVO)
            _BicoBO = New Controlador.ObjetosBO.BicoBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdTanque As Integer
            Dim IdBico As Integer
            IdTanque = DsChaveSeparadaPorPontoevirgula(0)
            ' A key with only one field throws IndexOutOfRangeException here. It is caught like
            ' any other error, so the method returns False and the entry stays.
            IdBico = DsChaveSeparadaPorPontoevirgula(1)
            _BicoBO = _BicoBP._obter(IdTanque, IdBico)

            If _BicoBO IsNot Nothing Then
                _BicoBO.IcSincronizando = True
                _BicoBO.DefinirBDados(LocalBDados)
                _BicoBO._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Bico", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _receberBandeiraCartaoEDI for the Boleto table. The key is
    ''' "IdBoleto;IdMovimento", so "40;5" reads slip 40 in movement 5.
    ''' </summary>
    Private Function _receberBoleto(SincronizacaoBO As Controlador.ObjetosBO.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BoletoBP As Controlador.ObjetosBP.BoletoBP
        Dim _BoletoBPLocal As Controlador.ObjetosBP.BoletoBP
        Dim _BoletoBO As Controlador.ObjetosBO.BoletoBO = Nothing
        Try
            _BoletoBP = New Controlador.ObjetosBP.BoletoBP(ServidorBDados, usuarioVO)
            _BoletoBPLocal = New Controlador.ObjetosBP.BoletoBP(LocalBDados, usuarioVO)
            _BoletoBO = New Controlador.ObjetosBO.BoletoBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdBoleto As Integer
            Dim IdMovimento As Integer
            IdBoleto = DsChaveSeparadaPorPontoevirgula(0)
            IdMovimento = DsChaveSeparadaPorPontoevirgula(1)
            _BoletoBO = _BoletoBP._obter(IdBoleto, IdMovimento)

            If _BoletoBO IsNot Nothing Then
                _BoletoBO.IcSincronizando = True
                _BoletoBO.DefinirBDados(LocalBDados)
                _BoletoBO._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Boleto", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _receberBandeiraCartaoEDI for the Bomba table. The key is "IdTanque;IdBomba",
    ''' in the same order as for Bico: tank first.
    ''' </summary>
    Private Function _receberBomba(SincronizacaoBO As Controlador.ObjetosBO.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BombaBP As Controlador.ObjetosBP.BombaBP
        Dim _BombaBPLocal As Controlador.ObjetosBP.BombaBP
        Dim _BombaBO As Controlador.ObjetosBO.BombaBO = Nothing
        Try
            _BombaBP = New Controlador.ObjetosBP.BombaBP(ServidorBDados, usuarioVO)
            _BombaBPLocal = New Controlador.ObjetosBP.BombaBP(LocalBDados, usuarioVO)
            _BombaBO = New Controlador.ObjetosBO.BombaBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdTanque As Integer
            Dim IdBomba As Integer
            IdTanque = DsChaveSeparadaPorPontoevirgula(0)
            IdBomba = DsChaveSeparadaPorPontoevirgula(1)
            _BombaBO = _BombaBP._obter(IdTanque, IdBomba)

            If _BombaBO IsNot Nothing Then
                _BombaBO.IcSincronizando = True
                _BombaBO.DefinirBDados(LocalBDados)
                _BombaBO._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Bomba", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _receberBandeiraCartaoEDI for the Brinde table. The key is
    ''' "IdBrinde;IdMovimento".
    ''' </summary>
    Private Function _receberBrinde(SincronizacaoBO As Controlador.ObjetosBO.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BrindeBP As Controlador.ObjetosBP.BrindeBP
        Dim _BrindeBPLocal As Controlador.ObjetosBP.BrindeBP
        Dim _BrindeBO As Controlador.ObjetosBO.BrindeBO = Nothing
        Try
            _BrindeBP = New Controlador.ObjetosBP.BrindeBP(ServidorBDados, usuarioVO)
            _BrindeBPLocal = New Controlador.ObjetosBP.BrindeBP(LocalBDados, usuarioVO)
            _BrindeBO = New Controlador.ObjetosBO.BrindeBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdBrinde As Integer
            Dim IdMovimento As Integer
            IdBrinde = DsChaveSeparadaPorPontoevirgula(0)
            IdMovimento = DsChaveSeparadaPorPontoevirgula(1)
            _BrindeBO = _BrindeBP._obter(IdBrinde, IdMovimento)

            If _BrindeBO IsNot Nothing Then
                _BrindeBO.IcSincronizando = True
                _BrindeBO.DefinirBDados(LocalBDados)
                _BrindeBO._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Brinde", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _receberBandeiraCartaoEDI for the BrindeConcedido table. The key is
    ''' "IdBrinde;IdTabela", and both fields are required.
    ''' </summary>
    Private Function _receberBrindeConcedido(SincronizacaoBO As Controlador.ObjetosBO.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BrindeConcedidoBP As Controlador.ObjetosBP.BrindeConcedidoBP
        Dim _BrindeConcedidoBPLocal As Controlador.ObjetosBP.BrindeConcedidoBP
        Dim _BrindeConcedidoBO As Controlador.ObjetosBO.BrindeConcedidoBO = Nothing
        Try
            _BrindeConcedidoBP = New Controlador.ObjetosBP.BrindeConcedidoBP(ServidorBDados, usuarioVO)
            _BrindeConcedidoBPLocal = New Controlador.ObjetosBP.BrindeConcedidoBP(LocalBDados, usuarioVO)
            _BrindeConcedidoBO = New Controlador.ObjetosBO.BrindeConcedidoBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdBrinde As Integer
            Dim IdTabela As Integer
            IdBrinde = DsChaveSeparadaPorPontoevirgula(0)
            IdTabela = DsChaveSeparadaPorPontoevirgula(1)
            _BrindeConcedidoBO = _BrindeConcedidoBP._obter(IdBrinde, IdTabela)

            If _BrindeConcedidoBO IsNot Nothing Then
                _BrindeConcedidoBO.IcSincronizando = True
                _BrindeConcedidoBO.DefinirBDados(LocalBDados)
                _BrindeConcedidoBO._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela BrindeConcedido", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _receberBandeiraCartaoEDI for the BrindeFidelidade table. The key is the single
    ''' field IdBrindeFidelidade.
    ''' </summary>
    Private Function _receberBrindeFidelidade(SincronizacaoBO As Controlador.ObjetosBO.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BrindeFidelidadeBP As Controlador.ObjetosBP.BrindeFidelidadeBP
        Dim _BrindeFidelidadeBPLocal As Controlador.ObjetosBP.BrindeFidelidadeBP
        Dim _BrindeFidelidadeBO As Controlador.ObjetosBO.BrindeFidelidadeBO = Nothing
        Try
            _BrindeFidelidadeBP = New Controlador.ObjetosBP.BrindeFidelidadeBP(ServidorBDados, usuarioVO)
            _BrindeFidelidadeBPLocal = New Controlador.ObjetosBP.BrindeFidelidadeBP(LocalBDados, usuarioVO)
            _BrindeFidelidadeBO = New Controlador.ObjetosBO.BrindeFidelidadeBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdBrindeFidelidade As Integer
            IdBrindeFidelidade = DsChaveSeparadaPorPontoevirgula(0)
            _BrindeFidelidadeBO = _BrindeFidelidadeBP._obter(IdBrindeFidelidade)

            If _BrindeFidelidadeBO IsNot Nothing Then
                _BrindeFidelidadeBO.IcSincronizando = True
                _BrindeFidelidadeBO.DefinirBDados(LocalBDados)
                _BrindeFidelidadeBO._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela BrindeFidelidade", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _receberBandeiraCartaoEDI for the Caixa table. The key has four fields:
    ''' "IdEmpresa;IdMovimento;DtMovimento;IdCodigo". All four must be present and convertible, or
    ''' the entry stays pending.
    ''' </summary>
    Private Function _receberCaixa(SincronizacaoBO As Controlador.ObjetosBO.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _CaixaBP As Controlador.ObjetosBP.CaixaBP
        Dim _CaixaBPLocal As Controlador.ObjetosBP.CaixaBP
        Dim _CaixaBO As Controlador.ObjetosBO.CaixaBO = Nothing
        Try
            _CaixaBP = New Controlador.ObjetosBP.CaixaBP(ServidorBDados, usuarioVO)
            _CaixaBPLocal = New Controlador.ObjetosBP.CaixaBP(LocalBDados, usuarioVO)
            _CaixaBO = New Controlador.ObjetosBO.CaixaBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdEmpresa As Integer
            Dim IdMovimento As Integer
            Dim DtMovimento As Date
            Dim IdCodigo As Byte
            IdEmpresa = DsChaveSeparadaPorPontoevirgula(0)
            IdMovimento = DsChaveSeparadaPorPontoevirgula(1)
            ' The text is turned into a Date by Visual Basic's culture-sensitive conversion. A key
            ' written in another date format can fail here or be read as a different day, and a
            ' different day looks up a different Caixa row.
            DtMovimento = DsChaveSeparadaPorPontoevirgula(2)
            ' IdCodigo is a Byte, so only 0 to 255 convert. A value such as 300 or -1 throws
            ' OverflowException, and the method returns False.
            IdCodigo = DsChaveSeparadaPorPontoevirgula(3)
            _CaixaBO = _CaixaBP._obter(IdEmpresa, IdMovimento, DtMovimento, IdCodigo)

            If _CaixaBO IsNot Nothing Then
                _CaixaBO.IcSincronizando = True
                _CaixaBO.DefinirBDados(LocalBDados)
                _CaixaBO._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Caixa", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _receberBandeiraCartaoEDI for the CarCob table. The key is
    ''' "IdMotorista;IdCarro", driver first.
    ''' </summary>
    Private Function _receberCarCob(SincronizacaoBO As Controlador.ObjetosBO.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _CarCobBP As Controlador.ObjetosBP.CarCobBP
        Dim _CarCobBPLocal As Controlador.ObjetosBP.CarCobBP
        Dim _CarCobBO As Controlador.ObjetosBO.CarCobBO = Nothing
        Try
            _CarCobBP = New Controlador.ObjetosBP.CarCobBP(ServidorBDados, usuarioVO)
            _CarCobBPLocal = New Controlador.ObjetosBP.CarCobBP(LocalBDados, usuarioVO)
            _CarCobBO = New Controlador.ObjetosBO.CarCobBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdMotorista As Integer
            Dim IdCarro As Integer
            IdMotorista = DsChaveSeparadaPorPontoevirgula(0)
            IdCarro = DsChaveSeparadaPorPontoevirgula(1)
            _CarCobBO = _CarCobBP._obter(IdMotorista, IdCarro)

            If _CarCobBO IsNot Nothing Then
                _CarCobBO.IcSincronizando = True
                _CarCobBO.DefinirBDados(LocalBDados)
                _CarCobBO._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CarCob", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _receberBandeiraCartaoEDI for the CargaFila table. The key is
    ''' "IdFilaCarga;IdEmpresa". The queue id comes first here, unlike CartaFrete and Cartao, which
    ''' start with IdEmpresa.
    ''' </summary>
    Private Function _receberCargaFila(SincronizacaoBO As Controlador.ObjetosBO.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _CargaFilaBP As Controlador.ObjetosBP.CargaFilaBP
        Dim _CargaFilaBPLocal As Controlador.ObjetosBP.CargaFilaBP
        Dim _CargaFilaBO As Controlador.ObjetosBO.CargaFilaBO = Nothing
        Try
            _CargaFilaBP = New Controlador.ObjetosBP.CargaFilaBP(ServidorBDados, usuarioVO)
            _CargaFilaBPLocal = New Controlador.ObjetosBP.CargaFilaBP(LocalBDados, usuarioVO)
            _CargaFilaBO = New Controlador.ObjetosBO.CargaFilaBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdFilaCarga As Integer
            Dim IdEmpresa As Integer
            IdFilaCarga = DsChaveSeparadaPorPontoevirgula(0)
            IdEmpresa = DsChaveSeparadaPorPontoevirgula(1)
            _CargaFilaBO = _CargaFilaBP._obter(IdFilaCarga, IdEmpresa)

            If _CargaFilaBO IsNot Nothing Then
                _CargaFilaBO.IcSincronizando = True
                _CargaFilaBO.DefinirBDados(LocalBDados)
                _CargaFilaBO._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CargaFila", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _receberBandeiraCartaoEDI for the CartaFrete table. The key is
    ''' "IdEmpresa;IdOrigem".
    ''' </summary>
    Private Function _receberCartaFrete(SincronizacaoBO As Controlador.ObjetosBO.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _CartaFreteBP As Controlador.ObjetosBP.CartaFreteBP
        Dim _CartaFreteBPLocal As Controlador.ObjetosBP.CartaFreteBP
        Dim _CartaFreteBO As Controlador.ObjetosBO.CartaFreteBO = Nothing
        Try
            _CartaFreteBP = New Controlador.ObjetosBP.CartaFreteBP(ServidorBDados, usuarioVO)
            _CartaFreteBPLocal = New Controlador.ObjetosBP.CartaFreteBP(LocalBDados, usuarioVO)
            _CartaFreteBO = New Controlador.ObjetosBO.CartaFreteBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdEmpresa As Integer
            Dim IdOrigem As Integer
            IdEmpresa = DsChaveSeparadaPorPontoevirgula(0)
            IdOrigem = DsChaveSeparadaPorPontoevirgula(1)
            _CartaFreteBO = _CartaFreteBP._obter(IdEmpresa, IdOrigem)

            If _CartaFreteBO IsNot Nothing Then
                _CartaFreteBO.IcSincronizando = True
                _CartaFreteBO.DefinirBDados(LocalBDados)
                _CartaFreteBO._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CartaFrete", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _receberBandeiraCartaoEDI for the Cartao table. The key is
    ''' "IdEmpresa;IdMovimento;IdCartao", so "1;20;305" reads card 305 of movement 20 in company 1.
    ''' </summary>
    Private Function _receberCartao(SincronizacaoBO As Controlador.ObjetosBO.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _CartaoBP As Controlador.ObjetosBP.CartaoBP
        Dim _CartaoBPLocal As Controlador.ObjetosBP.CartaoBP
        Dim _CartaoBO As Controlador.ObjetosBO.CartaoBO = Nothing
        Try
            _CartaoBP = New Controlador.ObjetosBP.CartaoBP(ServidorBDados, usuarioVO)
            _CartaoBPLocal = New Controlador.ObjetosBP.CartaoBP(LocalBDados, usuarioVO)
            _CartaoBO = New Controlador.ObjetosBO.CartaoBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdEmpresa As Integer
            Dim IdMovimento As Integer
            Dim IdCartao As Integer
            IdEmpresa = DsChaveSeparadaPorPontoevirgula(0)
            IdMovimento = DsChaveSeparadaPorPontoevirgula(1)
            IdCartao = DsChaveSeparadaPorPontoevirgula(2)
            _CartaoBO = _CartaoBP._obter(IdEmpresa, IdMovimento, IdCartao)

            If _CartaoBO IsNot Nothing Then
                _CartaoBO.IcSincronizando = True
                _CartaoBO.DefinirBDados(LocalBDados)
                _CartaoBO._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Cartao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

#End Region

End Class
