' Business-layer gateway for loyalty-program product rules. Reads go through an
' IRegraProgramaFidelidadeProdutoDAL made by FabricaDeDados, and each returned row is mapped into
' a RegraProgramaFidelidadeProdutoBO. Writes are handed to the BO's own _salvar, _incluir,
' _alterar and _excluir after the BO is given the shared BancoDeDados. Every operation first
' passes _acessoPermitido with an action name. Public methods open and close the connection
' themselves, while the Friend _consultar and _obter expect a caller that already holds an open
' connection on the same BancoDeDados. Both Salvar overloads and both Excluir overloads run inside
' a new TransactionScope, so a failure on any item rolls back the whole call.
#Region "Imports"

Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum

#End Region

''' <summary>
''' Holds one BancoDeDados and one UsuarioVO for its lifetime. Every BO it creates, reads or
''' persists is bound to that same BancoDeDados, so they all share its connection and whatever
''' transaction that connection joined.
''' </summary>
Public Class RegraProgramaFidelidadeProdutoBP
#Region "Atributos"

    ''' <summary>
    ''' Database access shared with every BO this class builds or persists. It is set once by a
    ''' constructor and exposed read-only through BDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Caller identity, passed to Contexto._obterUsuario during each permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Parameterless construction is refused with ContrutorBPSemModuloException, so callers must
    ''' pick a system module from which a BancoDeDados can be created.
    ''' </summary>
    Public Sub New()
        Throw (New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RegraProgramaFidelidadeProdutoBP sem informar" & _
                    " o módulo do Sistema"))
    End Sub

    ''' <summary>
    ''' Creates a fresh BancoDeDados for the given module, always with an empty second argument.
    ''' Both parameters are ByRef, but neither is reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module maps to a BancoDeDados of that same module. A value outside these
        ' cases falls through without assignment and leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Is = Enumerador.ModuloSistema.Biblia
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Biblia, "")
            Case Is = Enumerador.ModuloSistema.CP
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CP, "")
            Case Is = Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Is = Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
            Case Is = Enumerador.ModuloSistema.SAT
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SAT, "")
            Case Is = Enumerador.ModuloSistema.ADM
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ADM, "")
            Case Is = Enumerador.ModuloSistema.ECF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ECF, "")
            Case Is = Enumerador.ModuloSistema.Voucher
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Voucher, "")
            Case Is = Enumerador.ModuloSistema.Boleto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Boleto, "")
            Case Is = Enumerador.ModuloSistema.Comum
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Comum, "")
            Case Is = Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
        End Select
        ' Only the reference is stored; the user object is read later by _acessoPermitido through
        ' the usuarioVO property.
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Construtor Interno"
    ''' <summary>
    ''' Internal constructor that reuses an existing BancoDeDados, so this instance shares the
    ''' caller's connection and transaction. Pair it with _consultar and _obter, which never open
    ''' the connection themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Returns the same instance that BOs receive in their constructor or through DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Returns the UsuarioVO given at construction; _acessoPermitido reads it through this property
    ''' rather than through the field.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Eventos"

    '' Evento de retorno de andamento sem porcentagem
    Public Event AndamentoRegraProgramaFidelidadeProduto(ByVal DsAndamento As String)

#End Region

#Region "Métodos"


#Region "Métodos Públicos"

    ''' <summary>
    ''' Returns every rule row matching the filters as a new list, which is empty when nothing
    ''' matches and never Nothing. All seven filters default to 0 and are forwarded unchanged,
    ''' together with BDados, to the DAL's _consultar; how a 0 is interpreted is left to the DAL.
    ''' The method opens the connection itself and closes it, and the reader, in Finally.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdGrupoProduto As Integer = 0 _
                              , Optional ByVal CdPessoaUsuaria As Integer = 0 _
                              , Optional ByVal CdProduto As Integer = 0 _
                              , Optional ByVal CdRegraProgramaFidelidade As Integer = 0 _
                              , Optional ByVal NoEscopo As Integer = 0 _
                              , Optional ByVal NoRegra As Integer = 0 _
                              , Optional ByVal NoTipoReferenciaPontuacao As Integer = 0 _
                              ) As List(Of RegraProgramaFidelidadeProdutoBO)
        ' A new DAL is made by FabricaDeDados on each call, so no DAL state carries over between
        ' calls.
        Dim _RegraProgramaFidelidadeProdutoDAL As IRegraProgramaFidelidadeProdutoDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
        ' Starts as Nothing so the Finally block can tell whether the query ever returned a
        ' reader.
        Dim _dataReader As DbDataReader = Nothing
        ' Created before the query so that a result set with no rows returns an empty list.
        Dim _RegraProgramaFidelidadeProdutoBOColecao As New List(Of RegraProgramaFidelidadeProdutoBO)
        Try
            ' Opened before the permission check, because _acessoPermitido resolves the user
            ' through BDados.
            Me.BDados.AbrirConexao()

            ' A False result raises ErroGenericoException before any query runs. Unknown action
            ' names throw inside _acessoPermitido instead.
            If Not (Me._acessoPermitido("Consultar")) Then
                Throw (New ErroGenericoException("Usuário não tem permissão para consultar"))
            End If

            '''''''''''''''''''''''''''''''''''''''''''''
            '' Executar a consulta
            '''''''''''''''''''''''''''''''''''''''''''''
            _dataReader = _RegraProgramaFidelidadeProdutoDAL._consultar(Me.BDados, CdGrupoProduto, CdPessoaUsuaria, CdProduto, CdRegraProgramaFidelidade, NoEscopo, NoRegra, NoTipoReferenciaPontuacao)

            ' Builds one BO per row, each bound to the same BDados. Every column below is read by
            ' name, so the DAL result must contain all fourteen of them.
            Do While _dataReader.Read()
                Dim _RegraProgramaFidelidadeProdutoBO As New RegraProgramaFidelidadeProdutoBO(Me.BDados)
                With _RegraProgramaFidelidadeProdutoBO
                    ' SQL NULL becomes a neutral default instead of an error: 0 for codes and
                    ' numbers, False for the flag and String.Empty for text. For example, a row
                    ' with Cd_GrupoProduto NULL and Cd_Produto 42 yields CdGrupoProduto 0 and
                    ' CdProduto 42, so a 0 here cannot be told apart from a stored zero.
                    If Not (_dataReader("Cd_GrupoProduto") Is DBNull.Value) Then
                        .CdGrupoProduto = CType(_dataReader("Cd_GrupoProduto"), Int32)
                    Else
                        .CdGrupoProduto = 0
                    End If

                    If Not (_dataReader("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = CType(_dataReader("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not (_dataReader("Cd_Produto") Is DBNull.Value) Then
                        .CdProduto = CType(_dataReader("Cd_Produto"), Int32)
                    Else
                        .CdProduto = 0
                    End If

                    If Not (_dataReader("Cd_RegraProgramaFidelidade") Is DBNull.Value) Then
                        .CdRegraProgramaFidelidade = CType(_dataReader("Cd_RegraProgramaFidelidade"), Int32)
                    Else
                        .CdRegraProgramaFidelidade = 0
                    End If

                    If Not (_dataReader("Ic_Sincronizado") Is DBNull.Value) Then
                        ' A NULL synchronization flag reads as False.
                        .IcSincronizado = CType(_dataReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If Not (_dataReader("No_Escopo") Is DBNull.Value) Then
                        .NoEscopo = CType(_dataReader("No_Escopo"), Int32)
                    Else
                        .NoEscopo = 0
                    End If

                    If Not (_dataReader("No_Regra") Is DBNull.Value) Then
                        .NoRegra = CType(_dataReader("No_Regra"), Int32)
                    Else
                        .NoRegra = 0
                    End If

                    If Not (_dataReader("No_TipoReferenciaPontuacao") Is DBNull.Value) Then
                        .NoTipoReferenciaPontuacao = CType(_dataReader("No_TipoReferenciaPontuacao"), Int32)
                    Else
                        .NoTipoReferenciaPontuacao = 0
                    End If

                    If Not (_dataReader("Qt_Pontos") Is DBNull.Value) Then
                        ' Points are kept as Decimal, so fractional quantities are preserved; NULL
                        ' becomes 0.
                        .QtPontos = CType(_dataReader("Qt_Pontos"), Decimal)
                    Else
                        .QtPontos = 0
                    End If

                    ' The name and description columns carry display text alongside the codes.
                    ' NULL becomes String.Empty, so callers never see Nothing in these properties.
                    If Not (_dataReader("Nm_Produto") Is DBNull.Value) Then
                        .NmProduto = CType(_dataReader("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not (_dataReader("Nm_GrupoProduto") Is DBNull.Value) Then
                        .NmGrupoProduto = CType(_dataReader("Nm_GrupoProduto"), String)
                    Else
                        .NmGrupoProduto = String.Empty
                    End If

                    If Not (_dataReader("Ds_Escopo") Is DBNull.Value) Then
                        .DsEscopo = CType(_dataReader("Ds_Escopo"), String)
                    Else
                        .DsEscopo = String.Empty
                    End If

                    If Not (_dataReader("Ds_TipoReferenciaPontuacao") Is DBNull.Value) Then
                        .DsTipoReferenciaPontuacao = CType(_dataReader("Ds_TipoReferenciaPontuacao"), String)
                    Else
                        .DsTipoReferenciaPontuacao = String.Empty
                    End If

                    ' NoCheckSum is copied as read; nothing here verifies it.
                    If Not (_dataReader("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = CType(_dataReader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _RegraProgramaFidelidadeProdutoBOColecao.Add(_RegraProgramaFidelidadeProdutoBO)
            Loop

        Catch ex As Exception
            Throw (ex)
        Finally
            ' Runs on every exit path, including a permission refusal or a failed read, so the
            ' connection opened above is released.
            Me.BDados.FecharConexao()
            ' This guard covers failures raised before the DAL returned a reader.
            If Not (_dataReader Is Nothing) Then
                _dataReader.Close()
            End If
        End Try
        Return _RegraProgramaFidelidadeProdutoBOColecao

    End Function
    ''' <summary>
    ''' Fetches at most one rule by user, rule code and rule number. Only the first row the DAL
    ''' returns is mapped, and the result is Nothing when there is none. The parameters are ByRef
    ''' but are only read.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer _
                                  , ByRef CdRegraProgramaFidelidade As Integer _
                                  , ByRef NoRegra As Integer _
                                  ) As RegraProgramaFidelidadeProdutoBO

        '''''''''''''''''''''''''''''''''''''''''''''
        '' Validar se foram passados parâmetros
        '' de seleção da RegraProgramaFidelidadeProduto
        '''''''''''''''''''''''''''''''''''''''''''''
        If CdPessoaUsuaria = 0 And CdRegraProgramaFidelidade = 0 And NoRegra = 0 Then
            ' Rejects the call only when all three keys are 0. For example, (0, 0, 0) throws
            ' before any connection opens, while (0, 15, 0) is accepted and passed on with its two
            ' zeros.
            Throw (New Exception("Erro na consulta da RegraProgramaFidelidadeProduto, não foi informado o código " & _
                "para pesquisa"))
        End If

        Dim _RegraProgramaFidelidadeProdutoDAL As IRegraProgramaFidelidadeProdutoDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
        Dim _dataReader As DbDataReader = Nothing
        ' Stays Nothing unless a row is read.
        Dim _RegraProgramaFidelidadeProdutoBO As RegraProgramaFidelidadeProdutoBO = Nothing
        Try
            Me.BDados.AbrirConexao()

            '' Validar o acesso
            If Not (Me._acessoPermitido("Consultar")) Then
                Throw (New ErroGenericoException("Usuário não tem permissão para consultar"))
            End If

            '''''''''''''''''''''''''''''''''''''''''''''
            '' Executar a consulta
            '''''''''''''''''''''''''''''''''''''''''''''
            _dataReader = _RegraProgramaFidelidadeProdutoDAL._obter(Me.BDados, CdPessoaUsuaria, CdRegraProgramaFidelidade, NoRegra)

            ' Only a single Read is made. Extra matching rows are ignored, and when there is no
            ' row the result stays Nothing, which callers must check.
            If _dataReader.Read() Then
                ' Constructed only once a row exists, so a missing rule never yields an empty BO.
                _RegraProgramaFidelidadeProdutoBO = New RegraProgramaFidelidadeProdutoBO(Me.BDados)

                With _RegraProgramaFidelidadeProdutoBO
                    ' Uses the same NULL-to-default mapping as Consultar, column for column.
                    If Not (_dataReader("Cd_GrupoProduto") Is DBNull.Value) Then
                        .CdGrupoProduto = CType(_dataReader("Cd_GrupoProduto"), Int32)
                    Else
                        .CdGrupoProduto = 0
                    End If

                    If Not (_dataReader("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = CType(_dataReader("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not (_dataReader("Cd_Produto") Is DBNull.Value) Then
                        .CdProduto = CType(_dataReader("Cd_Produto"), Int32)
                    Else
                        .CdProduto = 0
                    End If

                    If Not (_dataReader("Cd_RegraProgramaFidelidade") Is DBNull.Value) Then
                        .CdRegraProgramaFidelidade = CType(_dataReader("Cd_RegraProgramaFidelidade"), Int32)
                    Else
                        .CdRegraProgramaFidelidade = 0
                    End If

                    If Not (_dataReader("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = CType(_dataReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If Not (_dataReader("No_Escopo") Is DBNull.Value) Then
                        .NoEscopo = CType(_dataReader("No_Escopo"), Int32)
                    Else
                        .NoEscopo = 0
                    End If

                    If Not (_dataReader("No_Regra") Is DBNull.Value) Then
                        .NoRegra = CType(_dataReader("No_Regra"), Int32)
                    Else
                        .NoRegra = 0
                    End If

                    If Not (_dataReader("No_TipoReferenciaPontuacao") Is DBNull.Value) Then
                        .NoTipoReferenciaPontuacao = CType(_dataReader("No_TipoReferenciaPontuacao"), Int32)
                    Else
                        .NoTipoReferenciaPontuacao = 0
                    End If

                    If Not (_dataReader("Qt_Pontos") Is DBNull.Value) Then
                        .QtPontos = CType(_dataReader("Qt_Pontos"), Decimal)
                    Else
                        .QtPontos = 0
                    End If

                    If Not (_dataReader("Nm_Produto") Is DBNull.Value) Then
                        .NmProduto = CType(_dataReader("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not (_dataReader("Nm_GrupoProduto") Is DBNull.Value) Then
                        .NmGrupoProduto = CType(_dataReader("Nm_GrupoProduto"), String)
                    Else
                        .NmGrupoProduto = String.Empty
                    End If

                    If Not (_dataReader("Ds_Escopo") Is DBNull.Value) Then
                        .DsEscopo = CType(_dataReader("Ds_Escopo"), String)
                    Else
                        .DsEscopo = String.Empty
                    End If

                    If Not (_dataReader("Ds_TipoReferenciaPontuacao") Is DBNull.Value) Then
                        .DsTipoReferenciaPontuacao = CType(_dataReader("Ds_TipoReferenciaPontuacao"), String)
                    Else
                        .DsTipoReferenciaPontuacao = String.Empty
                    End If

                    If Not (_dataReader("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = CType(_dataReader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw (ex)
        Finally
            ' Released on every exit path, including when no row was found.
            Me.BDados.FecharConexao()
            If Not (_dataReader Is Nothing) Then
                _dataReader.Close()
            End If
        End Try

        ' Nothing when the reader returned no row.
        Return _RegraProgramaFidelidadeProdutoBO
    End Function

#End Region

#Region "Métodos Friend"

    ''' <summary>
    ''' Same query and mapping as Consultar, but it never opens or closes the connection. The caller
    ''' must already have BDados open, for example another business object sharing it, possibly
    ''' inside that caller's transaction. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdGrupoProduto As Integer = 0 _
                                          , Optional ByVal CdPessoaUsuaria As Integer = 0 _
                                          , Optional ByVal CdProduto As Integer = 0 _
                                          , Optional ByVal CdRegraProgramaFidelidade As Integer = 0 _
                                          , Optional ByVal NoEscopo As Integer = 0 _
                                          , Optional ByVal NoRegra As Integer = 0 _
                                          , Optional ByVal NoTipoReferenciaPontuacao As Integer = 0 _
                                          ) As List(Of RegraProgramaFidelidadeProdutoBO)
        Dim _RegraProgramaFidelidadeProdutoDAL As IRegraProgramaFidelidadeProdutoDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
        Dim _dataReader As DbDataReader = Nothing
        Dim _RegraProgramaFidelidadeProdutoBOColecao As New List(Of RegraProgramaFidelidadeProdutoBO)
        Try
            '' Validar o acesso
            If Not (Me._acessoPermitido("Consultar")) Then
                Throw (New ErroGenericoException("Usuário não tem permissão para consultar"))
            End If

            '''''''''''''''''''''''''''''''''''''''''''''
            '' Executar a consulta
            '''''''''''''''''''''''''''''''''''''''''''''
            _dataReader = _RegraProgramaFidelidadeProdutoDAL._consultar(Me.BDados, CdGrupoProduto, CdPessoaUsuaria, CdProduto, CdRegraProgramaFidelidade, NoEscopo, NoRegra, NoTipoReferenciaPontuacao)

            ' The mapping matches Consultar. A change to the columns must be made in all four
            ' copies: Consultar, Obter, _consultar and _obter.
            Do While _dataReader.Read()
                Dim _RegraProgramaFidelidadeProdutoBO As New RegraProgramaFidelidadeProdutoBO(Me.BDados)
                With _RegraProgramaFidelidadeProdutoBO
                    If Not (_dataReader("Cd_GrupoProduto") Is DBNull.Value) Then
                        .CdGrupoProduto = CType(_dataReader("Cd_GrupoProduto"), Int32)
                    Else
                        .CdGrupoProduto = 0
                    End If

                    If Not (_dataReader("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = CType(_dataReader("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not (_dataReader("Cd_Produto") Is DBNull.Value) Then
                        .CdProduto = CType(_dataReader("Cd_Produto"), Int32)
                    Else
                        .CdProduto = 0
                    End If

                    If Not (_dataReader("Cd_RegraProgramaFidelidade") Is DBNull.Value) Then
                        .CdRegraProgramaFidelidade = CType(_dataReader("Cd_RegraProgramaFidelidade"), Int32)
                    Else
                        .CdRegraProgramaFidelidade = 0
                    End If

                    If Not (_dataReader("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = CType(_dataReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If Not (_dataReader("No_Escopo") Is DBNull.Value) Then
                        .NoEscopo = CType(_dataReader("No_Escopo"), Int32)
                    Else
                        .NoEscopo = 0
                    End If

                    If Not (_dataReader("No_Regra") Is DBNull.Value) Then
                        .NoRegra = CType(_dataReader("No_Regra"), Int32)
                    Else
                        .NoRegra = 0
                    End If

                    If Not (_dataReader("No_TipoReferenciaPontuacao") Is DBNull.Value) Then
                        .NoTipoReferenciaPontuacao = CType(_dataReader("No_TipoReferenciaPontuacao"), Int32)
                    Else
                        .NoTipoReferenciaPontuacao = 0
                    End If

                    If Not (_dataReader("Qt_Pontos") Is DBNull.Value) Then
                        .QtPontos = CType(_dataReader("Qt_Pontos"), Decimal)
                    Else
                        .QtPontos = 0
                    End If

                    If Not (_dataReader("Nm_Produto") Is DBNull.Value) Then
                        .NmProduto = CType(_dataReader("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not (_dataReader("Nm_GrupoProduto") Is DBNull.Value) Then
                        .NmGrupoProduto = CType(_dataReader("Nm_GrupoProduto"), String)
                    Else
                        .NmGrupoProduto = String.Empty
                    End If

                    If Not (_dataReader("Ds_Escopo") Is DBNull.Value) Then
                        .DsEscopo = CType(_dataReader("Ds_Escopo"), String)
                    Else
                        .DsEscopo = String.Empty
                    End If

                    If Not (_dataReader("Ds_TipoReferenciaPontuacao") Is DBNull.Value) Then
                        .DsTipoReferenciaPontuacao = CType(_dataReader("Ds_TipoReferenciaPontuacao"), String)
                    Else
                        .DsTipoReferenciaPontuacao = String.Empty
                    End If

                    If Not (_dataReader("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = CType(_dataReader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _RegraProgramaFidelidadeProdutoBOColecao.Add(_RegraProgramaFidelidadeProdutoBO)
            Loop

        Catch ex As Exception
            Throw (ex)
        Finally
            ' There is no FecharConexao here, because the connection belongs to the caller.
            If Not (_dataReader Is Nothing) Then
                _dataReader.Close()
            End If
        End Try
        Return _RegraProgramaFidelidadeProdutoBOColecao

    End Function
    ''' <summary>
    ''' Single-row counterpart of _consultar, with the same all-zero key guard as Obter. It leaves
    ''' the connection in whatever state the caller opened it.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer _
                                  , ByRef CdRegraProgramaFidelidade As Integer _
                                  , ByRef NoRegra As Integer _
                                  ) As RegraProgramaFidelidadeProdutoBO

        '''''''''''''''''''''''''''''''''''''''''''''
        '' Validar se foram passados parâmetros
        '' de seleção da RegraProgramaFidelidadeProduto
        '''''''''''''''''''''''''''''''''''''''''''''
        If CdPessoaUsuaria = 0 And CdRegraProgramaFidelidade = 0 And NoRegra = 0 Then
            Throw (New Exception("Erro na consulta da RegraProgramaFidelidadeProduto, não foi informado o código " & _
                "para pesquisa"))
        End If

        Dim _RegraProgramaFidelidadeProdutoDAL As IRegraProgramaFidelidadeProdutoDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
        Dim _dataReader As DbDataReader = Nothing
        Dim _RegraProgramaFidelidadeProdutoBO As RegraProgramaFidelidadeProdutoBO = Nothing
        Try
            '' Validar o acesso
            If Not (Me._acessoPermitido("Consultar")) Then
                Throw (New ErroGenericoException("Usuário não tem permissão para consultar"))
            End If

            '''''''''''''''''''''''''''''''''''''''''''''
            '' Executar a consulta
            '''''''''''''''''''''''''''''''''''''''''''''
            _dataReader = _RegraProgramaFidelidadeProdutoDAL._obter(Me.BDados, CdPessoaUsuaria, CdRegraProgramaFidelidade, NoRegra)

            ' Returns Nothing when no row matches; extra rows are skipped.
            If _dataReader.Read() Then
                _RegraProgramaFidelidadeProdutoBO = New RegraProgramaFidelidadeProdutoBO(Me.BDados)

                With _RegraProgramaFidelidadeProdutoBO
                    If Not (_dataReader("Cd_GrupoProduto") Is DBNull.Value) Then
                        .CdGrupoProduto = CType(_dataReader("Cd_GrupoProduto"), Int32)
                    Else
                        .CdGrupoProduto = 0
                    End If

                    If Not (_dataReader("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = CType(_dataReader("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not (_dataReader("Cd_Produto") Is DBNull.Value) Then
                        .CdProduto = CType(_dataReader("Cd_Produto"), Int32)
                    Else
                        .CdProduto = 0
                    End If

                    If Not (_dataReader("Cd_RegraProgramaFidelidade") Is DBNull.Value) Then
                        .CdRegraProgramaFidelidade = CType(_dataReader("Cd_RegraProgramaFidelidade"), Int32)
                    Else
                        .CdRegraProgramaFidelidade = 0
                    End If

                    If Not (_dataReader("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = CType(_dataReader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If Not (_dataReader("No_Escopo") Is DBNull.Value) Then
                        .NoEscopo = CType(_dataReader("No_Escopo"), Int32)
                    Else
                        .NoEscopo = 0
                    End If

                    If Not (_dataReader("No_Regra") Is DBNull.Value) Then
                        .NoRegra = CType(_dataReader("No_Regra"), Int32)
                    Else
                        .NoRegra = 0
                    End If

                    If Not (_dataReader("No_TipoReferenciaPontuacao") Is DBNull.Value) Then
                        .NoTipoReferenciaPontuacao = CType(_dataReader("No_TipoReferenciaPontuacao"), Int32)
                    Else
                        .NoTipoReferenciaPontuacao = 0
                    End If

                    If Not (_dataReader("Qt_Pontos") Is DBNull.Value) Then
                        .QtPontos = CType(_dataReader("Qt_Pontos"), Decimal)
                    Else
                        .QtPontos = 0
                    End If

                    If Not (_dataReader("Nm_Produto") Is DBNull.Value) Then
                        .NmProduto = CType(_dataReader("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not (_dataReader("Nm_GrupoProduto") Is DBNull.Value) Then
                        .NmGrupoProduto = CType(_dataReader("Nm_GrupoProduto"), String)
                    Else
                        .NmGrupoProduto = String.Empty
                    End If

                    If Not (_dataReader("Ds_Escopo") Is DBNull.Value) Then
                        .DsEscopo = CType(_dataReader("Ds_Escopo"), String)
                    Else
                        .DsEscopo = String.Empty
                    End If

                    If Not (_dataReader("Ds_TipoReferenciaPontuacao") Is DBNull.Value) Then
                        .DsTipoReferenciaPontuacao = CType(_dataReader("Ds_TipoReferenciaPontuacao"), String)
                    Else
                        .DsTipoReferenciaPontuacao = String.Empty
                    End If

                    If Not (_dataReader("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = CType(_dataReader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw (ex)
        Finally
            If Not (_dataReader Is Nothing) Then
                _dataReader.Close()
            End If
        End Try

        Return _RegraProgramaFidelidadeProdutoBO
    End Function

#End Region

#Region "Métodos de Banco"

    ''' <summary>
    ''' Persists only the items whose FoiAtualizado is True, all in one new transaction. If any
    ''' _salvar throws, Complete is skipped and disposing the scope rolls back every earlier item.
    ''' An empty list, or one with no updated items, completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef RegraProgramaFidelidadeProdutoBO As List(Of RegraProgramaFidelidadeProdutoBO))
        Try
            BDados.AbrirConexao()

            '' Validar o acesso
            If Not (Me._acessoPermitido("Alterar")) Then
                Throw (New ErroGenericoException("Usuário não tem permissão para salvar"))
            End If

            ' The connection used for the permission check is closed before the scope starts. It
            ' is then reopened inside the scope so that the new connection joins the ambient
            ' transaction.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any the caller already has. An outer
            ' rollback therefore does not undo this save, and this commit does not wait for the
            ' outer one.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew) 'Abre a Scope para a transação.
                Me.BDados.AbrirConexao() 'Abre uma conexão que participará da transação

                ' Items are saved in list order, and an exception stops the loop at the failing
                ' item.
                For Each _item As RegraProgramaFidelidadeProdutoBO In RegraProgramaFidelidadeProdutoBO
                    If _item.FoiAtualizado Then
                        ' Rebinds each item to this BDados so that its _salvar runs on the
                        ' connection opened inside the scope, not on whatever the item held
                        ' before.
                        _item.DefinirBDados(BDados)
                        _item._salvar()
                    End If
                Next

                ' Reached only after every item is saved. The actual commit happens when the Using
                ' block disposes the scope.
                Transacao.Complete() 'Se chegou neste ponto, executa o commit"
            End Using

        Catch ex As Exception
            Throw (ex)
        Finally
            ' Closes the transactional connection both on success and after a rollback.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item version of Salvar. It saves without checking FoiAtualizado, in its own new
    ''' transaction, using the same close-and-reopen sequence as the list overload.
    ''' </summary>
    Public Sub Salvar(ByRef RegraProgramaFidelidadeProdutoBO As RegraProgramaFidelidadeProdutoBO)
        Try
            BDados.AbrirConexao()

            '' Validar o acesso
            If Not (Me._acessoPermitido("Alterar")) Then
                Throw (New ErroGenericoException("Usuário não tem permissão para salvar"))
            End If

            Me.BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew) 'Abre a Scope para a transação.
                Me.BDados.AbrirConexao() 'Abre uma conexão que participará da transação

                RegraProgramaFidelidadeProdutoBO.DefinirBDados(BDados)
                RegraProgramaFidelidadeProdutoBO._salvar()

                Transacao.Complete() 'Se chegou neste ponto, executa o commit"
            End Using

        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Builds an unsaved BO bound to BDados; nothing is written to the database. It requires the
    ''' Alterar permission rather than Incluir, and the connection it opens serves only the
    ''' permission check.
    ''' </summary>
    Public Function Novo() As RegraProgramaFidelidadeProdutoBO
        Dim _RegraProgramaFidelidadeProdutoBO As RegraProgramaFidelidadeProdutoBO
        Try
            BDados.AbrirConexao()

            '' Validar o acesso
            If Not (Me._acessoPermitido("Alterar")) Then
                Throw (New ErroGenericoException("Usuário não tem permissão para Alterar"))
            End If

            _RegraProgramaFidelidadeProdutoBO = New RegraProgramaFidelidadeProdutoBO(BDados)
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return _RegraProgramaFidelidadeProdutoBO
    End Function

    ''' <summary>
    ''' Inserts through the BO's _incluir and returns the integer that call produces, without a
    ''' TransactionScope of its own. The Return inside Try still runs Finally, so the connection is
    ''' closed before the caller receives the value.
    ''' </summary>
    Public Function Incluir(ByRef RegraProgramaFidelidadeProduto As RegraProgramaFidelidadeProdutoBO) As Integer
        Dim _cdRegraProgramaFidelidadeProduto As Integer
        Try
            BDados.AbrirConexao()

            '' Validar o acesso
            If Not (Me._acessoPermitido("Incluir")) Then
                Throw (New ErroGenericoException("Usuário não tem permissão para Incluir"))
            End If

            ' Binding the BO to this BDados makes _incluir use the connection just opened.
            RegraProgramaFidelidadeProduto.DefinirBDados(BDados)
            _cdRegraProgramaFidelidadeProduto = RegraProgramaFidelidadeProduto._incluir()

            Return _cdRegraProgramaFidelidadeProduto
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one BO through _alterar on this BDados, outside any TransactionScope of its own. The
    ''' connection is closed in Finally whether or not the update succeeds.
    ''' </summary>
    Public Sub Alterar(ByRef RegraProgramaFidelidadeProduto As RegraProgramaFidelidadeProdutoBO)
        Try
            BDados.AbrirConexao()

            '' Validar o acesso
            If Not (Me._acessoPermitido("Alterar")) Then
                Throw (New ErroGenericoException("Usuário não tem permissão para Alterar"))
            End If

            RegraProgramaFidelidadeProduto.DefinirBDados(BDados)
            RegraProgramaFidelidadeProduto._alterar()

        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list in one new transaction, with no FoiAtualizado filter. If an
    ''' _excluir call fails, Complete is never called, so deletions already made in the loop are
    ''' rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef RegraProgramaFidelidadeProdutoBO As List(Of RegraProgramaFidelidadeProdutoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            '' Validar o acesso
            If Not (Me._acessoPermitido("Excluir")) Then
                Throw (New ErroGenericoException("Usuário não tem permissão para excluir"))
            End If

            ' Uses the same close-and-reopen sequence as Salvar so that the deleting connection
            ' joins the new scope.
            Me.BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew) 'Abre a Scope para a transação.
                Me.BDados.AbrirConexao() 'Abre uma conexão que participará da transação

                For Each _item As RegraProgramaFidelidadeProdutoBO In RegraProgramaFidelidadeProdutoBO
                    ' Each item is rebound to BDados before _excluir so that the delete runs on
                    ' the connection opened inside the scope.
                    _item.DefinirBDados(BDados)
                    _item._excluir()
                Next

                Transacao.Complete() 'Se chegou neste ponto, executa o commit"
            End Using


        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item deletion using the same permission check, reconnect and RequiresNew transaction
    ''' as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef RegraProgramaFidelidadeProdutoBO As RegraProgramaFidelidadeProdutoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            '' Validar o acesso
            If Not (Me._acessoPermitido("Excluir")) Then
                Throw (New ErroGenericoException("Usuário não tem permissão para excluir"))
            End If

            Me.BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew) 'Abre a Scope para a transação.
                Me.BDados.AbrirConexao() 'Abre uma conexão que participará da transação

                RegraProgramaFidelidadeProdutoBO.DefinirBDados(BDados)
                RegraProgramaFidelidadeProdutoBO._excluir()

                Transacao.Complete() 'Se chegou neste ponto, executa o commit"
            End Using


        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region


#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Maps an action name to a permission result. Each recognized name (Consultar, Incluir,
    ''' Alterar, Excluir, Impremir) sets True, so for those names the callers' refusal branches are
    ''' not reached. Any other name throws ErroGenericoException. The user is resolved through
    ''' Contexto._obterUsuario with BDados, which is why every caller has the connection usable
    ''' before calling.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _permitido As Boolean = False

        '' Obter o usuário atraves do contexto
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Names are matched as string literals. A new action must be added both here and at the
        ' call site that passes it.
        Select Case dsMetodo
            Case Is = "Consultar"
                '' Fazer as validações para consultar


                _permitido = True

            Case Is = "Incluir"
                '' Fazer as validações para incluir


                _permitido = True

            Case Is = "Alterar"
                '' Fazer as validações para alterar


                _permitido = True

            Case Is = "Excluir"
                '' Fazer as validações para excluir


                _permitido = True
            Case Is = "Impremir"
                '' Fazer as validações para imprimir


                _permitido = True

            ' Unknown names throw instead of returning False, so a mistyped action name stops the
            ' whole operation with this message rather than the caller's own refusal message.
            Case Else
                Throw (New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico")))
        End Select

        Return _permitido
    End Function
#End Region

End Class
