' Business-layer service for loyalty-program redemption records: it reads rows through the
' IResgateProgramaFidelidadeDAL built by FabricaDeDados and maps each into a
' ResgateProgramaFidelidadeBO, and it sends writes to the BO's own _salvar, _incluir, _alterar or
' _excluir after DefinirBDados attaches the shared BancoDeDados. Public methods open and close the
' connection themselves and call _acessoPermitido after opening it. The Friend underscore queries
' expect the caller to have opened the connection already. Batch saves and deletes run inside a
' TransactionScope so the items are written together. IncluirResgateProgramaFidelidade combines
' the redemption insert, a points entry and a balance update in one transaction.
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador
''' <summary>
''' An instance holds only the connection wrapper and the user. It must be built from a system
''' module or from an existing BancoDeDados, because the parameterless constructor always throws.
''' </summary>
Public Class ResgateProgramaFidelidadeBP
#Region " Propriedades da classe "
    ''' <summary>
    ''' The one BancoDeDados used by every method here. It is also handed to each BO this class
    ''' creates or saves, so they all work on the same connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user whose context _acessoPermitido looks up through Contexto before each guarded
    ''' operation.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
#End Region

#Region " Construtores "

    ''' <summary>
    ''' Always throws, so no instance can exist without a BancoDeDados chosen by module or supplied
    ''' by a caller.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ResgateProgramaFidelidadeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module value creates a BancoDeDados for that same module. A value not in the
    ''' list matches no Case and leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ValorDesktop
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorDesktop, "")
            Case Comum.Enumerador.ModuloSistema.ValorWeb
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorWeb, "")
            Case Comum.Enumerador.ModuloSistema.ValorPaf
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPaf, "")
            Case Comum.Enumerador.ModuloSistema.ValorLoja
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorLoja, "")
            Case Comum.Enumerador.ModuloSistema.ValorSPED
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorSPED, "")
            Case Comum.Enumerador.ModuloSistema.ValorPrime
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPrime, "")
            Case Comum.Enumerador.ModuloSistema.ValorWebPdv
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorWebPdv, "")
            Case Comum.Enumerador.ModuloSistema.ValorDesktopPdv
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorDesktopPdv, "")
            Case Comum.Enumerador.ModuloSistema.ValorDesktopWeb
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorDesktopWeb, "")
            Case Comum.Enumerador.ModuloSistema.ValorAgenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorAgenda, "")
            Case Comum.Enumerador.ModuloSistema.ValorMobiFy
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMobiFy, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a caller's BancoDeDados instead of creating one, so both objects open and close the
    ''' same connection. IncluirResgateProgramaFidelidade builds LancamentoPontoProgramaFidelidadeBP
    ''' through a constructor of this same shape.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Propriedades Públicas da Classe "
    ''' <summary>
    ''' Exposed read-only; methods go through this property rather than the field, so both refer to
    ''' the same object.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region " Eventos "
    Public Event AndamentoResgateProgramaFidelidade(ByVal DsAndamento As String)
#End Region

#Region " Consultar "
    ''' <summary>
    ''' The optional Integer and Date parameters default to Nothing, which Visual Basic turns into 0
    ''' and Date.MinValue. A bare Consultar() therefore passes 0, 0, Date.MinValue, Date.MinValue, 0
    ''' and an empty string to the DAL. How those values filter the query is decided there.
    ''' </summary>
    Public Function Consultar(Optional CdBrindeFidelidade As Integer = Nothing, _
                              Optional CdClienteFidelidade As Integer = Nothing, _
                              Optional HrResgateProgramaFidelidadeInicial As Date = Nothing, _
                              Optional HrResgateProgramaFidelidadeFinal As Date = Nothing, _
                              Optional NoResgateProgramaFidelidade As Int32 = 0, _
                              Optional CdVeiculo As String = "" _
                              ) As List(Of ResgateProgramaFidelidadeBO)


        ' A fresh DAL is obtained from the factory on every call; no DAL instance is kept on the
        ' class.
        Dim _FabricaDeDados As IResgateProgramaFidelidadeDAL = FabricaDeDados.FabricarResgateProgramaFidelidadeDAL()
        Dim DR As Common.DbDataReader = Nothing
        Dim ResgateProgramaFidelidadeBO As New List(Of ResgateProgramaFidelidadeBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto with BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL returns an open reader over BDados's connection. The rows are copied into
            ' objects before the Finally block closes the connection and the reader.
            DR = _FabricaDeDados._consultar(BDados,
                                            CdBrindeFidelidade,
                                            CdClienteFidelidade,
                                            HrResgateProgramaFidelidadeInicial,
                                            HrResgateProgramaFidelidadeFinal,
                                            NoResgateProgramaFidelidade,
                                            CdVeiculo
                                            )
            ' Each row becomes one BO. When the query returns no rows, the method returns an empty
            ' list, not Nothing.
            While DR.Read
                ' Each BO is built with the shared BancoDeDados, so it can later be saved without
                ' calling DefinirBDados again.
                Dim _ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO = New ResgateProgramaFidelidadeBO(BDados)

                With _ResgateProgramaFidelidadeBO
                    ' Every column is tested for DBNull before assignment, because assigning
                    ' DBNull.Value to a typed property would fail. A NULL gets a neutral value: 0
                    ' for codes and quantities, an empty string for text, False for the flag.
                    If Not DR("Cd_BrindeFidelidade") Is DBNull.Value Then
                        .CdBrindeFidelidade = DR("Cd_BrindeFidelidade")
                    Else
                        .CdBrindeFidelidade = 0
                    End If
                    If Not DR("Hr_ResgateProgramaFidelidade") Is DBNull.Value Then
                        .HrResgateProgramaFidelidade = DR("Hr_ResgateProgramaFidelidade")
                    Else
                        ' A NULL timestamp becomes Date.MinValue, the same value Visual Basic uses
                        ' for an unset Date. Callers cannot tell it apart from a record with no
                        ' time.
                        .HrResgateProgramaFidelidade = Date.MinValue
                    End If
                    ' Ic_Sincronizado is read as a Boolean; NULL counts as not synchronized.
                    If Not DR("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DR("No_ResgateProgramaFidelidade") Is DBNull.Value Then
                        .NoResgateProgramaFidelidade = DR("No_ResgateProgramaFidelidade")
                    Else
                        .NoResgateProgramaFidelidade = 0
                    End If
                    If Not DR("Qt_BrindeFidelidade") Is DBNull.Value Then
                        .QtBrindeFidelidade = DR("Qt_BrindeFidelidade")
                    Else
                        .QtBrindeFidelidade = 0
                    End If
                    If Not DR("Nm_Brinde") Is DBNull.Value Then
                        .NmBrinde = DR("Nm_Brinde")
                    Else
                        .NmBrinde = String.Empty
                    End If
                    If Not DR("Ds_Descricao") Is DBNull.Value Then
                        .DsDescricao = DR("Ds_Descricao")
                    Else
                        .DsDescricao = String.Empty
                    End If
                    If Not DR("Cd_ContaFidelidade") Is DBNull.Value Then
                        .CdContaFidelidade = DR("Cd_ContaFidelidade")
                    Else
                        .CdContaFidelidade = 0
                    End If

                    If Not DR("Nm_Funcionario") Is DBNull.Value Then
                        .NmFuncionario = DR("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If

                    ' Cd_Veiculo is text, unlike the other codes, so its NULL default is an empty
                    ' string rather than 0. For example, a row with Cd_Veiculo NULL and Qt_Ponto
                    ' 50 gives CdVeiculo "" and QtPonto 50.
                    If Not DR("Cd_Veiculo") Is DBNull.Value Then
                        .CdVeiculo = DR("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Not DR("Qt_Ponto") Is DBNull.Value Then
                        .QtPonto = DR("Qt_Ponto")
                    Else
                        .QtPonto = 0
                    End If

                    ' Qt_Saldo and Qt_Ponto are copied exactly as the query returns them; this
                    ' class does no balance calculation.
                    If Not DR("Qt_Saldo") Is DBNull.Value Then
                        .QtSaldo = DR("Qt_Saldo")
                    Else
                        .QtSaldo = 0
                    End If

                    ' No_CheckSum is copied as read, with NULL mapped to 0. Nothing here computes
                    ' or checks it.
                    If Not DR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ResgateProgramaFidelidadeBO.Add(_ResgateProgramaFidelidadeBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block runs on success and on failure, so the connection opened at the
            ' start is closed on every exit path, including a permission exception.
            BDados.FecharConexao()
            If Not DR Is Nothing Then
                DR.Close()
            End If

        End Try
        ' The list is returned after the Try block, so a caller only ever gets a fully built list
        ' or an exception.
        Return ResgateProgramaFidelidadeBO
    End Function
#End Region

#Region " Obter "
    ' Este método é utilizado para obter um objeto ResgateProgramaFidelidade especifico Recebe por parâmetro o ResgateProgramaFidelidade
    ' É obrigatório o envio do identificador no parâmetro, e caso não seja enviado o identificador, o sistema lançara uma exceção
    Public Function Obter(ByRef NoResgateProgramaFidelidade As Int32) As ResgateProgramaFidelidadeBO
        ' The zero check runs before AbrirConexao, so a missing id fails without touching the
        ' database. Any non-zero value, negative included, is passed on to the DAL.
        If NoResgateProgramaFidelidade = 0 Then
            Throw New Exception("Erro na consulta da ResgateProgramaFidelidade, não foi informado o código para pesquisa")
        End If

        Dim _FabricaDeDados As IResgateProgramaFidelidadeDAL = FabricaDeDados.FabricarResgateProgramaFidelidadeDAL()
        Dim DR As Common.DbDataReader
        Dim ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Only the first row of the reader is used; any further rows are ignored.
            DR = _FabricaDeDados._obter(BDados, NoResgateProgramaFidelidade)
            ' When no row matches, the variable keeps its initial Nothing and the method returns
            ' Nothing rather than throwing.
            If DR.Read Then
                Dim _ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO = New ResgateProgramaFidelidadeBO(BDados)

                With _ResgateProgramaFidelidadeBO
                    If Not DR("Cd_BrindeFidelidade") Is DBNull.Value Then
                        .CdBrindeFidelidade = DR("Cd_BrindeFidelidade")
                    Else
                        .CdBrindeFidelidade = 0
                    End If
                    If Not DR("Hr_ResgateProgramaFidelidade") Is DBNull.Value Then
                        .HrResgateProgramaFidelidade = DR("Hr_ResgateProgramaFidelidade")
                    Else
                        .HrResgateProgramaFidelidade = Date.MinValue
                    End If
                    If Not DR("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DR("No_ResgateProgramaFidelidade") Is DBNull.Value Then
                        .NoResgateProgramaFidelidade = DR("No_ResgateProgramaFidelidade")
                    Else
                        .NoResgateProgramaFidelidade = 0
                    End If

                    If Not DR("Qt_BrindeFidelidade") Is DBNull.Value Then
                        .QtBrindeFidelidade = DR("Qt_BrindeFidelidade")
                    Else
                        .QtBrindeFidelidade = 0
                    End If
                    If Not DR("Nm_Brinde") Is DBNull.Value Then
                        .NmBrinde = DR("Nm_Brinde")
                    Else
                        .NmBrinde = String.Empty
                    End If
                    If Not DR("Ds_Descricao") Is DBNull.Value Then
                        .DsDescricao = DR("Ds_Descricao")
                    Else
                        .DsDescricao = String.Empty
                    End If
                    If Not DR("Cd_ContaFidelidade") Is DBNull.Value Then
                        .CdContaFidelidade = DR("Cd_ContaFidelidade")
                    Else
                        .CdContaFidelidade = 0
                    End If
                    If Not DR("Nm_Funcionario") Is DBNull.Value Then
                        .NmFuncionario = DR("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If

                    If Not DR("Cd_Veiculo") Is DBNull.Value Then
                        .CdVeiculo = DR("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Not DR("Qt_Ponto") Is DBNull.Value Then
                        .QtPonto = DR("Qt_Ponto")
                    Else
                        .QtPonto = 0
                    End If

                    If Not DR("Qt_Saldo") Is DBNull.Value Then
                        .QtSaldo = DR("Qt_Saldo")
                    Else
                        .QtSaldo = 0
                    End If

                    If Not DR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ResgateProgramaFidelidadeBO = _ResgateProgramaFidelidadeBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not DR Is Nothing Then
                DR.Close()
            End If

        End Try
        ' Returns either a fully mapped BO or Nothing.
        Return ResgateProgramaFidelidadeBO

    End Function

#End Region

#Region " Consultas Internas "

    ' Consulta interna, utiliza a conexão já aberta pelo chamador
    Friend Function _consultar(Optional CdBrindeFidelidade As Integer = Nothing, _
                               Optional CdClienteFidelidade As Integer = Nothing, _
                               Optional HrResgateProgramaFidelidadeInicial As Date = Nothing, _
                               Optional HrResgateProgramaFidelidadeFinal As Date = Nothing, _
                               Optional NoResgateProgramaFidelidade As Int32 = 0 _
                               ) As List(Of ResgateProgramaFidelidadeBO)

        ' Unlike Consultar, this method never opens or closes BDados. It runs on the connection
        ' the caller has already opened, so it can take part in the caller's work.
        Dim _FabricaDeDados As IResgateProgramaFidelidadeDAL = FabricaDeDados.FabricarResgateProgramaFidelidadeDAL()
        Dim DR As Common.DbDataReader = Nothing
        Dim ResgateProgramaFidelidadeBO As New List(Of ResgateProgramaFidelidadeBO)

        Try
            ' The permission lookup also runs on the caller's open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The vehicle filter is always sent as an empty string here, and the method has no
            ' parameter for it.
            DR = _FabricaDeDados._consultar(BDados,
                                            CdBrindeFidelidade,
                                            CdClienteFidelidade,
                                            HrResgateProgramaFidelidadeInicial,
                                            HrResgateProgramaFidelidadeFinal,
                                            NoResgateProgramaFidelidade,
                                            ""
                                            )
            While DR.Read
                Dim _ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO = New ResgateProgramaFidelidadeBO(BDados)

                With _ResgateProgramaFidelidadeBO
                    If Not DR("Cd_BrindeFidelidade") Is DBNull.Value Then
                        .CdBrindeFidelidade = DR("Cd_BrindeFidelidade")
                    Else
                        .CdBrindeFidelidade = 0
                    End If
                    If Not DR("Hr_ResgateProgramaFidelidade") Is DBNull.Value Then
                        .HrResgateProgramaFidelidade = DR("Hr_ResgateProgramaFidelidade")
                    Else
                        .HrResgateProgramaFidelidade = Date.MinValue
                    End If
                    If Not DR("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DR("No_ResgateProgramaFidelidade") Is DBNull.Value Then
                        .NoResgateProgramaFidelidade = DR("No_ResgateProgramaFidelidade")
                    Else
                        .NoResgateProgramaFidelidade = 0
                    End If
                    If Not DR("Qt_BrindeFidelidade") Is DBNull.Value Then
                        .QtBrindeFidelidade = DR("Qt_BrindeFidelidade")
                    Else
                        .QtBrindeFidelidade = 0
                    End If
                    If Not DR("Nm_Brinde") Is DBNull.Value Then
                        .NmBrinde = DR("Nm_Brinde")
                    Else
                        .NmBrinde = String.Empty
                    End If
                    If Not DR("Ds_Descricao") Is DBNull.Value Then
                        .DsDescricao = DR("Ds_Descricao")
                    Else
                        .DsDescricao = String.Empty
                    End If
                    If Not DR("Cd_ContaFidelidade") Is DBNull.Value Then
                        .CdContaFidelidade = DR("Cd_ContaFidelidade")
                    Else
                        .CdContaFidelidade = 0
                    End If

                    If Not DR("Nm_Funcionario") Is DBNull.Value Then
                        .NmFuncionario = DR("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If

                    If Not DR("Cd_Veiculo") Is DBNull.Value Then
                        .CdVeiculo = DR("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Not DR("Qt_Ponto") Is DBNull.Value Then
                        .QtPonto = DR("Qt_Ponto")
                    Else
                        .QtPonto = 0
                    End If

                    If Not DR("Qt_Saldo") Is DBNull.Value Then
                        .QtSaldo = DR("Qt_Saldo")
                    Else
                        .QtSaldo = 0
                    End If

                    If Not DR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ResgateProgramaFidelidadeBO.Add(_ResgateProgramaFidelidadeBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed in this Finally block; the connection stays open for the
            ' caller, who owns it.
            If Not DR Is Nothing Then
                DR.Close()
            End If

        End Try
        ' Returns an empty list when nothing matches, as Consultar does.
        Return ResgateProgramaFidelidadeBO
    End Function

    ' Obtenção interna, utiliza a conexão já aberta pelo chamador
    Friend Function _obter(ByRef NoResgateProgramaFidelidade As Int32) As ResgateProgramaFidelidadeBO
        ' Same zero-id rule as Obter, checked before any database work.
        If NoResgateProgramaFidelidade = 0 Then
            Throw New Exception("Erro na consulta da ResgateProgramaFidelidade, não foi informado o código para pesquisa")
        End If

        Dim _FabricaDeDados As IResgateProgramaFidelidadeDAL = FabricaDeDados.FabricarResgateProgramaFidelidadeDAL()
        Dim DR As Common.DbDataReader
        Dim ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Reads through the caller's already-open connection; a missing row returns Nothing.
            DR = _FabricaDeDados._obter(BDados, NoResgateProgramaFidelidade)
            If DR.Read Then
                Dim _ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO = New ResgateProgramaFidelidadeBO(BDados)

                With _ResgateProgramaFidelidadeBO
                    If Not DR("Cd_BrindeFidelidade") Is DBNull.Value Then
                        .CdBrindeFidelidade = DR("Cd_BrindeFidelidade")
                    Else
                        .CdBrindeFidelidade = 0
                    End If
                    If Not DR("Hr_ResgateProgramaFidelidade") Is DBNull.Value Then
                        .HrResgateProgramaFidelidade = DR("Hr_ResgateProgramaFidelidade")
                    Else
                        .HrResgateProgramaFidelidade = Date.MinValue
                    End If
                    If Not DR("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DR("No_ResgateProgramaFidelidade") Is DBNull.Value Then
                        .NoResgateProgramaFidelidade = DR("No_ResgateProgramaFidelidade")
                    Else
                        .NoResgateProgramaFidelidade = 0
                    End If

                    If Not DR("Qt_BrindeFidelidade") Is DBNull.Value Then
                        .QtBrindeFidelidade = DR("Qt_BrindeFidelidade")
                    Else
                        .QtBrindeFidelidade = 0
                    End If
                    If Not DR("Nm_Brinde") Is DBNull.Value Then
                        .NmBrinde = DR("Nm_Brinde")
                    Else
                        .NmBrinde = String.Empty
                    End If
                    If Not DR("Ds_Descricao") Is DBNull.Value Then
                        .DsDescricao = DR("Ds_Descricao")
                    Else
                        .DsDescricao = String.Empty
                    End If
                    If Not DR("Cd_ContaFidelidade") Is DBNull.Value Then
                        .CdContaFidelidade = DR("Cd_ContaFidelidade")
                    Else
                        .CdContaFidelidade = 0
                    End If
                    If Not DR("Nm_Funcionario") Is DBNull.Value Then
                        .NmFuncionario = DR("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If

                    If Not DR("Cd_Veiculo") Is DBNull.Value Then
                        .CdVeiculo = DR("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Not DR("Qt_Ponto") Is DBNull.Value Then
                        .QtPonto = DR("Qt_Ponto")
                    Else
                        .QtPonto = 0
                    End If

                    If Not DR("Qt_Saldo") Is DBNull.Value Then
                        .QtSaldo = DR("Qt_Saldo")
                    Else
                        .QtSaldo = 0
                    End If

                    If Not DR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ResgateProgramaFidelidadeBO = _ResgateProgramaFidelidadeBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed, but the connection is left open for the caller.
            If Not DR Is Nothing Then
                DR.Close()
            End If

        End Try
        Return ResgateProgramaFidelidadeBO

    End Function

#End Region

#Region " Salvar "

    ' Grava os dados do objeto ResgateProgramaFidelidade na base de dados, verificando se o mesmo é novo chamando o método de inclusão senão chama o método de alteração
    Public Sub Salvar(ByRef ResgateProgramaFidelidadeBO As List(Of ResgateProgramaFidelidadeBO))
        Try
            ' The connection is opened here only so _acessoPermitido can load the user.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed before the transaction starts and opened again inside it.
            ' The writes therefore run on a connection opened while the ambient transaction
            ' exists.
            BDados.FecharConexao()

            ' RequiresNew starts a new ambient transaction even when the caller is already inside
            ' one. These saves commit or roll back on their own, apart from any outer transaction.
            Using tsEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                For Each _ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO In ResgateProgramaFidelidadeBO
                    ' Only objects whose FoiAtualizado returns True are written; the rest of the
                    ' list is skipped. For example, with three BOs of which one changed, exactly
                    ' one _salvar call runs.
                    If _ResgateProgramaFidelidadeBO.FoiAtualizado() Then
                        ' The shared BancoDeDados is attached before _salvar, so every item writes
                        ' through the connection opened inside the scope.
                        _ResgateProgramaFidelidadeBO.DefinirBDados(BDados)
                        _ResgateProgramaFidelidadeBO._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar succeeded. An exception skips it, and
                ' disposing the scope at End Using then rolls back all items in the list. An empty
                ' list completes with no writes.
                tsEscopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, whether the save succeeded or failed.
            BDados.FecharConexao()
        End Try
    End Sub

    ' Grava os dados do objeto ResgateProgramaFidelidade na base de dados, verificando se o mesmo é novo chamando o método de inclusão senão chama o método de alteração
    Public Sub Salvar(ByRef ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed and reopened for the same reason as the list version, so the single write
            ' runs inside the new transaction.
            BDados.FecharConexao()

            Using tsEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                ResgateProgramaFidelidadeBO.DefinirBDados(BDados)
                ' _salvar decides whether to insert or update; this method only supplies the
                ' connection and the transaction.
                ResgateProgramaFidelidadeBO._salvar()
                ' Skipped when _salvar throws, so the transaction is rolled back when the scope is
                ' disposed.
                tsEscopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region " Novo "

    ' Este método é utilizado quando não existe um objeto ResgateProgramaFidelidade e torna-se necessário a sua criação.
    ' Uma nova instância de ResgateProgramaFidelidadeBO é criada, seus valores são carregados com sua carga padrão e a sua referência é retornada para o método.
    ' Este método deve ser utilizado para cada novo registro inserido, pois uma nova instância de ResgateProgramaFidelidadeBO é criada.
    Public Function Novo() As ResgateProgramaFidelidadeBO
        Try
            BDados.AbrirConexao()

            ' The check uses the "Alterar" operation name, not "Incluir".
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The new BO keeps a reference to BDados, but the Finally block closes the connection
            ' before the caller gets it. Later saves must go through a method that opens the
            ' connection again.
            Return New ResgateProgramaFidelidadeBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region " Incluir "

    Public Function Incluir(ByRef ResgateProgramaFidelidade As ResgateProgramaFidelidadeBO) As Int32
        Try
            ' Unlike the Salvar and Excluir methods, this insert does not create a
            ' TransactionScope. It joins an ambient transaction only if the caller already has
            ' one.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Attaches this service's BancoDeDados so the BO inserts on the connection just
            ' opened.
            ResgateProgramaFidelidade.DefinirBDados(BDados)
            ' Returns whatever Int32 _incluir produces. The value is returned from inside the Try,
            ' and the Finally block still closes the connection afterwards.
            Return ResgateProgramaFidelidade._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region " Alterar "

    ''' <summary>
    ''' Runs a single update with no TransactionScope of its own; the connection is closed
    ''' afterwards whether or not _alterar throws.
    ''' </summary>
    Public Sub Alterar(ByRef ResgateProgramaFidelidade As ResgateProgramaFidelidadeBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ResgateProgramaFidelidade.DefinirBDados(BDados)
            ' The update itself is done by the BO; this method only checks permission and supplies
            ' the connection.
            ResgateProgramaFidelidade._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region " Excluir "

    'Exclui os registros da tabela associado ao objeto ResgateProgramaFidelidade da base de dados
    Public Sub Excluir(ByRef ResgateProgramaFidelidadeBO As List(Of ResgateProgramaFidelidadeBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Deletes every object in the list; unlike the batch Salvar, there is no FoiAtualizado
        ' filter.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' All deletes share one new transaction. If one _excluir fails, Complete is skipped
            ' and none of the deletions in the list are kept.
            Using tsEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                ' Each BO is pointed at the connection opened inside the scope before it deletes
                ' itself.
                For Each _ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO In ResgateProgramaFidelidadeBO
                    _ResgateProgramaFidelidadeBO.DefinirBDados(BDados)
                    _ResgateProgramaFidelidadeBO._excluir()
                Next
                ' Marks the transaction to commit; the commit itself happens when the scope is
                ' disposed at End Using.
                tsEscopo.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    'Exclui os registros da tabela associado ao objeto ResgateProgramaFidelidade da base de dados
    Public Sub Excluir(ByRef ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-object form of the delete. It follows the same close, open-in-scope and complete
        ' order as the list form.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using tsEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                ResgateProgramaFidelidadeBO.DefinirBDados(BDados)
                ' The actual delete is done by the BO's _excluir.
                ResgateProgramaFidelidadeBO._excluir()
                tsEscopo.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Rotinas Internas "

    ' Este método é utilizado validar se o usuario tem acesso ao método atravez do contexto da aplicação a chamada é efetuada no início de cada método.
    ' Caso o usuário não possua acesso ao tipo de operação é lançado uma exceção de acesso negado informando o usuários e o método que foi negado
    Private Function _acessoPermitido(ByVal dsMetodo As String) _
                    As Boolean


        ' Starts as False; every accepted operation name sets it to True.
        Dim ic_acessoPermitido As Boolean = False
        ' The user is looked up through Contexto using the current user and BDados, so each caller
        ' opens the connection before calling this. The Friend queries rely on the caller's open
        ' connection instead.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The five names "Consultar", "Incluir", "Alterar", "Excluir" and "Imprimir" each return
        ' True. The permission answer depends only on the operation name passed in.
        Select Case dsMetodo
            Case "Consultar"
                ic_acessoPermitido = True
            Case "Incluir"
                ic_acessoPermitido = True
            Case "Alterar"
                ic_acessoPermitido = True
            Case "Excluir"
                ic_acessoPermitido = True
            Case "Imprimir"
                ic_acessoPermitido = True
            ' Any other name throws instead of returning False, and the message includes the name.
            ' For example, "Gravar" produces a message containing "Gravar procure o suporte
            ' técnico".
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        ' Reached only for one of the five accepted names, so the value returned is True.
        Return ic_acessoPermitido
    End Function

#End Region

#Region "metodos adicionados para o app"
    ''' <summary>
    ''' Records a redemption together with its points effect: the redemption insert, a points-entry
    ''' insert and a balance update. All three run in one transaction, and none of them runs a
    ''' permission check.
    ''' </summary>
    Public Function IncluirResgateProgramaFidelidade(ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO) As Int32
        ' The DAL is created before the transaction, but it is used only inside it.
        Dim _FabricaDeDados As IResgateProgramaFidelidadeDAL = FabricaDeDados.FabricarResgateProgramaFidelidadeDAL()

        ' The points service is built with this class's BancoDeDados and user, so its balance
        ' update uses the same connection inside the same transaction.
        Dim _LancamentoPontoProgramaFidelidadeBP As New LancamentoPontoProgramaFidelidadeBP(BDados, usuarioVO)
        Dim _cdResgateProgramaFidelidade As Int32

        Try
            ' RequiresNew gives the three writes their own transaction, so a failure in any step
            ' leaves no redemption, points entry or balance change behind.
            Using tsEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' The connection is opened after the scope is created, so every write below runs
                ' on a connection opened inside the transaction.
                BDados.AbrirConexao()
                With ResgateProgramaFidelidadeBO
                    ' _incluir returns the new redemption's code, which the points entry below
                    ' needs as its link back to this redemption.
                    _cdResgateProgramaFidelidade = ._incluir()
                End With
                ' Writes the points entry for the person, employee, vehicle and new redemption
                ' code, and returns the new entry's code. That code is the only input the balance
                ' update receives.
                Dim _cdlancamentoPontoProgramaFidelidade As Int32 = _FabricaDeDados._incluirResgateProgramaFidelidade(BDados,
                                                                                         ResgateProgramaFidelidadeBO.CdPessoaUsuaria,
                                                                                         ResgateProgramaFidelidadeBO.CdFuncionario,
                                                                                         ResgateProgramaFidelidadeBO.CdVeiculo,
                                                                                         _cdResgateProgramaFidelidade)
                ' The balance is updated from the entry just created. This step must follow the
                ' insert, because it needs the code the insert returns.
                _LancamentoPontoProgramaFidelidadeBP._atualizaSaldoLancamentoPontoProgramaFidelidade(_cdlancamentoPontoProgramaFidelidade)

                ' Reached only when all three steps succeeded; otherwise disposing the scope rolls
                ' back the whole redemption.
                tsEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and failure, closing the connection that was opened inside the
            ' scope.
            BDados.FecharConexao()
        End Try
        ' The redemption code is returned only when the transaction completed; on failure the
        ' exception propagates instead.
        Return _cdResgateProgramaFidelidade
    End Function

#End Region

End Class
