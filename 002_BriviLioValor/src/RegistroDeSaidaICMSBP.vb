''' <summary>
''' Business-layer access to ICMS output register records: each public method opens the connection
''' on the shared BancoDeDados, checks the caller's permission through _acessoPermitido, and then
''' either reads rows through a DAL built by FabricaDeDados or tells each RegistroDeSaidaICMSBO to
''' write itself, closing the connection in a Finally. Reads turn each DbDataReader row into a
''' RegistroDeSaidaICMSBO, mapping DBNull to Nothing or String.Empty. The list and single-item
''' Salvar and Excluir methods run inside a new TransactionScope: the permission check uses a
''' short-lived connection, which is closed before the scope starts and reopened inside it. The
''' Friend methods _consultar and _obter repeat the reads but never open or close the connection, so
''' the caller must have BDados ready. Every BO this class creates or writes is handed the same
''' BancoDeDados, so all work shares one connection object.
''' </summary>
Public Class RegistroDeSaidaICMSBP

    ''' <summary>
    ''' Set only by a constructor and passed to every DAL call, permission lookup and BO. If the
    ''' module constructor gets a value that matches none of its cases, this stays Nothing and any
    ''' later call that uses BDados fails.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#Region "Construtores"

    ''' <summary>
    ''' Always throws, so an instance can only come from the module constructor or the Friend
    ''' constructor that takes an existing BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RegistroDeSaidaICMSBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given module, always with an empty string as the second
    ''' argument. The parameters are ByRef, but this constructor only reads them.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each branch passes on the very module value it matched. A module value outside these
        ' eleven cases creates no BancoDeDados.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ModuloFinanceiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloFinanceiro, "")
            Case Comum.Enumerador.ModuloSistema.ModuloPatrimonial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloPatrimonial, "")
            Case Comum.Enumerador.ModuloSistema.ModuloEstoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloEstoque, "")
            Case Comum.Enumerador.ModuloSistema.ModuloContabil
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloContabil, "")
            Case Comum.Enumerador.ModuloSistema.ModuloSuporte
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloSuporte, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscalEletronica
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscalEletronica, "")
            Case Comum.Enumerador.ModuloSistema.ComercializacaoECRPessoa
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ComercializacaoECRPessoa, "")
            Case Comum.Enumerador.ModuloSistema.CobrancaBancaria
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CobrancaBancaria, "")
            Case Comum.Enumerador.ModuloSistema.DadosExtrasXML
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DadosExtrasXML, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")

        End Select
        ' Stored whatever the module was, even when no BancoDeDados was created above.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that code elsewhere in the assembly already owns, so this class's
    ''' reads and writes go through that caller's connection instead of a new one.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades Readonly"

    ''' <summary>
    ''' Returns the same instance held in _BDados, so opening or closing through this property
    ''' changes the connection state for every method of this class and for the BOs bound to it.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' The user given at construction, read by _acessoPermitido.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Eventos"

    Public Event AndamentoRegistroDeSaidaICMS(ByVal DsAndamento As String)

#End Region

#Region "Listar"

    ''' <summary>
    ''' Returns every record the DAL's _consultar yields for the eight filters, which are passed
    ''' through unchanged. Omitted filters arrive as 0 or #12:00:00 AM#, which is Date.MinValue. The
    ''' result is a new list, which is empty when no row comes back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCfop As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal DtEscrituracao As Date = #12:00:00 AM#, Optional ByVal NoAno As Integer = 0, Optional ByVal NoDocumentoFiscalInicial As Integer = 0, Optional ByVal NoMes As Integer = 0, Optional ByVal TxIcms As Decimal = 0) As List(Of RegistroDeSaidaICMSBO)

        ' A new DAL instance is obtained on every call, and no state is kept between calls.
        Dim RegistroDeSaidaICMSDAL As IRegistroDeSaidaICMSDAL = FabricaDeDados.FabricarRegistroDeSaidaICMSDAL()
        ' Starts as Nothing so the Finally block can tell whether a reader was ever opened, for
        ' example when the permission check throws first.
        Dim DataReader As Common.DbDataReader = Nothing
        Dim RegistroDeSaidaICMSRetorno As New List(Of RegistroDeSaidaICMSBO)

        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader comes back already positioned before the first row, and this method owns
            ' it and closes it in Finally.
            DataReader = RegistroDeSaidaICMSDAL._consultar(BDados, CdCfop, CdPessoaUsuaria, CdTipoNF, DtEscrituracao, NoAno, NoDocumentoFiscalInicial, NoMes, TxIcms)

            Do While DataReader.Read
                ' Each row gets its own BO bound to BDados, so the BO can later save, change or
                ' delete itself through the same database object.
                Dim RegistroDeSaidaICMSBO As New RegistroDeSaidaICMSBO(BDados)
                With RegistroDeSaidaICMSBO
                    ' Each column follows the same pattern: a DBNull value becomes Nothing, which
                    ' for a value-type property is that type's default (0, False or
                    ' Date.MinValue), so a null Cd_Cfop reads back as 0 and cannot be told apart
                    ' from a stored 0.
                    If Not DataReader("Cd_Cfop") Is DBNull.Value Then .CdCfop = DataReader("Cd_Cfop") Else .CdCfop = Nothing
                    If Not DataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not DataReader("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = DataReader("Cd_TipoNF") Else .CdTipoNF = Nothing
                    If Not DataReader("Cd_UFDestino") Is DBNull.Value Then .CdUFDestino = DataReader("Cd_UFDestino") Else .CdUFDestino = Nothing
                    ' Text columns map DBNull to String.Empty rather than Nothing, so callers get
                    ' a non-null string for the two observation fields and for Nm_UFDestino.
                    If Not DataReader("Ds_ObservacaoSistema") Is DBNull.Value Then .DsObservacaoSistema = DataReader("Ds_ObservacaoSistema") Else .DsObservacaoSistema = String.Empty
                    If Not DataReader("Ds_ObservacaoUsuario") Is DBNull.Value Then .DsObservacaoUsuario = DataReader("Ds_ObservacaoUsuario") Else .DsObservacaoUsuario = String.Empty
                    If Not DataReader("Dt_Escrituracao") Is DBNull.Value Then .DtEscrituracao = DataReader("Dt_Escrituracao") Else .DtEscrituracao = Nothing
                    If Not DataReader("Dt_Movimento") Is DBNull.Value Then .DtMovimento = DataReader("Dt_Movimento") Else .DtMovimento = Nothing
                    If Not DataReader("Ic_Cancelada") Is DBNull.Value Then .IcCancelada = DataReader("Ic_Cancelada") Else .IcCancelada = Nothing
                    If Not DataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DataReader("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not DataReader("No_Ano") Is DBNull.Value Then .NoAno = DataReader("No_Ano") Else .NoAno = Nothing
                    ' No_DocumentoFiscalFinal is read but is not a filter. Of the two document
                    ' numbers, only No_DocumentoFiscalInicial takes part in the lookup.
                    If Not DataReader("No_DocumentoFiscalFinal") Is DBNull.Value Then .NoDocumentoFiscalFinal = DataReader("No_DocumentoFiscalFinal") Else .NoDocumentoFiscalFinal = Nothing
                    If Not DataReader("No_DocumentoFiscalInicial") Is DBNull.Value Then .NoDocumentoFiscalInicial = DataReader("No_DocumentoFiscalInicial") Else .NoDocumentoFiscalInicial = Nothing
                    If Not DataReader("No_Impressora") Is DBNull.Value Then .NoImpressora = DataReader("No_Impressora") Else .NoImpressora = Nothing
                    If Not DataReader("No_Mes") Is DBNull.Value Then .NoMes = DataReader("No_Mes") Else .NoMes = Nothing
                    If Not DataReader("Qt_ContReducoes") Is DBNull.Value Then .QtContReducoes = DataReader("Qt_ContReducoes") Else .QtContReducoes = Nothing
                    If Not DataReader("Tx_Icms") Is DBNull.Value Then .TxIcms = DataReader("Tx_Icms") Else .TxIcms = Nothing
                    If Not DataReader("Vl_BaseCalculoICMS") Is DBNull.Value Then .VlBaseCalculoICMS = DataReader("Vl_BaseCalculoICMS") Else .VlBaseCalculoICMS = Nothing
                    If Not DataReader("Vl_Contabil") Is DBNull.Value Then .VlContabil = DataReader("Vl_Contabil") Else .VlContabil = Nothing
                    If Not DataReader("Vl_Icms") Is DBNull.Value Then .VlIcms = DataReader("Vl_Icms") Else .VlIcms = Nothing
                    If Not DataReader("Vl_IsentasOuNaoTributada") Is DBNull.Value Then .VlIsentasOuNaoTributada = DataReader("Vl_IsentasOuNaoTributada") Else .VlIsentasOuNaoTributada = Nothing
                    If Not DataReader("Vl_Outras") Is DBNull.Value Then .VlOutras = DataReader("Vl_Outras") Else .VlOutras = Nothing
                    ' The DAL query must return every column named in this block, Nm_UFDestino and
                    ' No_CheckSum included. Looking up a missing column name on a DbDataReader
                    ' throws, and that aborts the whole read.
                    If Not DataReader("Nm_UFDestino") Is DBNull.Value Then .NmUFDestino = DataReader("Nm_UFDestino") Else .NmUFDestino = String.Empty

                    ' The checksum is copied like any other column, and nothing here computes or
                    ' checks it.
                    If Not DataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DataReader("No_CheckSum") Else .NoCheckSum = Nothing

                End With
                ' Rows are added in the order the reader returns them, and no sorting or
                ' de-duplication is done here.
                RegistroDeSaidaICMSRetorno.Add(RegistroDeSaidaICMSBO)
            Loop
        Catch Ex As Exception
            Throw Ex
        Finally
            ' Runs on success and on any exception, so the connection opened above is always
            ' released.
            BDados.FecharConexao()
            ' The reader is only closed if the DAL call returned one.
            If Not DataReader Is Nothing Then DataReader.Close()
        End Try
        ' Only reached when no exception escaped, and then it returns the filled or empty list.
        Return RegistroDeSaidaICMSRetorno
    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Looks up a single record by the eight key values and returns Nothing when the DAL yields no
    ''' row. The arguments are ByRef and passed on ByRef to the DAL.
    ''' </summary>
    Public Function Obter(ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As RegistroDeSaidaICMSBO

        ' VB's And evaluates all eight comparisons, and the guard throws only when every value
        ' equals its type's default (0, or Date.MinValue for the date). For example, CdCfop = 1
        ' with the other seven left at 0 passes the guard and reaches the DAL.
        If CdCfop = Nothing And CdPessoaUsuaria = Nothing And CdTipoNF = Nothing And DtEscrituracao = Nothing And NoAno = Nothing And NoDocumentoFiscalInicial = Nothing And NoMes = Nothing And TxIcms = Nothing Then
            Throw New Exception("Erro na consulta da RegistroDeSaidaICMS, não foi informado o código para pesquisa")
        End If
        Dim RegistroDeSaidaICMSDAL As IRegistroDeSaidaICMSDAL = FabricaDeDados.FabricarRegistroDeSaidaICMSDAL()
        Dim RegistroDeSaidaICMSRetorno As RegistroDeSaidaICMSBO = Nothing
        Dim DataReader As Common.DbDataReader
        Try
            ' Opened before the permission check for the same reason as in Consultar: the user
            ' lookup needs the connection.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DataReader = RegistroDeSaidaICMSDAL._obter(BDados, CdCfop, CdPessoaUsuaria, CdTipoNF, DtEscrituracao, NoAno, NoDocumentoFiscalInicial, NoMes, TxIcms)

            ' Only the first row is mapped. If the key matches more than one row, the rest are
            ' ignored.
            If DataReader.Read Then
                ' The column mapping is the same as in Consultar, so the same DBNull rules apply
                ' to the single record.
                Dim RegistroDeSaidaICMSBO As New RegistroDeSaidaICMSBO(BDados)
                With RegistroDeSaidaICMSBO
                    If Not DataReader("Cd_Cfop") Is DBNull.Value Then .CdCfop = DataReader("Cd_Cfop") Else .CdCfop = Nothing
                    If Not DataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not DataReader("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = DataReader("Cd_TipoNF") Else .CdTipoNF = Nothing
                    If Not DataReader("Cd_UFDestino") Is DBNull.Value Then .CdUFDestino = DataReader("Cd_UFDestino") Else .CdUFDestino = Nothing
                    If Not DataReader("Ds_ObservacaoSistema") Is DBNull.Value Then .DsObservacaoSistema = DataReader("Ds_ObservacaoSistema") Else .DsObservacaoSistema = String.Empty
                    If Not DataReader("Ds_ObservacaoUsuario") Is DBNull.Value Then .DsObservacaoUsuario = DataReader("Ds_ObservacaoUsuario") Else .DsObservacaoUsuario = String.Empty
                    If Not DataReader("Dt_Escrituracao") Is DBNull.Value Then .DtEscrituracao = DataReader("Dt_Escrituracao") Else .DtEscrituracao = Nothing
                    If Not DataReader("Dt_Movimento") Is DBNull.Value Then .DtMovimento = DataReader("Dt_Movimento") Else .DtMovimento = Nothing
                    If Not DataReader("Ic_Cancelada") Is DBNull.Value Then .IcCancelada = DataReader("Ic_Cancelada") Else .IcCancelada = Nothing
                    If Not DataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DataReader("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not DataReader("No_Ano") Is DBNull.Value Then .NoAno = DataReader("No_Ano") Else .NoAno = Nothing
                    If Not DataReader("No_DocumentoFiscalFinal") Is DBNull.Value Then .NoDocumentoFiscalFinal = DataReader("No_DocumentoFiscalFinal") Else .NoDocumentoFiscalFinal = Nothing
                    If Not DataReader("No_DocumentoFiscalInicial") Is DBNull.Value Then .NoDocumentoFiscalInicial = DataReader("No_DocumentoFiscalInicial") Else .NoDocumentoFiscalInicial = Nothing
                    If Not DataReader("No_Impressora") Is DBNull.Value Then .NoImpressora = DataReader("No_Impressora") Else .NoImpressora = Nothing
                    If Not DataReader("No_Mes") Is DBNull.Value Then .NoMes = DataReader("No_Mes") Else .NoMes = Nothing
                    If Not DataReader("Qt_ContReducoes") Is DBNull.Value Then .QtContReducoes = DataReader("Qt_ContReducoes") Else .QtContReducoes = Nothing
                    If Not DataReader("Tx_Icms") Is DBNull.Value Then .TxIcms = DataReader("Tx_Icms") Else .TxIcms = Nothing
                    If Not DataReader("Vl_BaseCalculoICMS") Is DBNull.Value Then .VlBaseCalculoICMS = DataReader("Vl_BaseCalculoICMS") Else .VlBaseCalculoICMS = Nothing
                    If Not DataReader("Vl_Contabil") Is DBNull.Value Then .VlContabil = DataReader("Vl_Contabil") Else .VlContabil = Nothing
                    If Not DataReader("Vl_Icms") Is DBNull.Value Then .VlIcms = DataReader("Vl_Icms") Else .VlIcms = Nothing
                    If Not DataReader("Vl_IsentasOuNaoTributada") Is DBNull.Value Then .VlIsentasOuNaoTributada = DataReader("Vl_IsentasOuNaoTributada") Else .VlIsentasOuNaoTributada = Nothing
                    If Not DataReader("Vl_Outras") Is DBNull.Value Then .VlOutras = DataReader("Vl_Outras") Else .VlOutras = Nothing
                    If Not DataReader("Nm_UFDestino") Is DBNull.Value Then .NmUFDestino = DataReader("Nm_UFDestino") Else .NmUFDestino = String.Empty

                    If Not DataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DataReader("No_CheckSum") Else .NoCheckSum = Nothing

                End With
                ' Assigned only when a row was read, so Obter returns Nothing when no row matches.
                RegistroDeSaidaICMSRetorno = RegistroDeSaidaICMSBO
            End If
        Catch Ex As Exception
            Throw Ex
        Finally
            ' The connection is closed whether the lookup succeeded, found nothing or threw.
            BDados.FecharConexao()
            If Not DataReader Is Nothing Then DataReader.Close()

        End Try

        Return RegistroDeSaidaICMSRetorno
    End Function

#End Region

#Region "Métodos Friend"

    ''' <summary>
    ''' Same filtering and row mapping as Consultar, but the connection is neither opened nor
    ''' closed. The caller must already have BDados open, and its connection stays as the caller
    ''' left it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCfop As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal DtEscrituracao As Date = #12:00:00 AM#, Optional ByVal NoAno As Integer = 0, Optional ByVal NoDocumentoFiscalInicial As Integer = 0, Optional ByVal NoMes As Integer = 0, Optional ByVal TxIcms As Decimal = 0) As List(Of RegistroDeSaidaICMSBO)

        Dim RegistroDeSaidaICMSDAL As IRegistroDeSaidaICMSDAL = FabricaDeDados.FabricarRegistroDeSaidaICMSDAL()
        Dim DataReader As Common.DbDataReader = Nothing
        Dim RegistroDeSaidaICMSRetorno As New List(Of RegistroDeSaidaICMSBO)

        Try

            ' The permission check still runs, so it also relies on the caller's connection being
            ' usable.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Uses whatever connection state BDados has right now, which lets this run inside a
            ' caller's open connection or transaction.
            DataReader = RegistroDeSaidaICMSDAL._consultar(BDados, CdCfop, CdPessoaUsuaria, CdTipoNF, DtEscrituracao, NoAno, NoDocumentoFiscalInicial, NoMes, TxIcms)

            Do While DataReader.Read
                Dim RegistroDeSaidaICMSBO As New RegistroDeSaidaICMSBO(BDados)
                With RegistroDeSaidaICMSBO
                    If Not DataReader("Cd_Cfop") Is DBNull.Value Then .CdCfop = DataReader("Cd_Cfop") Else .CdCfop = Nothing
                    If Not DataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not DataReader("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = DataReader("Cd_TipoNF") Else .CdTipoNF = Nothing
                    If Not DataReader("Cd_UFDestino") Is DBNull.Value Then .CdUFDestino = DataReader("Cd_UFDestino") Else .CdUFDestino = Nothing
                    If Not DataReader("Ds_ObservacaoSistema") Is DBNull.Value Then .DsObservacaoSistema = DataReader("Ds_ObservacaoSistema") Else .DsObservacaoSistema = String.Empty
                    If Not DataReader("Ds_ObservacaoUsuario") Is DBNull.Value Then .DsObservacaoUsuario = DataReader("Ds_ObservacaoUsuario") Else .DsObservacaoUsuario = String.Empty
                    If Not DataReader("Dt_Escrituracao") Is DBNull.Value Then .DtEscrituracao = DataReader("Dt_Escrituracao") Else .DtEscrituracao = Nothing
                    If Not DataReader("Dt_Movimento") Is DBNull.Value Then .DtMovimento = DataReader("Dt_Movimento") Else .DtMovimento = Nothing
                    If Not DataReader("Ic_Cancelada") Is DBNull.Value Then .IcCancelada = DataReader("Ic_Cancelada") Else .IcCancelada = Nothing
                    If Not DataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DataReader("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not DataReader("No_Ano") Is DBNull.Value Then .NoAno = DataReader("No_Ano") Else .NoAno = Nothing
                    If Not DataReader("No_DocumentoFiscalFinal") Is DBNull.Value Then .NoDocumentoFiscalFinal = DataReader("No_DocumentoFiscalFinal") Else .NoDocumentoFiscalFinal = Nothing
                    If Not DataReader("No_DocumentoFiscalInicial") Is DBNull.Value Then .NoDocumentoFiscalInicial = DataReader("No_DocumentoFiscalInicial") Else .NoDocumentoFiscalInicial = Nothing
                    If Not DataReader("No_Impressora") Is DBNull.Value Then .NoImpressora = DataReader("No_Impressora") Else .NoImpressora = Nothing
                    If Not DataReader("No_Mes") Is DBNull.Value Then .NoMes = DataReader("No_Mes") Else .NoMes = Nothing
                    If Not DataReader("Qt_ContReducoes") Is DBNull.Value Then .QtContReducoes = DataReader("Qt_ContReducoes") Else .QtContReducoes = Nothing
                    If Not DataReader("Tx_Icms") Is DBNull.Value Then .TxIcms = DataReader("Tx_Icms") Else .TxIcms = Nothing
                    If Not DataReader("Vl_BaseCalculoICMS") Is DBNull.Value Then .VlBaseCalculoICMS = DataReader("Vl_BaseCalculoICMS") Else .VlBaseCalculoICMS = Nothing
                    If Not DataReader("Vl_Contabil") Is DBNull.Value Then .VlContabil = DataReader("Vl_Contabil") Else .VlContabil = Nothing
                    If Not DataReader("Vl_Icms") Is DBNull.Value Then .VlIcms = DataReader("Vl_Icms") Else .VlIcms = Nothing
                    If Not DataReader("Vl_IsentasOuNaoTributada") Is DBNull.Value Then .VlIsentasOuNaoTributada = DataReader("Vl_IsentasOuNaoTributada") Else .VlIsentasOuNaoTributada = Nothing
                    If Not DataReader("Vl_Outras") Is DBNull.Value Then .VlOutras = DataReader("Vl_Outras") Else .VlOutras = Nothing
                    If Not DataReader("Nm_UFDestino") Is DBNull.Value Then .NmUFDestino = DataReader("Nm_UFDestino") Else .NmUFDestino = String.Empty

                    If Not DataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DataReader("No_CheckSum") Else .NoCheckSum = Nothing

                End With
                ' Each mapped row is appended in reader order, as in Consultar.
                RegistroDeSaidaICMSRetorno.Add(RegistroDeSaidaICMSBO)
            Loop
        Catch Ex As Exception
            Throw Ex
        Finally
            ' Only the reader is closed, and the connection is left for the caller to close.
            If Not DataReader Is Nothing Then DataReader.Close()
        End Try
        Return RegistroDeSaidaICMSRetorno
    End Function

#End Region

#Region "Métodos Friend"

    ''' <summary>
    ''' Single-record lookup like Obter, but without opening or closing the connection, which
    ''' remains the caller's job.
    ''' </summary>
    Friend Function _obter(ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As RegistroDeSaidaICMSBO

        ' The same guard as Obter: it rejects the call only when all eight key values are at their
        ' defaults.
        If CdCfop = Nothing And CdPessoaUsuaria = Nothing And CdTipoNF = Nothing And DtEscrituracao = Nothing And NoAno = Nothing And NoDocumentoFiscalInicial = Nothing And NoMes = Nothing And TxIcms = Nothing Then
            Throw New Exception("Erro na consulta da RegistroDeSaidaICMS, não foi informado o código para pesquisa")
        End If
        Dim RegistroDeSaidaICMSDAL As IRegistroDeSaidaICMSDAL = FabricaDeDados.FabricarRegistroDeSaidaICMSDAL()
        Dim RegistroDeSaidaICMSRetorno As RegistroDeSaidaICMSBO = Nothing
        Dim DataReader As Common.DbDataReader
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL runs on the caller's already prepared BDados.
            DataReader = RegistroDeSaidaICMSDAL._obter(BDados, CdCfop, CdPessoaUsuaria, CdTipoNF, DtEscrituracao, NoAno, NoDocumentoFiscalInicial, NoMes, TxIcms)

            ' The first matching row only. With no row, the method returns Nothing.
            If DataReader.Read Then
                Dim RegistroDeSaidaICMSBO As New RegistroDeSaidaICMSBO(BDados)
                With RegistroDeSaidaICMSBO
                    If Not DataReader("Cd_Cfop") Is DBNull.Value Then .CdCfop = DataReader("Cd_Cfop") Else .CdCfop = Nothing
                    If Not DataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not DataReader("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = DataReader("Cd_TipoNF") Else .CdTipoNF = Nothing
                    If Not DataReader("Cd_UFDestino") Is DBNull.Value Then .CdUFDestino = DataReader("Cd_UFDestino") Else .CdUFDestino = Nothing
                    If Not DataReader("Ds_ObservacaoSistema") Is DBNull.Value Then .DsObservacaoSistema = DataReader("Ds_ObservacaoSistema") Else .DsObservacaoSistema = String.Empty
                    If Not DataReader("Ds_ObservacaoUsuario") Is DBNull.Value Then .DsObservacaoUsuario = DataReader("Ds_ObservacaoUsuario") Else .DsObservacaoUsuario = String.Empty
                    If Not DataReader("Dt_Escrituracao") Is DBNull.Value Then .DtEscrituracao = DataReader("Dt_Escrituracao") Else .DtEscrituracao = Nothing
                    If Not DataReader("Dt_Movimento") Is DBNull.Value Then .DtMovimento = DataReader("Dt_Movimento") Else .DtMovimento = Nothing
                    If Not DataReader("Ic_Cancelada") Is DBNull.Value Then .IcCancelada = DataReader("Ic_Cancelada") Else .IcCancelada = Nothing
                    If Not DataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DataReader("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not DataReader("No_Ano") Is DBNull.Value Then .NoAno = DataReader("No_Ano") Else .NoAno = Nothing
                    If Not DataReader("No_DocumentoFiscalFinal") Is DBNull.Value Then .NoDocumentoFiscalFinal = DataReader("No_DocumentoFiscalFinal") Else .NoDocumentoFiscalFinal = Nothing
                    If Not DataReader("No_DocumentoFiscalInicial") Is DBNull.Value Then .NoDocumentoFiscalInicial = DataReader("No_DocumentoFiscalInicial") Else .NoDocumentoFiscalInicial = Nothing
                    If Not DataReader("No_Impressora") Is DBNull.Value Then .NoImpressora = DataReader("No_Impressora") Else .NoImpressora = Nothing
                    If Not DataReader("No_Mes") Is DBNull.Value Then .NoMes = DataReader("No_Mes") Else .NoMes = Nothing
                    If Not DataReader("Qt_ContReducoes") Is DBNull.Value Then .QtContReducoes = DataReader("Qt_ContReducoes") Else .QtContReducoes = Nothing
                    If Not DataReader("Tx_Icms") Is DBNull.Value Then .TxIcms = DataReader("Tx_Icms") Else .TxIcms = Nothing
                    If Not DataReader("Vl_BaseCalculoICMS") Is DBNull.Value Then .VlBaseCalculoICMS = DataReader("Vl_BaseCalculoICMS") Else .VlBaseCalculoICMS = Nothing
                    If Not DataReader("Vl_Contabil") Is DBNull.Value Then .VlContabil = DataReader("Vl_Contabil") Else .VlContabil = Nothing
                    If Not DataReader("Vl_Icms") Is DBNull.Value Then .VlIcms = DataReader("Vl_Icms") Else .VlIcms = Nothing
                    If Not DataReader("Vl_IsentasOuNaoTributada") Is DBNull.Value Then .VlIsentasOuNaoTributada = DataReader("Vl_IsentasOuNaoTributada") Else .VlIsentasOuNaoTributada = Nothing
                    If Not DataReader("Vl_Outras") Is DBNull.Value Then .VlOutras = DataReader("Vl_Outras") Else .VlOutras = Nothing
                    If Not DataReader("Nm_UFDestino") Is DBNull.Value Then .NmUFDestino = DataReader("Nm_UFDestino") Else .NmUFDestino = String.Empty

                    If Not DataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DataReader("No_CheckSum") Else .NoCheckSum = Nothing

                End With
                RegistroDeSaidaICMSRetorno = RegistroDeSaidaICMSBO
            End If
        Catch Ex As Exception
            Throw Ex
        Finally
            ' The connection is untouched, and only the reader is released.
            If Not DataReader Is Nothing Then DataReader.Close()
        End Try

        Return RegistroDeSaidaICMSRetorno
    End Function

#End Region

#Region "Salvar"

    ''' <summary>
    ''' Saves the changed records of a list as one unit. After the permission check, its connection
    ''' is closed so that the next open happens inside the new scope. Any exception from a record
    ''' prevents Complete, so none of the list's writes are committed.
    ''' </summary>
    Public Sub Salvar(ByRef RegistroDeSaidaICMSBO As List(Of RegistroDeSaidaICMSBO))
        Try
            BDados.AbrirConexao()
            ' Checked against the Alterar permission. The same name covers both inserts and
            ' updates, whatever _salvar decides to do.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' RequiresNew starts its own transaction even when the caller already has an ambient
            ' one, so this commit or rollback does not depend on the caller's transaction.
            Using transacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Opened inside the scope so that the connection takes part in the new
                ' transaction.
                BDados.AbrirConexao()
                For Each reg In RegistroDeSaidaICMSBO
                    ' Records whose FoiAtualizado is False are skipped. An empty list, or one with
                    ' no changed records, commits an empty transaction.
                    If reg.FoiAtualizado Then
                        ' Rebinds the record to this class's BancoDeDados before saving, so the
                        ' write uses the connection opened inside the scope, not the one the
                        ' record was loaded with.
                        reg.DefinirBDados(BDados)
                        reg._salvar()
                    End If
                Next
                ' Reached only when every _salvar returned. If it is skipped, disposing the scope
                ' rolls back all the writes.
                transacao.Complete()
            End Using
        Catch Ex As Exception
            Throw Ex
        Finally
            ' Closes the connection reopened inside the scope, which also covers paths where the
            ' scope threw.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Saves one record in its own new transaction. Unlike the list overload, it does not look at
    ''' FoiAtualizado, so the record is always passed to _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef RegistroDeSaidaICMSBO As RegistroDeSaidaICMSBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using transacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The record is rebound to this class's BancoDeDados so the write uses the
                ' connection opened inside the scope.
                RegistroDeSaidaICMSBO.DefinirBDados(BDados)
                RegistroDeSaidaICMSBO._salvar()
                transacao.Complete()
            End Using
        Catch Ex As Exception
            Throw Ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Novo"

    ''' <summary>
    ''' Returns an empty record bound to BDados, checked against the Alterar permission. The Finally
    ''' closes the connection before the caller receives the record, so the caller must save it
    ''' through Salvar or Incluir, which reopen the connection.
    ''' </summary>
    Public Function Novo() As RegistroDeSaidaICMSBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New RegistroDeSaidaICMSBO(BDados)
        Catch Ex As Exception
            Throw Ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Incluir"

    ''' <summary>
    ''' Inserts one record without a TransactionScope, so the insert commits or fails alone. It
    ''' returns the Integer given back by the record's _incluir.
    ''' </summary>
    Public Function Incluir(ByRef RegistroDeSaidaICMS As RegistroDeSaidaICMSBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Rebinding comes before the insert so the record writes through this instance's open
            ' connection.
            RegistroDeSaidaICMS.DefinirBDados(BDados)
            Return RegistroDeSaidaICMS._incluir()
        Catch Ex As Exception
            Throw Ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Updates one record through its _alterar, with no TransactionScope, on this instance's
    ''' connection.
    ''' </summary>
    Public Sub Alterar(ByRef RegistroDeSaidaICMS As RegistroDeSaidaICMSBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Bound first so _alterar runs on the connection opened at the top of this method.
            RegistroDeSaidaICMS.DefinirBDados(BDados)
            RegistroDeSaidaICMS._alterar()
        Catch Ex As Exception
            Throw Ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Deletes every record in the list, with no FoiAtualizado filter, inside one new transaction.
    ''' A failure on any record leaves Complete uncalled, so no deletion from the list is kept.
    ''' </summary>
    Public Sub Excluir(ByRef RegistroDeSaidaICMSBO As List(Of RegistroDeSaidaICMSBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' As in Salvar, the permission connection was closed first so the reopened connection
            ' is opened inside this RequiresNew scope.
            Using transacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each reg In RegistroDeSaidaICMSBO
                    ' Each record is rebound before its delete so all deletes share the connection
                    ' of this transaction.
                    reg.DefinirBDados(BDados)
                    reg._excluir()
                Next
                ' Commits all the deletes together. It is only reached if no _excluir threw.
                transacao.Complete()
            End Using
        Catch Ex As Exception
            Throw Ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes one record in its own new transaction, following the same close, scope and reopen
    ''' sequence as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef RegistroDeSaidaICMSBO As RegistroDeSaidaICMSBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using transacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Binding to this instance's connection makes the delete part of the scope started
                ' above.
                RegistroDeSaidaICMSBO.DefinirBDados(BDados)
                RegistroDeSaidaICMSBO._excluir()
                transacao.Complete()
            End Using
        Catch Ex As Exception
            Throw Ex
        Finally
            ' Releases the connection whether or not the delete committed.
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Métodos privados"


    ''' <summary>
    ''' Maps an operation name to a permission. The user is loaded first, through BDados, so the
    ''' connection must be open before any call. Each of the five listed names yields True, and any
    ''' other name throws, so a wrong spelling in a caller fails instead of being denied quietly.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean

        Dim acessoPermitido As Boolean = False
        ' This lookup runs before the name is checked, so even an unknown name needs a working
        ' connection.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Impremir"
                acessoPermitido = True
            Case Else
                ' The name and the suffix are joined and then placed into {0}. For example,
                ' dsMetodo = "Imprimir" gives "O usuário não tem permissão para modulo  : Imprimir
                ' procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Only reached for one of the five listed names, each of which has set the flag to True.
        Return acessoPermitido
    End Function

#End Region

End Class
