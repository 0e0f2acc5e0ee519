''' <summary>
''' Business rules for bank deposits: queries, saves, and the combined insert, change and delete of
''' a deposit together with its cash-book entry, bank entry and cheque links.
''' </summary>
Public Class DepositoCCBancariaBP

#Region "[Atributos]"

    ''' <summary>
    ''' Referencia ao Objeto de Acesso a Dados
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Holds the user given to either non-throwing constructor. It is read back through usuarioVO
    ''' by _acessoPermitido, which loads the user with it, and by _RecebimentoBP, which passes it on
    ''' to each RecebimentoBP it creates.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#End Region

#Region "[Construtor]"

    ''' <summary>
    ''' A module is required; constructing without one always throws.
    ''' </summary>
    Public Sub New()
        ' Because this always throws, every usable instance comes from one of the two constructors
        ' below.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe DepositoCCBancariaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each case builds a BancoDeDados for the matching module, always with an empty second
    ''' argument. The ByRef parameters are only read, so the caller's variables keep their values.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' A module value not listed here leaves _BDados as Nothing, so the first use of BDados
        ' fails.
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Apresentação
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Apresentação, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.BP
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.BP, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.DAL
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.DAL, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.BO
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.BO, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Valor, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Util
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Util, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorTeste
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorTeste, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PaginaParceiro
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PaginaParceiro, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Robo
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Robo, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Arquiteto
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Arquiteto, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Atualizacao
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Atualizacao, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_APP
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.VALOR_SISTEMAS_APP, "")
        End Select
        ' The user is stored even when no case matched, so an object without BDados still carries
        ' its user.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares an existing BancoDeDados, so this object works on the caller's connection and
    ''' transaction.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' The caller's BancoDeDados reference itself is kept, so every AbrirConexao and
        ' FecharConexao in this class is called on the same object the caller holds.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "[Propriedade]"

    ''' <summary>
    ''' Each method below reaches the data object through this property. It returns Nothing when the
    ''' module constructor matched no case.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read by _acessoPermitido and _RecebimentoBP. It returns whatever user the constructor
    ''' received, including Nothing.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "[Eventos]"
    Public Event AndamentoDepositoCCBancaria(ByVal DsAndamento As String)
#End Region

#Region "[Metodos]"

#Region "[Métodos Delegados]"

    ''' <summary>
    ''' All nine filters are optional, so a call with no arguments passes zeros and default dates to
    ''' the DAL, which decides what rows that selects. The result is never Nothing: with no matching
    ''' rows the new, empty list is returned.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdDepositoCCBancaria As Integer = 0, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal DtLanPrevistoInicial As Date = Nothing, _
                               Optional ByVal DtLanPrevistoFinal As Date = Nothing,
                               Optional ByVal NoLancamentoCaixaGeral As Integer = 0,
                               Optional ByVal NoLanCcBancaria As Integer = 0,
                               Optional ByVal CdConta As Integer = 0,
                               Optional ByVal VlCheque As Decimal = 0, Optional ByVal VlDinheiro As Decimal = 0) As List(Of DepositoCCBancariaBO)
        ' The DAL comes from the factory on each call and receives BDados as its first argument,
        ' so the query runs through this object's data access.
        Dim oFabrica As IDepositoCCBancariaDAL = FabricaDeDados.FabricarDepositoCCBancariaDAL
        ' Starting as Nothing lets the Finally block tell whether a reader was ever returned. If
        ' the permission check or the DAL call throws, there is nothing to close.
        Dim RegistrosRetornados As Common.DbDataReader = Nothing
        Dim listDepositoCCBancariaBO As New List(Of DepositoCCBancariaBO)

        Try

            ' The connection is opened before the permission check and closed in Finally, whether
            ' the query succeeds or throws.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            ' The filter values are passed unchanged to the DAL. Every returned row becomes one BO
            ' bound to this BDados.
            RegistrosRetornados = oFabrica._consultar(BDados, CdDepositoCCBancaria, CdPessoaUsuaria, DtLanPrevistoInicial, DtLanPrevistoFinal, NoLancamentoCaixaGeral, NoLanCcBancaria, CdConta, VlCheque, VlDinheiro)

            ' Read returns False once the rows run out, so zero rows leave the loop at once and
            ' the empty list is returned.
            While RegistrosRetornados.Read()
                Dim oDepositoCCBancaria As New DepositoCCBancariaBO(BDados)
                With oDepositoCCBancaria
                    ' A NULL column becomes Nothing, except Id_Lancamento, which becomes an empty
                    ' string, and No_CheckSum, which becomes 0.
                    If RegistrosRetornados("Cd_Agencia") IsNot DBNull.Value Then
                        ' The column mapping in this loop is repeated unchanged in Obter,
                        ' _consultar and _obter. Adding, renaming or retyping a column means
                        ' editing all four blocks the same way.
                        .CdAgencia = CType(RegistrosRetornados("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = Nothing
                    End If
                    If RegistrosRetornados("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = CType(RegistrosRetornados("Cd_Banco"), Integer)
                    Else
                        .CdBanco = Nothing
                    End If
                    If RegistrosRetornados("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = CType(RegistrosRetornados("Cd_Conta"), Integer)
                    Else
                        .CdConta = Nothing
                    End If
                    If RegistrosRetornados("Cd_DepositoCCBancaria") IsNot DBNull.Value Then
                        .CdDepositoCCBancaria = CType(RegistrosRetornados("Cd_DepositoCCBancaria"), Integer)
                    Else
                        .CdDepositoCCBancaria = Nothing
                    End If
                    If RegistrosRetornados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(RegistrosRetornados("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If RegistrosRetornados("Dt_LanPrevisto") IsNot DBNull.Value Then
                        .DtLanPrevisto = CType(RegistrosRetornados("Dt_LanPrevisto"), Date)
                    Else
                        .DtLanPrevisto = Nothing
                    End If
                    If RegistrosRetornados("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(RegistrosRetornados("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If RegistrosRetornados("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
                        .NoLancamentoCaixaGeral = CType(RegistrosRetornados("No_LancamentoCaixaGeral"), Integer)
                    Else
                        .NoLancamentoCaixaGeral = Nothing
                    End If
                    If RegistrosRetornados("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = CType(RegistrosRetornados("No_LanCcBancaria"), Integer)
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If RegistrosRetornados("Vl_DepositoEmCheque") IsNot DBNull.Value Then
                        .VlDepositoEmCheque = CType(RegistrosRetornados("Vl_DepositoEmCheque"), Decimal)
                    Else
                        .VlDepositoEmCheque = Nothing
                    End If
                    If RegistrosRetornados("Vl_DepositoEmDinheiro") IsNot DBNull.Value Then
                        .VlDepositoEmDinheiro = CType(RegistrosRetornados("Vl_DepositoEmDinheiro"), Decimal)
                    Else
                        .VlDepositoEmDinheiro = Nothing
                    End If
                    If RegistrosRetornados("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = CType(RegistrosRetornados("Id_Lancamento"), String)
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If RegistrosRetornados("Dt_Movimento") IsNot DBNull.Value Then
                        .DtMovimento = CType(RegistrosRetornados("Dt_Movimento"), Date)
                    Else
                        .DtMovimento = Nothing
                    End If
                    If RegistrosRetornados("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(RegistrosRetornados("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Each BO is added in the order the reader returns the rows; no sorting or
                ' duplicate removal happens here.
                listDepositoCCBancariaBO.Add(oDepositoCCBancaria)
            End While
            ' Returning from inside Try still runs Finally, so the connection and reader are
            ' closed before the caller gets the list.
            Return listDepositoCCBancariaBO

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
            ' The reader is Nothing when the permission check or the DAL call failed before
            ' assigning it, and this guard skips Close in that case.
            If RegistrosRetornados IsNot Nothing Then RegistrosRetornados.Close()
        End Try
    End Function

    ''' <summary>
    ''' At least one of the two codes must be non-zero. Only the first returned row is read, and
    ''' Nothing is returned when there is none.
    ''' </summary>
    Function Obter(ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer) As DepositoCCBancariaBO
        ' And evaluates both sides. For example, codes (0, 0) throw here, while (0, 7) or (12, 0)
        ' go on to the DAL. The check runs before any connection is opened, so this throw leaves
        ' nothing to clean up.
        If CdDepositoCCBancaria = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da DepositoCCBancaria, não foi informado o código para pesquisa")

        Dim oFabrica As IDepositoCCBancariaDAL = FabricaDeDados.FabricarDepositoCCBancariaDAL
        Dim RegistrosRetornados As Common.DbDataReader = Nothing
        ' Stays Nothing when the reader has no row, and that Nothing is what the function returns.
        Dim oDepositoCCBancaria As DepositoCCBancariaBO = Nothing

        Try

            ' Opened before _acessoPermitido, which loads the user through BDados.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Both codes go to the DAL as given; the DAL decides how they are combined when both
            ' are set.
            RegistrosRetornados = oFabrica._obter(BDados, CdDepositoCCBancaria, CdPessoaUsuaria)

            If RegistrosRetornados.Read() Then
                oDepositoCCBancaria = New DepositoCCBancariaBO(BDados)
                With oDepositoCCBancaria
                    If RegistrosRetornados("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = CType(RegistrosRetornados("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = Nothing
                    End If
                    If RegistrosRetornados("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = CType(RegistrosRetornados("Cd_Banco"), Integer)
                    Else
                        .CdBanco = Nothing
                    End If
                    If RegistrosRetornados("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = CType(RegistrosRetornados("Cd_Conta"), Integer)
                    Else
                        .CdConta = Nothing
                    End If
                    If RegistrosRetornados("Cd_DepositoCCBancaria") IsNot DBNull.Value Then
                        .CdDepositoCCBancaria = CType(RegistrosRetornados("Cd_DepositoCCBancaria"), Integer)
                    Else
                        .CdDepositoCCBancaria = Nothing
                    End If
                    If RegistrosRetornados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(RegistrosRetornados("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If RegistrosRetornados("Dt_LanPrevisto") IsNot DBNull.Value Then
                        .DtLanPrevisto = CType(RegistrosRetornados("Dt_LanPrevisto"), Date)
                    Else
                        .DtLanPrevisto = Nothing
                    End If
                    If RegistrosRetornados("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(RegistrosRetornados("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If RegistrosRetornados("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
                        .NoLancamentoCaixaGeral = CType(RegistrosRetornados("No_LancamentoCaixaGeral"), Integer)
                    Else
                        .NoLancamentoCaixaGeral = Nothing
                    End If
                    If RegistrosRetornados("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = CType(RegistrosRetornados("No_LanCcBancaria"), Integer)
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If RegistrosRetornados("Vl_DepositoEmCheque") IsNot DBNull.Value Then
                        .VlDepositoEmCheque = CType(RegistrosRetornados("Vl_DepositoEmCheque"), Decimal)
                    Else
                        .VlDepositoEmCheque = Nothing
                    End If
                    If RegistrosRetornados("Vl_DepositoEmDinheiro") IsNot DBNull.Value Then
                        .VlDepositoEmDinheiro = CType(RegistrosRetornados("Vl_DepositoEmDinheiro"), Decimal)
                    Else
                        .VlDepositoEmDinheiro = Nothing
                    End If
                    If RegistrosRetornados("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = CType(RegistrosRetornados("Id_Lancamento"), String)
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If RegistrosRetornados("Dt_Movimento") IsNot DBNull.Value Then
                        .DtMovimento = CType(RegistrosRetornados("Dt_Movimento"), Date)
                    Else
                        .DtMovimento = Nothing
                    End If
                    If RegistrosRetornados("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(RegistrosRetornados("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If

            ' Returning inside Try still runs Finally, which closes the connection and the reader
            ' before the value reaches the caller.
            Return oDepositoCCBancaria

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
            ' Skipped when the reader was never assigned, as in Consultar.
            If RegistrosRetornados IsNot Nothing Then RegistrosRetornados.Close()
        End Try
    End Function


#End Region

#Region "[Métodos Friend temporários]"

    ''' <summary>
    ''' This Friend version neither opens nor closes the connection. It runs on the caller's open
    ''' BDados, e.g. inside a transaction scope.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdDepositoCCBancaria As Integer = 0, _
                             Optional ByVal CdPessoaUsuaria As Integer = 0, _
                             Optional ByVal DtLanPrevistoInicial As Date = Nothing, _
                             Optional ByVal DtLanPrevistoFinal As Date = Nothing,
                               Optional ByVal NoLancamentoCaixaGeral As Integer = 0,
                               Optional ByVal NoLanCcBancaria As Integer = 0) As List(Of DepositoCCBancariaBO)
        ' Takes only six of the nine filters of the public Consultar. CdConta, VlCheque and
        ' VlDinheiro are not accepted, so this version cannot filter by account or amount.
        Dim oFabrica As IDepositoCCBancariaDAL = FabricaDeDados.FabricarDepositoCCBancariaDAL
        Dim RegistrosRetornados As Common.DbDataReader = Nothing
        Dim listDepositoCCBancariaBO As New List(Of DepositoCCBancariaBO)

        Try

            ' The permission check runs on the caller's open connection. If it throws, the reader
            ' is still Nothing and Finally has nothing to close.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Passing Nothing for Integer and Decimal parameters gives 0, the same values the
            ' public Consultar uses by default.
            RegistrosRetornados = oFabrica._consultar(BDados, CdDepositoCCBancaria, CdPessoaUsuaria, DtLanPrevistoInicial, DtLanPrevistoFinal, NoLancamentoCaixaGeral, NoLanCcBancaria, Nothing, Nothing, Nothing)

            ' Zero rows give an empty list, not Nothing.
            While RegistrosRetornados.Read()
                Dim oDepositoCCBancaria As New DepositoCCBancariaBO(BDados)
                With oDepositoCCBancaria
                    If RegistrosRetornados("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = CType(RegistrosRetornados("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = Nothing
                    End If
                    If RegistrosRetornados("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = CType(RegistrosRetornados("Cd_Banco"), Integer)
                    Else
                        .CdBanco = Nothing
                    End If
                    If RegistrosRetornados("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = CType(RegistrosRetornados("Cd_Conta"), Integer)
                    Else
                        .CdConta = Nothing
                    End If
                    If RegistrosRetornados("Cd_DepositoCCBancaria") IsNot DBNull.Value Then
                        .CdDepositoCCBancaria = CType(RegistrosRetornados("Cd_DepositoCCBancaria"), Integer)
                    Else
                        .CdDepositoCCBancaria = Nothing
                    End If
                    If RegistrosRetornados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(RegistrosRetornados("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If RegistrosRetornados("Dt_LanPrevisto") IsNot DBNull.Value Then
                        .DtLanPrevisto = CType(RegistrosRetornados("Dt_LanPrevisto"), Date)
                    Else
                        .DtLanPrevisto = Nothing
                    End If
                    If RegistrosRetornados("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(RegistrosRetornados("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If RegistrosRetornados("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
                        .NoLancamentoCaixaGeral = CType(RegistrosRetornados("No_LancamentoCaixaGeral"), Integer)
                    Else
                        .NoLancamentoCaixaGeral = Nothing
                    End If
                    If RegistrosRetornados("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = CType(RegistrosRetornados("No_LanCcBancaria"), Integer)
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If RegistrosRetornados("Vl_DepositoEmCheque") IsNot DBNull.Value Then
                        .VlDepositoEmCheque = CType(RegistrosRetornados("Vl_DepositoEmCheque"), Decimal)
                    Else
                        .VlDepositoEmCheque = Nothing
                    End If
                    If RegistrosRetornados("Vl_DepositoEmDinheiro") IsNot DBNull.Value Then
                        .VlDepositoEmDinheiro = CType(RegistrosRetornados("Vl_DepositoEmDinheiro"), Decimal)
                    Else
                        .VlDepositoEmDinheiro = Nothing
                    End If
                    If RegistrosRetornados("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = CType(RegistrosRetornados("Id_Lancamento"), String)
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If RegistrosRetornados("Dt_Movimento") IsNot DBNull.Value Then
                        .DtMovimento = CType(RegistrosRetornados("Dt_Movimento"), Date)
                    Else
                        .DtMovimento = Nothing
                    End If
                    If RegistrosRetornados("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(RegistrosRetornados("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                listDepositoCCBancariaBO.Add(oDepositoCCBancaria)
            End While
            ' The list is returned with the connection still open, since nothing in this method
            ' closes it.
            Return listDepositoCCBancariaBO
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left to whoever opened it.
            If RegistrosRetornados IsNot Nothing Then RegistrosRetornados.Close()
        End Try
    End Function

    ''' <summary>
    ''' Like _consultar, this runs on the caller's already open connection and leaves it open.
    ''' </summary>
    Friend Function _obter(ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer) As DepositoCCBancariaBO
        ' Same rule as Obter: (0, 0) throws before anything touches BDados.
        If CdDepositoCCBancaria = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da DepositoCCBancaria, não foi informado o código para pesquisa")

        Dim oFabrica As IDepositoCCBancariaDAL = FabricaDeDados.FabricarDepositoCCBancariaDAL
        Dim RegistrosRetornados As Common.DbDataReader = Nothing
        Dim oDepositoCCBancaria As DepositoCCBancariaBO = Nothing
        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs through the caller's open BDados; only the first row is mapped below.
            RegistrosRetornados = oFabrica._obter(BDados, CdDepositoCCBancaria, CdPessoaUsuaria)

            If RegistrosRetornados.Read() Then
                oDepositoCCBancaria = New DepositoCCBancariaBO(BDados)
                With oDepositoCCBancaria
                    If RegistrosRetornados("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = CType(RegistrosRetornados("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = Nothing
                    End If
                    If RegistrosRetornados("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = CType(RegistrosRetornados("Cd_Banco"), Integer)
                    Else
                        .CdBanco = Nothing
                    End If
                    If RegistrosRetornados("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = CType(RegistrosRetornados("Cd_Conta"), Integer)
                    Else
                        .CdConta = Nothing
                    End If
                    If RegistrosRetornados("Cd_DepositoCCBancaria") IsNot DBNull.Value Then
                        .CdDepositoCCBancaria = CType(RegistrosRetornados("Cd_DepositoCCBancaria"), Integer)
                    Else
                        .CdDepositoCCBancaria = Nothing
                    End If
                    If RegistrosRetornados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(RegistrosRetornados("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If RegistrosRetornados("Dt_LanPrevisto") IsNot DBNull.Value Then
                        .DtLanPrevisto = CType(RegistrosRetornados("Dt_LanPrevisto"), Date)
                    Else
                        .DtLanPrevisto = Nothing
                    End If
                    If RegistrosRetornados("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(RegistrosRetornados("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If RegistrosRetornados("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
                        .NoLancamentoCaixaGeral = CType(RegistrosRetornados("No_LancamentoCaixaGeral"), Integer)
                    Else
                        .NoLancamentoCaixaGeral = Nothing
                    End If
                    If RegistrosRetornados("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = CType(RegistrosRetornados("No_LanCcBancaria"), Integer)
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If RegistrosRetornados("Vl_DepositoEmCheque") IsNot DBNull.Value Then
                        .VlDepositoEmCheque = CType(RegistrosRetornados("Vl_DepositoEmCheque"), Decimal)
                    Else
                        .VlDepositoEmCheque = Nothing
                    End If
                    If RegistrosRetornados("Vl_DepositoEmDinheiro") IsNot DBNull.Value Then
                        .VlDepositoEmDinheiro = CType(RegistrosRetornados("Vl_DepositoEmDinheiro"), Decimal)
                    Else
                        .VlDepositoEmDinheiro = Nothing
                    End If
                    If RegistrosRetornados("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = CType(RegistrosRetornados("Id_Lancamento"), String)
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If RegistrosRetornados("Dt_Movimento") IsNot DBNull.Value Then
                        .DtMovimento = CType(RegistrosRetornados("Dt_Movimento"), Date)
                    Else
                        .DtMovimento = Nothing
                    End If
                    If RegistrosRetornados("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(RegistrosRetornados("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If

            ' Nothing when no row was found.
            Return oDepositoCCBancaria

        Catch ex As Exception
            Throw ex
        Finally
            If RegistrosRetornados IsNot Nothing Then RegistrosRetornados.Close()
        End Try
    End Function

#End Region

#Region "[Métodos Delegados Transacionados]"

    ''' <summary>
    ''' The list reference itself is never reassigned, so ByRef has no effect on the caller's
    ''' variable.
    ''' </summary>
    Public Sub Salvar(ByRef DepositoCCBancariaBO As List(Of DepositoCCBancariaBO))

        Try
            BDados.AbrirConexao()
            ' Saving is gated by the "Alterar" permission. A refusal throws before any transaction
            ' exists, so there is nothing to roll back.
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            ' RequiresNew always starts an independent transaction, so a caller's ambient
            ' transaction neither contains nor rolls back these saves. The connection is closed
            ' before the scope and reopened inside it, so the writes run on a connection opened
            ' within the scope.
            Using oTs As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                ' Only objects flagged as updated are saved; the rest of the list is skipped. An
                ' empty list commits nothing.
                For Each oObj As DepositoCCBancariaBO In DepositoCCBancariaBO
                    If oObj.FoiAtualizado Then
                        ' Each object is pointed at this BDados before its own save, so the write
                        ' goes through the connection opened inside the scope and not through the
                        ' data object the BO was built with.
                        oObj.DefinirBDados(BDados)
                        oObj._salvar()
                    End If
                Next

                ' This line is reached only if every save succeeded. Otherwise the scope is
                ' disposed without Complete, and every save in the list is rolled back together.
                oTs.Complete()

            End Using
        Catch ex As Exception
            ' Rethrown after the Using has disposed the scope. By then an uncompleted scope has
            ' already rolled back.
            Throw ex
        Finally
            ' Runs on both paths. After a normal save, it closes the connection opened inside the
            ' scope, after the scope was disposed.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one saves the object without checking FoiAtualizado, so an
    ''' unchanged object is still passed to _salvar. A Nothing argument fails at DefinirBDados
    ''' inside the scope, so nothing is committed.
    ''' </summary>
    Public Sub Salvar(ByRef DepositoCCBancariaBO As DepositoCCBancariaBO)

        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed after the check so that the reopening inside the scope below starts a
            ' connection within the new transaction.
            BDados.FecharConexao()
            Using oTs As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                DepositoCCBancariaBO.DefinirBDados(BDados)
                DepositoCCBancariaBO._salvar()

                ' Skipped when _salvar throws; disposing the scope then rolls the save back.
                oTs.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The returned object keeps a reference to BDados, but the connection is closed again before
    ''' this method returns.
    ''' </summary>
    Public Function Novo() As DepositoCCBancariaBO

        Try
            ' Opened only so the permission check can load the user; no row is written.
            BDados.AbrirConexao()
            ' Creating a new deposit object is gated by the "Incluir" permission.
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Returning inside Try still runs Finally, so the caller gets a BO whose data object
            ' has its connection closed again. The save methods in this class each call
            ' AbrirConexao themselves.
            Return New DepositoCCBancariaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' No transaction scope is used here, so the insert runs on the connection as opened, without a
    ''' scope of its own.
    ''' </summary>
    Public Function Incluir(ByRef DepositoCCBancaria As DepositoCCBancariaBO) As Integer

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            DepositoCCBancaria.DefinirBDados(BDados)
            ' The result of _incluir is returned unchecked. IncluirDepostioELancamentos treats the
            ' result of the same call as the new deposit number and any value at or below 0 as a
            ' failure.
            Return DepositoCCBancaria._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Like Incluir, no transaction scope wraps this, so _alterar runs on the connection as opened
    ''' here.
    ''' </summary>
    Public Sub Alterar(ByRef DepositoCCBancaria As DepositoCCBancariaBO)

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            DepositoCCBancaria.DefinirBDados(BDados)
            ' The BO is pointed at this BDados first, so the update uses the connection just
            ' opened.
            DepositoCCBancaria._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every item in the list is deleted; unlike Salvar, there is no FoiAtualizado filter. An empty
    ''' list opens and completes a scope without deleting anything.
    ''' </summary>
    Public Sub Excluir(ByRef DepositoCCBancariaBO As List(Of DepositoCCBancariaBO),
               Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed after the check, then reopened inside the scope, as in Salvar.
            BDados.FecharConexao()
            ' Every object in the list is deleted in the same new transaction. One failure rolls
            ' back all of them.
            Using oTs As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                For Each oObj As DepositoCCBancariaBO In DepositoCCBancariaBO
                    oObj.DefinirBDados(BDados)
                    ' A failure here skips Complete below, so the items already deleted in this
                    ' loop are restored by the rollback.
                    oObj._excluir()
                Next

                oTs.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Single-object form of the list overload: the same permission check, the same new transaction
    ''' and one _excluir call.
    ''' </summary>
    Public Sub Excluir(ByRef DepositoCCBancariaBO As DepositoCCBancariaBO,
               Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed after the check and reopened inside the scope below, so the delete runs
            ' within the new transaction.
            BDados.FecharConexao()
            Using oTs As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                DepositoCCBancariaBO.DefinirBDados(BDados)
                DepositoCCBancariaBO._excluir()

                ' Reached only when _excluir returned without throwing.
                oTs.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Each call creates a new RecebimentoBP for the presentation module with the same user.
    ''' </summary>
    Public Function _RecebimentoBP() As RecebimentoBP
        ' The new RecebimentoBP is given a module value and this object's user, not this BDados.
        Return New RecebimentoBP(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Apresentação, usuarioVO)
    End Function


    ''' <summary>
    ''' Returns True for each listed method name. Any other name throws rather than returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts False and is only ever set to True, since the only other branch throws.
        Dim icAcessoPermitido As Boolean = False
        ' The user is loaded through Contexto with this BDados. Each public method that calls this
        ' check opens BDados first.
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"

                icAcessoPermitido = True

            Case "Incluir"

                icAcessoPermitido = True

            Case "Alterar"

                icAcessoPermitido = True

            Case "Excluir"

                icAcessoPermitido = True

            Case "Impremir"

                icAcessoPermitido = True

            Case Else

                ' The message is built with String.Format: the requested name followed by the
                ' support note. For example, a call with "Listar" throws with that name in the
                ' text.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return icAcessoPermitido

    End Function
#End Region

    ''' <summary>
    ''' Inserts a deposit, its cash-book and bank entries and its cheque links in one new
    ''' transaction. Any exception leaves Complete uncalled, so nothing is kept. Returns True only
    ''' on success; a failure throws.
    ''' </summary>
    Public Function IncluirDepostioELancamentos(ByRef DepositoBO As DepositoCCBancariaBO, ByRef ListRecebimentosChequesBO As List(Of RecebimentoBO)) As Boolean

        ' Zero means not created yet. The write-back further down copies only numbers above 0.
        Dim intNoLanCcBancaria As Integer = 0
        Dim intNoLancamentoCaixaGeral As Integer = 0
        Dim intNoDepositoCCBancaria As Integer = 0

        Try
            ' Opened for the permission check only; the real work runs on a connection reopened
            ' inside the scope.
            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Closed so that the reopening inside the scope starts a connection within the new
            ' transaction.
            BDados.FecharConexao()

            ' RequiresNew makes this an independent transaction, so an outer scope held by the
            ' caller neither includes these inserts nor can roll them back.
            Using oTs As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' The deposit is pointed at this BDados so that its insert runs inside the new
                ' scope.
                DepositoBO.DefinirBDados(BDados)

                ' The deposit is inserted first, because its number goes into the history text of
                ' both entries and into each cheque link. A result of 0 or less counts as a
                ' failure.
                intNoDepositoCCBancaria = DepositoBO._incluir()

                If intNoDepositoCCBancaria <= 0 Then
                    Throw New Exception("Falha ao incluir o deposito. ")
                End If

                ' A cash-book entry exists only when cash is deposited. It is stored negative
                ' because the cash leaves the cash book, e.g. 300.00 in cash gives -300.00.
                If DepositoBO.VlDepositoEmDinheiro > 0 Then
                    ' Built on this BDados, so the insert shares the deposit's connection and
                    ' transaction.
                    Dim LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
                    With LanCaixaGeralBO
                        .CdPessoaUsuaria = DepositoBO.CdPessoaUsuaria
                        ' Set to 0 before the insert; the entry's number comes back as the result
                        ' of _incluir below.
                        .NoLancamentoCaixaGeral = 0
                        ' The history text carries the new deposit number. For example, deposit 57
                        ' gives "DEPOSITO BANCARIO CODIGO 57".
                        .DsHistorico = "DEPOSITO BANCARIO CODIGO " & intNoDepositoCCBancaria
                        ' The cash-book date is the deposit's planned date, the same date the bank
                        ' entry gets below.
                        .DtLancamento = DepositoBO.DtLanPrevisto
                        .IcConciliado = False
                        .IcLancamentoFeitoPeloSistema = True
                        .IcSincronizado = False
                        .VlLancamento = (DepositoBO.VlDepositoEmDinheiro * -1)
                        .VlSaldo = 0
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                        ' A result of 0 or less is treated as a failed insert just below.
                        intNoLancamentoCaixaGeral = ._incluir
                    End With

                    If intNoLancamentoCaixaGeral <= 0 Then
                        Throw New Exception("Falha ao incluir o lançamento do caixa geral. ")
                    End If
                End If


                ' A bank entry is always created, for the whole deposit: e.g. 300.00 cash plus
                ' 200.00 in cheques gives 500.00.
                Dim LanCcBancariaBO As New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    .CdPessoaUsuaria = DepositoBO.CdPessoaUsuaria
                    ' As with the cash-book entry, the number starts at 0 and is taken from the
                    ' result of _incluir.
                    .NoLanCcBancaria = 0
                    .CdAgencia = DepositoBO.CdAgencia
                    .CdBanco = DepositoBO.CdBanco
                    .CdConta = DepositoBO.CdConta
                    ' IdLancamento is copied from the deposit, so both rows carry the same
                    ' identifier.
                    .IdLancamento = DepositoBO.IdLancamento
                    ' The type code 51 is written by all three bank-entry writes in this class:
                    ' here, in the statement import and in AlterarDepostioELancamentos. A change
                    ' must be made in all three.
                    .CdTipoLanCCBancaria = 51
                    .DsHistorico = "DEPOSITO BANCARIO CODIGO " & intNoDepositoCCBancaria
                    .DtLanPrevisto = DepositoBO.DtLanPrevisto
                    .IcConciliado = False
                    .IcLancamentoFeitoPeloSistema = True
                    .IcSincronizado = False
                    .VlLancamento = DepositoBO.VlDepositoEmDinheiro + DepositoBO.VlDepositoEmCheque
                    .VlSaldo = 0
                    .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                    intNoLanCcBancaria = ._incluir

                End With

                If intNoLanCcBancaria <= 0 Then
                    Throw New Exception("Falha ao incluir o lançamento bancário. ")
                End If

                ' This is the same object as DepositoBO, so reloading it and writing the entry
                ' numbers back also updates the caller's deposit.
                Dim oDepositoCCBancariaBO As DepositoCCBancariaBO = DepositoBO
                oDepositoCCBancariaBO._consultar()
                ' The cash-book number stays 0 when no cash was deposited. For example, a
                ' cheque-only deposit keeps its reloaded NoLancamentoCaixaGeral and receives only
                ' NoLanCcBancaria.
                If intNoLancamentoCaixaGeral > 0 Then
                    oDepositoCCBancariaBO.NoLancamentoCaixaGeral = intNoLancamentoCaixaGeral
                End If
                If intNoLanCcBancaria > 0 Then
                    oDepositoCCBancariaBO.NoLanCcBancaria = intNoLanCcBancaria
                End If
                ' The edit mode is set to Alteracao before _alterar, just as each insert this
                ' method builds itself sets Inclusao before _incluir.
                oDepositoCCBancariaBO.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao
                oDepositoCCBancariaBO._alterar()

                ' Clearing the local alias does not clear DepositoBO, which still refers to the
                ' same updated object.
                oDepositoCCBancariaBO = Nothing

                ' A Nothing cheque list is allowed here and simply links no cheques.
                If Not ListRecebimentosChequesBO Is Nothing Then

                    For Each oRecebimentoChequeBO As RecebimentoBO In ListRecebimentosChequesBO

                        ' One new link row is built on this BDados for each cheque, so each link
                        ' is part of the same transaction as the deposit.
                        Dim oChequeEmDeposito As New ChequeEmDepositoCCBancariaBO(BDados)

                        With oChequeEmDeposito
                            .CdPessoaUsuaria = DepositoBO.CdPessoaUsuaria
                            ' The number returned by the deposit insert is used here, not a field
                            ' read back from DepositoBO.
                            .CdDepositoCCBancaria = intNoDepositoCCBancaria
                            .NoRecebimento = oRecebimentoChequeBO.NoRecebimento
                            .IcSincronizado = False
                            .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                            ._incluir()
                        End With

                        ' The flag is set on the caller's RecebimentoBO before its update. If a
                        ' later step throws, the database change rolls back, but the object in the
                        ' list keeps IcDepositado set to True.
                        oRecebimentoChequeBO.IcDepositado = True
                        oRecebimentoChequeBO._atualizarSituacaoRecebimentoCheque()

                    Next

                End If

                ' Reached only when every insert and update above returned without throwing.
                oTs.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed and closes the connection opened inside it.
            BDados.FecharConexao()
        End Try
        ' Placed after the Try, so it runs only when no exception escaped.
        Return True

    End Function

    ''' <summary>
    ''' Creates one reconciled cash deposit per imported statement line. Each line has its own
    ''' RequiresNew scope, so lines finished before a failure stay committed and only the failing
    ''' line is rolled back. Returns True only when every line succeeds; a failure throws.
    ''' </summary>
    Public Function IncluirDepostioDoExtratoOFX(ByRef ListExtratoOFXBO As List(Of ExtratoOFXBO)) As Boolean

        ' Declared once here and reset for each statement line below.
        Dim intNoLanCcBancaria As Integer
        Dim intNoDepositoCCBancaria As Integer
        Dim intNoLancamentoCaixaGeral As Integer
        Dim intNoConciliacaoOFX As Integer

        Try

            ' An empty list returns True without writing anything. A Nothing list throws at this
            ' For Each, and Finally still closes the connection.
            For Each oExtratoOFXBO As ExtratoOFXBO In ListExtratoOFXBO

                ' Reset so that a number from the previous line cannot pass a check or be written
                ' back for this one.
                intNoLanCcBancaria = 0
                intNoDepositoCCBancaria = 0
                intNoLancamentoCaixaGeral = 0
                intNoConciliacaoOFX = 0

                Using oTs As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                    ' Opened inside this line's scope, so all writes for the line enlist in its
                    ' own transaction.
                    BDados.AbrirConexao()

                    ' A reconciliation record is created first, because its number is stamped on
                    ' the bank entry and on the statement line below.
                    Dim ConciliacaoOFXBO As New ConciliacaoOFXBO(BDados)
                    With ConciliacaoOFXBO
                        ' The reconciliation takes its person and user codes from Contexto, while
                        ' the deposit and entries below take the person code from the statement
                        ' line.
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .CdUsuario = Contexto.CdUsuario
                        ' Now.Date keeps only today's date and drops the time.
                        .DtAtualizacao = Now.Date
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                        intNoConciliacaoOFX = ._incluir
                    End With

                    If intNoConciliacaoOFX <= 0 Then
                        Throw New Exception("Falha ao incluir a Conciliação. ")
                    End If


                    ' A statement line is taken as a deposit entirely in cash: the cheque value is
                    ' 0 and the cash value is the transaction value.
                    Dim oDepositoCCBancariaBO As New DepositoCCBancariaBO(BDados)
                    With oDepositoCCBancariaBO
                        .CdAgencia = oExtratoOFXBO.CdAgencia
                        .CdBanco = oExtratoOFXBO.CdBanco
                        .CdConta = oExtratoOFXBO.CdConta
                        .CdPessoaUsuaria = oExtratoOFXBO.CdPessoaUsuaria
                        .DtLanPrevisto = oExtratoOFXBO.DtTransacao
                        .DtMovimento = oExtratoOFXBO.DtTransacao
                        .IcSincronizado = False
                        ' The document number, converted with CStr, becomes the deposit's
                        ' IdLancamento and also the bank entry's, so both rows share it.
                        .IdLancamento = CStr(oExtratoOFXBO.NoDocumento)
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                        .VlDepositoEmCheque = 0
                        ' For example, a line of 150.00 gives a deposit with 150.00 in cash and 0
                        ' in cheques.
                        .VlDepositoEmDinheiro = oExtratoOFXBO.VlTransacao
                        intNoDepositoCCBancaria = ._incluir
                    End With

                    If intNoDepositoCCBancaria <= 0 Then
                        Throw New Exception("Falha ao incluir o deposito. ")
                    End If

                    ' Unlike manual deposits, the cash-book entry is created with no check that
                    ' the value is above zero. It is marked reconciled on the transaction date and
                    ' stored negative, e.g. 150.00 on the statement gives -150.00.
                    Dim LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
                    With LanCaixaGeralBO
                        .CdPessoaUsuaria = oExtratoOFXBO.CdPessoaUsuaria
                        .DsHistorico = "DEPOSITO BANCARIO CODIGO " & intNoDepositoCCBancaria
                        .DtLancamento = oExtratoOFXBO.DtTransacao
                        ' The reconciliation date is the transaction date, not today's date used
                        ' on the reconciliation record.
                        .DtConciliacao = oExtratoOFXBO.DtTransacao
                        .IcConciliado = True
                        .IcLancamentoFeitoPeloSistema = True
                        .IcSincronizado = False
                        .VlLancamento = (oExtratoOFXBO.VlTransacao * -1)
                        .VlSaldo = 0
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                        intNoLancamentoCaixaGeral = ._incluir
                    End With

                    If intNoLancamentoCaixaGeral <= 0 Then
                        Throw New Exception("Falha ao incluir o lançamento do caixa geral. ")
                    End If

                    ' The bank entry carries the reconciliation number, which ties it to the
                    ' imported line.
                    Dim LanCcBancariaBO As New LanCcBancariaBO(BDados)
                    With LanCcBancariaBO
                        .CdPessoaUsuaria = oExtratoOFXBO.CdPessoaUsuaria
                        .CdAgencia = oExtratoOFXBO.CdAgencia
                        .CdBanco = oExtratoOFXBO.CdBanco
                        .CdConta = oExtratoOFXBO.CdConta
                        .IdLancamento = CStr(oExtratoOFXBO.NoDocumento)
                        .CdTipoLanCCBancaria = 51
                        .DsHistorico = "DEPOSITO BANCARIO CODIGO " & intNoDepositoCCBancaria
                        .DtLanPrevisto = oExtratoOFXBO.DtTransacao
                        ' Unlike a manual deposit, the realised date is filled in here, equal to
                        ' the transaction date.
                        .DtLanRealizado = oExtratoOFXBO.DtTransacao
                        .IcConciliado = True
                        .IcLancamentoFeitoPeloSistema = True
                        .IcSincronizado = False
                        ' The amount is positive in the bank entry, mirroring the negative
                        ' cash-book amount: 150.00 here against -150.00.
                        .VlLancamento = oExtratoOFXBO.VlTransacao
                        .VlSaldo = 0
                        .CdConciliacaoOFX = intNoConciliacaoOFX
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                        intNoLanCcBancaria = ._incluir

                    End With

                    If intNoLanCcBancaria <= 0 Then
                        Throw New Exception("Falha ao incluir o lançamento bancário. ")
                    End If

                    ' The key is set explicitly before reloading. The deposit is then updated with
                    ' the entry numbers, which exist only after the inserts above.
                    With oDepositoCCBancariaBO
                        .CdDepositoCCBancaria = intNoDepositoCCBancaria
                        ._consultar()
                        ' Both numbers have already passed the checks above 0, so these two
                        ' conditions hold for every line that gets this far.
                        If intNoLancamentoCaixaGeral > 0 Then
                            .NoLancamentoCaixaGeral = intNoLancamentoCaixaGeral
                        End If
                        If intNoLanCcBancaria > 0 Then
                            .NoLanCcBancaria = intNoLanCcBancaria
                        End If
                        .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao
                        ._alterar()
                    End With

                    ' The statement line is reloaded and refused if it is already reconciled. This
                    ' check runs after all the inserts, so a refusal rolls back this line's
                    ' conciliation, deposit and entries.
                    With oExtratoOFXBO
                        ._consultar()
                        If .CdConciliacaoOFX > 0 Then
                            Throw New Exception("Falha ao alterar extratoOFX já conciliado. ")
                        End If
                        ' The statement line now points at this line's reconciliation number, the
                        ' same one stored on the bank entry.
                        .CdConciliacaoOFX = intNoConciliacaoOFX
                        ._alterar()
                    End With

                    ' Commits this line alone; the next line starts a new scope.
                    oTs.Complete()

                End Using
                ' Closed after the scope ends, so the next line's AbrirConexao runs inside its own
                ' new scope.
                BDados.FecharConexao()

            Next

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        ' Reached only when every line committed.
        Return True

    End Function

    ''' <summary>
    ''' Replaces the cheques, cash-book entry and bank entry of an existing deposit inside one new
    ''' transaction. The cheques linked so far are read before the scope through a separate
    ''' RecebimentoBP, not through this BDados. ListRecebimentosChequesNovoBO must not be Nothing,
    ''' because its Count is read.
    ''' </summary>
    Public Function AlterarDepostioELancamentos(ByRef DepositoBO As DepositoCCBancariaBO, ByRef ListRecebimentosChequesNovoBO As List(Of RecebimentoBO)) As Boolean

        ' Filled from the database before any change, so it holds the cheque links as they were.
        Dim ListRecebimentosChequesBDBO As List(Of RecebimentoBO)
        Dim intNoLancamentoCaixaGeral As Integer

        ' Looked up by the deposit's person code and deposit number, so both must identify the
        ' stored deposit. This read happens before the permission check.
        ListRecebimentosChequesBDBO = _RecebimentoBP.ConsultarChequeNoDeposito(DepositoBO.CdPessoaUsuaria, DepositoBO.CdDepositoCCBancaria)
        ' The cash-book entry number is copied before DepositoBO.NoLancamentoCaixaGeral can be set
        ' to 0 below. The copy is what later lets the old entry be updated or deleted.
        intNoLancamentoCaixaGeral = DepositoBO.NoLancamentoCaixaGeral

        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para alterar")
            End If

            ' Closed after the check and reopened inside the scope, so every write below runs
            ' within the new transaction.
            BDados.FecharConexao()
            Using oTs As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' A deposit with no cash keeps no cash-book entry number. The old entry itself is
                ' deleted further down, using the copy taken above.
                If DepositoBO.VlDepositoEmDinheiro <= 0 Then
                    ' For example, cash changed from 300.00 to 0 with entry 42: the deposit is
                    ' saved with 0 here, intNoLancamentoCaixaGeral still holds 42, and the
                    ' deletion branch below removes entry 42.
                    DepositoBO.NoLancamentoCaixaGeral = 0
                End If

                ' The deposit row is updated before the cheques and entries, inside the scope, so
                ' a failure in any later step rolls it back too.
                DepositoBO._alterar()

                ' All current cheque links are removed and their cheques marked as not deposited
                ' before the new list is linked. A cheque in both lists therefore ends up linked
                ' and marked deposited, because the adding loop runs last.
                If ListRecebimentosChequesBDBO.Count > 0 Then
                    For Each oRecebimentoChequeBO As RecebimentoBO In ListRecebimentosChequesBDBO
                        ' Each old cheque is marked not deposited before its link row is removed.
                        oRecebimentoChequeBO.IcDepositado = False
                        oRecebimentoChequeBO._atualizarSituacaoRecebimentoCheque()

                        Dim oChequeEmDeposito As New ChequeEmDepositoCCBancariaBO(BDados)

                        With oChequeEmDeposito
                            .CdPessoaUsuaria = DepositoBO.CdPessoaUsuaria
                            .CdDepositoCCBancaria = DepositoBO.CdDepositoCCBancaria
                            .NoRecebimento = oRecebimentoChequeBO.NoRecebimento
                            ' The link is looked up by person, deposit and receipt codes, then
                            ' deleted.
                            ._consultar()
                            ._excluir()
                        End With
                    Next
                End If

                ' Each new cheque gets a link row to this deposit and is marked deposited. The
                ' order matches IncluirDepostioELancamentos.
                If ListRecebimentosChequesNovoBO.Count > 0 Then
                    For Each oRecebimentoChequeBO As RecebimentoBO In ListRecebimentosChequesNovoBO

                        ' Built on this BDados, so the new link enlists in the same transaction as
                        ' the removals above.
                        Dim oChequeEmDeposito As New ChequeEmDepositoCCBancariaBO(BDados)

                        With oChequeEmDeposito
                            .CdPessoaUsuaria = DepositoBO.CdPessoaUsuaria
                            .CdDepositoCCBancaria = DepositoBO.CdDepositoCCBancaria
                            .NoRecebimento = oRecebimentoChequeBO.NoRecebimento
                            .IcSincronizado = False
                            .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                            ' Inserted with the deposit's existing code, since the deposit row
                            ' already exists.
                            ._incluir()
                        End With

                        ' As in the insert path, the caller's objects keep IcDepositado set to
                        ' True even if a later step throws and the database change rolls back.
                        oRecebimentoChequeBO.IcDepositado = True
                        oRecebimentoChequeBO._atualizarSituacaoRecebimentoCheque()

                    Next

                End If

                ' There are four cash cases: cash with an entry updates it; cash without an entry
                ' inserts one and stores its number on the deposit; no cash with an entry deletes
                ' it; no cash and no entry does nothing.
                If DepositoBO.VlDepositoEmDinheiro > 0 Then
                    If intNoLancamentoCaixaGeral > 0 Then
                        Dim LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
                        With LanCaixaGeralBO
                            .CdPessoaUsuaria = DepositoBO.CdPessoaUsuaria
                            ' The number copied before the scope selects the stored entry.
                            .NoLancamentoCaixaGeral = intNoLancamentoCaixaGeral
                            ' The stored entry is loaded first so that fields not set below keep
                            ' their saved values. The amount is stored negative, as on insert.
                            ._consultar()
                            ' The history is rebuilt from the deposit's code. For example, deposit
                            ' 57 again gives "DEPOSITO BANCARIO CODIGO 57".
                            .DsHistorico = "DEPOSITO BANCARIO CODIGO " & DepositoBO.CdDepositoCCBancaria
                            .DtLancamento = DepositoBO.DtLanPrevisto
                            ' Editing clears any earlier reconciliation of this entry, as it does
                            ' for the bank entry below.
                            .IcConciliado = False
                            .IcLancamentoFeitoPeloSistema = True
                            .IcSincronizado = False
                            .VlLancamento = (DepositoBO.VlDepositoEmDinheiro * -1)
                            .VlSaldo = 0
                            .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao
                            ._alterar()
                        End With
                    Else
                        ' Reached when cash is now positive but the deposit had no entry. For
                        ' example, a cheque-only deposit changed to include 80.00 in cash gets a
                        ' new entry of -80.00.
                        Dim LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
                        With LanCaixaGeralBO
                            .CdPessoaUsuaria = DepositoBO.CdPessoaUsuaria
                            .NoLancamentoCaixaGeral = 0
                            .DsHistorico = "DEPOSITO BANCARIO CODIGO " & DepositoBO.CdDepositoCCBancaria
                            .DtLancamento = DepositoBO.DtLanPrevisto
                            .IcConciliado = False
                            .IcLancamentoFeitoPeloSistema = True
                            .IcSincronizado = False
                            .VlLancamento = (DepositoBO.VlDepositoEmDinheiro * -1)
                            .VlSaldo = 0
                            .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao
                            ' The returned number is written to the deposit just below.
                            intNoLancamentoCaixaGeral = ._incluir
                        End With

                        ' This is the same object as DepositoBO, so the reload and the new entry
                        ' number are also seen by the caller.
                        Dim oDepositoCCBancariaBO As DepositoCCBancariaBO = DepositoBO
                        oDepositoCCBancariaBO._consultar()
                        oDepositoCCBancariaBO.NoLancamentoCaixaGeral = intNoLancamentoCaixaGeral
                        oDepositoCCBancariaBO._alterar()
                        oDepositoCCBancariaBO = Nothing

                    End If
                Else
                    If intNoLancamentoCaixaGeral > 0 Then
                        Dim LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
                        With LanCaixaGeralBO
                            ' This lookup uses Contexto.CdPessoaUsuaria, not
                            ' DepositoBO.CdPessoaUsuaria as the update branch does.
                            .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                            .NoLancamentoCaixaGeral = intNoLancamentoCaixaGeral
                            ._consultar()
                            ' Deleted inside the scope, so a later failure in the bank-entry
                            ' update restores it.
                            ._excluir()
                        End With
                    End If
                End If

                ' The bank entry is always rewritten, never inserted, so the deposit must already
                ' hold a valid NoLanCcBancaria. Its amount is cash plus cheques, and every edit
                ' sets it back to not reconciled.
                Dim LanCcBancariaBO As New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    .CdPessoaUsuaria = DepositoBO.CdPessoaUsuaria
                    ' The stored entry is loaded by the deposit's bank-entry number before its
                    ' fields are overwritten, so fields not set below keep their saved values.
                    .NoLanCcBancaria = DepositoBO.NoLanCcBancaria
                    ._consultar()
                    .CdAgencia = DepositoBO.CdAgencia
                    .CdBanco = DepositoBO.CdBanco
                    .CdConta = DepositoBO.CdConta
                    .IdLancamento = DepositoBO.IdLancamento
                    .CdTipoLanCCBancaria = 51
                    .DsHistorico = "DEPOSITO BANCARIO CODIGO " & DepositoBO.CdDepositoCCBancaria
                    .DtLanPrevisto = DepositoBO.DtLanPrevisto
                    .IcConciliado = False
                    .IcLancamentoFeitoPeloSistema = True
                    .IcSincronizado = False
                    ' For example, cash changed to 0 with cheques of 250.00 gives a bank entry of
                    ' 250.00.
                    .VlLancamento = DepositoBO.VlDepositoEmDinheiro + DepositoBO.VlDepositoEmCheque
                    .VlSaldo = 0
                    .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao
                    ._alterar()
                End With

                ' Commits the deposit update, the cheque relinking and both entries together.
                oTs.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        ' Reached only when no exception escaped.
        Return True

    End Function

    ''' <summary>
    ''' Deletes a deposit, its cheque links, its cash-book entry and its bank entry in one new
    ''' transaction. Cheques linked to it are marked as not deposited.
    ''' </summary>
    Public Function ExcluirDepostioELancamentos(ByRef DepositoBO As DepositoCCBancariaBO) As Boolean

        ' These stay 0 unless the deposit holds a positive number, and then the matching delete
        ' below is skipped.
        Dim ListRecebimentosChequesBDBO As List(Of RecebimentoBO)
        Dim intNoLancamentoCaixaGeral As Integer
        Dim intNoLanCcBancaria As Integer

        ' Read before the permission check and outside the scope, through the separate
        ' RecebimentoBP.
        ListRecebimentosChequesBDBO = _RecebimentoBP.ConsultarChequeNoDeposito(DepositoBO.CdPessoaUsuaria, DepositoBO.CdDepositoCCBancaria)

        Try
            ' Opened for the check. The entry numbers below are copied from the in-memory deposit,
            ' not read from the database.
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' The entry numbers are copied before the deposit is deleted, so the entries can still
            ' be found and deleted afterwards. A number of 0 or less means there is no such entry
            ' to remove.
            If DepositoBO.NoLancamentoCaixaGeral > 0 Then
                intNoLancamentoCaixaGeral = DepositoBO.NoLancamentoCaixaGeral
            End If
            If DepositoBO.NoLanCcBancaria > 0 Then
                intNoLanCcBancaria = DepositoBO.NoLanCcBancaria
            End If

            ' Closed after the check and the copies, then reopened inside the scope.
            BDados.FecharConexao()
            Using oTs As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' The cheque links are removed before the deposit itself.
                For Each oRecebimentoChequeBO As RecebimentoBO In ListRecebimentosChequesBDBO
                    oRecebimentoChequeBO.IcDepositado = False
                    oRecebimentoChequeBO._atualizarSituacaoRecebimentoCheque()

                    ' The link row is found by person, deposit and receipt codes and deleted. An
                    ' empty cheque list skips this loop entirely.
                    Dim oChequeEmDeposito As New ChequeEmDepositoCCBancariaBO(BDados)

                    With oChequeEmDeposito
                        .CdPessoaUsuaria = DepositoBO.CdPessoaUsuaria
                        .CdDepositoCCBancaria = DepositoBO.CdDepositoCCBancaria
                        .NoRecebimento = oRecebimentoChequeBO.NoRecebimento
                        ._consultar()
                        ._excluir()
                    End With
                Next

                With DepositoBO
                    ' The deposit's edit mode is set to Exclusao before its own delete.
                    .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Exclusao
                    ' The deposit is deleted after its cheque links and before its entries, all in
                    ' the same transaction.
                    ._excluir()
                End With

                If intNoLancamentoCaixaGeral > 0 Then
                    Dim LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
                    With LanCaixaGeralBO
                        ' Both entry lookups here use Contexto.CdPessoaUsuaria rather than the
                        ' deposit's person code.
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .NoLancamentoCaixaGeral = intNoLancamentoCaixaGeral
                        ' Loaded by number before deletion.
                        ._consultar()
                        ._excluir()
                    End With
                End If

                If intNoLanCcBancaria > 0 Then
                    Dim LanCcBancariaBO As New LanCcBancariaBO(BDados)
                    With LanCcBancariaBO
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .NoLanCcBancaria = intNoLanCcBancaria
                        ._consultar()
                        ._excluir()
                    End With
                End If

                ' Commits all the deletions together; without it, disposing the scope undoes them.
                oTs.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


        ' Reached only when no exception escaped.
        Return True

    End Function

#End Region

End Class
