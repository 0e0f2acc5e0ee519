' Reads and writes vale records for one user over one shared BancoDeDados connection. Read methods
' call a DAL from FabricaDeDados, walk its DbDataReader and copy each row into a new ValeBO,
' replacing NULL columns with per-method defaults. Write methods lend BDados to each ValeBO
' through DefinirBDados and let it run its own save, insert, update or delete. Public methods open
' the connection, check permission only after it is open, and close it in Finally. The Friend
' readers _consultar and _obter leave opening and closing to their caller.
Imports System.Transactions
Imports BriviLio.Valor.Comum
''' <summary>
''' Each instance is tied to one BancoDeDados and one UsuarioVO fixed at construction, with no
''' setters afterwards, so every member reuses that single connection object and opens and closes it
''' per call.
''' </summary>
Public Class ValeBP
    ''' <summary>
    ''' Shared connection for every query and write; exposed read-only through BDados and lent to
    ''' each ValeBO via DefinirBDados before it writes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only come from a constructor that supplies the module or
    ''' an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ValeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados for the module given; both arguments are ByRef but neither is
    ''' reassigned here. A module value outside the twelve cases leaves _BDados as Nothing, and
    ''' every later member that touches BDados depends on it being set.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each case passes the same enum value straight to BancoDeDados, so a module added to the
        ' enumeration also needs its own case here.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PDV, "")
            Case Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
            Case Enumerador.ModuloSistema.ValorEstoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorEstoque, "")
            Case Enumerador.ModuloSistema.ValorFinancas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFinancas, "")
            Case Enumerador.ModuloSistema.ValorFrota
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFrota, "")
            Case Enumerador.ModuloSistema.ValorRH
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorRH, "")
            Case Enumerador.ModuloSistema.ValorPos
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorPos, "")
            Case Enumerador.ModuloSistema.ValorNFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNFe, "")
            Case Enumerador.ModuloSistema.ValorCTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCTe, "")
            Case Enumerador.ModuloSistema.ValorMDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMDFe, "")
            Case Enumerador.ModuloSistema.ValorAgendaCliente
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorAgendaCliente, "")
            Case Enumerador.ModuloSistema.CONTAS
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CONTAS, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Adopts a connection created elsewhere instead of building one, so this instance shares its
    ''' open or closed state with the code that passed it in. That suits _consultar and _obter,
    ''' which never open or close the connection themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Every query, DAL call and DefinirBDados call in this class goes through this property rather
    ''' than the field.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read by _acessoPermitido for the user lookup.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property
    Public Event AndamentoVale(ByVal DsAndamento As String)
    ''' <summary>
    ''' Returns every vale the DAL's _consultar yields for the given filters, each as a new ValeBO
    ''' bound to BDados. With no matching rows the list comes back empty, not Nothing. The filter
    ''' defaults (0 and an empty string) are forwarded unchanged, and the DAL decides what they
    ''' mean.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal CdVale As Integer = 0, Optional CdCaixa As Integer = 0,
                              Optional NmCliente As String = "") As List(Of ValeBO)
        ' A DAL instance is obtained per call; nothing from it is kept on the class.
        Dim ValeDAL = FabricaDeDados.FabricarValeDAL

        ' Starts as Nothing so Finally can tell whether the DAL call got far enough to return a
        ' reader that needs closing.
        Dim drValeBO As Common.DbDataReader = Nothing

        ' Assigning the function name creates the result up front; rows are appended in the loop
        ' and the list is returned when the function ends.
        Consultar = New List(Of ValeBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' the user up through BDados.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drValeBO = ValeDAL._consultar(BDados, CdPessoaUsuaria, CdVale, CdCaixa, NmCliente)

            ' Each Read advances one row. For each column, IsDBNull on its ordinal chooses between
            ' the stored value and a default. GetOrdinal throws if a column is missing from the
            ' DAL's result, so every column named below must be in its select list. Values arrive
            ' as Object and are converted on assignment to the ValeBO property types, so a column
            ' of an unexpected type fails at that assignment.
            Do While drValeBO.Read
                Dim Vale As New ValeBO(BDados)
                With Vale
                    ' NULL numeric codes become 0, so a 0 on the ValeBO stands both for a missing
                    ' value and for a stored zero.
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Caixa")) = False Then
                        .CdCaixa = drValeBO("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Cliente")) = False Then
                        .CdCliente = drValeBO("Cd_Cliente")
                    Else
                        .CdCliente = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_ContaAReceber")) = False Then
                        .CdContaAReceber = drValeBO("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_PessoaUsuaria")) = False Then
                        .CdPessoaUsuaria = drValeBO("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Vale")) = False Then
                        .CdVale = drValeBO("Cd_Vale")
                    Else
                        .CdVale = 0
                    End If

                    ' In this method NULL text columns become String.Empty. Obter and
                    ' ConsultarValeAFaturar use "-" for several of the same columns, so code that
                    ' compares these fields must know which method produced the object. For
                    ' example, a row with Cd_Veiculo NULL gives CdVeiculo = "" here but "-" from
                    ' Obter.
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Veiculo")) = False Then
                        .CdVeiculo = drValeBO("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Cargo")) = False Then
                        .DsCargo = drValeBO("Ds_Cargo")
                    Else
                        .DsCargo = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Vale")) = False Then
                        .DsVale = drValeBO("Ds_Vale")
                    Else
                        .DsVale = String.Empty
                    End If

                    ' A NULL date becomes Date.MinValue, which callers can test for in place of
                    ' Nothing.
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Dt_Vale")) = False Then
                        .DtVale = drValeBO("Dt_Vale")
                    Else
                        .DtVale = Date.MinValue
                    End If

                    ' A NULL sync flag reads as False.
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ic_Sincronizado")) = False Then
                        .IcSincronizado = drValeBO("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_Motorista")) = False Then
                        .NmMotorista = drValeBO("Nm_Motorista")
                    Else
                        .NmMotorista = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_PessoaAutorizou")) = False Then
                        .NmPessoaAutorizou = drValeBO("Nm_PessoaAutorizou")
                    Else
                        .NmPessoaAutorizou = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_RecebimentoContrapartida")) = False Then
                        .NoRecebimentoContrapartida = drValeBO("No_RecebimentoContrapartida")
                    Else
                        .NoRecebimentoContrapartida = 0
                    End If

                    ' A NULL amount becomes 0.0, so totals over the list count such vales as zero.
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Vl_Vale")) = False Then
                        .VlVale = drValeBO("Vl_Vale")
                    Else
                        .VlVale = 0.0
                    End If


                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Abertura")) = False Then
                        .DsAbertura = drValeBO("Ds_Abertura")
                    Else
                        .DsAbertura = String.Empty
                    End If

                    ' No_Sequencial falls back to an empty string, not 0, in every reader in this
                    ' class.
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_Sequencial")) = False Then
                        .NoSequencial = drValeBO("No_Sequencial")
                    Else
                        .NoSequencial = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_CaixaOrigem")) = False Then
                        .CdCaixaOrigem = drValeBO("Cd_CaixaOrigem")
                    Else
                        .CdCaixaOrigem = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_Cliente")) = False Then
                        .NmCliente = drValeBO("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_FuncionarioCaixa")) = False Then
                        .NmFuncionarioCaixa = drValeBO("Nm_FuncionarioCaixa")
                    Else
                        .NmFuncionarioCaixa = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_CheckSum")) = False Then
                        .NoCheckSum = drValeBO("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Only fully mapped vales are added; an exception while mapping a row ends the
                ' loop and discards the partial list.
                Consultar.Add(Vale)
            Loop
        Catch exc As Exception
            ' Rethrows to the caller; the Finally block below still runs before the exception
            ' leaves the method.
            Throw exc
        Finally
            ' The connection is closed before the reader; both steps run on success and on
            ' failure.
            BDados.FecharConexao()
            If Not drValeBO Is Nothing Then
                drValeBO.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Looks up a single vale. The guard throws only when both codes are 0; for example,
    ''' CdPessoaUsuaria = 5 with CdVale = 0 passes, and the DAL decides how to search with that
    ''' pair.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer) As ValeBO
        If CdPessoaUsuaria = 0 And CdVale = 0 Then
            Throw New Exception("Erro na consulta da Vale, não foi informado o código para pesquisa")
        End If

        Dim ValeDAL = FabricaDeDados.FabricarValeDAL

        Dim drValeBO As Common.DbDataReader

        ' Stays Nothing when the reader has no row, so callers must check for Nothing rather than
        ' expect an error.
        Obter = Nothing

        Try
            ' Opened first for the same reason as in Consultar: the permission lookup uses BDados.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drValeBO = ValeDAL._obter(BDados, CdPessoaUsuaria, CdVale)

            ' Only the first row is read; if the DAL returns several, the rest are ignored.
            If drValeBO.Read Then
                Dim Vale As New ValeBO(BDados)
                With Vale
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Caixa")) = False Then
                        .CdCaixa = drValeBO("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Cliente")) = False Then
                        .CdCliente = drValeBO("Cd_Cliente")
                    Else
                        .CdCliente = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_ContaAReceber")) = False Then
                        .CdContaAReceber = drValeBO("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_PessoaUsuaria")) = False Then
                        .CdPessoaUsuaria = drValeBO("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Vale")) = False Then
                        .CdVale = drValeBO("Cd_Vale")
                    Else
                        .CdVale = 0
                    End If

                    ' Unlike Consultar, this method turns NULL Cd_Veiculo, Ds_Cargo and Ds_Vale
                    ' into "-".
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Veiculo")) = False Then
                        .CdVeiculo = drValeBO("Cd_Veiculo")
                    Else
                        .CdVeiculo = "-"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Cargo")) = False Then
                        .DsCargo = drValeBO("Ds_Cargo")
                    Else
                        .DsCargo = "-"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Vale")) = False Then
                        .DsVale = drValeBO("Ds_Vale")
                    Else
                        .DsVale = "-"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Dt_Vale")) = False Then
                        .DtVale = drValeBO("Dt_Vale")
                    Else
                        .DtVale = Date.MinValue
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ic_Sincronizado")) = False Then
                        .IcSincronizado = drValeBO("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    ' Here an empty string is treated like NULL. AndAlso reads the value only when
                    ' the column is not NULL, so DBNull is never compared with String.Empty. For
                    ' example, Nm_Motorista = '' yields "-", while Consultar would keep ''.
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_Motorista")) = False AndAlso drValeBO("Nm_Motorista") <> String.Empty Then
                        .NmMotorista = drValeBO("Nm_Motorista")
                    Else
                        .NmMotorista = "-"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_PessoaAutorizou")) = False AndAlso drValeBO("Nm_PessoaAutorizou") <> String.Empty Then
                        .NmPessoaAutorizou = drValeBO("Nm_PessoaAutorizou")
                    Else
                        .NmPessoaAutorizou = "-"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_RecebimentoContrapartida")) = False Then
                        .NoRecebimentoContrapartida = drValeBO("No_RecebimentoContrapartida")
                    Else
                        .NoRecebimentoContrapartida = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Vl_Vale")) = False Then
                        .VlVale = drValeBO("Vl_Vale")
                    Else
                        .VlVale = 0.0
                    End If


                    ' A NULL Ds_Abertura becomes ":" in this method, String.Empty in Consultar and
                    ' ": :" in ConsultarValeAFaturar.
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Abertura")) = False Then
                        .DsAbertura = drValeBO("Ds_Abertura")
                    Else
                        .DsAbertura = ":"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_Sequencial")) = False Then
                        .NoSequencial = drValeBO("No_Sequencial")
                    Else
                        .NoSequencial = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_CaixaOrigem")) = False Then
                        .CdCaixaOrigem = drValeBO("Cd_CaixaOrigem")
                    Else
                        .CdCaixaOrigem = 0
                    End If

                    ' Nm_Cliente and Nm_FuncionarioCaixa fall back to String.Empty here, while
                    ' ConsultarValeAFaturar uses "-" for both.
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_Cliente")) = False Then
                        .NmCliente = drValeBO("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_FuncionarioCaixa")) = False Then
                        .NmFuncionarioCaixa = drValeBO("Nm_FuncionarioCaixa")
                    Else
                        .NmFuncionarioCaixa = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_CheckSum")) = False Then
                        .NoCheckSum = drValeBO("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                Obter = Vale
            End If
        Catch exc As Exception
            Throw exc
        Finally
            ' Runs whether or not a row was found, closing the connection before the reader.
            BDados.FecharConexao()
            If Not drValeBO Is Nothing Then
                drValeBO.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, with String.Empty defaults, but it neither opens nor
    ''' closes BDados. The caller must have the connection open before calling and keeps ownership
    ''' of it afterwards; only the reader is released here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal CdVale As Integer = 0, Optional CdCaixa As Integer = 0,
                              Optional NmCliente As String = "") As List(Of ValeBO)
        Dim ValeDAL = FabricaDeDados.FabricarValeDAL

        Dim drValeBO As Common.DbDataReader = Nothing

        _consultar = New List(Of ValeBO)
        Try
            ' The permission lookup runs on the caller's already open connection.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drValeBO = ValeDAL._consultar(BDados, CdPessoaUsuaria, CdVale, CdCaixa, NmCliente)

            Do While drValeBO.Read
                Dim Vale As New ValeBO(BDados)
                With Vale
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Caixa")) = False Then
                        .CdCaixa = drValeBO("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Cliente")) = False Then
                        .CdCliente = drValeBO("Cd_Cliente")
                    Else
                        .CdCliente = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_ContaAReceber")) = False Then
                        .CdContaAReceber = drValeBO("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_PessoaUsuaria")) = False Then
                        .CdPessoaUsuaria = drValeBO("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Vale")) = False Then
                        .CdVale = drValeBO("Cd_Vale")
                    Else
                        .CdVale = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Veiculo")) = False Then
                        .CdVeiculo = drValeBO("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Cargo")) = False Then
                        .DsCargo = drValeBO("Ds_Cargo")
                    Else
                        .DsCargo = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Vale")) = False Then
                        .DsVale = drValeBO("Ds_Vale")
                    Else
                        .DsVale = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Dt_Vale")) = False Then
                        .DtVale = drValeBO("Dt_Vale")
                    Else
                        .DtVale = Date.MinValue
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ic_Sincronizado")) = False Then
                        .IcSincronizado = drValeBO("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_Motorista")) = False Then
                        .NmMotorista = drValeBO("Nm_Motorista")
                    Else
                        .NmMotorista = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_PessoaAutorizou")) = False Then
                        .NmPessoaAutorizou = drValeBO("Nm_PessoaAutorizou")
                    Else
                        .NmPessoaAutorizou = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_RecebimentoContrapartida")) = False Then
                        .NoRecebimentoContrapartida = drValeBO("No_RecebimentoContrapartida")
                    Else
                        .NoRecebimentoContrapartida = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Vl_Vale")) = False Then
                        .VlVale = drValeBO("Vl_Vale")
                    Else
                        .VlVale = 0.0
                    End If


                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Abertura")) = False Then
                        .DsAbertura = drValeBO("Ds_Abertura")
                    Else
                        .DsAbertura = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_Sequencial")) = False Then
                        .NoSequencial = drValeBO("No_Sequencial")
                    Else
                        .NoSequencial = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_CaixaOrigem")) = False Then
                        .CdCaixaOrigem = drValeBO("Cd_CaixaOrigem")
                    Else
                        .CdCaixaOrigem = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_Cliente")) = False Then
                        .NmCliente = drValeBO("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_FuncionarioCaixa")) = False Then
                        .NmFuncionarioCaixa = drValeBO("Nm_FuncionarioCaixa")
                    Else
                        .NmFuncionarioCaixa = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_CheckSum")) = False Then
                        .NoCheckSum = drValeBO("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                _consultar.Add(Vale)
            Loop
        Catch exc As Exception
            Throw exc
        Finally
            ' Only the reader is released; the connection stays as the caller left it.
            If Not drValeBO Is Nothing Then
                drValeBO.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Single-row counterpart of _consultar with the same both-zero guard as Obter. It expects an
    ''' open connection from the caller and, unlike Obter, maps NULL text to String.Empty and keeps
    ''' empty names as they are.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer) As ValeBO
        If CdPessoaUsuaria = 0 And CdVale = 0 Then
            Throw New Exception("Erro na consulta da Vale, não foi informado o código para pesquisa")
        End If

        Dim ValeDAL = FabricaDeDados.FabricarValeDAL

        Dim drValeBO As Common.DbDataReader

        ' Nothing is returned when no row matches.
        _obter = Nothing

        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drValeBO = ValeDAL._obter(BDados, CdPessoaUsuaria, CdVale)

            If drValeBO.Read Then
                Dim Vale As New ValeBO(BDados)
                With Vale
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Caixa")) = False Then
                        .CdCaixa = drValeBO("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Cliente")) = False Then
                        .CdCliente = drValeBO("Cd_Cliente")
                    Else
                        .CdCliente = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_ContaAReceber")) = False Then
                        .CdContaAReceber = drValeBO("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_PessoaUsuaria")) = False Then
                        .CdPessoaUsuaria = drValeBO("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Vale")) = False Then
                        .CdVale = drValeBO("Cd_Vale")
                    Else
                        .CdVale = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Veiculo")) = False Then
                        .CdVeiculo = drValeBO("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Cargo")) = False Then
                        .DsCargo = drValeBO("Ds_Cargo")
                    Else
                        .DsCargo = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Vale")) = False Then
                        .DsVale = drValeBO("Ds_Vale")
                    Else
                        .DsVale = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Dt_Vale")) = False Then
                        .DtVale = drValeBO("Dt_Vale")
                    Else
                        .DtVale = Date.MinValue
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ic_Sincronizado")) = False Then
                        .IcSincronizado = drValeBO("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_Motorista")) = False Then
                        .NmMotorista = drValeBO("Nm_Motorista")
                    Else
                        .NmMotorista = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_PessoaAutorizou")) = False Then
                        .NmPessoaAutorizou = drValeBO("Nm_PessoaAutorizou")
                    Else
                        .NmPessoaAutorizou = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_RecebimentoContrapartida")) = False Then
                        .NoRecebimentoContrapartida = drValeBO("No_RecebimentoContrapartida")
                    Else
                        .NoRecebimentoContrapartida = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Vl_Vale")) = False Then
                        .VlVale = drValeBO("Vl_Vale")
                    Else
                        .VlVale = 0.0
                    End If


                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Abertura")) = False Then
                        .DsAbertura = drValeBO("Ds_Abertura")
                    Else
                        .DsAbertura = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_Sequencial")) = False Then
                        .NoSequencial = drValeBO("No_Sequencial")
                    Else
                        .NoSequencial = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_CaixaOrigem")) = False Then
                        .CdCaixaOrigem = drValeBO("Cd_CaixaOrigem")
                    Else
                        .CdCaixaOrigem = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_Cliente")) = False Then
                        .NmCliente = drValeBO("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_FuncionarioCaixa")) = False Then
                        .NmFuncionarioCaixa = drValeBO("Nm_FuncionarioCaixa")
                    Else
                        .NmFuncionarioCaixa = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_CheckSum")) = False Then
                        .NoCheckSum = drValeBO("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                _obter = Vale
            End If
        Catch exc As Exception
            Throw exc
        Finally
            ' Closes only the reader, leaving the caller's connection open.
            If Not drValeBO Is Nothing Then
                drValeBO.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Saves a batch inside one new transaction. Only vales whose FoiAtualizado is True are
    ''' written, so unchanged items in the list are skipped. An empty list completes the scope with
    ''' no work.
    ''' </summary>
    Public Sub Salvar(ByRef ValeBO As List(Of ValeBO))
        Try
            ' Permission is checked on a short-lived connection that is closed again before the
            ' transaction starts.
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one. The connection is
            ' reopened inside the Using so that it is opened within this scope and can take part
            ' in its transaction.
            Using TrfrScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each Vale As ValeBO In ValeBO
                    If Vale.FoiAtualizado = True Then
                        ' Each ValeBO is pointed at this class's connection before saving, so its
                        ' _salvar runs on the connection opened inside the scope, whatever
                        ' BancoDeDados the object held before.
                        Vale.DefinirBDados(BDados)
                        Vale._salvar()
                    End If
                Next

                ' Complete is reached only after every save succeeds. If any _salvar throws, the
                ' scope is disposed without Complete and the saves already made in this batch are
                ' rolled back.
                TrfrScope.Complete()
            End Using
        Catch exc As Exception
            Throw exc
        Finally
            ' Runs on success and failure, after the Using has disposed the scope.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Salvar. Unlike the list overload it does not look at FoiAtualizado and
    ''' always calls _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef ValeBO As ValeBO)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' Same sequence as the list overload: close after the check, then reopen inside the
            ' new scope.
            Using TrfrScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ValeBO.DefinirBDados(BDados)
                ValeBO._salvar()

                TrfrScope.Complete()
            End Using
        Catch exc As Exception
            Throw exc
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty ValeBO bound to BDados after the "Alterar" check. The connection is closed
    ''' again in Finally, so Salvar and Incluir call DefinirBDados again before they write the
    ''' object.
    ''' </summary>
    Public Function Novo() As ValeBO
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' A Return inside Try still runs Finally, so the connection is closed before the
            ' caller receives the object.
            Return New ValeBO(BDados)
        Catch exc As Exception
            Throw exc
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one vale in its own transaction and returns whatever Vale._incluir returns. Here the
    ''' connection is opened and the "Incluir" check runs inside the scope, so the user lookup also
    ''' takes place within the transaction.
    ''' </summary>
    Public Function Incluir(ByRef Vale As ValeBO) As Integer
        Try
            Using TrfrScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                If _acessoPermitido("Incluir") = False Then
                    Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
                End If

                Vale.DefinirBDados(BDados)
                ' Assigning the function name sets the return value. If _incluir throws, Complete
                ' is skipped and the insert is rolled back.
                Incluir = Vale._incluir()

                TrfrScope.Complete()
            End Using
        Catch exc As Exception
            Throw exc
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one vale without a TransactionScope: _alterar runs on the plain open connection, and
    ''' the connection is closed in Finally whether it succeeds or not.
    ''' </summary>
    Public Sub Alterar(ByRef Vale As ValeBO)
        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Vale.DefinirBDados(BDados)
            Vale._alterar()
        Catch exc As Exception
            Throw exc
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every vale in the list in one new transaction; unlike the list overload of Salvar,
    ''' no FoiAtualizado filter is applied.
    ''' </summary>
    Public Sub Excluir(ByRef ValeBO As List(Of ValeBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed after the check and reopened inside the scope, as in Salvar.
            BDados.FecharConexao()

            Using TrfrScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' A throw from any _excluir skips Complete, so none of the deletions in the list
                ' are kept.
                For Each Vale As ValeBO In ValeBO
                    Vale.DefinirBDados(BDados)
                    Vale._excluir()
                Next

                TrfrScope.Complete()
            End Using

        Catch exc As Exception
            Throw exc
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-vale form of the delete, with the same check, close and reopen-inside-scope sequence
    ''' as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ValeBO As ValeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using TrfrScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ValeBO.DefinirBDados(BDados)
                ValeBO._excluir()

                TrfrScope.Complete()
            End Using
        Catch exc As Exception
            Throw exc
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the user through Contexto._obterUsuario with this instance's UsuarioVO and BDados,
    ''' which is why every public caller opens the connection first. For "Consultar", "Incluir",
    ''' "Alterar", "Excluir" and "Impremir" it returns True. Any other name throws
    ''' ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Preset before the lookup; every case below then either returns True or throws.
        _acessoPermitido = False
        Dim Usuario As UsuarioBO
        Usuario = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                Return True

            Case "Incluir"
                Return True

            Case "Alterar"
                Return True

            Case "Excluir"
                Return True

            Case "Impremir"
                Return True

            Case Else
                ' The message joins dsMetodo with the support text. For example, dsMetodo =
                ' "Imprimir" produces "O usuário não tem permissão para modulo  : Imprimir procure
                ' o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function

    ''' <summary>
    ''' Lists the vales the DAL's _consultarValeAFaturar returns for the user and client, optionally
    ''' narrowed by CdCaixa and CdVale, which are 0 when omitted and passed on unchanged. Mapping
    ''' follows Obter's style: NULL or empty names become "-", as do NULL Cd_Veiculo, Ds_Cargo,
    ''' Ds_Vale, Nm_Cliente and Nm_FuncionarioCaixa.
    ''' </summary>
    Public Function ConsultarValeAFaturar(ByRef CdPessoaUsuaria As Integer, ByRef CdCliente As Integer, Optional CdCaixa As Integer = 0, Optional CdVale As Integer = 0) As List(Of ValeBO)
        Dim ValeDAL = FabricaDeDados.FabricarValeDAL

        Dim drValeBO As Common.DbDataReader = Nothing

        ConsultarValeAFaturar = New List(Of ValeBO)
        Try
            ' Opened before the permission check, as in the other public readers.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drValeBO = ValeDAL._consultarValeAFaturar(BDados, CdPessoaUsuaria, CdCliente, CdCaixa, CdVale)

            Do While drValeBO.Read
                Dim Vale As New ValeBO(BDados)
                With Vale
                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Caixa")) = False Then
                        .CdCaixa = drValeBO("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Cliente")) = False Then
                        .CdCliente = drValeBO("Cd_Cliente")
                    Else
                        .CdCliente = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_ContaAReceber")) = False Then
                        .CdContaAReceber = drValeBO("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_PessoaUsuaria")) = False Then
                        .CdPessoaUsuaria = drValeBO("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Vale")) = False Then
                        .CdVale = drValeBO("Cd_Vale")
                    Else
                        .CdVale = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_Veiculo")) = False Then
                        .CdVeiculo = drValeBO("Cd_Veiculo")
                    Else
                        .CdVeiculo = "-"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Cargo")) = False Then
                        .DsCargo = drValeBO("Ds_Cargo")
                    Else
                        .DsCargo = "-"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Vale")) = False Then
                        .DsVale = drValeBO("Ds_Vale")
                    Else
                        .DsVale = "-"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Dt_Vale")) = False Then
                        .DtVale = drValeBO("Dt_Vale")
                    Else
                        .DtVale = Date.MinValue
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ic_Sincronizado")) = False Then
                        .IcSincronizado = drValeBO("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_Motorista")) = False AndAlso drValeBO("Nm_Motorista") <> String.Empty Then
                        .NmMotorista = drValeBO("Nm_Motorista")
                    Else
                        .NmMotorista = "-"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_PessoaAutorizou")) = False AndAlso drValeBO("Nm_PessoaAutorizou") <> String.Empty Then
                        .NmPessoaAutorizou = drValeBO("Nm_PessoaAutorizou")
                    Else
                        .NmPessoaAutorizou = "-"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_RecebimentoContrapartida")) = False Then
                        .NoRecebimentoContrapartida = drValeBO("No_RecebimentoContrapartida")
                    Else
                        .NoRecebimentoContrapartida = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Vl_Vale")) = False Then
                        .VlVale = drValeBO("Vl_Vale")
                    Else
                        .VlVale = 0.0
                    End If


                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Ds_Abertura")) = False Then
                        .DsAbertura = drValeBO("Ds_Abertura")
                    Else
                        ' A NULL Ds_Abertura becomes ": :" in this method only.
                        .DsAbertura = ": :"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_Sequencial")) = False Then
                        .NoSequencial = drValeBO("No_Sequencial")
                    Else
                        .NoSequencial = String.Empty
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Cd_CaixaOrigem")) = False Then
                        .CdCaixaOrigem = drValeBO("Cd_CaixaOrigem")
                    Else
                        .CdCaixaOrigem = 0
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_Cliente")) = False Then
                        .NmCliente = drValeBO("Nm_Cliente")
                    Else
                        ' "-" here, where Consultar and Obter leave a NULL Nm_Cliente as
                        ' String.Empty.
                        .NmCliente = "-"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("Nm_FuncionarioCaixa")) = False Then
                        .NmFuncionarioCaixa = drValeBO("Nm_FuncionarioCaixa")
                    Else
                        .NmFuncionarioCaixa = "-"
                    End If

                    If drValeBO.IsDBNull(drValeBO.GetOrdinal("No_CheckSum")) = False Then
                        .NoCheckSum = drValeBO("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ConsultarValeAFaturar.Add(Vale)
            Loop
        Catch exc As Exception
            Throw exc
        Finally
            ' The connection is closed before the reader, on success and on failure.
            BDados.FecharConexao()
            If Not drValeBO Is Nothing Then
                drValeBO.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Passes the user, the receivable code and DsListCdVales to the DAL's _alterarValeParaFaturado
    ''' unchanged, so the DAL sets the expected format of the list string. It runs on the plain
    ''' connection without a TransactionScope and is gated by the "Consultar" permission name.
    ''' </summary>
    Public Function AlterarValeParaFaturado(ByRef CdPessoaUsuaria As Integer, ByRef CdContaReceber As Integer, ByRef DsListCdVales As String) As Boolean
        Dim ValeDAL = FabricaDeDados.FabricarValeDAL
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' No reader is returned here; any effect is whatever the DAL call performs on the open
            ' connection.
            ValeDAL._alterarValeParaFaturado(BDados, CdPessoaUsuaria, CdContaReceber, DsListCdVales)
        Catch exc As Exception
            Throw exc
        Finally
            BDados.FecharConexao()
        End Try
        ' Reached only when no exception was thrown. Failures propagate, so callers see either
        ' True or an exception, never False.
        Return True
    End Function

    ''' <summary>
    ''' Companion of AlterarValeParaFaturado that calls the DAL's _alterarValeParaNaoFaturado keyed
    ''' only by user and receivable code. It has the same permission name, connection handling and
    ''' True-or-exception result.
    ''' </summary>
    Public Function AlterarValeParaNaoFaturado(ByRef CdPessoaUsuaria As Integer, ByRef CdContaReceber As Integer) As Boolean
        Dim ValeDAL = FabricaDeDados.FabricarValeDAL
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ValeDAL._alterarValeParaNaoFaturado(BDados, CdPessoaUsuaria, CdContaReceber)
        Catch exc As Exception
            Throw exc
        Finally
            BDados.FecharConexao()
        End Try
        ' Returned only after the DAL call and Finally complete without an exception.
        Return True
    End Function

End Class
