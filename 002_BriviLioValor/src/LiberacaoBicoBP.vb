' Business logic for nozzle release (LiberacaoBico) records: it opens the connection held in a
' BancoDeDados, checks the requested operation through _acessoPermitido, calls the
' ILiberacaoBicoDAL built by FabricaDeDados, and maps each DbDataReader row into a LiberacaoBicoBO
' bound to that same BancoDeDados. The public methods open and close the connection themselves,
' while the Friend _consultar and _obter expect a caller that already holds it open. Multi-step
' writes first check permission on a short connection, close it, then reopen it inside a
' TransactionScope created with RequiresNew, so the opening happens under that scope.
' SalvarLiberacaoBico builds new records from AbastecimentoTWCVO items and inserts them all in one
' such scope.
Imports BriviLio.Valor.Comum
Imports FirebirdSql.Data.FirebirdClient
Imports System.Transactions
Imports System.Xml.XPath
Imports DFe.Classes
Imports DFe.Utils
Imports DFe.Classes.Assinatura
Imports System.Security.Cryptography.X509Certificates
Imports System.Data.Common
Imports Newtonsoft.Json
Imports System.Collections.Generic

''' <summary>
''' Each instance works against a single BancoDeDados fixed at construction; every business object
''' it creates or saves is pointed at that same instance.
''' </summary>
Public Class LiberacaoBicoBP
#Region "Atributos"
    ''' <summary>
    ''' Shared by every method and handed to each LiberacaoBicoBO through its constructor or
    ''' DefinirBDados, so those objects use the connection this class opens and closes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed with _BDados to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#End Region

#Region "Construtores"
    ''' <summary>
    ''' Always throws ContrutorBPSemModuloException, so an instance can only come from one of the
    ''' other two constructors.
    ''' </summary>
    Sub New()
        ' adicionada apenas para bloquear chamadas vazias do pai do VS
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LiberacaoBicoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the same module that was passed in, always with an empty second
    ''' argument. A module value not listed in the Select leaves _BDados as Nothing, and the first
    ''' BDados.AbrirConexao of any later call then raises a NullReferenceException. Both parameters
    ''' are ByRef but are only read.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.FCA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FCA, "")
            Case Enumerador.ModuloSistema.CLI
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CLI, "")
            Case Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PDV, "")
            Case Enumerador.ModuloSistema.CMR
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CMR, "")
            Case Enumerador.ModuloSistema.PNF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PNF, "")
            Case Enumerador.ModuloSistema.DRE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.DRE, "")
            Case Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
            Case Enumerador.ModuloSistema.CDI
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CDI, "")
            Case Enumerador.ModuloSistema.PLA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PLA, "")
        End Select
        ' The user is stored whatever the module, so permission checks can run once a connection
        ' is open.
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados supplied by code in the same assembly instead of creating one per
    ''' module, so this object shares that instance and its connection state with the caller.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Eventos"
    Public Event AndamentoLiberacaoBico(ByVal DsAndamento As String)
#End Region

#Region " Métodos "

    ''' <summary>
    ''' Every filter defaults to 0 or an empty string and is passed unchanged to the DAL, which
    ''' decides how those defaults restrict the query. The method opens the connection, checks the
    ''' "Consultar" operation, and turns every row into a new LiberacaoBicoBO. No matching rows
    ''' gives an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdAbastecimento As Integer = 0, Optional CdBico As Byte = 0, Optional CdCliente As Integer = 0, Optional CdFuncionario As Integer = 0, Optional CdLiberacaoBico As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdVeiculo As String = "", Optional DsIdentificadorRFIDCliente As String = "", Optional DsIdentificadorRFIDFrentista As String = "", Optional NoSituacao As Integer = 0) As List(Of LiberacaoBicoBO)
        Dim LiberacaoBicoDAL As ILiberacaoBicoDAL = FabricaDeDados.FabricarLiberacaoBicoDAL
        Dim drLiberacaoBico As DbDataReader = Nothing
        Dim _lst As New List(Of LiberacaoBicoBO)
        Try
            BDados.AbrirConexao()

            ' The check comes after AbrirConexao because _acessoPermitido loads the user through
            ' Contexto._obterUsuario with BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drLiberacaoBico = LiberacaoBicoDAL._consultar(BDados, CdAbastecimento, CdBico, CdCliente, CdFuncionario, CdLiberacaoBico, CdPessoaUsuaria, CdVeiculo, DsIdentificadorRFIDCliente, DsIdentificadorRFIDFrentista, NoSituacao)
            ' Columns are read by name; a DBNull becomes 0 for numeric fields and String.Empty for
            ' text, so callers cannot tell a stored zero or empty value from a missing one.
            While drLiberacaoBico.Read()
                ' Each BO is created bound to this BDados, so it can later be saved through the
                ' same connection.
                Dim _liberacaoBicoBO As New LiberacaoBicoBO(BDados)
                With _liberacaoBicoBO
                    If Not drLiberacaoBico("Cd_Abastecimento") Is DBNull.Value Then
                        .CdAbastecimento = CInt(drLiberacaoBico("Cd_Abastecimento"))
                    Else
                        .CdAbastecimento = 0
                    End If
                    If Not drLiberacaoBico("Cd_Bico") Is DBNull.Value Then
                        ' CByte raises an OverflowException for a value outside 0 to 255, e.g. a
                        ' Cd_Bico of 300, which ends the whole read; Finally still runs.
                        .CdBico = CByte(drLiberacaoBico("Cd_Bico"))
                    Else
                        .CdBico = 0
                    End If
                    If Not drLiberacaoBico("Cd_Cliente") Is DBNull.Value Then
                        .CdCliente = CInt(drLiberacaoBico("Cd_Cliente"))
                    Else
                        .CdCliente = 0
                    End If
                    If Not drLiberacaoBico("Cd_Funcionario") Is DBNull.Value Then
                        .CdFuncionario = CInt(drLiberacaoBico("Cd_Funcionario"))
                    Else
                        .CdFuncionario = 0
                    End If
                    If Not drLiberacaoBico("Cd_LiberacaoBico") Is DBNull.Value Then
                        .CdLiberacaoBico = CInt(drLiberacaoBico("Cd_LiberacaoBico"))
                    Else
                        .CdLiberacaoBico = 0
                    End If
                    If Not drLiberacaoBico("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drLiberacaoBico("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not drLiberacaoBico("Cd_Veiculo") Is DBNull.Value Then
                        .CdVeiculo = CStr(drLiberacaoBico("Cd_Veiculo"))
                    Else
                        .CdVeiculo = String.Empty
                    End If
                    If Not drLiberacaoBico("Ds_IdentificadorRFIDCliente") Is DBNull.Value Then
                        .DsIdentificadorRFIDCliente = CStr(drLiberacaoBico("Ds_IdentificadorRFIDCliente"))
                    Else
                        .DsIdentificadorRFIDCliente = String.Empty
                    End If
                    If Not drLiberacaoBico("Ds_IdentificadorRFIDFrentista") Is DBNull.Value Then
                        .DsIdentificadorRFIDFrentista = CStr(drLiberacaoBico("Ds_IdentificadorRFIDFrentista"))
                    Else
                        .DsIdentificadorRFIDFrentista = String.Empty
                    End If
                    If Not drLiberacaoBico("No_Km") Is DBNull.Value Then
                        .NoKm = CInt(drLiberacaoBico("No_Km"))
                    Else
                        .NoKm = 0
                    End If
                    If Not drLiberacaoBico("No_Situacao") Is DBNull.Value Then
                        .NoSituacao = CInt(drLiberacaoBico("No_Situacao"))
                    Else
                        .NoSituacao = 0
                    End If
                    If Not drLiberacaoBico("Qt_Litros") Is DBNull.Value Then
                        ' CDec keeps the column's decimal value exactly as stored for liters; the
                        ' three money fields below are read the same way.
                        .QtLitros = CDec(drLiberacaoBico("Qt_Litros"))
                    Else
                        .QtLitros = 0
                    End If
                    If Not drLiberacaoBico("Vl_Limite") Is DBNull.Value Then
                        .VlLimite = CDec(drLiberacaoBico("Vl_Limite"))
                    Else
                        .VlLimite = 0
                    End If
                    If Not drLiberacaoBico("Vl_Saldo") Is DBNull.Value Then
                        .VlSaldo = CDec(drLiberacaoBico("Vl_Saldo"))
                    Else
                        .VlSaldo = 0
                    End If
                    If Not drLiberacaoBico("Vl_Total") Is DBNull.Value Then
                        .VlTotal = CDec(drLiberacaoBico("Vl_Total"))
                    Else
                        .VlTotal = 0
                    End If
                    ' The checksum is copied as read; nothing in this class computes or checks it.
                    If Not drLiberacaoBico("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drLiberacaoBico("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _lst.Add(_liberacaoBicoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so a permission error still closes the connection;
            ' the reader is closed only when the DAL returned one.
            BDados.FecharConexao()
            If Not drLiberacaoBico Is Nothing Then
                drLiberacaoBico.Close()
            End If
        End Try

        ' Rows are in the order the DAL's reader returned them.
        Return _lst
    End Function

    ''' <summary>
    ''' Returns a single record or Nothing when the reader has no row; only the first row is mapped
    ''' and any further rows are ignored. All three keys at zero are rejected before any connection
    ''' is opened: Obter(0, 0, 0) throws, while Obter(3, 0, 0) goes to the DAL with bico 3. The
    ''' ByRef arguments are only read.
    ''' </summary>
    Public Function Obter(ByRef CdBico As Byte, ByRef CdLiberacaoBico As Integer, ByRef CdPessoaUsuaria As Integer) As LiberacaoBicoBO

        ' And evaluates all three comparisons; the exception is thrown only when every key is
        ' zero.
        If CdBico = 0 And CdLiberacaoBico = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da LiberacaoBico, não foi informado o código para pesquisa")
        End If

        Dim LiberacaoBicoDAL As ILiberacaoBicoDAL = FabricaDeDados.FabricarLiberacaoBicoDAL
        Dim drLiberacaoBico As DbDataReader
        Dim _lst As LiberacaoBicoBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drLiberacaoBico = LiberacaoBicoDAL._obter(BDados, CdBico, CdLiberacaoBico, CdPessoaUsuaria)
            ' If rather than While: a single row is mapped, using the same column rules as
            ' Consultar.
            If drLiberacaoBico.Read() Then
                Dim _liberacaoBicoBO As New LiberacaoBicoBO(BDados)

                With _liberacaoBicoBO
                    If Not drLiberacaoBico("Cd_Abastecimento") Is DBNull.Value Then
                        .CdAbastecimento = CInt(drLiberacaoBico("Cd_Abastecimento"))
                    Else
                        .CdAbastecimento = 0
                    End If
                    If Not drLiberacaoBico("Cd_Bico") Is DBNull.Value Then
                        .CdBico = CByte(drLiberacaoBico("Cd_Bico"))
                    Else
                        .CdBico = 0
                    End If
                    If Not drLiberacaoBico("Cd_Cliente") Is DBNull.Value Then
                        .CdCliente = CInt(drLiberacaoBico("Cd_Cliente"))
                    Else
                        .CdCliente = 0
                    End If
                    If Not drLiberacaoBico("Cd_Funcionario") Is DBNull.Value Then
                        .CdFuncionario = CInt(drLiberacaoBico("Cd_Funcionario"))
                    Else
                        .CdFuncionario = 0
                    End If
                    If Not drLiberacaoBico("Cd_LiberacaoBico") Is DBNull.Value Then
                        .CdLiberacaoBico = CInt(drLiberacaoBico("Cd_LiberacaoBico"))
                    Else
                        .CdLiberacaoBico = 0
                    End If
                    If Not drLiberacaoBico("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drLiberacaoBico("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not drLiberacaoBico("Cd_Veiculo") Is DBNull.Value Then
                        .CdVeiculo = CStr(drLiberacaoBico("Cd_Veiculo"))
                    Else
                        .CdVeiculo = String.Empty
                    End If
                    If Not drLiberacaoBico("Ds_IdentificadorRFIDCliente") Is DBNull.Value Then
                        .DsIdentificadorRFIDCliente = CStr(drLiberacaoBico("Ds_IdentificadorRFIDCliente"))
                    Else
                        .DsIdentificadorRFIDCliente = String.Empty
                    End If
                    If Not drLiberacaoBico("Ds_IdentificadorRFIDFrentista") Is DBNull.Value Then
                        .DsIdentificadorRFIDFrentista = CStr(drLiberacaoBico("Ds_IdentificadorRFIDFrentista"))
                    Else
                        .DsIdentificadorRFIDFrentista = String.Empty
                    End If
                    If Not drLiberacaoBico("No_Km") Is DBNull.Value Then
                        .NoKm = CInt(drLiberacaoBico("No_Km"))
                    Else
                        .NoKm = 0
                    End If
                    If Not drLiberacaoBico("No_Situacao") Is DBNull.Value Then
                        .NoSituacao = CInt(drLiberacaoBico("No_Situacao"))
                    Else
                        .NoSituacao = 0
                    End If
                    If Not drLiberacaoBico("Qt_Litros") Is DBNull.Value Then
                        .QtLitros = CDec(drLiberacaoBico("Qt_Litros"))
                    Else
                        .QtLitros = 0
                    End If
                    If Not drLiberacaoBico("Vl_Limite") Is DBNull.Value Then
                        .VlLimite = CDec(drLiberacaoBico("Vl_Limite"))
                    Else
                        .VlLimite = 0
                    End If
                    If Not drLiberacaoBico("Vl_Saldo") Is DBNull.Value Then
                        .VlSaldo = CDec(drLiberacaoBico("Vl_Saldo"))
                    Else
                        .VlSaldo = 0
                    End If
                    If Not drLiberacaoBico("Vl_Total") Is DBNull.Value Then
                        .VlTotal = CDec(drLiberacaoBico("Vl_Total"))
                    Else
                        .VlTotal = 0
                    End If
                    If Not drLiberacaoBico("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drLiberacaoBico("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Stays Nothing when Read returns False, which is what the caller gets for no
                ' match.
                _lst = _liberacaoBicoBO

            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            ' If the permission check or the DAL throws, the reader was never assigned and is
            ' Nothing, so only the connection is closed.
            If Not drLiberacaoBico Is Nothing Then
                drLiberacaoBico.Close()
            End If
        End Try

        Return _lst
    End Function

    ''' <summary>
    ''' Same filters and mapping as Consultar, but it neither opens nor closes the connection: the
    ''' caller in this assembly must have BDados open before calling and keeps ownership of it
    ''' afterwards, which lets the query run inside work the caller is already doing on that
    ''' connection.
    ''' </summary>
    Friend Function _consultar(Optional CdAbastecimento As Integer = 0, Optional CdBico As Byte = 0, Optional CdCliente As Integer = 0, Optional CdFuncionario As Integer = 0, Optional CdLiberacaoBico As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdVeiculo As String = "", Optional DsIdentificadorRFIDCliente As String = "", Optional DsIdentificadorRFIDFrentista As String = "", Optional NoSituacao As Integer = 0) As List(Of LiberacaoBicoBO)
        Dim LiberacaoBicoDAL As ILiberacaoBicoDAL = FabricaDeDados.FabricarLiberacaoBicoDAL
        Dim drLiberacaoBico As DbDataReader = Nothing
        Dim _lst As New List(Of LiberacaoBicoBO)
        Try

            ' The user lookup inside this check also runs on the caller's open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drLiberacaoBico = LiberacaoBicoDAL._consultar(BDados, CdAbastecimento, CdBico, CdCliente, CdFuncionario, CdLiberacaoBico, CdPessoaUsuaria, CdVeiculo, DsIdentificadorRFIDCliente, DsIdentificadorRFIDFrentista, NoSituacao)
            While drLiberacaoBico.Read()
                Dim _liberacaoBicoBO As New LiberacaoBicoBO(BDados)
                With _liberacaoBicoBO
                    If Not drLiberacaoBico("Cd_Abastecimento") Is DBNull.Value Then
                        .CdAbastecimento = CInt(drLiberacaoBico("Cd_Abastecimento"))
                    Else
                        .CdAbastecimento = 0
                    End If
                    If Not drLiberacaoBico("Cd_Bico") Is DBNull.Value Then
                        .CdBico = CByte(drLiberacaoBico("Cd_Bico"))
                    Else
                        .CdBico = 0
                    End If
                    If Not drLiberacaoBico("Cd_Cliente") Is DBNull.Value Then
                        .CdCliente = CInt(drLiberacaoBico("Cd_Cliente"))
                    Else
                        .CdCliente = 0
                    End If
                    If Not drLiberacaoBico("Cd_Funcionario") Is DBNull.Value Then
                        .CdFuncionario = CInt(drLiberacaoBico("Cd_Funcionario"))
                    Else
                        .CdFuncionario = 0
                    End If
                    If Not drLiberacaoBico("Cd_LiberacaoBico") Is DBNull.Value Then
                        .CdLiberacaoBico = CInt(drLiberacaoBico("Cd_LiberacaoBico"))
                    Else
                        .CdLiberacaoBico = 0
                    End If
                    If Not drLiberacaoBico("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drLiberacaoBico("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not drLiberacaoBico("Cd_Veiculo") Is DBNull.Value Then
                        .CdVeiculo = CStr(drLiberacaoBico("Cd_Veiculo"))
                    Else
                        .CdVeiculo = String.Empty
                    End If
                    If Not drLiberacaoBico("Ds_IdentificadorRFIDCliente") Is DBNull.Value Then
                        .DsIdentificadorRFIDCliente = CStr(drLiberacaoBico("Ds_IdentificadorRFIDCliente"))
                    Else
                        .DsIdentificadorRFIDCliente = String.Empty
                    End If
                    If Not drLiberacaoBico("Ds_IdentificadorRFIDFrentista") Is DBNull.Value Then
                        .DsIdentificadorRFIDFrentista = CStr(drLiberacaoBico("Ds_IdentificadorRFIDFrentista"))
                    Else
                        .DsIdentificadorRFIDFrentista = String.Empty
                    End If
                    If Not drLiberacaoBico("No_Km") Is DBNull.Value Then
                        .NoKm = CInt(drLiberacaoBico("No_Km"))
                    Else
                        .NoKm = 0
                    End If
                    If Not drLiberacaoBico("No_Situacao") Is DBNull.Value Then
                        .NoSituacao = CInt(drLiberacaoBico("No_Situacao"))
                    Else
                        .NoSituacao = 0
                    End If
                    If Not drLiberacaoBico("Qt_Litros") Is DBNull.Value Then
                        .QtLitros = CDec(drLiberacaoBico("Qt_Litros"))
                    Else
                        .QtLitros = 0
                    End If
                    If Not drLiberacaoBico("Vl_Limite") Is DBNull.Value Then
                        .VlLimite = CDec(drLiberacaoBico("Vl_Limite"))
                    Else
                        .VlLimite = 0
                    End If
                    If Not drLiberacaoBico("Vl_Saldo") Is DBNull.Value Then
                        .VlSaldo = CDec(drLiberacaoBico("Vl_Saldo"))
                    Else
                        .VlSaldo = 0
                    End If
                    If Not drLiberacaoBico("Vl_Total") Is DBNull.Value Then
                        .VlTotal = CDec(drLiberacaoBico("Vl_Total"))
                    Else
                        .VlTotal = 0
                    End If
                    If Not drLiberacaoBico("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drLiberacaoBico("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _lst.Add(_liberacaoBicoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left as the caller had it.
            If Not drLiberacaoBico Is Nothing Then
                drLiberacaoBico.Close()
            End If
        End Try

        Return _lst
    End Function

    ''' <summary>
    ''' Same rules as Obter (all three keys zero throws, first row only, Nothing when no row)
    ''' without opening or closing the connection, so BDados must already be open.
    ''' </summary>
    Friend Function _obter(ByRef CdBico As Byte, ByRef CdLiberacaoBico As Integer, ByRef CdPessoaUsuaria As Integer) As LiberacaoBicoBO
        If CdBico = 0 And CdLiberacaoBico = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da LiberacaoBico, não foi informado o código para pesquisa")
        End If

        Dim LiberacaoBicoDAL As ILiberacaoBicoDAL = FabricaDeDados.FabricarLiberacaoBicoDAL
        Dim drLiberacaoBico As DbDataReader
        Dim _lst As LiberacaoBicoBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drLiberacaoBico = LiberacaoBicoDAL._obter(BDados, CdBico, CdLiberacaoBico, CdPessoaUsuaria)
            If drLiberacaoBico.Read() Then
                Dim _liberacaoBicoBO As New LiberacaoBicoBO(BDados)

                With _liberacaoBicoBO
                    If Not drLiberacaoBico("Cd_Abastecimento") Is DBNull.Value Then
                        .CdAbastecimento = CInt(drLiberacaoBico("Cd_Abastecimento"))
                    Else
                        .CdAbastecimento = 0
                    End If
                    If Not drLiberacaoBico("Cd_Bico") Is DBNull.Value Then
                        .CdBico = CByte(drLiberacaoBico("Cd_Bico"))
                    Else
                        .CdBico = 0
                    End If
                    If Not drLiberacaoBico("Cd_Cliente") Is DBNull.Value Then
                        .CdCliente = CInt(drLiberacaoBico("Cd_Cliente"))
                    Else
                        .CdCliente = 0
                    End If
                    If Not drLiberacaoBico("Cd_Funcionario") Is DBNull.Value Then
                        .CdFuncionario = CInt(drLiberacaoBico("Cd_Funcionario"))
                    Else
                        .CdFuncionario = 0
                    End If
                    If Not drLiberacaoBico("Cd_LiberacaoBico") Is DBNull.Value Then
                        .CdLiberacaoBico = CInt(drLiberacaoBico("Cd_LiberacaoBico"))
                    Else
                        .CdLiberacaoBico = 0
                    End If
                    If Not drLiberacaoBico("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drLiberacaoBico("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not drLiberacaoBico("Cd_Veiculo") Is DBNull.Value Then
                        .CdVeiculo = CStr(drLiberacaoBico("Cd_Veiculo"))
                    Else
                        .CdVeiculo = String.Empty
                    End If
                    If Not drLiberacaoBico("Ds_IdentificadorRFIDCliente") Is DBNull.Value Then
                        .DsIdentificadorRFIDCliente = CStr(drLiberacaoBico("Ds_IdentificadorRFIDCliente"))
                    Else
                        .DsIdentificadorRFIDCliente = String.Empty
                    End If
                    If Not drLiberacaoBico("Ds_IdentificadorRFIDFrentista") Is DBNull.Value Then
                        .DsIdentificadorRFIDFrentista = CStr(drLiberacaoBico("Ds_IdentificadorRFIDFrentista"))
                    Else
                        .DsIdentificadorRFIDFrentista = String.Empty
                    End If
                    If Not drLiberacaoBico("No_Km") Is DBNull.Value Then
                        .NoKm = CInt(drLiberacaoBico("No_Km"))
                    Else
                        .NoKm = 0
                    End If
                    If Not drLiberacaoBico("No_Situacao") Is DBNull.Value Then
                        .NoSituacao = CInt(drLiberacaoBico("No_Situacao"))
                    Else
                        .NoSituacao = 0
                    End If
                    If Not drLiberacaoBico("Qt_Litros") Is DBNull.Value Then
                        .QtLitros = CDec(drLiberacaoBico("Qt_Litros"))
                    Else
                        .QtLitros = 0
                    End If
                    If Not drLiberacaoBico("Vl_Limite") Is DBNull.Value Then
                        .VlLimite = CDec(drLiberacaoBico("Vl_Limite"))
                    Else
                        .VlLimite = 0
                    End If
                    If Not drLiberacaoBico("Vl_Saldo") Is DBNull.Value Then
                        .VlSaldo = CDec(drLiberacaoBico("Vl_Saldo"))
                    Else
                        .VlSaldo = 0
                    End If
                    If Not drLiberacaoBico("Vl_Total") Is DBNull.Value Then
                        .VlTotal = CDec(drLiberacaoBico("Vl_Total"))
                    Else
                        .VlTotal = 0
                    End If
                    If Not drLiberacaoBico("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drLiberacaoBico("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                _lst = _liberacaoBicoBO

            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader only; the caller still owns the open connection.
            If Not drLiberacaoBico Is Nothing Then
                drLiberacaoBico.Close()
            End If
        End Try

        Return _lst
    End Function

    ''' <summary>
    ''' Checks "Alterar" on a short connection, closes it, then reopens it inside a RequiresNew
    ''' scope so the saves run in a new transaction independent of any ambient one. Items with
    ''' FoiAtualizado set to False are skipped; e.g. a list of five with two changed saves only
    ''' those two.
    ''' </summary>
    Public Sub Salvar(ByRef LiberacaoBicoBO As List(Of BriviLio.Valor.LiberacaoBicoBO))
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed so the next open happens inside the TransactionScope; a connection opened
            ' before the scope would not be enlisted in its transaction.
            BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each Linha As LiberacaoBicoBO In LiberacaoBicoBO
                    If Linha.FoiAtualizado Then
                        ' A BO may carry the BancoDeDados it was created with; rebinding makes
                        ' _salvar use the connection just opened in this scope.
                        Linha.DefinirBDados(BDados)
                        Linha._salvar()
                    End If
                Next

                ' Reached only if every _salvar returned normally; if any of them throws, the
                ' scope is disposed without Complete and its transaction is not committed.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection on every
            ' path.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, saves the object without looking at FoiAtualizado, in its own
    ''' RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef LiberacaoBicoBO As LiberacaoBicoBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LiberacaoBicoBO.DefinirBDados(BDados)
                LiberacaoBicoBO._salvar()

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The connection is opened only for the permission check. The returned BO is bound to BDados,
    ''' but Finally closes the connection before the caller receives it, so it must go through
    ''' Incluir, Alterar or Salvar, which rebind it and reopen the connection.
    ''' </summary>
    Public Function Novo() As LiberacaoBicoBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New LiberacaoBicoBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope, so the insert joins whatever ambient transaction exists
    ''' when the connection opens, or none. The value from _incluir is computed first, then Finally
    ''' closes the connection, and only then does it reach the caller.
    ''' </summary>
    Public Function Incluir(ByRef LiberacaoBico As LiberacaoBicoBO) As Integer

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            LiberacaoBico.DefinirBDados(BDados)
            Return LiberacaoBico._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same flow as Incluir: no scope of its own, connection opened for the check and the update,
    ''' and closed in Finally.
    ''' </summary>
    Public Sub Alterar(ByRef LiberacaoBico As LiberacaoBicoBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            LiberacaoBico.DefinirBDados(BDados)
            LiberacaoBico._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew scope:
    ''' either the whole batch reaches Complete or none of it is committed.
    ''' </summary>
    Public Sub Excluir(ByRef LiberacaoBicoBO As List(Of BriviLio.Valor.LiberacaoBicoBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed before the scope, as in Salvar, so the reopen inside the Using enlists in the
            ' new transaction.
            BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Linha As LiberacaoBicoBO In LiberacaoBicoBO
                    Linha.DefinirBDados(BDados)
                    Linha._excluir()
                Next

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of the batch delete, with the same check, close, reopen and Complete
    ''' sequence.
    ''' </summary>
    Public Sub Excluir(ByRef LiberacaoBicoBO As LiberacaoBicoBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LiberacaoBicoBO.DefinirBDados(BDados)
                LiberacaoBicoBO._excluir()

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Loads the user with the open BDados, so every caller opens the connection first. Each of the
    ''' five listed operation names returns True; any other name, e.g. "Listar", throws
    ''' ErroGenericoException with that name in the message rather than returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim IcAcessoPermitido As Boolean = False
        Dim objUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                IcAcessoPermitido = True
            Case "Incluir"
                IcAcessoPermitido = True
            Case "Alterar"
                IcAcessoPermitido = True
            Case "Excluir"
                IcAcessoPermitido = True
            Case "Imprimir"
                IcAcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return IcAcessoPermitido
    End Function

    ''' <summary>
    ''' Builds one new record per AbastecimentoTWCVO and inserts all of them inside a single
    ''' RequiresNew scope, so one failed conversion or insert leaves the whole batch uncommitted.
    ''' Only the code from the last _incluir is returned: for three items it is the third record's
    ''' code, and for an empty list it is 0 with nothing inserted.
    ''' </summary>
    Public Function SalvarLiberacaoBico(ListAbastecimentoTWC As List(Of Comum.AbastecimentoTWCVO)) As Integer
        ' Nothing assigned to an Integer is 0, which is what an empty list returns.
        Dim CdLiberacaoBico As Integer = Nothing
        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' The connection is opened inside the scope and closed in Finally, once the scope
                ' has ended.
                BDados.AbrirConexao()
                For Each Abastecimento As Comum.AbastecimentoTWCVO In ListAbastecimentoTWC
                    Dim _liberacaoBicoBo As LiberacaoBicoBO
                    ' A new BO per item, bound to the connection opened inside this scope.
                    _liberacaoBicoBo = New LiberacaoBicoBO(BDados)
                    With _liberacaoBicoBo
                        ' The owner comes from Contexto, not from the item, so every record in the
                        ' batch gets the same CdPessoaUsuaria.
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        ' The text is parsed with CInt and then narrowed with CByte: "7" becomes
                        ' 7, "256" passes CInt but overflows in CByte, and non-numeric text throws
                        ' InvalidCastException, aborting the batch.
                        .CdBico = CByte(CInt(Abastecimento.DsBico))
                        ' Each new record starts in situation 1 with no abastecimento linked (0).
                        .NoSituacao = 1
                        ' Converting through CInt turns numeric text into its plain integer form,
                        ' e.g. "0042" becomes "42"; empty or non-numeric identifiers throw and the
                        ' scope is not completed. The client identifier below comes from the
                        ' vehicle's RFID field and goes through the same conversion.
                        .DsIdentificadorRFIDFrentista = CStr(CInt(Abastecimento.DsIdentificacaoRFIDFrentista))
                        .DsIdentificadorRFIDCliente = CStr(CInt(Abastecimento.DsIdentificacaoRFIDVeiculo))
                        .CdVeiculo = CStr(Abastecimento.CdVeiculo)
                        .CdAbastecimento = 0
                        .CdFuncionario = Abastecimento.CdFuncionario
                        .CdCliente = Abastecimento.CdCliente
                        ' If NoHodometro holds a fraction, CInt rounds half to even, so 1234.5
                        ' becomes 1234 and 1235.5 becomes 1236.
                        .NoKm = CInt(Abastecimento.NoHodometro)
                        ' Volume, total, limit and balance are copied from the item without
                        ' conversion or validation.
                        .QtLitros = Abastecimento.QtVolume
                        .VlTotal = Abastecimento.VlTotalAbastecer
                        .VlLimite = Abastecimento.VlLimite
                        .VlSaldo = Abastecimento.VlSaldo

                        ' Each insert overwrites the previous code, so only the last one survives
                        ' the loop.
                        CdLiberacaoBico = ._incluir()
                    End With
                Next

                ' Reached only after every item was inserted; the commit happens when End Using
                ' disposes the scope.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope is disposed, whether the batch committed or
            ' failed.
            BDados.FecharConexao()
        End Try
        Return CdLiberacaoBico
    End Function

#End Region

End Class
