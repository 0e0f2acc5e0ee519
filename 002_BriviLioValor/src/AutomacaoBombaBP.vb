' Coordinates one fuel-pump automation record. It loads and saves the record's settings through
' IAutomacaoBombaDAL, and it drives the device through AutomacaoBombaBO to read fillings, change
' prices, block, release and authorize nozzles, and keep RFID attendant cards in step with the
' database. Public methods open BDados, do their work and close it in Finally. The Friend and
' private helpers expect the connection to be open already, so they can be chained inside one
' public call. A single cached BicoBO and CartaoRfIdBO are reused across calls, and writes that
' must succeed together run in a TransactionScope while progress goes out through the Andamento
' event.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class AutomacaoBombaBP
    ''' <summary>
    ''' Shared database handle. It is passed to every BO, DAL and sibling BP this class creates, so
    ''' all of them work on whatever connection the current public method has opened.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed on to the sibling BP objects and to Contexto._obterUsuario in
    ''' _acessoPermitido.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    Public Event AndamentoAutomacaoBomba(ByVal DsAndamento As String)
    ''' <summary>
    ''' Reentrancy guard for AtenderMesangeModuloSistema. While it is True, a new call returns True
    ''' at once and does not read the message queue. The Finally block of that method clears it
    ''' again.
    ''' </summary>
    Private IcAtendendoSolicitacaoSistema As Boolean
    ''' <summary>
    ''' Read by _buscouTodosAbastecimentosAutomacao together with the two fields below. That method
    ''' empties all three before it builds its reply.
    ''' </summary>
    Private DsUltimaConsultaAutomacao As String
    Private DsUltimaRespostaAutomacao As String
    Private IcIniciouControleDeResponsabilidade As Boolean
    Private DsUltimoErroAutomacao As String
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' Once a nozzle block succeeds inside ObterAbastecimento, this is set to True and nothing in
    ''' this class sets it back. Later encerrante discontinuities on the same instance therefore
    ''' skip the device block call, although they still throw.
    ''' </summary>
    Private IcBicoJaFoiBloqueado As Boolean = False

    ''' <summary>
    ''' Created on demand by _cartaoRfid. Some methods read it directly, which relies on _cartaoRfid
    ''' having run first in the same call.
    ''' </summary>
    Private _cartaoRfidBO As CartaoRfIdBO
    ''' <summary>
    ''' Created on demand by _bico. FazerTarefas and others also use the field directly, which works
    ''' only because _bico() was called just before. Each reuse starts with Limpar so no keys or
    ''' values carry over from the previous nozzle.
    ''' </summary>
    Private _BicoBO As BicoBO

    Public Sub New()
        ' Construction without a module is refused, so every usable instance gets its BancoDeDados
        ' from one of the two constructors below.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AutomacaoBombaBP sem informar o módulo do Sistema")
    End Sub


    ''' <summary>
    ''' Builds a BancoDeDados for the given module, passing an empty second argument in every case.
    ''' A module value not listed in the Select leaves _BDados as Nothing, and any later method that
    ''' touches BDados then fails.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ValorPosSitef
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPosSitef, "")
            Case Comum.Enumerador.ModuloSistema.Super
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Super, "")
            Case Comum.Enumerador.ModuloSistema.Componente '09/08/2011
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Componente, "")
            Case Comum.Enumerador.ModuloSistema.WSValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WSValor, "")
            Case Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.GAB
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GAB, "")
            Case Comum.Enumerador.ModuloSistema.GestaoFinanceira
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestaoFinanceira, "")
            Case Comum.Enumerador.ModuloSistema.ContaCaixaIntegrada
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContaCaixaIntegrada, "")
            Case Comum.Enumerador.ModuloSistema.ProntoAtendimento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ProntoAtendimento, "")
            Case Comum.Enumerador.ModuloSistema.Beerimport
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Beerimport, "")
            Case Comum.Enumerador.ModuloSistema.Startpeople
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Startpeople, "")
            Case Comum.Enumerador.ModuloSistema.Especial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Especial, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    '15/01/2014
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Adopts a handle that already exists instead of creating one, so a BP built by another BP
        ' works on the same connection and transaction. The private factory methods below build
        ' sibling BPs the same way, passing this instance's BDados.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Returns every automation row the DAL matches, or an empty list when there are none. It opens
    ''' the connection itself and closes it in Finally, so it must not be called from code that
    ''' relies on an open connection or an ambient transaction staying open; use _consultar there.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAutomacaoBomba As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of AutomacaoBombaBO)
        Dim AutomacaoBombaDAL As IAutomacaoBombaDAL = FabricaDeDados.FabricarAutomacaoBombaDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim colAutomacaoBombaBO As New List(Of AutomacaoBombaBO)


        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto using BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Omitted keys reach the DAL as zero. How zero filters is decided by the DAL, not
            ' here.
            dr = AutomacaoBombaDAL._consultar(BDados, CdAutomacaoBomba, CdPessoaUsuaria)

            While dr.Read()
                ' Each row gets its own BO bound to the same BDados, so later _alterar or _salvar
                ' calls on the returned objects use this instance's handle.
                Dim AutomacaoBombaBO As New AutomacaoBombaBO(BDados)

                With AutomacaoBombaBO
                    ' Each column is copied only when it is not DBNull. Otherwise the property
                    ' gets Nothing, which for Integer and Boolean properties is 0 and False. A
                    ' NULL Cd_AutomacaoBomba therefore reads back as 0.
                    If dr("Cd_AutomacaoBomba") IsNot DBNull.Value Then
                        .CdAutomacaoBomba = CType(dr("Cd_AutomacaoBomba"), Integer)
                    Else
                        .CdAutomacaoBomba = Nothing
                    End If
                    If dr("Cd_ModeloAutomacaoBombas") IsNot DBNull.Value Then
                        .CdModeloAutomacaoBombas = CType(dr("Cd_ModeloAutomacaoBombas"), Integer)
                    Else
                        .CdModeloAutomacaoBombas = Nothing
                    End If
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If dr("Dt_UltimoVerificacaoSemAbastecimento") IsNot DBNull.Value Then
                        ' A NULL date becomes Nothing, which in VB is the Date minimum value, not
                        ' a null.
                        .DtUltimoVerificacaoSemAbastecimento = CType(dr("Dt_UltimoVerificacaoSemAbastecimento"), Date)
                    Else
                        .DtUltimoVerificacaoSemAbastecimento = Nothing
                    End If
                    If dr("Ic_BloquearBicoQuandoFecharCaixa") IsNot DBNull.Value Then
                        .IcBloquearBicoQuandoFecharCaixa = CType(dr("Ic_BloquearBicoQuandoFecharCaixa"), Boolean)
                    Else
                        .IcBloquearBicoQuandoFecharCaixa = Nothing
                    End If
                    If dr("Ic_ConfirmarPrecoNaAlteracao") IsNot DBNull.Value Then
                        .IcConfirmarPrecoNaAlteracao = CType(dr("Ic_ConfirmarPrecoNaAlteracao"), Boolean)
                    Else
                        .IcConfirmarPrecoNaAlteracao = Nothing
                    End If
                    If dr("Ic_GerarAbastecimentoDasDiferencasDeEncerrante") IsNot DBNull.Value Then
                        .IcGerarAbastecimentoDasDiferencasDeEncerrante = CType(dr("Ic_GerarAbastecimentoDasDiferencasDeEncerrante"), Boolean)
                    Else
                        .IcGerarAbastecimentoDasDiferencasDeEncerrante = Nothing
                    End If
                    If dr("Ic_GerarErroNasDiferencasNegativasDeEncerrante") IsNot DBNull.Value Then
                        .IcGerarErroNasDiferencasNegativasDeEncerrante = CType(dr("Ic_GerarErroNasDiferencasNegativasDeEncerrante"), Boolean)
                    Else
                        .IcGerarErroNasDiferencasNegativasDeEncerrante = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("Ic_VerificarGabAntesFecharCaixa") IsNot DBNull.Value Then
                        .IcVerificarGabAntesFecharCaixa = CType(dr("Ic_VerificarGabAntesFecharCaixa"), Boolean)
                    Else
                        .IcVerificarGabAntesFecharCaixa = Nothing
                    End If
                    If dr("Nm_ComputadorAutomacao") IsNot DBNull.Value Then
                        .NmComputadorAutomacao = CType(dr("Nm_ComputadorAutomacao"), String)
                    Else
                        ' Text columns fall back to String.Empty rather than Nothing, so callers
                        ' such as the computer-name check in ObterAbastecimento can compare
                        ' against String.Empty safely.
                        .NmComputadorAutomacao = String.Empty
                    End If
                    If dr("No_CompativelPreset") IsNot DBNull.Value Then
                        .NoCompativelPreset = CType(dr("No_CompativelPreset"), Integer)
                    Else
                        .NoCompativelPreset = Nothing
                    End If
                    If dr("No_ContadorAutomacaoBombas") IsNot DBNull.Value Then
                        .NoContadorAutomacaoBombas = CType(dr("No_ContadorAutomacaoBombas"), Integer)
                    Else
                        .NoContadorAutomacaoBombas = Nothing
                    End If
                    If dr("No_IP") IsNot DBNull.Value Then
                        .NoIP = CType(dr("No_IP"), String)
                    Else
                        .NoIP = String.Empty
                    End If
                    If dr("No_ModoEncontrarQuantidade") IsNot DBNull.Value Then
                        .NoModoEncontrarQuantidade = CType(dr("No_ModoEncontrarQuantidade"), Integer)
                    Else
                        .NoModoEncontrarQuantidade = Nothing
                    End If
                    If dr("No_PortaAutomacao") IsNot DBNull.Value Then
                        .NoPortaAutomacao = CType(dr("No_PortaAutomacao"), Integer)
                    Else
                        .NoPortaAutomacao = Nothing
                    End If
                    If dr("Qt_AbastecimentosPerdidos") IsNot DBNull.Value Then
                        .QtAbastecimentosPerdidos = CType(dr("Qt_AbastecimentosPerdidos"), Integer)
                    Else
                        .QtAbastecimentosPerdidos = Nothing
                    End If
                    If dr("Qt_TempoVerificarAbastecimentosPerdidos") IsNot DBNull.Value Then
                        .QtTempoVerificarAbastecimentosPerdidos = CType(dr("Qt_TempoVerificarAbastecimentosPerdidos"), Integer)
                    Else
                        .QtTempoVerificarAbastecimentosPerdidos = Nothing
                    End If

                    If dr("Ic_ExcluirCartaoFechamentoCaixa") IsNot DBNull.Value Then
                        .IcExcluirCartaoFechamentoCaixa = CType(dr("Ic_ExcluirCartaoFechamentoCaixa"), Boolean)
                    Else
                        .IcExcluirCartaoFechamentoCaixa = Nothing
                    End If

                    If dr("No_Porta") IsNot DBNull.Value Then
                        .NoPorta = CType(dr("No_Porta"), Integer)
                    Else
                        .NoPorta = Nothing
                    End If

                    ' No_CheckSum is the one numeric column whose NULL fallback is written as an
                    ' explicit 0. The result is the same as Nothing for an Integer.
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                colAutomacaoBombaBO.Add(AutomacaoBombaBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed first and the reader after it. The reader can still be
            ' Nothing here when the DAL call or the permission check threw.
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return colAutomacaoBombaBO
    End Function

    ''' <summary>
    ''' Loads a single automation row by code or by user company. It returns Nothing when the DAL
    ''' yields no row, and only the first row is read when it yields several.
    ''' </summary>
    Public Function Obter(ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Integer) As AutomacaoBombaBO
        ' At least one key must be non-zero. Both zero is rejected before any connection is
        ' opened.
        If CdAutomacaoBomba = 0 AndAlso CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da AutomacaoBomba, não foi informado o código para pesquisa")
        End If
        Dim AutomacaoBombaDAL As IAutomacaoBombaDAL = FabricaDeDados.FabricarAutomacaoBombaDAL()
        Dim dr As System.Data.Common.DbDataReader
        Dim AutomacaoBombaBO As AutomacaoBombaBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader is assigned only on this line, so an exception thrown earlier reaches
            ' Finally with dr unset. The IsNot Nothing test there covers that case.
            dr = AutomacaoBombaDAL._obter(BDados, CdAutomacaoBomba, CdPessoaUsuaria)
            If dr.Read() Then
                AutomacaoBombaBO = New AutomacaoBombaBO(BDados)
                With AutomacaoBombaBO
                    If dr("Cd_AutomacaoBomba") IsNot DBNull.Value Then
                        .CdAutomacaoBomba = CType(dr("Cd_AutomacaoBomba"), Integer)
                    Else
                        .CdAutomacaoBomba = Nothing
                    End If
                    If dr("Cd_ModeloAutomacaoBombas") IsNot DBNull.Value Then
                        .CdModeloAutomacaoBombas = CType(dr("Cd_ModeloAutomacaoBombas"), Integer)
                    Else
                        .CdModeloAutomacaoBombas = Nothing
                    End If
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If dr("Dt_UltimoVerificacaoSemAbastecimento") IsNot DBNull.Value Then
                        .DtUltimoVerificacaoSemAbastecimento = CType(dr("Dt_UltimoVerificacaoSemAbastecimento"), Date)
                    Else
                        .DtUltimoVerificacaoSemAbastecimento = Nothing
                    End If
                    If dr("Ic_BloquearBicoQuandoFecharCaixa") IsNot DBNull.Value Then
                        .IcBloquearBicoQuandoFecharCaixa = CType(dr("Ic_BloquearBicoQuandoFecharCaixa"), Boolean)
                    Else
                        .IcBloquearBicoQuandoFecharCaixa = Nothing
                    End If
                    If dr("Ic_ConfirmarPrecoNaAlteracao") IsNot DBNull.Value Then
                        .IcConfirmarPrecoNaAlteracao = CType(dr("Ic_ConfirmarPrecoNaAlteracao"), Boolean)
                    Else
                        .IcConfirmarPrecoNaAlteracao = Nothing
                    End If
                    If dr("Ic_GerarAbastecimentoDasDiferencasDeEncerrante") IsNot DBNull.Value Then
                        .IcGerarAbastecimentoDasDiferencasDeEncerrante = CType(dr("Ic_GerarAbastecimentoDasDiferencasDeEncerrante"), Boolean)
                    Else
                        .IcGerarAbastecimentoDasDiferencasDeEncerrante = Nothing
                    End If
                    If dr("Ic_GerarErroNasDiferencasNegativasDeEncerrante") IsNot DBNull.Value Then
                        .IcGerarErroNasDiferencasNegativasDeEncerrante = CType(dr("Ic_GerarErroNasDiferencasNegativasDeEncerrante"), Boolean)
                    Else
                        .IcGerarErroNasDiferencasNegativasDeEncerrante = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("Ic_VerificarGabAntesFecharCaixa") IsNot DBNull.Value Then
                        .IcVerificarGabAntesFecharCaixa = CType(dr("Ic_VerificarGabAntesFecharCaixa"), Boolean)
                    Else
                        .IcVerificarGabAntesFecharCaixa = Nothing
                    End If
                    If dr("Nm_ComputadorAutomacao") IsNot DBNull.Value Then
                        .NmComputadorAutomacao = CType(dr("Nm_ComputadorAutomacao"), String)
                    Else
                        .NmComputadorAutomacao = String.Empty
                    End If
                    If dr("No_CompativelPreset") IsNot DBNull.Value Then
                        .NoCompativelPreset = CType(dr("No_CompativelPreset"), Integer)
                    Else
                        .NoCompativelPreset = Nothing
                    End If
                    If dr("No_ContadorAutomacaoBombas") IsNot DBNull.Value Then
                        .NoContadorAutomacaoBombas = CType(dr("No_ContadorAutomacaoBombas"), Integer)
                    Else
                        .NoContadorAutomacaoBombas = Nothing
                    End If
                    If dr("No_IP") IsNot DBNull.Value Then
                        .NoIP = CType(dr("No_IP"), String)
                    Else
                        .NoIP = String.Empty
                    End If
                    If dr("No_ModoEncontrarQuantidade") IsNot DBNull.Value Then
                        .NoModoEncontrarQuantidade = CType(dr("No_ModoEncontrarQuantidade"), Integer)
                    Else
                        .NoModoEncontrarQuantidade = Nothing
                    End If
                    If dr("No_PortaAutomacao") IsNot DBNull.Value Then
                        .NoPortaAutomacao = CType(dr("No_PortaAutomacao"), Integer)
                    Else
                        .NoPortaAutomacao = Nothing
                    End If
                    If dr("Qt_AbastecimentosPerdidos") IsNot DBNull.Value Then
                        .QtAbastecimentosPerdidos = CType(dr("Qt_AbastecimentosPerdidos"), Integer)
                    Else
                        .QtAbastecimentosPerdidos = Nothing
                    End If
                    If dr("Qt_TempoVerificarAbastecimentosPerdidos") IsNot DBNull.Value Then
                        .QtTempoVerificarAbastecimentosPerdidos = CType(dr("Qt_TempoVerificarAbastecimentosPerdidos"), Integer)
                    Else
                        .QtTempoVerificarAbastecimentosPerdidos = Nothing
                    End If

                    If dr("Ic_ExcluirCartaoFechamentoCaixa") IsNot DBNull.Value Then
                        .IcExcluirCartaoFechamentoCaixa = CType(dr("Ic_ExcluirCartaoFechamentoCaixa"), Boolean)
                    Else
                        .IcExcluirCartaoFechamentoCaixa = Nothing
                    End If

                    If dr("No_Porta") IsNot DBNull.Value Then
                        .NoPorta = CType(dr("No_Porta"), Integer)
                    Else
                        .NoPorta = Nothing
                    End If

                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return AutomacaoBombaBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. It is for callers
    ''' that already hold BDados open or run inside a TransactionScope, such as
    ''' _IncluirTarefaIdentificacaoRFIDAutomacao. The reader is still closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAutomacaoBomba As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of AutomacaoBombaBO)
        Dim AutomacaoBombaDAL As IAutomacaoBombaDAL = FabricaDeDados.FabricarAutomacaoBombaDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim colAutomacaoBombaBO As New List(Of AutomacaoBombaBO)


        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = AutomacaoBombaDAL._consultar(BDados, CdAutomacaoBomba, CdPessoaUsuaria)

            While dr.Read()
                Dim AutomacaoBombaBO As New AutomacaoBombaBO(BDados)

                With AutomacaoBombaBO
                    If dr("Cd_AutomacaoBomba") IsNot DBNull.Value Then
                        .CdAutomacaoBomba = CType(dr("Cd_AutomacaoBomba"), Integer)
                    Else
                        .CdAutomacaoBomba = Nothing
                    End If
                    If dr("Cd_ModeloAutomacaoBombas") IsNot DBNull.Value Then
                        .CdModeloAutomacaoBombas = CType(dr("Cd_ModeloAutomacaoBombas"), Integer)
                    Else
                        .CdModeloAutomacaoBombas = Nothing
                    End If
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If dr("Dt_UltimoVerificacaoSemAbastecimento") IsNot DBNull.Value Then
                        .DtUltimoVerificacaoSemAbastecimento = CType(dr("Dt_UltimoVerificacaoSemAbastecimento"), Date)
                    Else
                        .DtUltimoVerificacaoSemAbastecimento = Nothing
                    End If
                    If dr("Ic_BloquearBicoQuandoFecharCaixa") IsNot DBNull.Value Then
                        .IcBloquearBicoQuandoFecharCaixa = CType(dr("Ic_BloquearBicoQuandoFecharCaixa"), Boolean)
                    Else
                        .IcBloquearBicoQuandoFecharCaixa = Nothing
                    End If
                    If dr("Ic_ConfirmarPrecoNaAlteracao") IsNot DBNull.Value Then
                        .IcConfirmarPrecoNaAlteracao = CType(dr("Ic_ConfirmarPrecoNaAlteracao"), Boolean)
                    Else
                        .IcConfirmarPrecoNaAlteracao = Nothing
                    End If
                    If dr("Ic_GerarAbastecimentoDasDiferencasDeEncerrante") IsNot DBNull.Value Then
                        .IcGerarAbastecimentoDasDiferencasDeEncerrante = CType(dr("Ic_GerarAbastecimentoDasDiferencasDeEncerrante"), Boolean)
                    Else
                        .IcGerarAbastecimentoDasDiferencasDeEncerrante = Nothing
                    End If
                    If dr("Ic_GerarErroNasDiferencasNegativasDeEncerrante") IsNot DBNull.Value Then
                        .IcGerarErroNasDiferencasNegativasDeEncerrante = CType(dr("Ic_GerarErroNasDiferencasNegativasDeEncerrante"), Boolean)
                    Else
                        .IcGerarErroNasDiferencasNegativasDeEncerrante = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("Ic_VerificarGabAntesFecharCaixa") IsNot DBNull.Value Then
                        .IcVerificarGabAntesFecharCaixa = CType(dr("Ic_VerificarGabAntesFecharCaixa"), Boolean)
                    Else
                        .IcVerificarGabAntesFecharCaixa = Nothing
                    End If
                    If dr("Nm_ComputadorAutomacao") IsNot DBNull.Value Then
                        .NmComputadorAutomacao = CType(dr("Nm_ComputadorAutomacao"), String)
                    Else
                        .NmComputadorAutomacao = String.Empty
                    End If
                    If dr("No_CompativelPreset") IsNot DBNull.Value Then
                        .NoCompativelPreset = CType(dr("No_CompativelPreset"), Integer)
                    Else
                        .NoCompativelPreset = Nothing
                    End If
                    If dr("No_ContadorAutomacaoBombas") IsNot DBNull.Value Then
                        .NoContadorAutomacaoBombas = CType(dr("No_ContadorAutomacaoBombas"), Integer)
                    Else
                        .NoContadorAutomacaoBombas = Nothing
                    End If
                    If dr("No_IP") IsNot DBNull.Value Then
                        .NoIP = CType(dr("No_IP"), String)
                    Else
                        .NoIP = String.Empty
                    End If
                    If dr("No_ModoEncontrarQuantidade") IsNot DBNull.Value Then
                        .NoModoEncontrarQuantidade = CType(dr("No_ModoEncontrarQuantidade"), Integer)
                    Else
                        .NoModoEncontrarQuantidade = Nothing
                    End If
                    If dr("No_PortaAutomacao") IsNot DBNull.Value Then
                        .NoPortaAutomacao = CType(dr("No_PortaAutomacao"), Integer)
                    Else
                        .NoPortaAutomacao = Nothing
                    End If
                    If dr("Qt_AbastecimentosPerdidos") IsNot DBNull.Value Then
                        .QtAbastecimentosPerdidos = CType(dr("Qt_AbastecimentosPerdidos"), Integer)
                    Else
                        .QtAbastecimentosPerdidos = Nothing
                    End If
                    If dr("Qt_TempoVerificarAbastecimentosPerdidos") IsNot DBNull.Value Then
                        .QtTempoVerificarAbastecimentosPerdidos = CType(dr("Qt_TempoVerificarAbastecimentosPerdidos"), Integer)
                    Else
                        .QtTempoVerificarAbastecimentosPerdidos = Nothing
                    End If

                    If dr("Ic_ExcluirCartaoFechamentoCaixa") IsNot DBNull.Value Then
                        .IcExcluirCartaoFechamentoCaixa = CType(dr("Ic_ExcluirCartaoFechamentoCaixa"), Boolean)
                    Else
                        .IcExcluirCartaoFechamentoCaixa = Nothing
                    End If


                    If dr("No_Porta") IsNot DBNull.Value Then
                        .NoPorta = CType(dr("No_Porta"), Integer)
                    Else
                        .NoPorta = Nothing
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                colAutomacaoBombaBO.Add(AutomacaoBombaBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released here. The connection stays open for the caller that
            ' opened it.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return colAutomacaoBombaBO
    End Function

    ''' <summary>
    ''' Connection-neutral twin of Obter. It has the same both-keys-zero rejection and the same
    ''' Nothing result when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Integer) As AutomacaoBombaBO
        If CdAutomacaoBomba = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da AutomacaoBomba, não foi informado o código para pesquisa")
        End If
        Dim AutomacaoBombaDAL As IAutomacaoBombaDAL = FabricaDeDados.FabricarAutomacaoBombaDAL()
        Dim dr As System.Data.Common.DbDataReader
        Dim AutomacaoBombaBO As AutomacaoBombaBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = AutomacaoBombaDAL._obter(BDados, CdAutomacaoBomba, CdPessoaUsuaria)
            If dr.Read() Then
                AutomacaoBombaBO = New AutomacaoBombaBO(BDados)
                With AutomacaoBombaBO
                    If dr("Cd_AutomacaoBomba") IsNot DBNull.Value Then
                        .CdAutomacaoBomba = CType(dr("Cd_AutomacaoBomba"), Integer)
                    Else
                        .CdAutomacaoBomba = Nothing
                    End If
                    If dr("Cd_ModeloAutomacaoBombas") IsNot DBNull.Value Then
                        .CdModeloAutomacaoBombas = CType(dr("Cd_ModeloAutomacaoBombas"), Integer)
                    Else
                        .CdModeloAutomacaoBombas = Nothing
                    End If
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If dr("Dt_UltimoVerificacaoSemAbastecimento") IsNot DBNull.Value Then
                        .DtUltimoVerificacaoSemAbastecimento = CType(dr("Dt_UltimoVerificacaoSemAbastecimento"), Date)
                    Else
                        .DtUltimoVerificacaoSemAbastecimento = Nothing
                    End If
                    If dr("Ic_BloquearBicoQuandoFecharCaixa") IsNot DBNull.Value Then
                        .IcBloquearBicoQuandoFecharCaixa = CType(dr("Ic_BloquearBicoQuandoFecharCaixa"), Boolean)
                    Else
                        .IcBloquearBicoQuandoFecharCaixa = Nothing
                    End If
                    If dr("Ic_ConfirmarPrecoNaAlteracao") IsNot DBNull.Value Then
                        .IcConfirmarPrecoNaAlteracao = CType(dr("Ic_ConfirmarPrecoNaAlteracao"), Boolean)
                    Else
                        .IcConfirmarPrecoNaAlteracao = Nothing
                    End If
                    If dr("Ic_GerarAbastecimentoDasDiferencasDeEncerrante") IsNot DBNull.Value Then
                        .IcGerarAbastecimentoDasDiferencasDeEncerrante = CType(dr("Ic_GerarAbastecimentoDasDiferencasDeEncerrante"), Boolean)
                    Else
                        .IcGerarAbastecimentoDasDiferencasDeEncerrante = Nothing
                    End If
                    If dr("Ic_GerarErroNasDiferencasNegativasDeEncerrante") IsNot DBNull.Value Then
                        .IcGerarErroNasDiferencasNegativasDeEncerrante = CType(dr("Ic_GerarErroNasDiferencasNegativasDeEncerrante"), Boolean)
                    Else
                        .IcGerarErroNasDiferencasNegativasDeEncerrante = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("Ic_VerificarGabAntesFecharCaixa") IsNot DBNull.Value Then
                        .IcVerificarGabAntesFecharCaixa = CType(dr("Ic_VerificarGabAntesFecharCaixa"), Boolean)
                    Else
                        .IcVerificarGabAntesFecharCaixa = Nothing
                    End If
                    If dr("Nm_ComputadorAutomacao") IsNot DBNull.Value Then
                        .NmComputadorAutomacao = CType(dr("Nm_ComputadorAutomacao"), String)
                    Else
                        .NmComputadorAutomacao = String.Empty
                    End If
                    If dr("No_CompativelPreset") IsNot DBNull.Value Then
                        .NoCompativelPreset = CType(dr("No_CompativelPreset"), Integer)
                    Else
                        .NoCompativelPreset = Nothing
                    End If
                    If dr("No_ContadorAutomacaoBombas") IsNot DBNull.Value Then
                        .NoContadorAutomacaoBombas = CType(dr("No_ContadorAutomacaoBombas"), Integer)
                    Else
                        .NoContadorAutomacaoBombas = Nothing
                    End If
                    If dr("No_IP") IsNot DBNull.Value Then
                        .NoIP = CType(dr("No_IP"), String)
                    Else
                        .NoIP = String.Empty
                    End If
                    If dr("No_ModoEncontrarQuantidade") IsNot DBNull.Value Then
                        .NoModoEncontrarQuantidade = CType(dr("No_ModoEncontrarQuantidade"), Integer)
                    Else
                        .NoModoEncontrarQuantidade = Nothing
                    End If
                    If dr("No_PortaAutomacao") IsNot DBNull.Value Then
                        .NoPortaAutomacao = CType(dr("No_PortaAutomacao"), Integer)
                    Else
                        .NoPortaAutomacao = Nothing
                    End If
                    If dr("Qt_AbastecimentosPerdidos") IsNot DBNull.Value Then
                        .QtAbastecimentosPerdidos = CType(dr("Qt_AbastecimentosPerdidos"), Integer)
                    Else
                        .QtAbastecimentosPerdidos = Nothing
                    End If
                    If dr("Qt_TempoVerificarAbastecimentosPerdidos") IsNot DBNull.Value Then
                        .QtTempoVerificarAbastecimentosPerdidos = CType(dr("Qt_TempoVerificarAbastecimentosPerdidos"), Integer)
                    Else
                        .QtTempoVerificarAbastecimentosPerdidos = Nothing
                    End If

                    If dr("Ic_ExcluirCartaoFechamentoCaixa") IsNot DBNull.Value Then
                        .IcExcluirCartaoFechamentoCaixa = CType(dr("Ic_ExcluirCartaoFechamentoCaixa"), Boolean)
                    Else
                        .IcExcluirCartaoFechamentoCaixa = Nothing
                    End If


                    If dr("No_Porta") IsNot DBNull.Value Then
                        .NoPorta = CType(dr("No_Porta"), Integer)
                    Else
                        .NoPorta = Nothing
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return AutomacaoBombaBO
    End Function

    ''' <summary>
    ''' Saves a batch of automation records atomically. Only items whose FoiAtualizado is True are
    ''' written, so unchanged items cost nothing, and an empty list commits an empty scope.
    ''' </summary>
    Public Sub Salvar(ByRef AutomacaoBombaBO As List(Of AutomacaoBombaBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            '10/11/2017
            BDados.FecharConexao()
            ' The connection used for the permission check is closed just before this point and
            ' reopened inside the scope, so the writes run on a connection opened after the scope
            ' exists. If any _salvar throws, Complete is never reached and disposing the scope
            ' rolls every write back.
            Using ts As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each Item In AutomacaoBombaBO
                    If Item.FoiAtualizado Then
                        ' Each item is rebound to this instance's handle before saving, so items
                        ' loaded through another BP still write through the connection reopened
                        ' inside the scope.
                        Item.DefinirBDados(BDados)
                        Item._salvar()
                    End If
                Next

                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record form of the batch Salvar. The permission check comes first, then the close,
    ''' then the reopen inside a RequiresNew scope, so the write commits only when ts.Complete runs.
    ''' </summary>
    Public Sub Salvar(ByRef AutomacaoBombaBO As AutomacaoBombaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            '10/11/2017
            BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                AutomacaoBombaBO.DefinirBDados(BDados)
                AutomacaoBombaBO._salvar()

                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a blank BO bound to BDados for the caller to fill. Nothing is written. The
    ''' connection is closed again before the caller receives the object.
    ''' </summary>
    Public Function Novo() As AutomacaoBombaBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New AutomacaoBombaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever AutomacaoBombaBO._incluir returns after binding the BO to this handle.
    ''' Unlike Salvar and Excluir it runs without its own TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef AutomacaoBomba As AutomacaoBombaBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            AutomacaoBomba.DefinirBDados(BDados)
            Return AutomacaoBomba._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates the record directly on the open connection, with no TransactionScope, so a failure
    ''' partway through is not rolled back here.
    ''' </summary>
    Public Sub Alterar(ByRef AutomacaoBomba As AutomacaoBombaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            AutomacaoBomba.DefinirBDados(BDados)
            AutomacaoBomba._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes all listed records inside one RequiresNew scope. If one _excluir throws, the
    ''' deletions already made in the loop are rolled back with it.
    ''' </summary>
    Public Sub Excluir(ByRef AutomacaoBombaBO As List(Of AutomacaoBombaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            '10/11/2017
            BDados.FecharConexao()
            ' Same close-and-reopen order as Salvar, so the deletions run on a connection opened
            ' inside the scope.
            Using ts As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Item In AutomacaoBombaBO
                    Item.DefinirBDados(BDados)
                    Item._excluir()
                Next
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record delete with the same permission check, close and reopen, and RequiresNew scope
    ''' as the batch form.
    ''' </summary>
    Public Sub Excluir(ByRef AutomacaoBombaBO As AutomacaoBombaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            '10/11/2017
            BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                AutomacaoBombaBO.DefinirBDados(BDados)
                AutomacaoBombaBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Main progress channel of this class. RaiseEvent calls its handlers synchronously on the
    ''' calling thread, so a slow handler delays the device work that follows each message.
    ''' </summary>
    Public Event Andamento(ByVal DsAndamento As String)
    Structure ResultadoAtualizarStatusBico
        Dim DeEnderecoLogicoBico As String
        Dim DeStatus As String
    End Structure

#Region "Metodos Privados"

    '05/10/2016
    Private Function _cartaoRfid() As CartaoRfIdBO
        ' Created once per BP instance and reused. Callers reset it with Limpar and set keys
        ' before each _consultar, because values from the previous card stay on the object
        ' otherwise.
        If IsNothing(_cartaoRfidBO) Then
            _cartaoRfidBO = New CartaoRfIdBO(BDados)
        End If
        Return _cartaoRfidBO
    End Function

    Private Function _bico() As BicoBO
        ' Same lazy single instance as _cartaoRfid, bound to BDados at creation. Callers also call
        ' DefinirBDados before use, which keeps it on the current handle.
        If IsNothing(_BicoBO) Then
            _BicoBO = New BicoBO(BDados)
        End If
        Return _BicoBO
    End Function

    Private Function _caixa() As CaixaBO
        ' Unlike the nozzle and card helpers, a new CaixaBO is built on every call, so no state
        ' carries between caixa checks.
        Return New CaixaBO(BDados)
    End Function

    Private Function _empresaUsuariaBP() As EmpresaUsuariaBP
        ' Each factory below builds a fresh sibling BP on this instance's BDados and user, so the
        ' sibling works inside the connection or transaction already opened here.
        Return New EmpresaUsuariaBP(BDados, usuarioVO)
    End Function
    Private Function _cartaoRfIdBP() As CartaoRfIdBP
        Return New CartaoRfIdBP(BDados, usuarioVO)
    End Function
    Private Function _mensagemModuloSistemaBP() As MensagemModuloSistemaBP
        Return New MensagemModuloSistemaBP(BDados, usuarioVO)
    End Function
    Private Function _bicoBP() As BicoBP
        Return New BicoBP(BDados, usuarioVO)
    End Function
    Private Function _caixaBP() As CaixaBP
        Return New CaixaBP(BDados, usuarioVO)
    End Function
    Private Function _produtoBP() As ProdutoBP
        Return New ProdutoBP(BDados, usuarioVO)
    End Function

    '27/06/2024
    Public Function _TarefaIdentificacaoRFIDAutomacaoBP() As TarefaIdentificacaoRFIDAutomacaoBP
        ' Public variants of the same factory pattern. They are used by
        ' VerificaSeExisteIdentificacaoRFIDParaCadastrarNaAutomacao and by the task-queue helpers.
        Return New TarefaIdentificacaoRFIDAutomacaoBP(BDados, usuarioVO)
    End Function

    Public Function _mapeamentoIdentificacaoRFIDAutomacaoBP() As MapeamentoIdentificacaoRFIDAutomacaoBP
        Return New MapeamentoIdentificacaoRFIDAutomacaoBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Loads the user through Contexto with BDados, which is why every public caller opens the
    ''' connection first. It returns True for Consultar, Incluir, Alterar, Excluir and Impremir, and
    ''' any other method name throws ErroGenericoException naming that method.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim ret As Boolean = False
        Dim usuarioBo As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                ret = True
            Case "Incluir"
                ret = True
            Case "Alterar"
                ret = True
            Case "Excluir"
                ret = True
            Case "Impremir"
                ret = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return ret
    End Function

#End Region

    ''' <summary>
    ''' Reads the next filling from the device, fills it from the nozzle settings, validates the
    ''' encerrante sequence, computer name and caixa, and stores it together with the updated nozzle
    ''' and counter in one transaction. A reading whose closing encerrante matches the previous one
    ''' is not stored; the method advances the counter and calls itself for the next reading. It
    ''' returns Nothing when the device has nothing to deliver.
    ''' </summary>
    Public Function ObterAbastecimento(ByVal CdPessoaUsuaria As Integer, ByRef AutomacaoBombaBO As AutomacaoBombaBO) As AbastecimentoBO
        Dim ContadrAutomacaoBombasAnterior As Integer
        Try
            BDados.AbrirConexao()
            ' Saved so the Catch block can put the in-memory counter back when any step below
            ' throws. The caller's AutomacaoBombaBO is passed ByRef and would otherwise keep a
            ' count for a filling that was never stored.
            ContadrAutomacaoBombasAnterior = AutomacaoBombaBO.NoContadorAutomacaoBombas

            ' The device read happens first. When it yields Nothing, the whole block below is
            ' skipped and Nothing is returned with no database writes.
            Dim Abastecimento As AbastecimentoBO = AutomacaoBombaBO._obterAbastecimento(BDados, CdPessoaUsuaria, usuarioVO)
            If Not IsNothing(Abastecimento) Then

                ' Reloads the cached nozzle for the nozzle reported by the device. Every _bico()
                ' reference below depends on this load.
                With _bico()
                    .Limpar()
                    .DefinirBDados(BDados)
                    .CdPessoaUsuaria = Abastecimento.CdPessoaUsuaria
                    .CdBico = Abastecimento.CdBico
                    .DefinirBDados(BDados)
                    ._consultar()
                End With

                With Abastecimento
                    ' A nozzle with NoTipoControleResponsabilidade 1 always gets IcBaixaAutomatica
                    ' False on the filling. Any other type copies the nozzle's own
                    ' IcBaixaAutomatica.
                    If _bico().NoTipoControleResponsabilidade = 1 Then 'Se o Bico não é controlado por responsabilidade sempre baixar de forma automatica
                        .IcBaixaAutomatica = False
                    Else
                        .IcBaixaAutomatica = _bico().IcBaixaAutomatica
                    End If
                End With

                With Abastecimento
                    ' A closing encerrante below the filling's litres counts as one more device
                    ' restart on the nozzle. For example, closing 12.0 with 40.0 litres raises
                    ' QtReinicioAutomacao from 0 to 1, and the offset added to the encerrante
                    ' below uses the new value.
                    If .NoEncerranteFechamento < .QtLitros Then
                        _bico().QtReinicioAutomacao = _bico().QtReinicioAutomacao + 1
                    End If
                End With
                ' Keeps filling end times strictly increasing per nozzle. If the new DtTermino is
                ' not after the last stored one, it becomes the last one plus one second: last
                ' 10:00:00 and new 09:59:58 give 10:00:01. Both inner branches set the same value.
                Dim DtTermino As Date = _bico().ObterDataDoUltimoAbastecimentoDoBico(BDados, CdPessoaUsuaria, _bico().CdBico)
                If Not (DateDiff(DateInterval.Second, DtTermino, Abastecimento.DtTermino) > 0) Then
                    If DateDiff(DateInterval.Second, Abastecimento.DtTermino, DtTermino) < 3900 Then
                        Abastecimento.DtTermino = DateAdd(DateInterval.Second, 1, DtTermino)
                    Else
                        Abastecimento.DtTermino = DateAdd(DateInterval.Second, 1, DtTermino)
                    End If
                End If


                With Abastecimento
                    .CdVeiculo = _bico().CdVeiculo
                    .NoTipoPagamento = _bico().NoTipoPagamento
                    .NoTipoVencimento = _bico().NoTipoVencimento
                    .NoHodometro = _bico().NoHodometro
                    .CdSisTubulacao = _bico().CdSisTubulacao
                    .CdProduto = _bico().CdProduto
                    .NoBomba = _bico().NoBomba
                    .NoSequenciaDeEncerrante = _bico().NoSequenciaDeEncerrante
                    ' Adds the restart offset to the raw encerrante. With QtReinicioAutomacao 1,
                    ' QtLitrosReinicioAutomacao 1000000 and a device reading of 150.5, the stored
                    ' closing encerrante is 1000150.5.
                    .NoEncerranteFechamento = .NoEncerranteFechamento + (_bico().QtReinicioAutomacao * _bico().QtLitrosReinicioAutomacao)
                    ' The table price comes from the product linked to the nozzle, not from the
                    ' device.
                    .VlUnitTabela = _produtoBP()._obterPrecoDoProdutoDoBico(_bico().CdPessoaUsuaria, _bico().CdBico)
                    ' Records whose TpOrigemRegistro is 4 keep the initial encerrante they arrived
                    ' with. Others with a zero initial encerrante take the closing encerrante of
                    ' the nozzle's previous filling.
                    If .TpOrigemRegistro <> 4 Then
                        If .NoEncerranteInicial = 0 Then
                            .NoEncerranteInicial = Abastecimento._obterEncerranteAbastecimentoAnterior(BDados, .CdPessoaUsuaria, .CdBico)
                        End If
                    End If

                    ' Closing encerrante of the nozzle's previous filling. It serves as the
                    ' baseline for the duplicate test and for the FournecourOPW litre correction.
                    Dim EncerranteInicialBase As Double = Abastecimento._obterEncerranteAbastecimentoAnterior(Abastecimento.BDados, Abastecimento.CdPessoaUsuaria, Abastecimento.CdBico)
                    ' Compared at two decimals, so 1500.004 and 1500.0 count as equal. Such a
                    ' reading adds no volume and is not stored.
                    If (Math.Round(.NoEncerranteFechamento, 2) = Math.Round(EncerranteInicialBase, 2)) Then
                        '06/06/2015
                        AutomacaoBombaBO.NoContadorAutomacaoBombas += 1
                        ' The counter wraps to 0 at a model-specific limit: 1000 for DismacBlue,
                        ' 10000 for OPW, OPWV2, Procomp, ECR and FournecourOPW. For example,
                        ' DismacBlue at 999 goes to 1000 and is then reset to 0. Other models only
                        ' increment.
                        Select Case AutomacaoBombaBO.CdModeloAutomacaoBombas
                            Case Comum.Enumerador.ModeloAutomacaoBombas.DismacBlue
                                If AutomacaoBombaBO.NoContadorAutomacaoBombas = 1000 Then
                                    AutomacaoBombaBO.NoContadorAutomacaoBombas = 0
                                End If
                            Case Comum.Enumerador.ModeloAutomacaoBombas.OPWV2, Comum.Enumerador.ModeloAutomacaoBombas.OPW
                                If AutomacaoBombaBO.NoContadorAutomacaoBombas = 10000 Then
                                    AutomacaoBombaBO.NoContadorAutomacaoBombas = 0
                                End If
                            Case Comum.Enumerador.ModeloAutomacaoBombas.Procomp
                                If AutomacaoBombaBO.NoContadorAutomacaoBombas = 10000 Then
                                    AutomacaoBombaBO.NoContadorAutomacaoBombas = 0
                                End If
                            Case Comum.Enumerador.ModeloAutomacaoBombas.ECR
                                If AutomacaoBombaBO.NoContadorAutomacaoBombas = 10000 Then
                                    AutomacaoBombaBO.NoContadorAutomacaoBombas = 0
                                End If
                            Case Comum.Enumerador.ModeloAutomacaoBombas.FournecourOPW
                                If AutomacaoBombaBO.NoContadorAutomacaoBombas = 10000 Then
                                    AutomacaoBombaBO.NoContadorAutomacaoBombas = 0
                                End If
                        End Select

                        ' The advanced counter is saved before the recursive call, so the next
                        ' read starts from the new position even if that call fails.
                        AutomacaoBombaBO._alterar()

                        ' The device-side counter is advanced only when the filling arrived as
                        ' FoiPedidoOProximo. The method then calls itself to read the next
                        ' filling, which reopens the connection and repeats every check.
                        If Abastecimento.FlTipoPedidoFeitoAutomacao = Enumerador.FlTipoPedidoFeitoAutomacao.FoiPedidoOProximo Then
                            'Vou contabilizar apenas abastecimentos que serão incluido
                            AutomacaoBombaBO._incrementarContadorNaAutomacao()
                        End If

                        'Após incrementar o contador ler o novamente proximo abastecimento
                        Return ObterAbastecimento(CdPessoaUsuaria, AutomacaoBombaBO)

                    End If

                    ' For FournecourOPW, reported litres are cut back to the encerrante difference
                    ' when they exceed it by more than 0.6. For example, 12.0 litres with closing
                    ' 1010.0 and baseline 999.0 give 11.0 litres, and at VlPreco 5.49 a VlTotal of
                    ' 60.39; a gap of 0.5 would keep the reported values.
                    If AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.FournecourOPW Then
                        '26/06/2017
                        If .QtLitros - (.NoEncerranteFechamento - EncerranteInicialBase) > 0.6 Then
                            .QtLitros = .NoEncerranteFechamento - EncerranteInicialBase
                            .VlTotal = Math.Round((.NoEncerranteFechamento - EncerranteInicialBase) * Convert.ToDouble(.VlPreco), 2)
                        End If
                    End If


                    '09/04/2016
                    .TxDescontoAbastecimento = _bico().TxDescontoAbastecimento
                    ' A filling without a caixa gets one according to the automation model. A
                    ' filling that already has a caixa goes to the final Else branch.
                    If Abastecimento.CdCaixa = 0 Then
                        ' For these models a non-empty card identifier chooses the attendant. The
                        ' caixa then comes from the attendant's last caixa or from the nozzle,
                        ' depending on NoTipoControleResponsabilidade.
                        If AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.OPW OrElse AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.ForUse OrElse AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.Procomp OrElse AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.ECR OrElse AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.FournecourOPW Then
                            '28/09/2015
                            If .DsIdentificadorCartao <> "" Then
                                '05/10/2016
                                With _cartaoRfid()
                                    .Limpar()
                                    .DefinirBDados(BDados)
                                    .CdPessoaUsuaria = CdPessoaUsuaria
                                    .DsIdentificadorCartao = Abastecimento.DsIdentificadorCartao
                                    .DefinirBDados(BDados)
                                    ._consultar()
                                End With
                                ' A card that resolves to no attendant (CdFuncionario 0) stops the
                                ' filling with an exception naming the identifier, so no filling
                                ' is stored without an attendant.
                                If _cartaoRfidBO.CdFuncionario <> 0 Then
                                    .CdFuncionarioAbasteceu = _cartaoRfidBO.CdFuncionario
                                Else
                                    Throw New Exception("A identificação :" & Abastecimento.DsIdentificadorCartao & " não esta cadastrado na tabela CartaoRfId do sistema para nenhum funcionário")
                                End If
                                ' Type 2 looks up the attendant's last caixa at the filling's end
                                ' time. Type 1 uses the nozzle's caixa. Either way a zero or
                                ' closed caixa throws.
                                If _bico().NoTipoControleResponsabilidade = 2 Then 'Não controla por responsabilidade então pesquisa se tem caixa aberto e se o bico não esta bloqueado
                                    .CdCaixa = _caixa()._obterUltimoCaixa(BDados, CdPessoaUsuaria, Abastecimento.CdFuncionarioAbasteceu, Abastecimento.DtTermino)
                                    If .CdCaixa = 0 Then
                                        Throw New Exception("O Abastecimento do contador: " & .NoContador.ToString() & " , Bico :" & .CdBico & " , Quantidade: " & .QtLitros & " , Cartão: " & .DsIdentificadorCartao & " , EncerranteFechamento: " & .NoEncerranteFechamento & " não esta com caixa aberto")
                                    End If
                                Else
                                    .CdCaixa = _bico().CdCaixa
                                    If .CdCaixa = 0 OrElse _caixa()._verificaSeCaixaEstaAberto(BDados, CdPessoaUsuaria, .CdCaixa) = 0 Then
                                        Throw New Exception("O Abastecimento do contador: " & .NoContador.ToString() & " , Bico :" & .CdBico & " , Quantidade: " & .QtLitros & " , Cartão: " & .DsIdentificadorCartao & " , EncerranteFechamento: " & .NoEncerranteFechamento & " não esta com caixa aberto")
                                    End If
                                End If
                                ' Fillings from a card of type Afericao are marked as settled, as
                                ' aferição and as automatically settled, in addition to the caixa
                                ' rules above.
                                If _cartaoRfid().NoTipoIdentificacao = Enumerador.NoTipoIdentificacaoRfid.Afericao Then
                                    Abastecimento.IcBaixado = True
                                    Abastecimento.IcAfericao = True
                                    Abastecimento.IcBaixaAutomatica = True
                                End If
                            Else
                                '01/06/2018 
                                .CdFuncionarioAbasteceu = 0
                                ' With no card and type 2 there is no attendant to find a caixa
                                ' for, so the filling is rejected. CdCaixa is set to -1 just
                                ' before the throw.
                                If _bico().NoTipoControleResponsabilidade = 2 Then 'Não controla por responsabilidade então pesquisa se tem caixa aberto e se o bico não esta bloqueado
                                    .CdCaixa = -1
                                    Throw New Exception("O Abastecimento do contador: " & .NoContador.ToString() & " , Bico :" & .CdBico & " , Quantidade: " & .QtLitros & " , Cartão: " & .DsIdentificadorCartao & " , EncerranteFechamento: " & .NoEncerranteFechamento & " não esta com caixa aberto")
                                Else
                                    .CdCaixa = _bico().CdCaixa
                                    If .CdCaixa = 0 OrElse _caixa()._verificaSeCaixaEstaAberto(BDados, CdPessoaUsuaria, .CdCaixa) = 0 Then
                                        Throw New Exception("O Abastecimento do contador: " & .NoContador.ToString() & " , Bico :" & .CdBico & " , Quantidade: " & .QtLitros & " , EncerranteFechamento: " & .NoEncerranteFechamento & " não esta com caixa aberto")
                                    End If
                                End If
                                '30/04/2015
                                .DsIdentificadorCartao = ""
                                '01/06/2018
                                .CdFuncionarioAbasteceu = 0
                            End If
                        ElseIf AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.ForUse Then
                            '04/02/2015
                            If .CdCaixa = 0 OrElse _caixa()._verificaSeCaixaEstaAberto(BDados, CdPessoaUsuaria, .CdCaixa) = 0 Then
                                Throw New Exception("O Abastecimento do contador: " & .NoContador.ToString() & " , Bico :" & .CdBico & " , Quantidade: " & .QtLitros & " , Cartão: " & .DsIdentificadorCartao & " , EncerranteFechamento: " & .NoEncerranteFechamento & " não esta com caixa aberto")
                            End If
                        Else
                            '30/04/2015
                            .CdFuncionarioAbasteceu = 0
                            ' Other models carry no card data into the filling. The identifier,
                            ' its position data and the attendant are cleared, and the nozzle's
                            ' caixa is used and must be open.
                            .DsIdentificadorCartao = ""
                            .DsPosicaoDosDadosDeIdentificacao = ""
                            .CdCaixa = _bico().CdCaixa
                            If .CdCaixa = 0 OrElse _caixa()._verificaSeCaixaEstaAberto(BDados, CdPessoaUsuaria, .CdCaixa) = 0 Then
                                Throw New Exception("O Abastecimento do contador: " & .NoContador.ToString() & " , Bico :" & .CdBico & " , Quantidade: " & .QtLitros & " , EncerranteFechamento: " & .NoEncerranteFechamento & " não esta com caixa aberto")
                            End If
                        End If
                    Else
                        ' A caixa already set by the device is replaced by the nozzle's caixa, and
                        ' that caixa must be non-zero and open, otherwise the filling is rejected.
                        .CdCaixa = _bico().CdCaixa
                        If .CdCaixa = 0 OrElse _caixa()._verificaSeCaixaEstaAberto(BDados, CdPessoaUsuaria, .CdCaixa) = 0 Then
                            Throw New Exception("O Abastecimento do contador: " & .NoContador.ToString() & " , Bico :" & .CdBico & " , Quantidade: " & .QtLitros & " , EncerranteFechamento: " & .NoEncerranteFechamento & " não esta com caixa aberto")
                        End If
                    End If

                    ' When the company's NoRegraEmissaoVendaCaixa is 1, the filling's end date
                    ' must equal the caixa date. A filling ending 23:59 on one day into a caixa
                    ' dated the next day is rejected.
                    If Contexto.EmpresaUsuariaBO.NoRegraEmissaoVendaCaixa = 1 Then
                        Dim DtCaixa As Date = _caixaBP()._ObterDataDoCaixa(.CdPessoaUsuaria, .CdCaixa)
                        If .DtTermino.Date <> DtCaixa.Date Then
                            Throw New Exception("O abastecimento do contador : " & Abastecimento.NoContador.ToString() & " , funcionário : " & Abastecimento.CdFuncionarioAbasteceu.ToString() & _
                                                ", cartão Rfid : " & Abastecimento.DsIdentificadorCartao & " , data : " & .DtTermino.Date.ToString() & _
                                                ", a data do caixa é : " & DtCaixa.Date.ToString() & " , e as mesmas não pode ser diferente para a empresa Usuária : " & .CdPessoaUsuaria.ToString())
                        End If
                    End If
                End With

                'Verificar se tem continuidade encerrante antes de gravar

                If _bico().VerificarBicosComContinuidadeEncerrantesAntesDaInclusao(BDados, CdPessoaUsuaria, Abastecimento.CdBico, Abastecimento.NoSequenciaDeEncerrante) > 0 Then
                    '04/02/2016
                    If (AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.DismacBlue OrElse _
                         AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.OPWV2) OrElse AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.FournecourOPW Then
                        ' Reached when VerificarBicosComContinuidadeEncerrantesAntesDaInclusao
                        ' reports more than zero. For DismacBlue, OPWV2 and FournecourOPW the
                        ' nozzle is blocked once per BP instance, and the outcome is reported
                        ' through Andamento.
                        If IcBicoJaFoiBloqueado = False Then
                            Dim ResultadoBooleanVO As Comum.ResultadoBooleanVO = AutomacaoBombaBO._bloquearBico(_bico())
                            If ResultadoBooleanVO.IcResultado = False Then
                                RaiseEvent Andamento(ResultadoBooleanVO.DsResultadoErro)
                            Else
                                RaiseEvent Andamento("Bico : " & _bico().CdBico.ToString() & " bloqueado com sucesso")
                                IcBicoJaFoiBloqueado = True
                            End If
                        End If
                    Else
                        '10/08/2017
                        If IcBicoJaFoiBloqueado = False Then
                            ' Other models first disable the nozzle's identification sensor and
                            ' then block the nozzle. A failure in either step is reported but does
                            ' not stop the throw below.
                            Dim ResultadoBooleanVO As Comum.ResultadoBooleanVO = AutomacaoBombaBO._desabilitaSensorDeIdentificacao(_bico())
                            If ResultadoBooleanVO.IcResultado = False Then
                                RaiseEvent Andamento(ResultadoBooleanVO.DsResultadoErro)
                            Else
                                RaiseEvent Andamento("Bico : " & _bico().CdBico.ToString() & " com o sensor desabilitado com sucesso")
                            End If
                            '10/04/2018
                            ResultadoBooleanVO = AutomacaoBombaBO._bloquearBico(_bico())
                            If ResultadoBooleanVO.IcResultado = False Then
                                RaiseEvent Andamento(ResultadoBooleanVO.DsResultadoErro)
                            Else
                                RaiseEvent Andamento("Bico : " & _bico().CdBico.ToString() & " bloqueado com sucesso")
                                IcBicoJaFoiBloqueado = True
                            End If
                        End If
                    End If
                    ' This throw always follows the blocking attempt, so a filling with a
                    ' discontinuity is never stored and the Catch block restores the counter.
                    Throw New Exception("Descontinuidade encerrante do bico: " & Abastecimento.CdBico)
                Else
                    '04/02/2016
                    If _bico().NoTipoControleResponsabilidade = 2 Then
                        ' On these three models a nozzle with NoTipoControleResponsabilidade 2 is
                        ' blocked before the filling is stored. The same once-per-instance flag
                        ' applies, but here a failure is only reported and the filling is still
                        ' saved.
                        If (AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.DismacBlue OrElse _
                    AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.OPWV2) OrElse AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.FournecourOPW Then

                            If IcBicoJaFoiBloqueado = False Then
                                Dim ResultadoBooleanVO As Comum.ResultadoBooleanVO = AutomacaoBombaBO._bloquearBico(_bico())
                                If ResultadoBooleanVO.IcResultado = False Then
                                    RaiseEvent Andamento(ResultadoBooleanVO.DsResultadoErro)
                                Else
                                    RaiseEvent Andamento("Bico : " & _bico().CdBico.ToString() & " bloqueado com sucesso")
                                    IcBicoJaFoiBloqueado = True
                                End If
                            End If
                        End If
                    End If
                    'Atualizar contador
                    AutomacaoBombaBO.NoContadorAutomacaoBombas += 1
                    ' Same wrap rule as in the duplicate branch, applied to the filling about to
                    ' be stored.
                    Select Case AutomacaoBombaBO.CdModeloAutomacaoBombas
                        Case Comum.Enumerador.ModeloAutomacaoBombas.DismacBlue
                            If AutomacaoBombaBO.NoContadorAutomacaoBombas = 1000 Then
                                AutomacaoBombaBO.NoContadorAutomacaoBombas = 0
                            End If
                        Case Comum.Enumerador.ModeloAutomacaoBombas.OPWV2, Comum.Enumerador.ModeloAutomacaoBombas.OPW
                            If AutomacaoBombaBO.NoContadorAutomacaoBombas = 10000 Then
                                AutomacaoBombaBO.NoContadorAutomacaoBombas = 0
                            End If
                        Case Comum.Enumerador.ModeloAutomacaoBombas.Procomp
                            If AutomacaoBombaBO.NoContadorAutomacaoBombas = 10000 Then
                                AutomacaoBombaBO.NoContadorAutomacaoBombas = 0
                            End If
                        Case Comum.Enumerador.ModeloAutomacaoBombas.ECR
                            If AutomacaoBombaBO.NoContadorAutomacaoBombas = 10000 Then
                                AutomacaoBombaBO.NoContadorAutomacaoBombas = 0
                            End If
                        Case Comum.Enumerador.ModeloAutomacaoBombas.FournecourOPW
                            If AutomacaoBombaBO.NoContadorAutomacaoBombas = 10000 Then
                                AutomacaoBombaBO.NoContadorAutomacaoBombas = 0
                            End If
                    End Select


                    '19/02/2018
                    Dim DsNomeDoComputador As String = AutomacaoBombaBO._obterComputadorDaAutomacao(AutomacaoBombaBO)
                    ' The automation record must name this machine. An empty name or a name
                    ' different from My.Computer.Name, compared without regard to case, throws
                    ' before anything is written.
                    If DsNomeDoComputador = String.Empty Then
                        Throw New Exception("O nome do computador na tabela AutomacaoBomba esta vazio coloque o nome do computador que o GAB esta sendo executando que é " & My.Computer.Name)
                    Else
                        If DsNomeDoComputador.ToUpper() = My.Computer.Name.ToUpper() Then
                            'ok
                        Else
                            Throw New Exception("O nome do computador na tabela AutomacaoBomba é " & DsNomeDoComputador & " e o nome do computador que o GAB esta sendo executando  é " & My.Computer.Name & " esta diferente")
                        End If
                    End If
                    '22/12/2014
                    Me.BDados.FecharConexao()
                    ' The connection is closed above and reopened inside this RequiresNew scope,
                    ' so the nozzle update, counter update and filling insert run on one
                    ' connection opened in the scope. If any of them throws, Complete is skipped
                    ' and disposal rolls them back together.
                    Using ts As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                        BDados.AbrirConexao()
                        '28/12/2016 
                        _bico()._alterar()
                        AutomacaoBombaBO._alterar()
                        ' The filling is inserted after the nozzle and the automation are updated.
                        ' All three commit only together.
                        Abastecimento._incluir()
                        If Abastecimento.FlTipoPedidoFeitoAutomacao = Enumerador.FlTipoPedidoFeitoAutomacao.FoiPedidoOProximo Then
                            AutomacaoBombaBO._incrementarContadorNaAutomacao()
                        End If
                        '28/12/2016 
                        ts.Complete()
                    End Using
                    '30/05/2017
                    _bico().VerificarBicosComQuebraContinuidadeEncerrantes(BDados, CdPessoaUsuaria, Abastecimento.CdBico, Abastecimento.NoSequenciaDeEncerrante)
                End If
            End If
            ' Returns the stored filling, or Nothing when the device had none. After the commit,
            ' VerificarBicosComQuebraContinuidadeEncerrantes has already run outside the
            ' transaction.
            Return Abastecimento
        Catch ex As Exception
            ' Puts the caller's counter back to its value on entry before rethrowing. A failed
            ' filling therefore leaves no advanced in-memory count.
            AutomacaoBombaBO.NoContadorAutomacaoBombas = ContadrAutomacaoBombasAnterior
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    '05/10/2016
    Public Function RecadastrarCartoesDeFrentista(ByRef AutomacaoBO As AutomacaoBombaBO, ByRef CdPessoaUsuaria As Integer) As Long
        ' Re-registers attendant cards on the device. ECR automations only queue blacklist tasks;
        ' other models wipe every identifier on the device and add back each card that has an open
        ' caixa.
        Dim colCartoesQueDevemSerRecadastrados As New List(Of CartaoRfIdBO)
        Dim NoResultado As Comum.ResultadoIntegerVO
        Dim CapacidadeTotalDasDispersoras As Integer = 0

        Try
            BDados.AbrirConexao()
            ' ECR devices are not written to directly here. The work becomes task rows that
            ' VerificaSeExisteIdentificacaoRFIDAppliesParaCadastrarNaAutomacao later executes.
            If AutomacaoBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.ECR Then
                '28/06/2024
                _IncluirTarefaIdentificacaoRFIDAutomacao(CdPessoaUsuaria)
            Else

                '15/08/2016 
                AutomacaoBO._limparTodosIdentificadoresDeFrentista()
                '30/09/2016 
                colCartoesQueDevemSerRecadastrados = _cartaoRfIdBP()._obterCartoesComCaixaAberto(CdPessoaUsuaria)
                For Each Item As CartaoRfIdBO In colCartoesQueDevemSerRecadastrados
                    RaiseEvent Andamento("Incluíndo cartão " & Item.DsIdentificadorCartao)
                    ' A half-second pause between card writes spaces out the device commands. A
                    ' list of 20 cards adds about 10 seconds.
                    Threading.Thread.Sleep(500)
                    '04/08/2016
                    NoResultado = AutomacaoBO._incluirIdentificadorDeFrentista(Item)
                    '30/09/2016 
                    'Marcar no banco cartão ja recadastrado
                    If NoResultado.NoResultado <> -1 Then
                        ' A returned position other than -1 is stored on the card record so later
                        ' deletions can address the same device slot. A -1 result only raises the
                        ' error text through Andamento.
                        With _cartaoRfid()
                            .DefinirBDados(BDados)
                            .CdPessoaUsuaria = CdPessoaUsuaria
                            .DsIdentificadorCartao = Item.DsIdentificadorCartao
                            ._consultar()
                            .NoPosicaoRegistro = NoResultado.NoResultado
                            ._alterar()
                        End With
                        RaiseEvent Andamento("Concluído inclusão cartão " & Item.DsIdentificadorCartao)
                    Else
                        '14/03/2024
                        RaiseEvent Andamento(NoResultado.DsResultadoErro.ToString())
                    End If
                Next
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        ' CapacidadeTotalDasDispersoras stays 0 in this method, so the return value is the number
        ' of cards found. Five cards return 5, and the ECR branch returns 0.
        If colCartoesQueDevemSerRecadastrados.Count < CapacidadeTotalDasDispersoras Then
            Return CapacidadeTotalDasDispersoras
        Else
            Return colCartoesQueDevemSerRecadastrados.Count
        End If


    End Function

    '09/07/2018
    Public Function AtenderMesangeModuloSistema(ByRef AutomacaoBombaBO As AutomacaoBombaBO, ByRef CdPessoaUsuaria As Integer, ByRef NmComputador As String) As Boolean
        ' Processes the queue of system messages addressed to this computer under "GAB". Each
        ' message is run on the device and answered through MensagemModuloSistemaBP. Returns False
        ' when the queue is empty, True after a full pass, and True at once when a pass is already
        ' running.
        Dim strResposta As String = String.Empty
        Dim strParametroResposta As String = String.Empty
        Dim ChegouResposta As Boolean = False

        ' Blocks reentry while a pass is running. The flag is set after the connection opens and
        ' is cleared in Finally.
        If IcAtendendoSolicitacaoSistema = True Then
            'já esta executando
            Return True
        End If
        Try
            BDados.AbrirConexao()
            IcAtendendoSolicitacaoSistema = True '02/07/2013
            '
            Dim colMensagemModuloSistemaBO As List(Of MensagemModuloSistemaBO)
            ' An empty queue clears the flag and returns False. Finally then closes the
            ' connection.
            colMensagemModuloSistemaBO = _mensagemModuloSistemaBP()._obterFilaDeMensagem(NmComputador, "GAB")
            If colMensagemModuloSistemaBO.Count = 0 Then
                IcAtendendoSolicitacaoSistema = False
                Return False
            End If
            Dim strParametros() As String
            For Each Item As MensagemModuloSistemaBO In colMensagemModuloSistemaBO
                strResposta = String.Empty
                ' Messages are split on ';' as id;command;parameters. Part 0 becomes the reply id
                ' and part 1 selects the handler. A message with fewer than two parts fails on the
                ' index.
                strParametros = Split(Item.DsMensagem, ";")
                RaiseEvent Andamento("Atendendo Mensagem Sistema :" & strParametros(1))
                strParametroResposta = Item.DsMensagem
                ' Commands are matched without regard to case. Card commands are skipped on ECR
                ' automations, which leaves the reply empty.
                Select Case UCase(strParametros(1))
                    Case UCase("BuscouTodosAbastecimentosAutomacao")
                        strResposta = _buscouTodosAbastecimentosAutomacao(strParametros(0))
                    Case UCase("IncluirCartaoDeIdentificacao")
                        '05/10/2016 
                        If AutomacaoBombaBO.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.ECR Then
                            strResposta = _incluirCartaoDeIdentificacao(strParametros(0), strParametros(2), AutomacaoBombaBO, CdPessoaUsuaria)
                        End If
                    ' Three parts pass part 2 as is. Otherwise parts 2 and 3 are joined with a
                    ' comma, so "7;ExcluirCartaoDeIdentificacao;X;5" reaches the handler as "X,5".
                    Case UCase("ExcluirCartaoDeIdentificacao")
                        '14/10/2024
                        If strParametros.Count = 3 Then
                            '05/10/2016 
                            If AutomacaoBombaBO.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.ECR Then
                                strResposta = _excluirCartaoDeIdentificacao(strParametros(0), strParametros(2), AutomacaoBombaBO)
                            End If
                        Else
                            '05/10/2016 
                            If AutomacaoBombaBO.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.ECR Then
                                strResposta = _excluirCartaoDeIdentificacao(strParametros(0), strParametros(2) & "," & strParametros(3), AutomacaoBombaBO)
                            End If
                        End If
                    Case UCase("RecadastrarCartoesRfId")
                        '05/10/2016 
                        If AutomacaoBombaBO.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.ECR Then
                            strResposta = _recadastrarCartoesRfId(strParametros(0), AutomacaoBombaBO, CdPessoaUsuaria)
                        End If
                    ' Both blocking commands use the same handler, which releases the first nozzle
                    ' list and blocks the second.
                    Case UCase("BloquearBicos")
                        strResposta = _bloquearBicos(strParametros(0), strParametros(2), AutomacaoBombaBO)
                    Case UCase("BloquearBicosSemCaixaAberto")
                        strResposta = _bloquearBicos(strParametros(0), strParametros(2), AutomacaoBombaBO)
                    Case Else
                        strResposta = "Pesquisa desconhecida: " & Item.DsMensagem
                End Select
                ' Only non-empty replies are written back to the queue. An empty reply is reported
                ' as no answer from the automation, and no reply is stored.
                If strResposta <> String.Empty Then
                    '09/07/2018
                    _mensagemModuloSistemaBP()._responderMensagem(AutomacaoBombaBO.NmComputadorAutomacao, "GAB", Item.DsMensagem, strResposta)
                    RaiseEvent Andamento("Resposta :" & strResposta)
                Else
                    RaiseEvent Andamento("Resposta : Não houve resposta da automação")
                End If
            Next
            '09/07/2018
            ChegouResposta = True
        Catch Ex As ExceptionExclusaoCartaoAutomacao
            ' A card-deletion failure removes the message being handled, clears the guard and runs
            ' the whole pass again over the remaining queue. Other exceptions propagate.
            _mensagemModuloSistemaBP()._excluirMensagem(AutomacaoBombaBO.NmComputadorAutomacao, "GAB", strParametroResposta)
            IcAtendendoSolicitacaoSistema = False

            AtenderMesangeModuloSistema(AutomacaoBombaBO, CdPessoaUsuaria, NmComputador)
        Catch ex As Exception
            Throw ex
        Finally
            '09/07/2018
            BDados.FecharConexao()
            ' Clearing the guard here also covers the recursive pass above. Each call closes its
            ' own connection in its own Finally.
            IcAtendendoSolicitacaoSistema = False
        End Try

        Return ChegouResposta
    End Function

    '21/08/2016
    '28/09/2016
    Public Function FazerTarefas(ByRef AutomacaoBombaBO As AutomacaoBombaBO, ByRef CdPessoaUsuaria As Integer) As String
        ' Runs the pending nozzle actions stored in the database for each nozzle the BP returns:
        ' price changes, blocking, authorization and release. Nozzles with an encerrante break are
        ' blocked when PAF-ECF is required. Returns a message listing those nozzles, or an empty
        ' string.
        Dim Enderecos As String = ""
        Dim QtBicos As Integer
        Dim ResultadoBooleanVO As Comum.ResultadoBooleanVO = Nothing
        Dim DsMensagem As String = String.Empty
        '20/03/2018
        Dim colBicoBO As New List(Of BicoBO)


        Try
            '09/10/2017

            BDados.AbrirConexao()
            '20/03/2018
            '21/06/2017
            colBicoBO = _bicoBP()._consultar(0, 0, 0, "", 0, 1)
            '21/06/2017
            For Each Item In colBicoBO
                'Alterar o preço do Bico
                If Item.FlAlterarPrecoAutomacao Then
                    ' The cached nozzle is reloaded for each item, because the device calls need
                    ' full nozzle data and not just the list row.
                    With _bico()
                        .Limpar()
                        .DefinirBDados(BDados)
                        .CdPessoaUsuaria = Item.CdPessoaUsuaria
                        .CdBico = Item.CdBico
                        ._consultar()
                    End With
                    RaiseEvent Andamento("Alterando o preço do Bico :" & Item.CdBico)
                    Try
                        ' Price-change failures are caught per nozzle and only reported, so one
                        ' bad nozzle does not stop the others. The pending flag is cleared only
                        ' after a successful change.
                        ResultadoBooleanVO = AutomacaoBombaBO._alterarPreco(_BicoBO)
                        If ResultadoBooleanVO.IcResultado Then
                            With _bico()
                                .CdPessoaUsuaria = Item.CdPessoaUsuaria
                                .CdBico = Item.CdBico
                                '05/10/2016 
                                .FlAlterarPrecoAutomacao = False
                                .DefinirBDados(BDados)
                                ._alterar()
                            End With
                            RaiseEvent Andamento("O preço do Bico :" & Item.CdBico & " Concluída")
                        Else
                            RaiseEvent Andamento("Erro ao alterar o preço do Bico :" & Item.CdBico & " " & ResultadoBooleanVO.DsResultadoErro)
                        End If
                    Catch ex As Exception
                        RaiseEvent Andamento("Alterando o preço do Bico :" & ex.Message)
                    End Try
                End If
                'Só vou bloquear o bico ou autorizar o abastecimento se não forem processentes
                If _bicoBP().ExisteQuebraContinuidadeEncerrante(BDados, Item.CdPessoaUsuaria, Item.CdBico, Item.NoSequenciaDeEncerrante) = False Then
                    'Bloquear o bico
                    If Item.FlBloquearBico Then
                        '23/02/2018 Os planha encerrante modelo 3 ele gerar o bloqueio de acordo com as informação dela
                        If AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CBC06Identifid OrElse AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.FusionUsandoDLLComIdentifid OrElse AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.HorustechIdentifid Then
                            '23/02/2018 OS planha encerrante ele gera o bloqueio automaticamente junto com o amarzén
                        Else
                            ' Blocking depends on the automation's
                            ' IcBloquearBicoQuandoFecharCaixa. CBC06Identifid,
                            ' FusionUsandoDLLComIdentifid and HorustechIdentifid are skipped
                            ' entirely above.
                            If AutomacaoBombaBO.IcBloquearBicoQuandoFecharCaixa = True Then
                                RaiseEvent Andamento("Bloqueando o Bico :" & Item.CdBico)
                                With _bico()
                                    .Limpar()
                                    .DefinirBDados(BDados)
                                    .CdPessoaUsuaria = Item.CdPessoaUsuaria
                                    .CdBico = Item.CdBico
                                    .DefinirBDados(BDados)
                                    ._consultar()
                                End With
                                ' FlBloquearBico is cleared only when both the block and the stop
                                ' succeed. If the stop fails, the nozzle stays flagged and is
                                ' tried again on the next pass.
                                ResultadoBooleanVO = AutomacaoBombaBO._bloquearBico(_BicoBO)
                                If ResultadoBooleanVO.IcResultado Then
                                    ResultadoBooleanVO = AutomacaoBombaBO._pararBico(_BicoBO)
                                    If ResultadoBooleanVO.IcResultado Then
                                        With _BicoBO
                                            .FlBloquearBico = False
                                            .DefinirBDados(BDados)
                                            ._alterar()
                                        End With
                                    End If
                                    RaiseEvent Andamento("Bloqueio do Bico :" & Item.CdBico & " Concluída")
                                Else
                                    RaiseEvent Andamento(ResultadoBooleanVO.DsResultadoErro)
                                End If
                            End If
                        End If

                    ElseIf Item.FlAutorizarAbastecimento Then
                        'Autorizar o abastecimento
                        With _bico()
                            .Limpar()
                            .DefinirBDados(BDados)
                            .CdPessoaUsuaria = Item.CdPessoaUsuaria
                            .CdBico = Item.CdBico
                            .DefinirBDados(BDados)
                            ._consultar()
                        End With

                        ' Without a preset amount, or on an automation whose NoCompativelPreset is
                        ' 0, the nozzle is authorized without a limit. Otherwise VlAbastecimento
                        ' goes to the device as the preset.
                        If _BicoBO.VlAbastecimento = 0 Or AutomacaoBombaBO.NoCompativelPreset = 0 Then
                            RaiseEvent Andamento("Autorizar o Bico :" & Item.CdBico & " Abastecer")
                            'Pode fazer a liberação
                            ResultadoBooleanVO = AutomacaoBombaBO._autorizarAbastecimento(_BicoBO)
                            If ResultadoBooleanVO.IcResultado Then
                                '05/10/2016 
                                With _bico()
                                    .CdPessoaUsuaria = Item.CdPessoaUsuaria
                                    .CdBico = Item.CdBico
                                    .FlAutorizarAbastecimento = False
                                    .DefinirBDados(BDados)
                                    ._alterar()
                                End With
                                RaiseEvent Andamento("Autorização do Bico :" & Item.CdBico & " Concluída")
                            Else
                                RaiseEvent Andamento(ResultadoBooleanVO.DsResultadoErro)
                            End If
                        Else
                            RaiseEvent Andamento("Autorizar o Bico :" & Item.CdBico & " Abastecer")
                            'Faz a Autorização com Preset
                            ResultadoBooleanVO = AutomacaoBombaBO._autorizarAbastecimento(_BicoBO, _BicoBO.VlAbastecimento)
                            If ResultadoBooleanVO.IcResultado Then
                                '10/10/2016 
                                With _bico()
                                    .CdPessoaUsuaria = Item.CdPessoaUsuaria
                                    .CdBico = Item.CdBico
                                    .FlAutorizarAbastecimento = False
                                    .DefinirBDados(BDados)
                                    ._alterar()
                                End With
                                RaiseEvent Andamento("Autorização do Bico :" & Item.CdBico & " Concluída")
                            Else
                                RaiseEvent Andamento(ResultadoBooleanVO.DsResultadoErro)
                            End If
                        End If
                    ElseIf Item.DeStatus = "B" Then
                        'Desbloquar o bico, Se o bloqueio for feito por responsabilidade é liberação, é necessario cada vez que impregar ligar a bomba
                        'Se a bomba for desbloquear sem intervenção eu consigo controlar esse desbloqueio, neste caso estou mantedo o bico bloqueado por produto
                        If Item.NoTipoControleResponsabilidade = 1 Then
                            If AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.DismacBlue OrElse _
                                    AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.OPWV2 OrElse AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.FournecourOPW Then
                                'se existir caixa aberto libera o bico
                                If Item.CdCaixa > 0 Then
                                    RaiseEvent Andamento("Liberar o Bico :" & Item.CdBico & " Abastecer")
                                    AutomacaoBombaBO._liberarBico(Item)
                                    RaiseEvent Andamento("Liberação do Bico :" & Item.CdBico & " Concluída")
                                End If
                            End If
                        End If
                    End If
                Else
                    '08/03/2018
                    If (_empresaUsuariaBP()._verificarSeExigidoPAFECF(Item.CdPessoaUsuaria)) Then
                        '    Bloqueio do bico
                        RaiseEvent Andamento("Bloqueando bico :" & Item.CdBico)
                        ' The block result is not checked here. The nozzle is counted and its code
                        ' added to the message whatever the device answered.
                        AutomacaoBombaBO._bloquearBico(Item)
                        QtBicos += 1
                        If Enderecos <> "" Then
                            Enderecos += ", "
                        End If

                        Enderecos &= Item.CdBico
                        RaiseEvent Andamento("Bloqueio do Bico :" & Item.CdBico & " Concluída")
                    End If
                End If
            Next
            ' One nozzle gives "Descontinuidade encerrante do bico: 3". Nozzles 3 and 7 give
            ' "Descontinuidade encerrante do bicos: 3, 7".
            If QtBicos = 1 Then
                DsMensagem = "Descontinuidade encerrante do bico: " & Enderecos
            ElseIf QtBicos > 1 Then
                DsMensagem = "Descontinuidade encerrante do bicos: " & Enderecos
            End If
            '09/10/2017
            Return DsMensagem
            '09/10/2017
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' This method and the wrappers that follow each open the connection, make one call on the BO
    ''' or DAL, and close the connection in Finally, rethrowing any failure.
    ''' </summary>
    Public Sub AtualizarDtUltimoVerificacaoSemAbastecimento(ByRef CdPessoaUsuaria As Integer, ByRef CdAutomacaoBomba As Integer)
        Dim AutomacaoBombaDAL As IAutomacaoBombaDAL = FabricaDeDados.FabricarAutomacaoBombaDAL()
        Try
            BDados.AbrirConexao()
            AutomacaoBombaDAL._atualizarDtUltimoVerificacaoSemAbastecimento(BDados, CdPessoaUsuaria, CdAutomacaoBomba)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Function AlterarDataEHora(ByRef AutomacaoBombaBO As AutomacaoBombaBO) As Comum.ResultadoBooleanVO
        Try
            BDados.AbrirConexao()
            Return AutomacaoBombaBO._alterarDataEHora()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function AtualizarStatus(ByRef AutomacaoBombaBO As AutomacaoBombaBO) As Boolean
        Try
            BDados.AbrirConexao()
            Return AutomacaoBombaBO._atualizarStatus(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Sub IncluirPerdaComunicacao(ByRef AutomacaoBombaBO As AutomacaoBombaBO, ByRef CdPessoaUsuaria As Integer)
        Try
            BDados.AbrirConexao()
            AutomacaoBombaBO._incluirPerdaComunicacao(CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub FecharPerdaComunicacao(ByRef AutomacaoBombaBO As AutomacaoBombaBO, ByRef CdPessoaUsuaria As Integer)
        Try
            BDados.AbrirConexao()
            AutomacaoBombaBO._fecharPerdaComunicacao(CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Function BloquearBico(ByRef AutomacaoBombaBO As AutomacaoBombaBO, Bico As BicoBO) As Comum.ResultadoBooleanVO
        Try
            BDados.AbrirConexao()
            Return AutomacaoBombaBO._bloquearBico(Bico)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    Public Function LiberarBico(ByRef AutomacaoBombaBO As AutomacaoBombaBO, ByVal Bico As BicoBO) As Comum.ResultadoBooleanVO
        Try
            BDados.AbrirConexao()
            Return AutomacaoBombaBO._liberarBico(Bico)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    '05/10/2016
    Public Function BloquearBicosComControleDeResposabilidade1SemIdentifid(ByRef AutomacaoBombaBO As AutomacaoBombaBO, CdPessoaUsuaria As Integer) As String
        ' Blocks every nozzle the BP reports as having no caixa and not yet blocked. Failures are
        ' reported per nozzle and do not stop the loop. Returns the error text of the last failed
        ' nozzle, or Nothing when all succeed.
        Dim DsErro As String = Nothing
        Dim colBico As New List(Of BicoBO)
        Try
            BDados.AbrirConexao()
            colBico = _bicoBP()._consultarBicosSemCaixaQueNaoEstaoBloqueado(CdPessoaUsuaria)
            For Each Item In colBico
                Dim Resultado As Comum.ResultadoBooleanVO = AutomacaoBombaBO._bloquearBico(Item)
                If Resultado.IcResultado = False Then
                    DsErro = Resultado.DsResultadoErro
                    RaiseEvent Andamento("Erro ao bloquear o bico : " & Item.CdBico & " - " & Resultado.DsResultadoErro)
                Else
                    RaiseEvent Andamento("Bico : " & Item.CdBico & " bloqueado com sucesso")
                End If
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return DsErro
    End Function

    ''' <summary>
    ''' Loads the nozzle and then unlocks it in a model-specific way. DismacBlue and OPWV2 release
    ''' the nozzle; every other model re-enables its identification sensor.
    ''' </summary>
    Public Sub DesbloquearBico(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal AutomacaoBombaBO As AutomacaoBombaBO)
        Try
            BDados.AbrirConexao()
            Dim BicoBO As New BicoBO(BDados)
            With BicoBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdBico = CdBico
                ._consultar()
            End With
            If Not IsNothing(BicoBO) Then
                If (AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.DismacBlue Or
                   AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.OPWV2) Then
                    AutomacaoBombaBO._liberarBico(BicoBO)
                Else
                    '10/08/2017
                    AutomacaoBombaBO._habilitaSensorDeIdentificao(BicoBO)
                End If
            Else
                Throw New Exception("Não foi encontrado bico com Código : " & CdBico.ToString & ",informe um bico valido")
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Makes the device price of one nozzle match the product price. Only nozzles whose stored
    ''' status is "L" or "B" after a status refresh are checked. Returns True when the prices
    ''' already match or a change succeeded, and False otherwise.
    ''' </summary>
    Public Function VerificarDiferencaDePrecoBombaEProduto(AutomacaoBombaBO As AutomacaoBombaBO, CdPessoaUsuaria As Integer, CdBico As Integer) As Boolean
        Dim Resultado As New Comum.ResultadoBooleanVO
        Dim PrecoDaBomba As New Comum.ResultadoDecimalVO
        Dim PrecoDoProduto As Decimal = 0
        Dim IcRetorno As Boolean = False

        Try
            BDados.AbrirConexao()
            '06/05/2017
            AutomacaoBombaBO._atualizarStatus(BDados)
            Dim DsStatus As String = _bico()._consultarStatusDoBicoNoBanco(CdPessoaUsuaria, CdBico)
            If DsStatus = "L" OrElse DsStatus = "B" Then
                With _bico()
                    .Limpar()
                    .DefinirBDados(BDados)
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdBico = CdBico
                    ._consultar()
                End With
                PrecoDoProduto = _produtoBP()._obterPrecoDoProdutoDoBico(CdPessoaUsuaria, CdBico)
                PrecoDaBomba = AutomacaoBombaBO._consultarPrecoDoBico(_bico())
                If PrecoDoProduto = PrecoDaBomba.NoResultado Then
                    IcRetorno = True
                Else
                    RaiseEvent Andamento("Alterando o preço do Bico : " & _bico().CdBico.ToString() & " para R$ : " & PrecoDoProduto.ToString())
                    Resultado = AutomacaoBombaBO._alterarPreco(_bico())
                    If Resultado.IcResultado Then
                        RaiseEvent Andamento("Preço do Bico : " & _bico().CdBico.ToString() & " alterado com sucesso")
                        ' After a successful change the method calls itself to read the price
                        ' back. That nested call opens and closes the connection on its own, and a
                        ' further mismatch there triggers another change.
                        VerificarDiferencaDePrecoBombaEProduto(AutomacaoBombaBO, CdPessoaUsuaria, CdBico)
                        IcRetorno = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return IcRetorno
    End Function

    '28/09/2016
    '09/07/2018
    '28/06/2024
    Public Sub VerificaSeExisteIdentificacaoRFIDParaCadastrarNaAutomacao(ByRef AutomacaoBombaBO As AutomacaoBombaBO)
        ' Runs the pending RFID task rows for this automation. When the number of tasks equals the
        ' number of linked identifications, the device lists are rebuilt from scratch; otherwise
        ' each task is run by its type. Successful writes update the identification-to-slot
        ' mapping so later deletions can find the device slot.
        Dim CartaoRfIdBO As New CartaoRfIdBO(BDados)
        Dim colTarefaIdentificacaoRFIDAutomacaoBO As New List(Of TarefaIdentificacaoRFIDAutomacaoBO)
        Dim MapeamentoIdentificacaoRFIDAutomacaoBO As New MapeamentoIdentificacaoRFIDAutomacaoBO(BDados)
        Dim ResultadoIntegerVO As New Comum.ResultadoIntegerVO
        Dim IcRetorno As New Comum.ResultadoBooleanVO

        Try
            BDados.AbrirConexao()
            ' All task rows for this automation are loaded. The other filter arguments are passed
            ' as blanks and zeros.
            colTarefaIdentificacaoRFIDAutomacaoBO = _TarefaIdentificacaoRFIDAutomacaoBP()._consultar(AutomacaoBombaBO.CdAutomacaoBomba, 0, "", 0, 0, 0L)
            '21/10/2024
            If colTarefaIdentificacaoRFIDAutomacaoBO.Count > 0 AndAlso colTarefaIdentificacaoRFIDAutomacaoBO.Count = _cartaoRfIdBP()._obterQuantidadeIdtenficacaoRFIDQueEstaoVinculadas() Then
                '21/10/2024
                RaiseEvent Andamento("Inicio a exclusão de todas as identificações na automação às " & Now)
                ' Full rebuild: all identifiers and the blacklist are cleared on the device, and
                ' all mapped slots are cleared in the database. Every task is then sent as an
                ' inclusion whatever its NoTarefa.
                IcRetorno = AutomacaoBombaBO._limparTodosIdentificadoresDeFrentista()
                If IcRetorno.IcResultado = False Then
                    RaiseEvent Andamento(IcRetorno.DsResultadoErro)
                Else
                    _mapeamentoIdentificacaoRFIDAutomacaoBP()._limparTodasNoPosicaoRegistroNoMapeamento()
                    RaiseEvent Andamento("Finalizou a exclusão de todas as indentificações na automação às " & Now)
                End If

                RaiseEvent Andamento("Inicio a exclusão de todas as identificações da lista negra na automação às " & Now)
                IcRetorno = AutomacaoBombaBO._limparListaNegra()
                If IcRetorno.IcResultado = False Then
                    RaiseEvent Andamento(IcRetorno.DsResultadoErro)
                Else
                    RaiseEvent Andamento("Finalizou a exclusão de todas as indentificações da lista na automação às " & Now)
                End If

                '10/04/2018
                For Each Item As TarefaIdentificacaoRFIDAutomacaoBO In colTarefaIdentificacaoRFIDAutomacaoBO
                    ' The card is reloaded for each task so the device gets the full card data and
                    ' the progress text can show its label.
                    CartaoRfIdBO.Limpar()
                    CartaoRfIdBO.CdPessoaUsuaria = Item.CdPessoaUsuaria
                    CartaoRfIdBO.DsIdentificadorCartao = Item.DsIdentificadorCartao
                    CartaoRfIdBO._consultar()
                    RaiseEvent Andamento("Inicio a inclusão as " & Now & " Identificação RFID " + Item.DsIdentificadorCartao.ToString() + " de Etiqueta : " + CartaoRfIdBO.DsEtiqueta.ToString())
                    ResultadoIntegerVO = AutomacaoBombaBO._incluirIdentificadorDeFrentista(CartaoRfIdBO)
                    If ResultadoIntegerVO.DsResultadoErro <> String.Empty Then
                        RaiseEvent Andamento(ResultadoIntegerVO.DsResultadoErro)
                    Else
                        '10/04/2018
                        With MapeamentoIdentificacaoRFIDAutomacaoBO
                            .DefinirBDados(BDados)
                            .Limpar()
                            .CdPessoaUsuaria = Item.CdPessoaUsuaria
                            .CdAutomacaoBomba = Item.CdAutomacaoBomba
                            .DsIdentificadorCartao = Item.DsIdentificadorCartao
                            .NoPosicaoRegistro = ResultadoIntegerVO.NoResultado
                            ._salvar()
                        End With
                        '13/03/2025
                        With Item
                            .DefinirBDados(BDados)
                            ' In the rebuild branch a task is marked as done only when the device
                            ' accepted the identifier. Failed ones stay pending for the next run.
                            .IcConcluido = True
                            ._alterar()
                        End With
                    End If
                    RaiseEvent Andamento("Conclui a inclusão da Identificação :" & Item.DsIdentificadorCartao & " na automação  às " & Now)
                Next

                '02/07/2024
            Else

                ' Incremental branch. The blacklist is cleared on the device at most once per
                ' call, before the first blacklist insertion, so the insertions rebuild it from
                ' the tasks in this run.
                Dim IcReexcluiuTodoListaNegra As Boolean = False
                For Each Item As TarefaIdentificacaoRFIDAutomacaoBO In colTarefaIdentificacaoRFIDAutomacaoBO
                    With Item

                        ' Half-second pause per task. Twenty tasks take at least ten seconds.
                        Threading.Thread.Sleep(500)
                        '10/04/2018
                        CartaoRfIdBO.Limpar()
                        CartaoRfIdBO.CdPessoaUsuaria = Item.CdPessoaUsuaria
                        CartaoRfIdBO.DsIdentificadorCartao = Item.DsIdentificadorCartao
                        CartaoRfIdBO._consultar()
                        If .NoTarefa = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.IncluirIdentificacaoNaAutomacao Then
                            RaiseEvent Andamento("Inicio da inclusão na automoção as " & Now & " Identificação RFID " + Item.DsIdentificadorCartao.ToString() + " de Etiqueta : " + CartaoRfIdBO.DsEtiqueta.ToString())
                            ResultadoIntegerVO = AutomacaoBombaBO._incluirIdentificadorDeFrentista(CartaoRfIdBO)
                            If ResultadoIntegerVO.DsResultadoErro <> String.Empty Then
                                RaiseEvent Andamento(ResultadoIntegerVO.DsResultadoErro)
                            Else
                                '10/04/2018
                                With MapeamentoIdentificacaoRFIDAutomacaoBO
                                    .DefinirBDados(BDados)
                                    .Limpar()
                                    .CdPessoaUsuaria = Item.CdPessoaUsuaria
                                    .CdAutomacaoBomba = Item.CdAutomacaoBomba
                                    .DsIdentificadorCartao = Item.DsIdentificadorCartao
                                    .NoPosicaoRegistro = ResultadoIntegerVO.NoResultado
                                    ._salvar()
                                End With
                                RaiseEvent Andamento("Inicio da inclusão na automoção as " & Now & " Identificação RFID " + Item.DsIdentificadorCartao.ToString() + " de Etiqueta : " + CartaoRfIdBO.DsEtiqueta.ToString() & " ,posição : " & ResultadoIntegerVO.NoResultado)
                            End If
                        ElseIf .NoTarefa = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.IncluirIdentificacaoNaListaNegra Then
                            If IcReexcluiuTodoListaNegra = False Then
                                '10/04/2018
                                RaiseEvent Andamento("Inicio a exclusão de todas as identificações da lista negra na automação às " & Now)
                                IcRetorno = AutomacaoBombaBO._limparListaNegra()
                                If IcRetorno.IcResultado = False Then
                                    RaiseEvent Andamento(IcRetorno.DsResultadoErro)
                                Else
                                    IcReexcluiuTodoListaNegra = True
                                    RaiseEvent Andamento("Finalizou a exclusão de todas as indentificações da lista na automação às " & Now)
                                End If
                            End If
                            RaiseEvent Andamento("Inicio a inclusão na lista negra as " & Now & " Identificação RFID " + Item.DsIdentificadorCartao.ToString() + " de Etiqueta : " + CartaoRfIdBO.DsEtiqueta.ToString())
                            '10/04/2018
                            IcRetorno = AutomacaoBombaBO._incluirIdentificadorNaListaNegra(CartaoRfIdBO)
                            If IcRetorno.DsResultadoErro <> String.Empty Then
                                RaiseEvent Andamento(IcRetorno.DsResultadoErro)
                            End If
                            RaiseEvent Andamento("Conclui inclusão na lista negra as " & Now & " Identificação RFID " + Item.DsIdentificadorCartao.ToString() + " de Etiqueta : " + CartaoRfIdBO.DsEtiqueta.ToString())
                        ElseIf .NoTarefa = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.ExcluirIdentificacaoDaListaNegra Then
                            RaiseEvent Andamento("Inicio da exclusão da lista as " & Now & " Identificação RFID " + CartaoRfIdBO.DsIdentificadorCartao.ToString() + " de Etiqueta : " + CartaoRfIdBO.DsEtiqueta.ToString())
                            IcRetorno = AutomacaoBombaBO._excluirIdentificadorDaListaNegra(CartaoRfIdBO)
                            If IcRetorno.DsResultadoErro <> String.Empty Then
                                RaiseEvent Andamento(IcRetorno.DsResultadoErro)
                            End If
                            RaiseEvent Andamento("Conclui a exclusão da lista negra as " & Now & " Identificação RFID " + Item.DsIdentificadorCartao.ToString() + " de Etiqueta : " + CartaoRfIdBO.DsEtiqueta.ToString())
                        ElseIf .NoTarefa = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.ExcluirIdentificacaoNaAutomacao Then
                            '10/04/2018
                            RaiseEvent Andamento("Inicio da exclusão da automoção as " & Now & " Identificação RFID " + Item.DsIdentificadorCartao.ToString() + " de Etiqueta : " + CartaoRfIdBO.DsEtiqueta.ToString() & " ,posição : " & CartaoRfIdBO.NoPosicaoRegistro)
                            ' The device slot comes from the mapping table and not from the card.
                            ' After the deletion attempt the mapping slot is set to -1 and saved,
                            ' whether or not the device reported an error.
                            MapeamentoIdentificacaoRFIDAutomacaoBO.Limpar()
                            MapeamentoIdentificacaoRFIDAutomacaoBO.CdPessoaUsuaria = Item.CdPessoaUsuaria
                            MapeamentoIdentificacaoRFIDAutomacaoBO.CdAutomacaoBomba = Item.CdAutomacaoBomba
                            MapeamentoIdentificacaoRFIDAutomacaoBO.DsIdentificadorCartao = Item.DsIdentificadorCartao
                            MapeamentoIdentificacaoRFIDAutomacaoBO._consultar()
                            CartaoRfIdBO.NoPosicaoRegistro = MapeamentoIdentificacaoRFIDAutomacaoBO.NoPosicaoRegistro
                            'Se não achar a Identificação na automação ele retorna o número da posição como -1, e dá mensagem de erro
                            IcRetorno = AutomacaoBombaBO._excluirIdentificadorDeFrentista(CartaoRfIdBO)
                            If IcRetorno.DsResultadoErro <> String.Empty Then
                                RaiseEvent Andamento(IcRetorno.DsResultadoErro)
                            Else
                                _mapeamentoIdentificacaoRFIDAutomacaoBP()._limparNoPosicaoRegistroNoMapeamento(Item.CdAutomacaoBomba, Item.CdPessoaUsuaria, Item.DsIdentificadorCartao)
                            End If
                            MapeamentoIdentificacaoRFIDAutomacaoBO.NoPosicaoRegistro = -1
                            MapeamentoIdentificacaoRFIDAutomacaoBO._salvar()

                            RaiseEvent Andamento("Conclui a  exclusão da automação " & Now & " Identificação RFID " + Item.DsIdentificadorCartao.ToString() + " de Etiqueta : " + CartaoRfIdBO.DsEtiqueta.ToString())
                        End If
                        ' In this branch every task is marked as done after one attempt, including
                        ' tasks whose device call failed or whose NoTarefa matched no case.
                        With Item
                            .DefinirBDados(BDados)
                            .IcConcluido = True
                            ._alterar()
                        End With
                    End With
                Next
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Public entry that opens the connection around the one-argument task queuing for blacklist
    ''' candidates.
    ''' </summary>
    Public Sub IncluirTarefaIdentificacaoRFIDAutomacao(CdPessoaUsuaria As Integer)
        Try
            BDados.AbrirConexao()
            _IncluirTarefaIdentificacaoRFIDAutomacao(CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#Region "Mensagens do Módulo Sistema"

    ''' <summary>
    ''' Builds the reply for BuscouTodosAbastecimentosAutomacao as id;flag;text, where flag 1 means
    ''' all fillings were read. The three status fields are emptied at the start, and an empty reply
    ''' makes the caller report that no answer came.
    ''' </summary>
    Private Function _buscouTodosAbastecimentosAutomacao(ByVal IdPesquisa As String) As String
        Dim ResultadoMensagem As String = String.Empty
        DsUltimaConsultaAutomacao = ""
        DsUltimaRespostaAutomacao = ""
        DsUltimoErroAutomacao = ""
        If DsUltimoErroAutomacao <> "" Then
            ResultadoMensagem = IdPesquisa & ";" & 0 & ";" & DsUltimoErroAutomacao
        Else
            If DsUltimaRespostaAutomacao <> "" Then
                If DsUltimaRespostaAutomacao = "NaoTemAbastecimento" Then
                    ResultadoMensagem = IdPesquisa & ";" & 1 & ";" & "Todos Abastecimentos foram lidos"
                Else
                    ResultadoMensagem = IdPesquisa & ";" & 0 & ";" & "Exite(m) abastecimento(s) para ser(em) lido(s)"
                End If
            End If
        End If
        Return ResultadoMensagem
    End Function
    ''' <summary>
    ''' Writes one card to the device from a "card,..." parameter string and stores the slot it
    ''' gets. The reply is id;1;slot,text on success and id;0;text otherwise; an ExceptionAutomacao
    ''' becomes a failure reply instead of propagating.
    ''' </summary>
    Private Function _incluirCartaoDeIdentificacao(ByVal IdPesquisa As String, ByVal strParametros As String, ByRef AutomacaoBombaBO As AutomacaoBombaBO, ByRef CdPessoaUsuaria As Integer) As String
        Dim Ret As String = String.Empty
        Dim colcCartaoRfIdBO As New List(Of CartaoRfIdBO)
        Dim NoPsicao As Comum.ResultadoIntegerVO
        Dim Parametros() As String = Split(strParametros, ",")
        ' Only the identifier is set on the cached card before the device call, so the device
        ' receives whatever other values are left on that object. The full record is loaded only
        ' after a successful write.
        _cartaoRfid().DsIdentificadorCartao = Parametros(0)

        Try
            Threading.Thread.Sleep(500)
            If AutomacaoBombaBO.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.ECR Then
                '04/08/2016
                NoPsicao = AutomacaoBombaBO._incluirIdentificadorDeFrentista(_cartaoRfidBO)
                ' A slot of 0 or more counts as written. For example, slot 12 produces
                ' "id;1;12,Cartao Gravado" and is saved on the card record.
                If NoPsicao.NoResultado >= 0 Then
                    Ret = IdPesquisa & ";" & 1 & ";" & NoPsicao.NoResultado & "," & "Cartao Gravado"
                    With _cartaoRfid()
                        .DefinirBDados(BDados)
                        .CdPessoaUsuaria = CdPessoaUsuaria
                        .DsIdentificadorCartao = Parametros(0)
                        ._consultar()
                        .NoPosicaoRegistro = NoPsicao.NoResultado
                        ._alterar()
                    End With
                Else
                    Ret = IdPesquisa & ";" & 0 & ";" & "O cartão não foi gravado"
                End If
            ElseIf AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.ECR Then
                '28/06/2024
                _IncluirTarefaIdentificacaoRFIDAutomacao(CdPessoaUsuaria)
                Ret = IdPesquisa & ";" & 1 & ";" & 1 & "," & "Cartao Gravado na tabela TarefaIdentificacaoRFIDAutomacao"
            End If
        Catch ex As ExceptionAutomacao
            Ret = IdPesquisa & ";" & 0 & ";" & ex.ToString()
        Catch ex As Exception
            Throw ex
        End Try

        Return Ret
    End Function
    ''' <summary>
    ''' Removes one card from the device using "card,slot". A string without a slot is refused with
    ''' a failure reply and an Andamento message, before any device call.
    ''' </summary>
    Private Function _excluirCartaoDeIdentificacao(ByVal IdPesquisa As String, ByVal strParametros As String, ByRef AutomacaoBombaBO As AutomacaoBombaBO) As String
        Dim ResultadoMensagem As String = String.Empty
        Dim colcCartaoRfIdBO As New List(Of CartaoRfIdBO)
        Dim Parametros() As String = Split(strParametros, ",")
        If Parametros.Count = 1 Then
            RaiseEvent Andamento("Não pode excluir a identficação " + Parametros(0) + " não possui a posição")
            Return IdPesquisa & ";" & 0 & ";" & "Não pode excluir a identficação " & Parametros(0) & " não possui a posição"
        ElseIf Parametros.Count > 1 Then
            _cartaoRfid().DsIdentificadorCartao = Parametros(0)
            ' CInt throws when the slot part is not a number. That exception is raised before the
            ' Try and reaches the message loop as an ordinary exception.
            _cartaoRfid().NoPosicaoRegistro = CInt(Parametros(1))
        End If
        Try
            If AutomacaoBombaBO.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.ECR Then
                Dim ResultadoBooleanVO As Comum.ResultadoBooleanVO = AutomacaoBombaBO._excluirIdentificadorDeFrentista(_cartaoRfidBO)
                If ResultadoBooleanVO.IcResultado Then
                    ResultadoMensagem = IdPesquisa & ";" & 1 & ";" & "Cartao Excluído"
                Else
                    ResultadoMensagem = IdPesquisa & ";" & 0 & ";" & ResultadoBooleanVO.DsResultadoErro
                End If
            ElseIf AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.ECR Then
                '28/06/2024
                _IncluirTarefaIdentificacaoRFIDAutomacao(AutomacaoBombaBO.CdPessoaUsuaria)
                ResultadoMensagem = IdPesquisa & ";" & 1 & ";" & 1 & "," & "Cartao Gravado na tabela TarefaIdentificacaoRFIDAutomacao"
            End If
        Catch ex As ExceptionAutomacao

            ' On a device error the failure is answered in the queue right here and the exception
            ' is rethrown, so the caller's own reply step is skipped for this message.
            ResultadoMensagem = IdPesquisa & ";" & 0 & ";" & ex.Message
            '09/07/2018

            _mensagemModuloSistemaBP()._responderMensagem(AutomacaoBombaBO.NmComputadorAutomacao, "GAB", strParametros, ResultadoMensagem)
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
        Return ResultadoMensagem
    End Function
    ''' <summary>
    ''' Replies success when RecadastrarCartoesDeFrentista reports more than zero cards. Zero cards,
    ''' or an ExceptionAutomacao, give a failure reply.
    ''' </summary>
    Private Function _recadastrarCartoesRfId(ByVal IdPesquisa As String, ByRef AutomacaoBombaBO As AutomacaoBombaBO, ByRef CdPessoaUsuaria As Integer) As String
        Dim ResultadoMensagem As String = String.Empty
        Dim NoResultado As Long
        Try
            NoResultado = RecadastrarCartoesDeFrentista(AutomacaoBombaBO, CdPessoaUsuaria)
            If NoResultado > 0 Then
                ResultadoMensagem = IdPesquisa & ";" & 1 & ";" & "Cartões Recadastrados"
            Else
                ResultadoMensagem = IdPesquisa & ";" & 0 & ";" & "Cartões Não Recadastrados"
            End If
        Catch ex As ExceptionAutomacao
            ResultadoMensagem = IdPesquisa & ";" & 0 & ";" & ex.ToString()
        Catch ex As Exception
            Throw ex
        End Try
        Return ResultadoMensagem
    End Function
    ''' <summary>
    ''' Parameters arrive as "releaseList|blockList", each list separated by commas. Nozzles in the
    ''' first list are released and those in the second are blocked, with a 300 ms pause after each
    ''' command. A string without '|' fails on the second index.
    ''' </summary>
    Private Function _bloquearBicos(ByVal IdPesquisa As String, ByVal strParametros As String, ByRef AutomacaoBombaBO As AutomacaoBombaBO) As String
        Dim ResultadoMensagem As String
        Dim BicoBO As New BicoBO(BDados)
        Dim Parametros() As String = Split(strParametros, "|")
        Dim ListaDeBicos() As String = Split(Parametros(0), ",")
        ' The loop stops one element short. "1,2," splits into "1", "2" and "", and only "1" and
        ' "2" are used; "1,2" would use only "1". The first failure stops that list and sets the
        ' failure reply.
        For j = 0 To UBound(ListaDeBicos) - 1
            BicoBO.DeEnderecoLogicoBico = ListaDeBicos(j)
            Dim ResultadoBooleanVO As Comum.ResultadoBooleanVO = AutomacaoBombaBO._liberarBico(BicoBO)
            If ResultadoBooleanVO.IcResultado = False Then
                ResultadoMensagem = IdPesquisa & ";" & 0 & ";" & ResultadoBooleanVO.DsResultadoErro
                Exit For
            End If
            Threading.Thread.Sleep(300)
        Next
        ' The second list is read even when the first one failed, and a failure there overwrites
        ' the earlier reply.
        ListaDeBicos = Split(Parametros(1), ",", , CompareMethod.Text)
        For j = 0 To UBound(ListaDeBicos) - 1
            BicoBO.DeEnderecoLogicoBico = ListaDeBicos(j)
            Dim ResultadoBooleanVO As Comum.ResultadoBooleanVO = AutomacaoBombaBO._bloquearBico(BicoBO)
            If ResultadoBooleanVO.IcResultado = False Then
                ResultadoMensagem = IdPesquisa & ";" & 0 & ";" & ResultadoBooleanVO.DsResultadoErro
                Exit For
            End If
            Threading.Thread.Sleep(300)
        Next
        ' ResultadoMensagem stays unset when no command failed, and IsNullOrEmpty treats that as
        ' success.
        If String.IsNullOrEmpty(ResultadoMensagem) Then
            ResultadoMensagem = IdPesquisa & ";" & 1 & ";" & "Bicos bloqueados"
        End If
        Return ResultadoMensagem
    End Function

#End Region

#Region "Coletor"

    ''' <summary>
    ''' Delegates the counter comparison between stored fillings and the automation to the DAL on
    ''' this instance's handle.
    ''' </summary>
    Private Function _verificarDiferencaDeContadorAbastecimentoEAutomacao() As Integer
        Dim AutomacaoBombaDAL As IAutomacaoBombaDAL = FabricaDeDados.FabricarAutomacaoBombaDAL()
        Return AutomacaoBombaDAL._verificarDiferencaDeContadorAbastecimentoEAutomacao(BDados)
    End Function

    ''' <summary>
    ''' Compares the product price with the device price for the cached nozzle and asks the device
    ''' to change it when they differ. It relies on _bico() already holding the intended nozzle.
    ''' </summary>
    Private Function _verificarDiferencaDePrecoBombaEProduto(ByVal AutomacaoBombaBO As AutomacaoBombaBO, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer) As Boolean
        Try
            Dim Resultado As New Comum.ResultadoBooleanVO
            Dim PrecoDaBomba As New Comum.ResultadoDecimalVO
            Dim PrecoDoProduto As Decimal = 0
            PrecoDoProduto = _produtoBP()._obterPrecoDoProduto(CdPessoaUsuaria, CdProduto)

            PrecoDaBomba = AutomacaoBombaBO._consultarPrecoDoBico(_bico())
            If PrecoDoProduto <> PrecoDaBomba.NoResultado Then
                RaiseEvent Andamento("Bico : " + _bico().CdBico.ToString + " alterando o preço do bico")
                Resultado = AutomacaoBombaBO._alterarPreco(_bico())
            Else
                RaiseEvent Andamento("Bico : " + _bico().CdBico.ToString + " com o preço alterado com sucesso")
                Return True
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '28/06/2024
    Friend Sub _IncluirTarefaIdentificacaoRFIDAutomacao(CdPessoaUsuaria As Integer, DsIdentificadorCartao As String, NoAndamentoTarefaIdentificacaoRFIDAutomacao As Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao)
        ' Queues RFID tasks for one card on every automation returned by _consultar, so it needs
        ' an open connection. The slot mapping decides what is queued: slot 0 with an include
        ' queues an include; slot 0 with a blacklist request queues an include followed by a
        ' blacklist entry; a positive slot queues the requested blacklist, unblacklist or delete
        ' task, and nothing for an include. Other combinations queue nothing.
        Dim colAutomacaoBomba As List(Of AutomacaoBombaBO)
        Dim NoPosicaoRegistro As Integer = 0

        ' Called with both keys at 0, so the DAL decides which automations those defaults return.
        colAutomacaoBomba = _consultar()
        For Each Item As AutomacaoBombaBO In colAutomacaoBomba
            NoPosicaoRegistro = _mapeamentoIdentificacaoRFIDAutomacaoBP()._verificarSeIdentificacaoEstaSalvaNaAutomacao(Item.CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao)
            ' The identifier's slot is checked separately for each automation, so one card can get
            ' different tasks on different devices.
            If NoPosicaoRegistro = 0 AndAlso NoAndamentoTarefaIdentificacaoRFIDAutomacao = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.IncluirIdentificacaoNaAutomacao Then
                'NoPosicaoRegistro não tem nenhuma identificação então terei que adicionar na automação
                With New TarefaIdentificacaoRFIDAutomacaoBO(BDados)
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAutomacaoBomba = Item.CdAutomacaoBomba
                    .DsIdentificadorCartao = DsIdentificadorCartao
                    .NoTarefa = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.IncluirIdentificacaoNaAutomacao
                    .IcConcluido = False
                    ._incluir()
                End With
            ElseIf NoPosicaoRegistro = 0 AndAlso NoAndamentoTarefaIdentificacaoRFIDAutomacao = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.IncluirIdentificacaoNaListaNegra Then
                'Não tenho nenhuma identificação então terei que adicionar a identificação no leitor e na lista negra
                'Lista Negra
                With New TarefaIdentificacaoRFIDAutomacaoBO(BDados)
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAutomacaoBomba = Item.CdAutomacaoBomba
                    .DsIdentificadorCartao = DsIdentificadorCartao
                    .NoTarefa = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.IncluirIdentificacaoNaAutomacao
                    .IcConcluido = False
                    ._incluir()
                End With
                With New TarefaIdentificacaoRFIDAutomacaoBO(BDados)
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAutomacaoBomba = Item.CdAutomacaoBomba
                    .DsIdentificadorCartao = DsIdentificadorCartao
                    .NoTarefa = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.IncluirIdentificacaoNaListaNegra
                    .IcConcluido = False
                    ._incluir()
                End With
            ElseIf NoPosicaoRegistro > 0 AndAlso NoAndamentoTarefaIdentificacaoRFIDAutomacao = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.IncluirIdentificacaoNaListaNegra Then
                'Lista Negra
                With New TarefaIdentificacaoRFIDAutomacaoBO(BDados)
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAutomacaoBomba = Item.CdAutomacaoBomba
                    .DsIdentificadorCartao = DsIdentificadorCartao
                    .NoTarefa = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.IncluirIdentificacaoNaListaNegra
                    .IcConcluido = False
                    ._incluir()
                End With
            ElseIf NoPosicaoRegistro > 0 AndAlso NoAndamentoTarefaIdentificacaoRFIDAutomacao = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.ExcluirIdentificacaoDaListaNegra Then
                'Excluindo da lista Negra
                With New TarefaIdentificacaoRFIDAutomacaoBO(BDados)
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAutomacaoBomba = Item.CdAutomacaoBomba
                    .DsIdentificadorCartao = DsIdentificadorCartao
                    .NoTarefa = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.ExcluirIdentificacaoDaListaNegra
                    .IcConcluido = False
                    ._incluir()
                End With
            ElseIf NoPosicaoRegistro > 0 AndAlso NoAndamentoTarefaIdentificacaoRFIDAutomacao = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.IncluirIdentificacaoNaAutomacao Then
                'A identificação já esta salva na automação
            ElseIf NoPosicaoRegistro > 0 AndAlso NoAndamentoTarefaIdentificacaoRFIDAutomacao = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.ExcluirIdentificacaoNaAutomacao Then
                'Excluindo da Automação
                With New TarefaIdentificacaoRFIDAutomacaoBO(BDados)
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAutomacaoBomba = Item.CdAutomacaoBomba
                    .DsIdentificadorCartao = DsIdentificadorCartao
                    .NoTarefa = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.ExcluirIdentificacaoNaAutomacao
                    .IcConcluido = False
                    ._incluir()
                End With
            End If
        Next
    End Sub
    '28/06/2024
    Friend Sub _IncluirTarefaIdentificacaoRFIDAutomacao(CdPessoaUsuaria As Integer)
        ' Queues a blacklist task for every card the card BP selects for this company. The card BP
        ' decides per card what task rows result, and a new CartaoRfIdBP is built for each card on
        ' this instance's handle.
        Dim colCartoesQueDevemSerAdicionadosNaListaNegra As New List(Of CartaoRfIdBO)
        colCartoesQueDevemSerAdicionadosNaListaNegra = _cartaoRfIdBP()._consultarCartoesQueSeraoIncluidosNaListaNegra(CdPessoaUsuaria)
        For Each CartaoRfIdBO As CartaoRfIdBO In colCartoesQueDevemSerAdicionadosNaListaNegra
            With CartaoRfIdBO
                _cartaoRfIdBP()._incluirTarefaIdentificacaoRFIDAutomacao(CartaoRfIdBO, Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.IncluirIdentificacaoNaListaNegra)
            End With
        Next

    End Sub
#End Region

End Class
