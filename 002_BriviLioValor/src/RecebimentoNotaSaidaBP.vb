' Business logic for RecebimentoNotaSaida records: it binds to one BancoDeDados chosen by system
' module, reads rows into RecebimentoNotaSaidaBO objects, and passes saves, inserts, updates and
' deletes to each BO's own internal methods. Reads go through a DAL obtained from FabricaDeDados,
' which returns a DbDataReader that is mapped column by column. Each public data method runs any
' argument check first. It then opens the connection and calls _acessoPermitido, which loads the
' user through Contexto on that connection, does its work, and closes the connection in Finally.
' The Friend variants _consultar and _obter neither open nor close the connection, so they run on
' a connection a caller already holds. Salvar and Excluir close the connection after the
' permission check and reopen it inside a RequiresNew TransactionScope, so their writes commit or
' roll back together.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Exception

''' <summary>
''' Holds one BancoDeDados and one user for its whole life, and every method works through that
''' single instance. The methods pass this BDados to each BO through DefinirBDados or the BO
''' constructor, so opening or closing it here changes the connection state those BOs see.
''' </summary>
Public Class RecebimentoNotaSaidaBP

    ''' <summary>
    ''' Set only by a constructor. The module constructor leaves it Nothing when the module matches
    ''' none of its cases, and then every data method fails on its first BDados call.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Only _acessoPermitido reads it, passing it to Contexto._obterUsuario on every permission
    ''' check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Event AndamentoRecebimentoNotaSaida(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws ContrutorBPSemModuloException. An instance can therefore only be built with a
    ''' module or an existing BancoDeDados, and no object can reach the data methods without a
    ''' database.
    ''' </summary>
    Sub New()

        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RecebimentoNotaSaidaBP sem informar o módulo do Sistema")

    End Sub

    ''' <summary>
    ''' Cria uma inst&#226;ncia da classe de neg&#243;cio de processo, para C&#243;digo n&#227;o validando usuario
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Maps each of the eleven listed modules to a new BancoDeDados for that same module. A
        ' module value outside these cases creates nothing and leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Fisico
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Fisico, "")
            Case Comum.Enumerador.ModuloSistema.Principal
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Principal, "")
            Case Comum.Enumerador.ModuloSistema.Novo
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Novo, "")
            Case Comum.Enumerador.ModuloSistema.Desenvolvimento
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Desenvolvimento, "")
            Case Comum.Enumerador.ModuloSistema.Pronto_Rapido
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Pronto_Rapido, "")
            Case Comum.Enumerador.ModuloSistema.ProntoFiscal
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ProntoFiscal, "")
            Case Comum.Enumerador.ModuloSistema.RVA
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.RVA, "")
            Case Comum.Enumerador.ModuloSistema.UNL
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.UNL, "")
            Case Comum.Enumerador.ModuloSistema.CD_AldaRel
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CD_AldaRel, "")
            Case Comum.Enumerador.ModuloSistema.DTM
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.DTM, "")
            Case Comum.Enumerador.ModuloSistema.CWB
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CWB, "")
        End Select

        ' Stored regardless of which branch ran above. A later failure on BDados therefore points
        ' at the module value, not at the user.
        Me._usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Lets code in the same assembly hand over a BancoDeDados built elsewhere, so this object
    ''' shares that instance and its connection state instead of creating its own. Neither argument
    ''' is checked for Nothing.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)

        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO

    End Sub

#Region " Propriedades "

    ''' <summary>
    ''' Every method here reaches the database through this property. It returns the held instance
    ''' itself, so a caller that opens or closes it affects this class too.
    ''' </summary>
    Public ReadOnly Property BDados() As BriviLio.Valor.Comum.BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' The user object passed to Contexto on each permission check.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

#Region " Metodos "

    ''' <summary>
    ''' M&#233;todo que consulta as RecebimentoNotaSaida de acordo com os parametros recebidos.
    ''' </summary>
    ''' <returns>Cole&#231;&#227;o de RecebimentoNotaSaida recebendo como parametro: Codigo, Descricao </returns>
    ''' <remarks></remarks>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoNota As Int32 = 0, Optional ByVal NoRecebimento As Int32 = 0) As List(Of RecebimentoNotaSaidaBO)
        'Definir Objeto DAL
        Dim RecebimentoNotaSaidaDAL As BriviLio.Valor.IRecebimentoNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoNotaSaidaDAL
        ' Starts as Nothing so Finally can tell whether the DAL ever returned a reader. A failure
        ' in AbrirConexao or in the permission check reaches Finally with Dr still Nothing.
        Dim Dr As Common.DbDataReader = Nothing
        ' Created before any database work, so a query that matches no rows returns an empty list
        ' rather than Nothing.
        Dim Colecao As New List(Of RecebimentoNotaSaidaBO)
        Try
            ' Opened before the permission check because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario to load the user, and that lookup needs the connection.
            Me.BDados.AbrirConexao()

            ' 'Consultar' is one of the five names _acessoPermitido answers True for. The throw
            ' here runs only if that case ever returns False.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Consultar Colecao de RecebimentoNotaSaida utilizando a RecebimentoNotaSaidaDAL
            Dr = RecebimentoNotaSaidaDAL._consultar(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)
            ' Each Read moves to the next row, and one BO is built per row in the order the DAL
            ' returns them. The four filters, including their default zeros, go to the DAL
            ' unchanged, so how a zero filter behaves is decided there.
            While Dr.Read
                ' Every BO is built with this class's BDados, so all the objects in the returned
                ' list share one database instance with this class.
                Dim RecebimentoNotaSaidaNew As New RecebimentoNotaSaidaBO(Me.BDados)
                With RecebimentoNotaSaidaNew
                    ' Each column is tested against DBNull before conversion. A null numeric, date
                    ' or flag column becomes Nothing, which is the default of the property's type,
                    ' and a null text column becomes String.Empty. A column name the reader lacks
                    ' makes Item throw, and that aborts the whole query.
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(Dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    ' CByte throws OverflowException for any value outside 0 to 255. For example,
                    ' 300 or -1 in Cd_TipoNF fails the whole call, and the connection is still
                    ' closed by Finally.
                    If Not Dr.Item("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = CByte(Dr.Item("Cd_TipoNF")) Else .CdTipoNF = Nothing
                    If Not Dr.Item("No_Nota") Is DBNull.Value Then .NoNota = CInt(Dr.Item("No_Nota")) Else .NoNota = Nothing
                    If Not Dr.Item("Cd_AgenciaRec") Is DBNull.Value Then .CdAgenciaRec = CInt(Dr.Item("Cd_AgenciaRec")) Else .CdAgenciaRec = Nothing
                    If Not Dr.Item("Cd_BancoRec") Is DBNull.Value Then .CdBancoRec = CInt(Dr.Item("Cd_BancoRec")) Else .CdBancoRec = Nothing
                    If Not Dr.Item("Cd_Caixa") Is DBNull.Value Then .CdCaixa = CInt(Dr.Item("Cd_Caixa")) Else .CdCaixa = Nothing
                    ' Text columns go through CStr and fall back to String.Empty, so callers can
                    ' compare these properties without testing for Nothing.
                    If Not Dr.Item("Cd_CgcCpf0") Is DBNull.Value Then .CdCgcCpf0 = CStr(Dr.Item("Cd_CgcCpf0")) Else .CdCgcCpf0 = String.Empty
                    If Not Dr.Item("Cd_CgcCpf1") Is DBNull.Value Then .CdCgcCpf1 = CStr(Dr.Item("Cd_CgcCpf1")) Else .CdCgcCpf1 = String.Empty
                    If Not Dr.Item("Cd_Cmc7Rec") Is DBNull.Value Then .CdCmc7Rec = CStr(Dr.Item("Cd_Cmc7Rec")) Else .CdCmc7Rec = String.Empty
                    If Not Dr.Item("Cd_ContaAReceber") Is DBNull.Value Then .CdContaAReceber = CInt(Dr.Item("Cd_ContaAReceber")) Else .CdContaAReceber = Nothing
                    If Not Dr.Item("Cd_ContaRec") Is DBNull.Value Then .CdContaRec = CStr(Dr.Item("Cd_ContaRec")) Else .CdContaRec = String.Empty
                    ' Reads Cd_PessoaUsuaria again with the same test and conversion, so the
                    ' property ends with the same value it received at the top of the block.
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(Dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not Dr.Item("Cd_SequencialCartaFrete") Is DBNull.Value Then .CdSequencialCartaFrete = CInt(Dr.Item("Cd_SequencialCartaFrete")) Else .CdSequencialCartaFrete = Nothing
                    If Not Dr.Item("Cd_Tipo0") Is DBNull.Value Then .CdTipo0 = CInt(Dr.Item("Cd_Tipo0")) Else .CdTipo0 = Nothing
                    If Not Dr.Item("Cd_Tipo1") Is DBNull.Value Then .CdTipo1 = CInt(Dr.Item("Cd_Tipo1")) Else .CdTipo1 = Nothing
                    If Not Dr.Item("Cd_TipoRecebimento") Is DBNull.Value Then .CdTipoRecebimento = CInt(Dr.Item("Cd_TipoRecebimento")) Else .CdTipoRecebimento = Nothing
                    ' CDate keeps the reader's date value. A null date becomes Nothing, which for
                    ' a plain Date property is DateTime.MinValue (1/1/0001 00:00:00).
                    If Not Dr.Item("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = CDate(Dr.Item("Dt_Lancamento")) Else .DtLancamento = Nothing
                    If Not Dr.Item("Dt_Recebimento") Is DBNull.Value Then .DtRecebimento = CDate(Dr.Item("Dt_Recebimento")) Else .DtRecebimento = Nothing
                    ' CBool turns a numeric flag into False for zero and True for any other
                    ' number; for example, 1 and -1 both give True. A null flag becomes Nothing,
                    ' which is False for a plain Boolean property.
                    If Not Dr.Item("Ic_AjusteTipoRecebimento") Is DBNull.Value Then .IcAjusteTipoRecebimento = CBool(Dr.Item("Ic_AjusteTipoRecebimento")) Else .IcAjusteTipoRecebimento = Nothing
                    If Not Dr.Item("Ic_Depositado") Is DBNull.Value Then .IcDepositado = CBool(Dr.Item("Ic_Depositado")) Else .IcDepositado = Nothing
                    If Not Dr.Item("Ic_Recebido") Is DBNull.Value Then .IcRecebido = CBool(Dr.Item("Ic_Recebido")) Else .IcRecebido = Nothing
                    If Not Dr.Item("Ic_Suprimento") Is DBNull.Value Then .IcSuprimento = CBool(Dr.Item("Ic_Suprimento")) Else .IcSuprimento = Nothing
                    If Not Dr.Item("Nm_IdDocumentoRec") Is DBNull.Value Then .NmIdDocumentoRec = CStr(Dr.Item("Nm_IdDocumentoRec")) Else .NmIdDocumentoRec = String.Empty
                    If Not Dr.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then .NoLancamentoCaixaGeral = CInt(Dr.Item("No_LancamentoCaixaGeral")) Else .NoLancamentoCaixaGeral = Nothing
                    If Not Dr.Item("No_LanCcBancaria") Is DBNull.Value Then .NoLanCcBancaria = CInt(Dr.Item("No_LanCcBancaria")) Else .NoLanCcBancaria = Nothing
                    If Not Dr.Item("No_Recebimento") Is DBNull.Value Then .NoRecebimento = CInt(Dr.Item("No_Recebimento")) Else .NoRecebimento = Nothing
                    If Not Dr.Item("No_Sangria") Is DBNull.Value Then .NoSangria = CInt(Dr.Item("No_Sangria")) Else .NoSangria = Nothing
                    ' CInt rounds a fractional value to the nearest integer, with ties going to
                    ' the even one: 2.5 becomes 2 and 3.5 becomes 4. It throws OverflowException
                    ' outside the Int32 range.
                    If Not Dr.Item("Qt_DiasAtraso") Is DBNull.Value Then .QtDiasAtraso = CInt(Dr.Item("Qt_DiasAtraso")) Else .QtDiasAtraso = Nothing
                    If Not Dr.Item("Tp_DocDebito") Is DBNull.Value Then .TpDocDebito = CByte(Dr.Item("Tp_DocDebito")) Else .TpDocDebito = Nothing
                    If Not Dr.Item("Tp_Operacao") Is DBNull.Value Then .TpOperacao = CByte(Dr.Item("Tp_Operacao")) Else .TpOperacao = Nothing
                    ' Rate and amount columns use CDec, which keeps exact decimal digits rather
                    ' than binary floating point, so amounts such as 0.10 arrive unchanged.
                    If Not Dr.Item("Tx_MoraRec") Is DBNull.Value Then .TxMoraRec = CDec(Dr.Item("Tx_MoraRec")) Else .TxMoraRec = Nothing
                    If Not Dr.Item("Vl_Amortizacao") Is DBNull.Value Then .VlAmortizacao = CDec(Dr.Item("Vl_Amortizacao")) Else .VlAmortizacao = Nothing
                    If Not Dr.Item("Vl_JurosRec") Is DBNull.Value Then .VlJurosRec = CDec(Dr.Item("Vl_JurosRec")) Else .VlJurosRec = Nothing
                    If Not Dr.Item("Vl_Recebimento") Is DBNull.Value Then .VlRecebimento = CDec(Dr.Item("Vl_Recebimento")) Else .VlRecebimento = Nothing
                    If Not Dr.Item("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = CInt(Dr.Item("Cd_Funcionario")) Else .CdFuncionario = Nothing
                    If Not Dr.Item("Nm_Funcionario") Is DBNull.Value Then .NmFuncionario = CStr(Dr.Item("Nm_Funcionario")) Else .NmFuncionario = String.Empty
                    If Not Dr.Item("OrigemRecebimento") Is DBNull.Value Then .OrigemRecebimento = CStr(Dr.Item("OrigemRecebimento")) Else .OrigemRecebimento = String.Empty
                    If Not Dr.Item("Nm_TipoRecebimento") Is DBNull.Value Then .NmTipoRecebimento = CStr(Dr.Item("Nm_TipoRecebimento")) Else .NmTipoRecebimento = String.Empty
                    If Not Dr.Item("Ds_Abertura") Is DBNull.Value Then .DsAbertura = CStr(Dr.Item("Ds_Abertura")) Else .DsAbertura = String.Empty
                    If Not Dr.Item("No_Sequencial") Is DBNull.Value Then .NoSequencial = CStr(Dr.Item("No_Sequencial")) Else .NoSequencial = String.Empty
                    If Not Dr.Item("Ds_Autorizacao") Is DBNull.Value Then .DsAutorizacao = CStr(Dr.Item("Ds_Autorizacao")) Else .DsAutorizacao = String.Empty
                    If Not Dr.Item("Cd_BandeiraCartao") Is DBNull.Value Then .CdBandeiraCartao = CInt(Dr.Item("Cd_BandeiraCartao")) Else .CdBandeiraCartao = Nothing
                    If Not Dr.Item("Qt_Parcelas") Is DBNull.Value Then .QtParcelas = CInt(Dr.Item("Qt_Parcelas")) Else .QtParcelas = Nothing
                    If Not Dr.Item("Qt_PrazoRecebimento") Is DBNull.Value Then .QtPrazoRecebimento = CInt(Dr.Item("Qt_PrazoRecebimento")) Else .QtPrazoRecebimento = Nothing
                    If Not Dr.Item("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = CInt(Dr.Item("Cd_CaixaOrigem")) Else .CdCaixaOrigem = Nothing
                    If Not Dr.Item("Vl_Tarifa") Is DBNull.Value Then .VlTarifa = CDec(Dr.Item("Vl_Tarifa")) Else .VlTarifa = Nothing
                    ' No_Transacao is the only column converted with CLng, so values above
                    ' Int32.MaxValue (2147483647) survive here where CInt would overflow.
                    If Not Dr.Item("No_Transacao") Is DBNull.Value Then .NoTransacao = CLng(Dr.Item("No_Transacao")) Else .NoTransacao = Nothing
                    If Not Dr.Item("No_TipoBandeiraCartao") Is DBNull.Value Then .NoTipoBandeiraCartao = CInt(Dr.Item("No_TipoBandeiraCartao")) Else .NoTipoBandeiraCartao = Nothing
                    If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(Dr.Item("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not Dr.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(Dr.Item("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
                ' The BO is added only after every column has mapped. A conversion failure on any
                ' row abandons the whole list, including rows already collected.
                Colecao.Add(RecebimentoNotaSaidaNew)
            End While
        Catch ex As Exception
            ' Rethrows the caught exception. Finally still runs during unwinding, so the
            ' connection and reader are closed before the caller sees the error.
            Throw ex
        Finally
            ' Closes the connection first and then the reader, on success and on failure alike.
            Me.BDados.FecharConexao()
            ' The reader is closed only if the DAL call happened. If an earlier step failed, Dr is
            ' still Nothing.
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        ' Reached only when no exception escaped. The list holds one BO per row read, or none.
        Return Colecao
    End Function

    ''' <summary>
    ''' M&#233;todo que retorna um RecebimentoNotaSaida baseado no seu identificador
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Codigo do RecebimentoNotaSaida que se deseja obter</param>
    ''' <returns>RecebimentoNotaSaidaBO do C&#243;digo informado</returns>
    ''' <remarks></remarks>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoNota As Int32, ByRef NoRecebimento As Int32) As RecebimentoNotaSaidaBO
        ' Rejects the lookup only when all four keys are zero. And evaluates every comparison, and
        ' one nonzero key is enough to go on. For example, (0, 0, 0, 17) reaches the DAL, while
        ' (0, 0, 0, 0) throws before any connection is opened.
        If CdPessoaUsuaria = 0 And CdTipoNF = 0 And NoNota = 0 And NoRecebimento = 0 Then
            Throw New Exception("Erro na consulta da RecebimentoNotaSaida, não foi informado o código para pesquisa")
        End If
        'Definir Objeto DAL
        Dim RecebimentoNotaSaidaDAL As BriviLio.Valor.IRecebimentoNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoNotaSaidaDAL
        ' Has no initializer, but a VB local reference variable starts as Nothing, so the Finally
        ' check still works when the DAL is never reached.
        Dim Dr As Common.DbDataReader
        ' Stays Nothing unless a row is read, so a key that matches nothing returns Nothing
        ' instead of throwing.
        Dim RecebimentoNotaSaidaNew As RecebimentoNotaSaidaBO = Nothing
        Try
            ' Opened only after the key check, so the all-zero case never touches the database.
            Me.BDados.AbrirConexao()

            ' Uses the same 'Consultar' name as Consultar, so listing records and reading one
            ' record share one permission.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Consultar Colecao de RecebimentoNotaSaida utilizando a RecebimentoNotaSaidaDAL
            Dr = RecebimentoNotaSaidaDAL._obter(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)
            ' Only the first row is read. Any further rows the DAL returns are left unread and
            ' released when the reader is closed.
            If Dr.Read Then
                ' The BO is created inside this If, so a lookup with no match builds no object at
                ' all.
                RecebimentoNotaSaidaNew = New RecebimentoNotaSaidaBO(Me.BDados)
                With RecebimentoNotaSaidaNew
                    ' This mapping matches Consultar column for column, and _consultar and _obter
                    ' repeat it. A column added to one copy must be added to all four, or the same
                    ' record will look different depending on which method loaded it.
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(Dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not Dr.Item("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = CByte(Dr.Item("Cd_TipoNF")) Else .CdTipoNF = Nothing
                    If Not Dr.Item("No_Nota") Is DBNull.Value Then .NoNota = CInt(Dr.Item("No_Nota")) Else .NoNota = Nothing
                    If Not Dr.Item("Cd_AgenciaRec") Is DBNull.Value Then .CdAgenciaRec = CInt(Dr.Item("Cd_AgenciaRec")) Else .CdAgenciaRec = Nothing
                    If Not Dr.Item("Cd_BancoRec") Is DBNull.Value Then .CdBancoRec = CInt(Dr.Item("Cd_BancoRec")) Else .CdBancoRec = Nothing
                    If Not Dr.Item("Cd_Caixa") Is DBNull.Value Then .CdCaixa = CInt(Dr.Item("Cd_Caixa")) Else .CdCaixa = Nothing
                    If Not Dr.Item("Cd_CgcCpf0") Is DBNull.Value Then .CdCgcCpf0 = CStr(Dr.Item("Cd_CgcCpf0")) Else .CdCgcCpf0 = String.Empty
                    If Not Dr.Item("Cd_CgcCpf1") Is DBNull.Value Then .CdCgcCpf1 = CStr(Dr.Item("Cd_CgcCpf1")) Else .CdCgcCpf1 = String.Empty
                    If Not Dr.Item("Cd_Cmc7Rec") Is DBNull.Value Then .CdCmc7Rec = CStr(Dr.Item("Cd_Cmc7Rec")) Else .CdCmc7Rec = String.Empty
                    If Not Dr.Item("Cd_ContaAReceber") Is DBNull.Value Then .CdContaAReceber = CInt(Dr.Item("Cd_ContaAReceber")) Else .CdContaAReceber = Nothing
                    If Not Dr.Item("Cd_ContaRec") Is DBNull.Value Then .CdContaRec = CStr(Dr.Item("Cd_ContaRec")) Else .CdContaRec = String.Empty
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(Dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not Dr.Item("Cd_SequencialCartaFrete") Is DBNull.Value Then .CdSequencialCartaFrete = CInt(Dr.Item("Cd_SequencialCartaFrete")) Else .CdSequencialCartaFrete = Nothing
                    If Not Dr.Item("Cd_Tipo0") Is DBNull.Value Then .CdTipo0 = CInt(Dr.Item("Cd_Tipo0")) Else .CdTipo0 = Nothing
                    If Not Dr.Item("Cd_Tipo1") Is DBNull.Value Then .CdTipo1 = CInt(Dr.Item("Cd_Tipo1")) Else .CdTipo1 = Nothing
                    If Not Dr.Item("Cd_TipoRecebimento") Is DBNull.Value Then .CdTipoRecebimento = CInt(Dr.Item("Cd_TipoRecebimento")) Else .CdTipoRecebimento = Nothing
                    If Not Dr.Item("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = CDate(Dr.Item("Dt_Lancamento")) Else .DtLancamento = Nothing
                    If Not Dr.Item("Dt_Recebimento") Is DBNull.Value Then .DtRecebimento = CDate(Dr.Item("Dt_Recebimento")) Else .DtRecebimento = Nothing
                    If Not Dr.Item("Ic_AjusteTipoRecebimento") Is DBNull.Value Then .IcAjusteTipoRecebimento = CBool(Dr.Item("Ic_AjusteTipoRecebimento")) Else .IcAjusteTipoRecebimento = Nothing
                    If Not Dr.Item("Ic_Depositado") Is DBNull.Value Then .IcDepositado = CBool(Dr.Item("Ic_Depositado")) Else .IcDepositado = Nothing
                    If Not Dr.Item("Ic_Recebido") Is DBNull.Value Then .IcRecebido = CBool(Dr.Item("Ic_Recebido")) Else .IcRecebido = Nothing
                    If Not Dr.Item("Ic_Suprimento") Is DBNull.Value Then .IcSuprimento = CBool(Dr.Item("Ic_Suprimento")) Else .IcSuprimento = Nothing
                    If Not Dr.Item("Nm_IdDocumentoRec") Is DBNull.Value Then .NmIdDocumentoRec = CStr(Dr.Item("Nm_IdDocumentoRec")) Else .NmIdDocumentoRec = String.Empty
                    If Not Dr.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then .NoLancamentoCaixaGeral = CInt(Dr.Item("No_LancamentoCaixaGeral")) Else .NoLancamentoCaixaGeral = Nothing
                    If Not Dr.Item("No_LanCcBancaria") Is DBNull.Value Then .NoLanCcBancaria = CInt(Dr.Item("No_LanCcBancaria")) Else .NoLanCcBancaria = Nothing
                    If Not Dr.Item("No_Recebimento") Is DBNull.Value Then .NoRecebimento = CInt(Dr.Item("No_Recebimento")) Else .NoRecebimento = Nothing
                    If Not Dr.Item("No_Sangria") Is DBNull.Value Then .NoSangria = CInt(Dr.Item("No_Sangria")) Else .NoSangria = Nothing
                    If Not Dr.Item("Qt_DiasAtraso") Is DBNull.Value Then .QtDiasAtraso = CInt(Dr.Item("Qt_DiasAtraso")) Else .QtDiasAtraso = Nothing
                    If Not Dr.Item("Tp_DocDebito") Is DBNull.Value Then .TpDocDebito = CByte(Dr.Item("Tp_DocDebito")) Else .TpDocDebito = Nothing
                    If Not Dr.Item("Tp_Operacao") Is DBNull.Value Then .TpOperacao = CByte(Dr.Item("Tp_Operacao")) Else .TpOperacao = Nothing
                    If Not Dr.Item("Tx_MoraRec") Is DBNull.Value Then .TxMoraRec = CDec(Dr.Item("Tx_MoraRec")) Else .TxMoraRec = Nothing
                    If Not Dr.Item("Vl_Amortizacao") Is DBNull.Value Then .VlAmortizacao = CDec(Dr.Item("Vl_Amortizacao")) Else .VlAmortizacao = Nothing
                    If Not Dr.Item("Vl_JurosRec") Is DBNull.Value Then .VlJurosRec = CDec(Dr.Item("Vl_JurosRec")) Else .VlJurosRec = Nothing
                    If Not Dr.Item("Vl_Recebimento") Is DBNull.Value Then .VlRecebimento = CDec(Dr.Item("Vl_Recebimento")) Else .VlRecebimento = Nothing
                    If Not Dr.Item("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = CInt(Dr.Item("Cd_Funcionario")) Else .CdFuncionario = Nothing
                    If Not Dr.Item("Nm_Funcionario") Is DBNull.Value Then .NmFuncionario = CStr(Dr.Item("Nm_Funcionario")) Else .NmFuncionario = String.Empty
                    If Not Dr.Item("OrigemRecebimento") Is DBNull.Value Then .OrigemRecebimento = CStr(Dr.Item("OrigemRecebimento")) Else .OrigemRecebimento = String.Empty
                    If Not Dr.Item("Nm_TipoRecebimento") Is DBNull.Value Then .NmTipoRecebimento = CStr(Dr.Item("Nm_TipoRecebimento")) Else .NmTipoRecebimento = String.Empty
                    If Not Dr.Item("Ds_Abertura") Is DBNull.Value Then .DsAbertura = CStr(Dr.Item("Ds_Abertura")) Else .DsAbertura = String.Empty
                    If Not Dr.Item("No_Sequencial") Is DBNull.Value Then .NoSequencial = CStr(Dr.Item("No_Sequencial")) Else .NoSequencial = String.Empty
                    If Not Dr.Item("Ds_Autorizacao") Is DBNull.Value Then .DsAutorizacao = CStr(Dr.Item("Ds_Autorizacao")) Else .DsAutorizacao = String.Empty
                    If Not Dr.Item("Cd_BandeiraCartao") Is DBNull.Value Then .CdBandeiraCartao = CInt(Dr.Item("Cd_BandeiraCartao")) Else .CdBandeiraCartao = Nothing
                    If Not Dr.Item("Qt_Parcelas") Is DBNull.Value Then .QtParcelas = CInt(Dr.Item("Qt_Parcelas")) Else .QtParcelas = Nothing
                    If Not Dr.Item("Qt_PrazoRecebimento") Is DBNull.Value Then .QtPrazoRecebimento = CInt(Dr.Item("Qt_PrazoRecebimento")) Else .QtPrazoRecebimento = Nothing
                    If Not Dr.Item("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = CInt(Dr.Item("Cd_CaixaOrigem")) Else .CdCaixaOrigem = Nothing
                    If Not Dr.Item("Vl_Tarifa") Is DBNull.Value Then .VlTarifa = CDec(Dr.Item("Vl_Tarifa")) Else .VlTarifa = Nothing
                    If Not Dr.Item("No_Transacao") Is DBNull.Value Then .NoTransacao = CLng(Dr.Item("No_Transacao")) Else .NoTransacao = Nothing
                    If Not Dr.Item("No_TipoBandeiraCartao") Is DBNull.Value Then .NoTipoBandeiraCartao = CInt(Dr.Item("No_TipoBandeiraCartao")) Else .NoTipoBandeiraCartao = Nothing
                    If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(Dr.Item("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not Dr.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(Dr.Item("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection this method opened, also when the key matched nothing or the
            ' permission lookup failed.
            Me.BDados.FecharConexao()
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        ' Nothing when no row matched, so callers need a Nothing check before using the result.
        Return RecebimentoNotaSaidaNew
    End Function

    ''' <summary>
    ''' M&#233;todo que consulta as RecebimentoNotaSaida de acordo com os parametros recebidos.
    ''' </summary>
    ''' <returns>Cole&#231;&#227;o de RecebimentoNotaSaida recebendo como parametro: Codigo, Descricao </returns>
    ''' <remarks></remarks>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoNota As Int32 = 0, Optional ByVal NoRecebimento As Int32 = 0) As List(Of RecebimentoNotaSaidaBO)
        'Definir Objeto DAL
        Dim RecebimentoNotaSaidaDAL As BriviLio.Valor.IRecebimentoNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoNotaSaidaDAL
        ' Same locals as Consultar. The difference is that this version never opens or closes
        ' BDados.
        Dim Dr As Common.DbDataReader = Nothing
        Dim Colecao As New List(Of RecebimentoNotaSaidaBO)
        Try

            ' No AbrirConexao comes before this check, so both the Contexto user lookup and the
            ' DAL query run on whatever connection state the caller left. A caller that already
            ' opened BDados, even inside a TransactionScope, can query without this method closing
            ' it.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Consultar Colecao de RecebimentoNotaSaida utilizando a RecebimentoNotaSaidaDAL
            Dr = RecebimentoNotaSaidaDAL._consultar(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)
            ' Same row loop as Consultar: one BO per row, all bound to this class's BDados.
            While Dr.Read
                Dim RecebimentoNotaSaidaNew As New RecebimentoNotaSaidaBO(Me.BDados)
                With RecebimentoNotaSaidaNew
                    ' Null handling follows Consultar: Nothing for numeric, date and flag columns,
                    ' and String.Empty for text columns.
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(Dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not Dr.Item("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = CByte(Dr.Item("Cd_TipoNF")) Else .CdTipoNF = Nothing
                    If Not Dr.Item("No_Nota") Is DBNull.Value Then .NoNota = CInt(Dr.Item("No_Nota")) Else .NoNota = Nothing
                    If Not Dr.Item("Cd_AgenciaRec") Is DBNull.Value Then .CdAgenciaRec = CInt(Dr.Item("Cd_AgenciaRec")) Else .CdAgenciaRec = Nothing
                    If Not Dr.Item("Cd_BancoRec") Is DBNull.Value Then .CdBancoRec = CInt(Dr.Item("Cd_BancoRec")) Else .CdBancoRec = Nothing
                    If Not Dr.Item("Cd_Caixa") Is DBNull.Value Then .CdCaixa = CInt(Dr.Item("Cd_Caixa")) Else .CdCaixa = Nothing
                    If Not Dr.Item("Cd_CgcCpf0") Is DBNull.Value Then .CdCgcCpf0 = CStr(Dr.Item("Cd_CgcCpf0")) Else .CdCgcCpf0 = String.Empty
                    If Not Dr.Item("Cd_CgcCpf1") Is DBNull.Value Then .CdCgcCpf1 = CStr(Dr.Item("Cd_CgcCpf1")) Else .CdCgcCpf1 = String.Empty
                    If Not Dr.Item("Cd_Cmc7Rec") Is DBNull.Value Then .CdCmc7Rec = CStr(Dr.Item("Cd_Cmc7Rec")) Else .CdCmc7Rec = String.Empty
                    If Not Dr.Item("Cd_ContaAReceber") Is DBNull.Value Then .CdContaAReceber = CInt(Dr.Item("Cd_ContaAReceber")) Else .CdContaAReceber = Nothing
                    If Not Dr.Item("Cd_ContaRec") Is DBNull.Value Then .CdContaRec = CStr(Dr.Item("Cd_ContaRec")) Else .CdContaRec = String.Empty
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(Dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not Dr.Item("Cd_SequencialCartaFrete") Is DBNull.Value Then .CdSequencialCartaFrete = CInt(Dr.Item("Cd_SequencialCartaFrete")) Else .CdSequencialCartaFrete = Nothing
                    If Not Dr.Item("Cd_Tipo0") Is DBNull.Value Then .CdTipo0 = CInt(Dr.Item("Cd_Tipo0")) Else .CdTipo0 = Nothing
                    If Not Dr.Item("Cd_Tipo1") Is DBNull.Value Then .CdTipo1 = CInt(Dr.Item("Cd_Tipo1")) Else .CdTipo1 = Nothing
                    If Not Dr.Item("Cd_TipoRecebimento") Is DBNull.Value Then .CdTipoRecebimento = CInt(Dr.Item("Cd_TipoRecebimento")) Else .CdTipoRecebimento = Nothing
                    If Not Dr.Item("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = CDate(Dr.Item("Dt_Lancamento")) Else .DtLancamento = Nothing
                    If Not Dr.Item("Dt_Recebimento") Is DBNull.Value Then .DtRecebimento = CDate(Dr.Item("Dt_Recebimento")) Else .DtRecebimento = Nothing
                    If Not Dr.Item("Ic_AjusteTipoRecebimento") Is DBNull.Value Then .IcAjusteTipoRecebimento = CBool(Dr.Item("Ic_AjusteTipoRecebimento")) Else .IcAjusteTipoRecebimento = Nothing
                    If Not Dr.Item("Ic_Depositado") Is DBNull.Value Then .IcDepositado = CBool(Dr.Item("Ic_Depositado")) Else .IcDepositado = Nothing
                    If Not Dr.Item("Ic_Recebido") Is DBNull.Value Then .IcRecebido = CBool(Dr.Item("Ic_Recebido")) Else .IcRecebido = Nothing
                    If Not Dr.Item("Ic_Suprimento") Is DBNull.Value Then .IcSuprimento = CBool(Dr.Item("Ic_Suprimento")) Else .IcSuprimento = Nothing
                    If Not Dr.Item("Nm_IdDocumentoRec") Is DBNull.Value Then .NmIdDocumentoRec = CStr(Dr.Item("Nm_IdDocumentoRec")) Else .NmIdDocumentoRec = String.Empty
                    If Not Dr.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then .NoLancamentoCaixaGeral = CInt(Dr.Item("No_LancamentoCaixaGeral")) Else .NoLancamentoCaixaGeral = Nothing
                    If Not Dr.Item("No_LanCcBancaria") Is DBNull.Value Then .NoLanCcBancaria = CInt(Dr.Item("No_LanCcBancaria")) Else .NoLanCcBancaria = Nothing
                    If Not Dr.Item("No_Recebimento") Is DBNull.Value Then .NoRecebimento = CInt(Dr.Item("No_Recebimento")) Else .NoRecebimento = Nothing
                    If Not Dr.Item("No_Sangria") Is DBNull.Value Then .NoSangria = CInt(Dr.Item("No_Sangria")) Else .NoSangria = Nothing
                    If Not Dr.Item("Qt_DiasAtraso") Is DBNull.Value Then .QtDiasAtraso = CInt(Dr.Item("Qt_DiasAtraso")) Else .QtDiasAtraso = Nothing
                    If Not Dr.Item("Tp_DocDebito") Is DBNull.Value Then .TpDocDebito = CByte(Dr.Item("Tp_DocDebito")) Else .TpDocDebito = Nothing
                    If Not Dr.Item("Tp_Operacao") Is DBNull.Value Then .TpOperacao = CByte(Dr.Item("Tp_Operacao")) Else .TpOperacao = Nothing
                    If Not Dr.Item("Tx_MoraRec") Is DBNull.Value Then .TxMoraRec = CDec(Dr.Item("Tx_MoraRec")) Else .TxMoraRec = Nothing
                    If Not Dr.Item("Vl_Amortizacao") Is DBNull.Value Then .VlAmortizacao = CDec(Dr.Item("Vl_Amortizacao")) Else .VlAmortizacao = Nothing
                    If Not Dr.Item("Vl_JurosRec") Is DBNull.Value Then .VlJurosRec = CDec(Dr.Item("Vl_JurosRec")) Else .VlJurosRec = Nothing
                    If Not Dr.Item("Vl_Recebimento") Is DBNull.Value Then .VlRecebimento = CDec(Dr.Item("Vl_Recebimento")) Else .VlRecebimento = Nothing
                    If Not Dr.Item("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = CInt(Dr.Item("Cd_Funcionario")) Else .CdFuncionario = Nothing
                    If Not Dr.Item("Nm_Funcionario") Is DBNull.Value Then .NmFuncionario = CStr(Dr.Item("Nm_Funcionario")) Else .NmFuncionario = String.Empty
                    If Not Dr.Item("OrigemRecebimento") Is DBNull.Value Then .OrigemRecebimento = CStr(Dr.Item("OrigemRecebimento")) Else .OrigemRecebimento = String.Empty
                    If Not Dr.Item("Nm_TipoRecebimento") Is DBNull.Value Then .NmTipoRecebimento = CStr(Dr.Item("Nm_TipoRecebimento")) Else .NmTipoRecebimento = String.Empty
                    If Not Dr.Item("Ds_Abertura") Is DBNull.Value Then .DsAbertura = CStr(Dr.Item("Ds_Abertura")) Else .DsAbertura = String.Empty
                    If Not Dr.Item("No_Sequencial") Is DBNull.Value Then .NoSequencial = CStr(Dr.Item("No_Sequencial")) Else .NoSequencial = String.Empty
                    If Not Dr.Item("Ds_Autorizacao") Is DBNull.Value Then .DsAutorizacao = CStr(Dr.Item("Ds_Autorizacao")) Else .DsAutorizacao = String.Empty
                    If Not Dr.Item("Cd_BandeiraCartao") Is DBNull.Value Then .CdBandeiraCartao = CInt(Dr.Item("Cd_BandeiraCartao")) Else .CdBandeiraCartao = Nothing
                    If Not Dr.Item("Qt_Parcelas") Is DBNull.Value Then .QtParcelas = CInt(Dr.Item("Qt_Parcelas")) Else .QtParcelas = Nothing
                    If Not Dr.Item("Qt_PrazoRecebimento") Is DBNull.Value Then .QtPrazoRecebimento = CInt(Dr.Item("Qt_PrazoRecebimento")) Else .QtPrazoRecebimento = Nothing
                    If Not Dr.Item("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = CInt(Dr.Item("Cd_CaixaOrigem")) Else .CdCaixaOrigem = Nothing
                    If Not Dr.Item("Vl_Tarifa") Is DBNull.Value Then .VlTarifa = CDec(Dr.Item("Vl_Tarifa")) Else .VlTarifa = Nothing
                    If Not Dr.Item("No_Transacao") Is DBNull.Value Then .NoTransacao = CLng(Dr.Item("No_Transacao")) Else .NoTransacao = Nothing
                    If Not Dr.Item("No_TipoBandeiraCartao") Is DBNull.Value Then .NoTipoBandeiraCartao = CInt(Dr.Item("No_TipoBandeiraCartao")) Else .NoTipoBandeiraCartao = Nothing
                    If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(Dr.Item("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not Dr.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(Dr.Item("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
                ' Added only once the whole row is mapped. A failed conversion discards every row
                ' collected so far.
                Colecao.Add(RecebimentoNotaSaidaNew)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader. The connection is left open or closed as the caller had it,
            ' since this method never opened it.
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        ' An empty list when no rows match.
        Return Colecao
    End Function

    ''' <summary>
    ''' M&#233;todo que retorna um RecebimentoNotaSaida baseado no seu identificador
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Codigo do RecebimentoNotaSaida que se deseja obter</param>
    ''' <returns>RecebimentoNotaSaidaBO do C&#243;digo informado</returns>
    ''' <remarks></remarks>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoNota As Int32, ByRef NoRecebimento As Int32) As RecebimentoNotaSaidaBO
        ' The same all-zero guard as Obter, thrown before any permission lookup or query.
        If CdPessoaUsuaria = 0 And CdTipoNF = 0 And NoNota = 0 And NoRecebimento = 0 Then
            Throw New Exception("Erro na consulta da RecebimentoNotaSaida, não foi informado o código para pesquisa")
        End If
        'Definir Objeto DAL
        Dim RecebimentoNotaSaidaDAL As BriviLio.Valor.IRecebimentoNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoNotaSaidaDAL
        ' Starts as Nothing by VB's default for locals, which the Nothing check in Finally relies
        ' on.
        Dim Dr As Common.DbDataReader
        Dim RecebimentoNotaSaidaNew As RecebimentoNotaSaidaBO = Nothing
        Try
            ' Unlike Obter, no connection is opened first, so Contexto._obterUsuario and the DAL
            ' both use the connection the caller prepared.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Consultar Colecao de RecebimentoNotaSaida utilizando a RecebimentoNotaSaidaDAL
            Dr = RecebimentoNotaSaidaDAL._obter(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)
            ' Only the first row is used, as in Obter.
            If Dr.Read Then
                RecebimentoNotaSaidaNew = New RecebimentoNotaSaidaBO(Me.BDados)
                With RecebimentoNotaSaidaNew
                    ' Same column mapping as the other three readers, so this BO gets the same
                    ' values Obter would give for the same row.
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(Dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not Dr.Item("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = CByte(Dr.Item("Cd_TipoNF")) Else .CdTipoNF = Nothing
                    If Not Dr.Item("No_Nota") Is DBNull.Value Then .NoNota = CInt(Dr.Item("No_Nota")) Else .NoNota = Nothing
                    If Not Dr.Item("Cd_AgenciaRec") Is DBNull.Value Then .CdAgenciaRec = CInt(Dr.Item("Cd_AgenciaRec")) Else .CdAgenciaRec = Nothing
                    If Not Dr.Item("Cd_BancoRec") Is DBNull.Value Then .CdBancoRec = CInt(Dr.Item("Cd_BancoRec")) Else .CdBancoRec = Nothing
                    If Not Dr.Item("Cd_Caixa") Is DBNull.Value Then .CdCaixa = CInt(Dr.Item("Cd_Caixa")) Else .CdCaixa = Nothing
                    If Not Dr.Item("Cd_CgcCpf0") Is DBNull.Value Then .CdCgcCpf0 = CStr(Dr.Item("Cd_CgcCpf0")) Else .CdCgcCpf0 = String.Empty
                    If Not Dr.Item("Cd_CgcCpf1") Is DBNull.Value Then .CdCgcCpf1 = CStr(Dr.Item("Cd_CgcCpf1")) Else .CdCgcCpf1 = String.Empty
                    If Not Dr.Item("Cd_Cmc7Rec") Is DBNull.Value Then .CdCmc7Rec = CStr(Dr.Item("Cd_Cmc7Rec")) Else .CdCmc7Rec = String.Empty
                    If Not Dr.Item("Cd_ContaAReceber") Is DBNull.Value Then .CdContaAReceber = CInt(Dr.Item("Cd_ContaAReceber")) Else .CdContaAReceber = Nothing
                    If Not Dr.Item("Cd_ContaRec") Is DBNull.Value Then .CdContaRec = CStr(Dr.Item("Cd_ContaRec")) Else .CdContaRec = String.Empty
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(Dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not Dr.Item("Cd_SequencialCartaFrete") Is DBNull.Value Then .CdSequencialCartaFrete = CInt(Dr.Item("Cd_SequencialCartaFrete")) Else .CdSequencialCartaFrete = Nothing
                    If Not Dr.Item("Cd_Tipo0") Is DBNull.Value Then .CdTipo0 = CInt(Dr.Item("Cd_Tipo0")) Else .CdTipo0 = Nothing
                    If Not Dr.Item("Cd_Tipo1") Is DBNull.Value Then .CdTipo1 = CInt(Dr.Item("Cd_Tipo1")) Else .CdTipo1 = Nothing
                    If Not Dr.Item("Cd_TipoRecebimento") Is DBNull.Value Then .CdTipoRecebimento = CInt(Dr.Item("Cd_TipoRecebimento")) Else .CdTipoRecebimento = Nothing
                    If Not Dr.Item("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = CDate(Dr.Item("Dt_Lancamento")) Else .DtLancamento = Nothing
                    If Not Dr.Item("Dt_Recebimento") Is DBNull.Value Then .DtRecebimento = CDate(Dr.Item("Dt_Recebimento")) Else .DtRecebimento = Nothing
                    If Not Dr.Item("Ic_AjusteTipoRecebimento") Is DBNull.Value Then .IcAjusteTipoRecebimento = CBool(Dr.Item("Ic_AjusteTipoRecebimento")) Else .IcAjusteTipoRecebimento = Nothing
                    If Not Dr.Item("Ic_Depositado") Is DBNull.Value Then .IcDepositado = CBool(Dr.Item("Ic_Depositado")) Else .IcDepositado = Nothing
                    If Not Dr.Item("Ic_Recebido") Is DBNull.Value Then .IcRecebido = CBool(Dr.Item("Ic_Recebido")) Else .IcRecebido = Nothing
                    If Not Dr.Item("Ic_Suprimento") Is DBNull.Value Then .IcSuprimento = CBool(Dr.Item("Ic_Suprimento")) Else .IcSuprimento = Nothing
                    If Not Dr.Item("Nm_IdDocumentoRec") Is DBNull.Value Then .NmIdDocumentoRec = CStr(Dr.Item("Nm_IdDocumentoRec")) Else .NmIdDocumentoRec = String.Empty
                    If Not Dr.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then .NoLancamentoCaixaGeral = CInt(Dr.Item("No_LancamentoCaixaGeral")) Else .NoLancamentoCaixaGeral = Nothing
                    If Not Dr.Item("No_LanCcBancaria") Is DBNull.Value Then .NoLanCcBancaria = CInt(Dr.Item("No_LanCcBancaria")) Else .NoLanCcBancaria = Nothing
                    If Not Dr.Item("No_Recebimento") Is DBNull.Value Then .NoRecebimento = CInt(Dr.Item("No_Recebimento")) Else .NoRecebimento = Nothing
                    If Not Dr.Item("No_Sangria") Is DBNull.Value Then .NoSangria = CInt(Dr.Item("No_Sangria")) Else .NoSangria = Nothing
                    If Not Dr.Item("Qt_DiasAtraso") Is DBNull.Value Then .QtDiasAtraso = CInt(Dr.Item("Qt_DiasAtraso")) Else .QtDiasAtraso = Nothing
                    If Not Dr.Item("Tp_DocDebito") Is DBNull.Value Then .TpDocDebito = CByte(Dr.Item("Tp_DocDebito")) Else .TpDocDebito = Nothing
                    If Not Dr.Item("Tp_Operacao") Is DBNull.Value Then .TpOperacao = CByte(Dr.Item("Tp_Operacao")) Else .TpOperacao = Nothing
                    If Not Dr.Item("Tx_MoraRec") Is DBNull.Value Then .TxMoraRec = CDec(Dr.Item("Tx_MoraRec")) Else .TxMoraRec = Nothing
                    If Not Dr.Item("Vl_Amortizacao") Is DBNull.Value Then .VlAmortizacao = CDec(Dr.Item("Vl_Amortizacao")) Else .VlAmortizacao = Nothing
                    If Not Dr.Item("Vl_JurosRec") Is DBNull.Value Then .VlJurosRec = CDec(Dr.Item("Vl_JurosRec")) Else .VlJurosRec = Nothing
                    If Not Dr.Item("Vl_Recebimento") Is DBNull.Value Then .VlRecebimento = CDec(Dr.Item("Vl_Recebimento")) Else .VlRecebimento = Nothing
                    If Not Dr.Item("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = CInt(Dr.Item("Cd_Funcionario")) Else .CdFuncionario = Nothing
                    If Not Dr.Item("Nm_Funcionario") Is DBNull.Value Then .NmFuncionario = CStr(Dr.Item("Nm_Funcionario")) Else .NmFuncionario = String.Empty
                    If Not Dr.Item("OrigemRecebimento") Is DBNull.Value Then .OrigemRecebimento = CStr(Dr.Item("OrigemRecebimento")) Else .OrigemRecebimento = String.Empty
                    If Not Dr.Item("Nm_TipoRecebimento") Is DBNull.Value Then .NmTipoRecebimento = CStr(Dr.Item("Nm_TipoRecebimento")) Else .NmTipoRecebimento = String.Empty
                    If Not Dr.Item("Ds_Abertura") Is DBNull.Value Then .DsAbertura = CStr(Dr.Item("Ds_Abertura")) Else .DsAbertura = String.Empty
                    If Not Dr.Item("No_Sequencial") Is DBNull.Value Then .NoSequencial = CStr(Dr.Item("No_Sequencial")) Else .NoSequencial = String.Empty
                    If Not Dr.Item("Ds_Autorizacao") Is DBNull.Value Then .DsAutorizacao = CStr(Dr.Item("Ds_Autorizacao")) Else .DsAutorizacao = String.Empty
                    If Not Dr.Item("Cd_BandeiraCartao") Is DBNull.Value Then .CdBandeiraCartao = CInt(Dr.Item("Cd_BandeiraCartao")) Else .CdBandeiraCartao = Nothing
                    If Not Dr.Item("Qt_Parcelas") Is DBNull.Value Then .QtParcelas = CInt(Dr.Item("Qt_Parcelas")) Else .QtParcelas = Nothing
                    If Not Dr.Item("Qt_PrazoRecebimento") Is DBNull.Value Then .QtPrazoRecebimento = CInt(Dr.Item("Qt_PrazoRecebimento")) Else .QtPrazoRecebimento = Nothing
                    If Not Dr.Item("Cd_CaixaOrigem") Is DBNull.Value Then .CdCaixaOrigem = CInt(Dr.Item("Cd_CaixaOrigem")) Else .CdCaixaOrigem = Nothing
                    If Not Dr.Item("Vl_Tarifa") Is DBNull.Value Then .VlTarifa = CDec(Dr.Item("Vl_Tarifa")) Else .VlTarifa = Nothing
                    If Not Dr.Item("No_Transacao") Is DBNull.Value Then .NoTransacao = CLng(Dr.Item("No_Transacao")) Else .NoTransacao = Nothing
                    If Not Dr.Item("No_TipoBandeiraCartao") Is DBNull.Value Then .NoTipoBandeiraCartao = CInt(Dr.Item("No_TipoBandeiraCartao")) Else .NoTipoBandeiraCartao = Nothing
                    If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(Dr.Item("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not Dr.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(Dr.Item("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader and leaves the caller's connection as it was.
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        ' Nothing when no row matched the keys.
        Return RecebimentoNotaSaidaNew
    End Function

    ''' <summary>
    '''  M&#233;todo utilizado para salvar uma Cole&#231;&#227;o de RecebimentoNotaSaida na fonte de dados
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef RecebimentoNotaSaidaBO As List(Of RecebimentoNotaSaidaBO))
        ' Works in two phases: a permission check on an ordinary connection, then every write
        ' inside one new transaction.
        Try
            ' Opened here only so _acessoPermitido can load the user through Contexto. The
            ' connection is closed again before the transaction starts.
            Me.BDados.AbrirConexao()

            ' A denial throws here, before any transaction exists, so nothing needs rolling back.
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'fechar conexao
            Me.BDados.FecharConexao()

            '---------------------------------------------------
            'Obs.: para aumentar performance, porem desabilitar
            ' o gerenciamento distribuido de transa&#231;&#227;o
            ' verificar: Maneger - Distributed Transaction Coordinator - Propriedades - Seguran&#231;a - Gerenciador de Transa&#231;&#227;o - Desabilitar Gerenciar Distribuic&#227;o de Transacao.
            '---------------------------------------------------
            'Iniciar a Transacao
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'abrir conexao
                Me.BDados.AbrirConexao()

                'Percorrer Colecao de RecebimentoNotaSaidaBO para persistir os itens
                Try
                    ' The connection was reopened inside the RequiresNew scope, so ADO.NET enlists
                    ' it in that new transaction, separate from any transaction the caller has.
                    ' Every item's write below then commits together on Complete. Items are
                    ' processed in list order. An empty list writes nothing and the scope still
                    ' completes.
                    For Each RecebimentoNotaSaidaItem As RecebimentoNotaSaidaBO In RecebimentoNotaSaidaBO
                        ' Only items whose FoiAtualizado is True are written. Unchanged items are
                        ' skipped, so a list of untouched BOs finishes without any database
                        ' writes.
                        If RecebimentoNotaSaidaItem.FoiAtualizado Then
                            ' Rebinds the item to this class's BDados so its _salvar runs on the
                            ' connection opened inside the scope, even if the item was loaded
                            ' through another instance.
                            RecebimentoNotaSaidaItem.DefinirBDados(Me.BDados)
                            ' An exception from any item leaves the loop before scope.Complete.
                            ' The inner Finally closes the connection, and disposing the scope
                            ' then rolls back every item already saved from this list.
                            RecebimentoNotaSaidaItem._salvar()
                        End If
                    Next
                Finally
                    'fechar conexao
                    Me.BDados.FecharConexao()
                End Try
                '-------------------------------------------------------------------------------------
                'Concluir Transacao
                scope.Complete()
            End Using
        Catch ex As Exception
            ' Runs after the Using block has disposed the scope, so a failed save is already
            ' rolled back when the caller gets the exception.
            Throw ex
        Finally
            'Fechar Conexao
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    '''  M&#233;todo utilizado para salvar refletindo as altera&#231;&#245;es feitas na fonte de dados
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO)
        ' Same two-phase pattern as the list overload, applied to one BO and without the
        ' FoiAtualizado filter: _salvar is called whether or not the object reports changes.
        Try
            ' Opened for the Contexto user lookup inside _acessoPermitido, and closed again before
            ' the scope starts.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'Fechar Conexao
            Me.BDados.FecharConexao()
            '---------------------------------------------------
            'Obs.: para aumentar performance, porem desabilitar
            ' o gerenciamento distribuido de transa&#231;&#227;o
            ' verificar: Maneger - Distributed Transaction Coordinator - Propriedades - Seguran&#231;a - Gerenciador de Transa&#231;&#227;o - Desabilitar Gerenciar Distribuic&#227;o de Transacao.
            '---------------------------------------------------
            'Iniciar a Transacao
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abrir a conexao
                Me.BDados.AbrirConexao()
                'Salvar RecebimentoNotaSaidaBO utilizando metodo interno;
                RecebimentoNotaSaidaBO.DefinirBDados(Me.BDados)
                ' If _salvar throws, Complete is skipped and disposing the scope rolls back its
                ' writes. There is no inner Finally here, so the outer Finally closes the
                ' connection.
                RecebimentoNotaSaidaBO._salvar()
                'concluir transacao
                scope.Complete()
            End Using
        Catch ex As Exception
            ' Reached after the scope has been disposed, so any partial write is already rolled
            ' back.
            Throw ex
        Finally
            ' Runs on every path, including a denied permission, and closes the connection that
            ' was opened inside the scope.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' M&#233;todo que cria um novo RecebimentoNotaSaida vazio
    ''' </summary>
    ''' <returns>Nova inst&#226;ncia de RecebimentoNotaSaidaBO sem valores</returns>
    ''' <remarks></remarks>
    Public Function Novo() As RecebimentoNotaSaidaBO
        ' Creates an empty BO only after a permission check, and the new object comes already
        ' bound to this class's BDados.
        Try
            Me.BDados.AbrirConexao()

            ' Checks the 'Alterar' name, the same one both Salvar overloads check.
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Return sits inside Try, so Finally closes the connection before the caller receives
            ' the object. The BO holds a BDados whose connection stays closed until something
            ' reopens it.
            Return New RecebimentoNotaSaidaBO(Me.BDados)
        Catch ex As Exception
            ' Covers failures in opening the connection or in the Contexto user lookup.
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    '''  M&#233;todo utilizado para incluir um novo registro de RecebimentoNotaSaida na fonte de dados
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef RecebimentoNotaSaida As RecebimentoNotaSaidaBO) As Int32
        ' An insert with no TransactionScope: the write runs directly on the connection opened
        ' here.
        Try
            Me.BDados.AbrirConexao()

            ' Inserts use the 'Incluir' name, which is separate from the 'Alterar' name checked by
            ' saves and updates.
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Points the BO at this instance's BDados so _incluir writes through the connection
            ' just opened.
            RecebimentoNotaSaida.DefinirBDados(Me.BDados)

            ' Returns the Int32 from _incluir unchanged. Finally closes the connection after that
            ' value has been computed.
            Return RecebimentoNotaSaida._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    '''  M&#233;todo utilizado para alterar um registro existente de RecebimentoNotaSaida na fonte de dados
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef RecebimentoNotaSaida As RecebimentoNotaSaidaBO)
        ' The update counterpart of Incluir: the same open, check, rebind and close steps, with no
        ' transaction scope and no return value.
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Binds the BO to this instance's BDados before the write, as Incluir does.
            RecebimentoNotaSaida.DefinirBDados(Me.BDados)

            ' Any exception from _alterar propagates after Finally has closed the connection.
            RecebimentoNotaSaida._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    '''  M&#233;todo utilizado para excluir uma cole&#231;&#227;o de RecebimentoNotaSaida na fonte de dados
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef RecebimentoNotaSaidaBO As List(Of RecebimentoNotaSaidaBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Deletes every item in the list inside one RequiresNew transaction. Unlike the list
        ' version of Salvar, it has no FoiAtualizado filter.
        Try
            Me.BDados.AbrirConexao()

            ' The 'Excluir' name is checked on a connection that is closed again before the scope
            ' begins.
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            'fechar conexao
            Me.BDados.FecharConexao()

            '---------------------------------------------------
            'Obs.: para aumentar performance, porem desabilitar
            ' o gerenciamento distribuido de transa&#231;&#227;o
            ' verificar: Maneger - Distributed Transaction Coordinator - Propriedades - Seguran&#231;a - Gerenciador de Transa&#231;&#227;o - Desabilitar Gerenciar Distribuic&#227;o de Transacao.
            '---------------------------------------------------
            'Iniciar a Transacao
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'abrir conexao
                Me.BDados.AbrirConexao()

                'Percorrer Colecao de RecebimentoNotaSaidaBO para persistir os itens
                Try
                    ' The connection was reopened inside the scope, so all the deletes share the
                    ' new transaction. An empty list deletes nothing and still completes.
                    For Each RecebimentoNotaSaidaItem As RecebimentoNotaSaidaBO In RecebimentoNotaSaidaBO
                        ' Each item is rebound so its _excluir runs on the connection enlisted in
                        ' this scope.
                        RecebimentoNotaSaidaItem.DefinirBDados(Me.BDados)
                        ' A failure on any item skips Complete, so the deletes already issued for
                        ' earlier items are rolled back when the scope is disposed.
                        RecebimentoNotaSaidaItem._excluir()
                    Next
                Finally
                    'fechar conexao
                    Me.BDados.FecharConexao()
                End Try
                '-------------------------------------------------------------------------------------
                'Concluir Transacao
                scope.Complete()
            End Using
        Catch ex As Exception
            ' Rethrown once the scope is disposed and its deletes rolled back.
            Throw ex
        Finally
            'Fechar conexao
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    '''  M&#233;todo utilizado para excluir um registro de RecebimentoNotaSaida na fonte de dados
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-record delete, using the same check-then-transaction sequence as the list
        ' overload.
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            'fechar conexao
            Me.BDados.FecharConexao()

            '---------------------------------------------------
            'Obs.: para aumentar performance, porem desabilitar
            ' o gerenciamento distribuido de transa&#231;&#227;o
            ' verificar: Maneger - Distributed Transaction Coordinator - Propriedades - Seguran&#231;a - Gerenciador de Transa&#231;&#227;o - Desabilitar Gerenciar Distribuic&#227;o de Transacao.
            '---------------------------------------------------
            'Iniciar a Transacao
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'abrir conexao
                Me.BDados.AbrirConexao()
                'Excluir
                RecebimentoNotaSaidaBO.DefinirBDados(Me.BDados)
                ' If _excluir throws, scope.Complete is never reached and disposal rolls back the
                ' delete. The outer Finally then closes the connection.
                RecebimentoNotaSaidaBO._excluir()
                'concluir transacao
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'fechar conexao
            Me.BDados.FecharConexao()
        End Try
    End Sub

#Region "  Permissoes de Acesso "

    ''' <summary>
    ''' Answers by operation name: 'Consultar', 'Incluir', 'Alterar', 'Excluir' and 'Imprimir' each
    ''' return True. Any other name throws ErroGenericoException, so a misspelled name at a call
    ''' site fails with an exception instead of quietly returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts as False, and every listed case overwrites it with True.
        Dim _permitido As Boolean = False

        ' Loads the user through Contexto with the shared BDados, which is why the public methods
        ' open the connection before calling here. An error in this lookup reaches the caller
        ' before any name is checked.
        Dim Usuario As BriviLio.Valor.UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Names are compared exactly and, under VB's default Option Compare Binary,
        ' case-sensitively, so 'consultar' falls through to Case Else.
        Select Case dsMetodo
            Case "Consultar" '----------------------------------------------------------------------------------------------------
                _permitido = True
            Case "Incluir" '------------------------------------------------------------------------------------------------------
                _permitido = True
            Case "Alterar" '------------------------------------------------------------------------------------------------------
                _permitido = True
            Case "Excluir" '------------------------------------------------------------------------------------------------------
                _permitido = True
            Case "Imprimir" '-----------------------------------------------------------------------------------------------------
                _permitido = True
            Case Else '-----------------------------------------------------------------------------------------------------------
                ' The message includes dsMetodo, so the rejected name appears in the error text.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' With the current cases, any call that reaches this line returns True.
        Return _permitido

    End Function

#End Region

#End Region
End Class
