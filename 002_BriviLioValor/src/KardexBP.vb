' Loads, saves and maintains stock movement rows (product, quantity, unit value, movement date and
' type) and maps each row from a DAL DbDataReader into a KardexBO or a MargemContribuicaoVO.
' Public methods manage the connection themselves: they open BDados, run _acessoPermitido, call
' the IKardexDAL that FabricaDeDados builds, and close BDados in Finally. The Friend underscore
' methods leave the connection alone, so they rely on a caller that shares the same BancoDeDados
' through the Friend constructor and has already opened it. Writes go through the KardexBO itself
' after DefinirBDados hands it this instance's BancoDeDados; the Salvar and Excluir overloads wrap
' that in a RequiresNew TransactionScope, while Incluir and Alterar do not. The maintenance
' methods chain DAL routines in a fixed order (correct kardex errors, re-save note items with no
' kardex, delete kardex with no sale, recalculate stock) and report progress through
' AndamentoDoKardex.
Imports System.Transactions
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' Each instance is bound to one BancoDeDados for its whole life, and every KardexBO it creates or
''' writes is given that same BancoDeDados.
''' </summary>
Public Class KardexBP

    ''' <summary>
    ''' Shared by every method and passed to each KardexBO and helper BP built here; the public
    ''' constructor leaves it Nothing for modules outside its list.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on each permission check and to the helper BPs, so all of
    ''' them act for the same user.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe KardexBP sem informar o módulo do Sistema")

    End Sub


    ''' <summary>
    ''' Builds a private BancoDeDados for the module, always with an empty string as its second
    ''' argument, and keeps the user for later permission checks.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Only the eleven modules listed here create a BancoDeDados. Any other value leaves _BDados
        ' as Nothing, and every later call that touches BDados fails with NullReferenceException.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")

            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")

            Case Enumerador.ModuloSistema.Gerencial
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Gerencial, "")

            Case Enumerador.ModuloSistema.Junior
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Junior, "")

            Case Enumerador.ModuloSistema.Controladoria
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Controladoria, "")

            Case Enumerador.ModuloSistema.Agendamento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Agendamento, "")

            Case Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CRM, "")

            Case Enumerador.ModuloSistema.Oficina
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Oficina, "")

            Case Enumerador.ModuloSistema.PontoEletronico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoEletronico, "")

            Case Enumerador.ModuloSistema.Telemarketing
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Telemarketing, "")

            Case Enumerador.ModuloSistema.Comercio
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Comercio, "")
        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Shares the caller's BancoDeDados instead of creating one, so this BP runs over the caller's
    ''' connection; the Friend underscore methods, which never open or close BDados, need an
    ''' instance built this way by a caller that has already opened it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

#Region "Propriedades"

    ''' <summary>
    ''' Nothing when the public constructor got an unlisted module; each method dereferences it
    ''' without a check.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados

        Get
            Return _BDados

        End Get

    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO

        Get
            Return _usuarioVO

        End Get

    End Property

#End Region

#Region "Eventos"

    Public Event AndamentoKardex(ByVal DsAndamento As String)


#End Region

#Region "Atributos Privados"
#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Returns every row the DAL yields for the filters, each as a new KardexBO; an empty list
    ''' means no rows matched.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdKardex As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdSisTubulacao As Byte = 0, Optional ByVal CdTipoKardex As Integer = 0, Optional ByVal CdTipoMovimentoKardex As Integer = 0) As List(Of KardexBO)

        ' A fresh DAL is built on each call, so no DAL state carries over between calls.
        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oListaKardexBO As New List(Of KardexBO)

        Try

            ' Opened before the permission check because that check looks up the user through
            ' BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' All six filters go to the DAL unchanged, and each defaults to 0 when the caller
            ' omits it.
            oDataReader = ioKardexDAL._consultar(BDados, CdKardex, CdPessoaUsuaria, CdProduto, CdSisTubulacao, CdTipoKardex, CdTipoMovimentoKardex)

            ' Each KardexBO is built with BDados, so it can later save or delete itself over this
            ' instance's connection.
            While oDataReader.Read

                Dim oKardexBO As New KardexBO(BDados)

                With oKardexBO

                    ' Every column is checked against DBNull before casting, because a cast such
                    ' as CInt(DBNull.Value) throws; a null becomes 0, False, String.Empty or
                    ' Nothing.
                    If oDataReader("Cd_Almoxarifado") IsNot DBNull.Value Then

                        .CdAlmoxarifado = CInt(oDataReader("Cd_Almoxarifado"))

                    Else

                        .CdAlmoxarifado = 0

                    End If

                    If oDataReader("Cd_Kardex") IsNot DBNull.Value Then

                        .CdKardex = CInt(oDataReader("Cd_Kardex"))

                    Else

                        .CdKardex = 0

                    End If

                    If oDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then

                        .CdPessoaUsuaria = CInt(oDataReader("Cd_PessoaUsuaria"))

                    Else

                        .CdPessoaUsuaria = 0

                    End If

                    If oDataReader("Cd_Produto") IsNot DBNull.Value Then

                        .CdProduto = CInt(oDataReader("Cd_Produto"))

                    Else

                        .CdProduto = 0

                    End If

                    If oDataReader("Cd_SisTubulacao") IsNot DBNull.Value Then

                        ' CByte throws OverflowException for a value outside 0 to 255, and that
                        ' exception reaches the caller through the Catch below.
                        .CdSisTubulacao = CByte(oDataReader("Cd_SisTubulacao"))

                    Else

                        .CdSisTubulacao = 0

                    End If

                    If oDataReader("Cd_TipoKardex") IsNot DBNull.Value Then

                        .CdTipoKardex = CInt(oDataReader("Cd_TipoKardex"))

                    Else

                        .CdTipoKardex = 0

                    End If

                    If oDataReader("Cd_TipoMovimentoKardex") IsNot DBNull.Value Then

                        .CdTipoMovimentoKardex = CInt(oDataReader("Cd_TipoMovimentoKardex"))

                    Else

                        .CdTipoMovimentoKardex = 0

                    End If

                    If oDataReader("Dt_Movimento") IsNot DBNull.Value Then

                        .DtMovimento = CDate(oDataReader("Dt_Movimento"))

                    Else

                        ' Assigning Nothing gives the property its type's default value and not a
                        ' null date.
                        .DtMovimento = Nothing

                    End If

                    If oDataReader("Ic_Sincronizado") IsNot DBNull.Value Then

                        .IcSincronizado = CBool(oDataReader("Ic_Sincronizado"))

                    Else

                        .IcSincronizado = False

                    End If

                    If oDataReader("Qt_Unidade") IsNot DBNull.Value Then

                        .QtUnidade = CDec(oDataReader("Qt_Unidade"))

                    Else

                        .QtUnidade = 0

                    End If

                    If oDataReader("Vl_Unitario") IsNot DBNull.Value Then

                        .VlUnitario = CDec(oDataReader("Vl_Unitario"))

                    Else

                        .VlUnitario = 0

                    End If

                    If oDataReader("Nm_Produto") IsNot DBNull.Value Then

                        .NmProduto = CStr(oDataReader("Nm_Produto"))

                    Else

                        .NmProduto = String.Empty

                    End If

                    If oDataReader("No_CheckSum") IsNot DBNull.Value Then

                        .NoCheckSum = CInt(oDataReader("No_CheckSum"))

                    Else

                        .NoCheckSum = 0

                    End If

                End With

                oListaKardexBO.Add(oKardexBO)

            End While

        Catch e As Exception

            ' The exception still reaches the caller, and the Finally block runs first.
            Throw e

        Finally

            ' Runs on success and on failure: the connection is always closed, and the reader only
            ' when the DAL call returned one.
            BDados.FecharConexao()

            If Not oDataReader Is Nothing Then

                oDataReader.Close()

            End If

        End Try

        Return oListaKardexBO

    End Function

    ''' <summary>
    ''' Looks up a single row by kardex code and/or user company and returns Nothing when none is
    ''' found.
    ''' </summary>
    Public Function Obter(ByRef CdKardex As Integer, ByRef CdPessoaUsuaria As Integer) As KardexBO

        ' Rejects only the case where both codes are 0; for example CdKardex = 5 with
        ' CdPessoaUsuaria = 0 passes and goes to the DAL. And evaluates both sides, which does no
        ' harm here.
        If CdKardex = 0 And CdPessoaUsuaria = 0 Then

            Throw New Exception("Erro na consulta da Kardex, não foi informado o código para pesquisa")

        End If

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oKardexBO As KardexBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The codes are sent ByVal to the DAL even though this method takes them ByRef, so the
            ' caller's variables are not changed here.
            oDataReader = ioKardexDAL._obter(BDados, CdKardex, CdPessoaUsuaria)

            ' Only the first row is read; any further rows the DAL returns are ignored.
            If oDataReader.Read Then

                ' The row is mapped into a separate object and assigned to the result only after
                ' every field is set, so the result is either fully mapped or Nothing.
                Dim oKardexBO_aux As New KardexBO(BDados)

                With oKardexBO_aux

                    If oDataReader("Cd_Almoxarifado") IsNot DBNull.Value Then

                        .CdAlmoxarifado = CInt(oDataReader("Cd_Almoxarifado"))

                    Else

                        .CdAlmoxarifado = 0

                    End If

                    If oDataReader("Cd_Kardex") IsNot DBNull.Value Then

                        .CdKardex = CInt(oDataReader("Cd_Kardex"))

                    Else

                        .CdKardex = 0

                    End If

                    If oDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then

                        .CdPessoaUsuaria = CInt(oDataReader("Cd_PessoaUsuaria"))

                    Else

                        .CdPessoaUsuaria = 0

                    End If

                    If oDataReader("Cd_Produto") IsNot DBNull.Value Then

                        .CdProduto = CInt(oDataReader("Cd_Produto"))

                    Else

                        .CdProduto = 0

                    End If

                    If oDataReader("Cd_SisTubulacao") IsNot DBNull.Value Then

                        .CdSisTubulacao = CByte(oDataReader("Cd_SisTubulacao"))

                    Else

                        .CdSisTubulacao = 0

                    End If

                    If oDataReader("Cd_TipoKardex") IsNot DBNull.Value Then

                        .CdTipoKardex = CInt(oDataReader("Cd_TipoKardex"))

                    Else

                        .CdTipoKardex = 0

                    End If

                    If oDataReader("Cd_TipoMovimentoKardex") IsNot DBNull.Value Then

                        .CdTipoMovimentoKardex = CInt(oDataReader("Cd_TipoMovimentoKardex"))

                    Else

                        .CdTipoMovimentoKardex = 0

                    End If

                    If oDataReader("Dt_Movimento") IsNot DBNull.Value Then

                        .DtMovimento = CDate(oDataReader("Dt_Movimento"))

                    Else

                        .DtMovimento = Nothing

                    End If

                    If oDataReader("Ic_Sincronizado") IsNot DBNull.Value Then

                        .IcSincronizado = CBool(oDataReader("Ic_Sincronizado"))

                    Else

                        .IcSincronizado = False

                    End If

                    If oDataReader("Qt_Unidade") IsNot DBNull.Value Then

                        .QtUnidade = CDec(oDataReader("Qt_Unidade"))

                    Else

                        .QtUnidade = 0

                    End If

                    If oDataReader("Vl_Unitario") IsNot DBNull.Value Then

                        .VlUnitario = CDec(oDataReader("Vl_Unitario"))

                    Else

                        .VlUnitario = 0

                    End If

                    If oDataReader("Nm_Produto") IsNot DBNull.Value Then

                        .NmProduto = CStr(oDataReader("Nm_Produto"))

                    Else

                        .NmProduto = String.Empty

                    End If

                    If oDataReader("No_CheckSum") IsNot DBNull.Value Then

                        .NoCheckSum = CInt(oDataReader("No_CheckSum"))

                    Else

                        .NoCheckSum = 0

                    End If

                End With

                oKardexBO = oKardexBO_aux

            End If

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

            If Not oDataReader Is Nothing Then

                oDataReader.Close()

            End If

        End Try

        ' Nothing when the reader had no row.
        Return oKardexBO

    End Function

    ''' <summary>
    ''' Same filters and mapping as Consultar, but it never opens or closes BDados, so the caller
    ''' must have the shared connection open, as the Friend constructor allows.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdKardex As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdSisTubulacao As Byte = 0, Optional ByVal CdTipoKardex As Integer = 0, Optional ByVal CdTipoMovimentoKardex As Integer = 0) As List(Of KardexBO)

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oListaKardexBO As New List(Of KardexBO)

        Try


            ' The permission check still runs, and it uses the caller's open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDataReader = ioKardexDAL._consultar(BDados, CdKardex, CdPessoaUsuaria, CdProduto, CdSisTubulacao, CdTipoKardex, CdTipoMovimentoKardex)

            While oDataReader.Read

                Dim oKardexBO As New KardexBO(BDados)

                With oKardexBO

                    If oDataReader("Cd_Almoxarifado") IsNot DBNull.Value Then

                        .CdAlmoxarifado = CInt(oDataReader("Cd_Almoxarifado"))

                    Else

                        .CdAlmoxarifado = 0

                    End If

                    If oDataReader("Cd_Kardex") IsNot DBNull.Value Then

                        .CdKardex = CInt(oDataReader("Cd_Kardex"))

                    Else

                        .CdKardex = 0

                    End If


                    If oDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then

                        .CdPessoaUsuaria = CInt(oDataReader("Cd_PessoaUsuaria"))

                    Else

                        .CdPessoaUsuaria = 0

                    End If

                    If oDataReader("Cd_Produto") IsNot DBNull.Value Then

                        .CdProduto = CInt(oDataReader("Cd_Produto"))

                    Else

                        .CdProduto = 0

                    End If

                    If oDataReader("Cd_SisTubulacao") IsNot DBNull.Value Then

                        .CdSisTubulacao = CByte(oDataReader("Cd_SisTubulacao"))

                    Else

                        .CdSisTubulacao = 0

                    End If

                    If oDataReader("Cd_TipoKardex") IsNot DBNull.Value Then

                        .CdTipoKardex = CInt(oDataReader("Cd_TipoKardex"))

                    Else

                        .CdTipoKardex = 0

                    End If

                    If oDataReader("Cd_TipoMovimentoKardex") IsNot DBNull.Value Then

                        .CdTipoMovimentoKardex = CInt(oDataReader("Cd_TipoMovimentoKardex"))

                    Else

                        .CdTipoMovimentoKardex = 0

                    End If

                    If oDataReader("Dt_Movimento") IsNot DBNull.Value Then

                        .DtMovimento = CDate(oDataReader("Dt_Movimento"))

                    Else

                        .DtMovimento = Nothing

                    End If

                    If oDataReader("Ic_Sincronizado") IsNot DBNull.Value Then

                        .IcSincronizado = CBool(oDataReader("Ic_Sincronizado"))

                    Else

                        .IcSincronizado = False

                    End If

                    If oDataReader("Qt_Unidade") IsNot DBNull.Value Then

                        .QtUnidade = CDec(oDataReader("Qt_Unidade"))

                    Else

                        .QtUnidade = 0

                    End If

                    If oDataReader("Vl_Unitario") IsNot DBNull.Value Then

                        .VlUnitario = CDec(oDataReader("Vl_Unitario"))

                    Else

                        .VlUnitario = 0

                    End If

                    If oDataReader("Nm_Produto") IsNot DBNull.Value Then

                        .NmProduto = CStr(oDataReader("Nm_Produto"))

                    Else

                        .NmProduto = String.Empty

                    End If

                    If oDataReader("No_CheckSum") IsNot DBNull.Value Then

                        .NoCheckSum = CInt(oDataReader("No_CheckSum"))

                    Else

                        .NoCheckSum = 0

                    End If

                End With

                oListaKardexBO.Add(oKardexBO)

            End While

        Catch e As Exception

            Throw e

        Finally

            ' Only the reader is closed; the connection stays open for the caller, which owns it.
            If Not oDataReader Is Nothing Then

                oDataReader.Close()

            End If

        End Try

        Return oListaKardexBO

    End Function

    ''' <summary>
    ''' Same as Obter, with the same rule that both codes cannot be 0, but it runs over the caller's
    ''' already open connection.
    ''' </summary>
    Friend Function _obter(ByRef CdKardex As Integer, ByRef CdPessoaUsuaria As Integer) As KardexBO

        If CdKardex = 0 And CdPessoaUsuaria = 0 Then

            Throw New Exception("Erro na consulta da Kardex, não foi informado o código para pesquisa")

        End If

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL
        Dim oDataReader As DbDataReader
        Dim oKardexBO As KardexBO = Nothing

        Try


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Any row is read from the reader obtained here, and the caller's connection remains
            ' open after this method returns.
            oDataReader = ioKardexDAL._obter(BDados, CdKardex, CdPessoaUsuaria)

            If oDataReader.Read Then

                Dim oKardexBO_aux As New KardexBO(BDados)

                With oKardexBO_aux

                    If oDataReader("Cd_Almoxarifado") IsNot DBNull.Value Then

                        .CdAlmoxarifado = CInt(oDataReader("Cd_Almoxarifado"))

                    Else

                        .CdAlmoxarifado = 0

                    End If

                    If oDataReader("Cd_Kardex") IsNot DBNull.Value Then

                        .CdKardex = CInt(oDataReader("Cd_Kardex"))

                    Else

                        .CdKardex = 0

                    End If


                    If oDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then

                        .CdPessoaUsuaria = CInt(oDataReader("Cd_PessoaUsuaria"))

                    Else

                        .CdPessoaUsuaria = 0

                    End If

                    If oDataReader("Cd_Produto") IsNot DBNull.Value Then

                        .CdProduto = CInt(oDataReader("Cd_Produto"))

                    Else

                        .CdProduto = 0

                    End If

                    If oDataReader("Cd_SisTubulacao") IsNot DBNull.Value Then

                        .CdSisTubulacao = CByte(oDataReader("Cd_SisTubulacao"))

                    Else

                        .CdSisTubulacao = 0

                    End If

                    If oDataReader("Cd_TipoKardex") IsNot DBNull.Value Then

                        .CdTipoKardex = CInt(oDataReader("Cd_TipoKardex"))

                    Else

                        .CdTipoKardex = 0

                    End If

                    If oDataReader("Cd_TipoMovimentoKardex") IsNot DBNull.Value Then

                        .CdTipoMovimentoKardex = CInt(oDataReader("Cd_TipoMovimentoKardex"))

                    Else

                        .CdTipoMovimentoKardex = 0

                    End If

                    If oDataReader("Dt_Movimento") IsNot DBNull.Value Then

                        .DtMovimento = CDate(oDataReader("Dt_Movimento"))

                    Else

                        .DtMovimento = Nothing

                    End If

                    If oDataReader("Ic_Sincronizado") IsNot DBNull.Value Then

                        .IcSincronizado = CBool(oDataReader("Ic_Sincronizado"))

                    Else

                        .IcSincronizado = False

                    End If

                    If oDataReader("Qt_Unidade") IsNot DBNull.Value Then

                        .QtUnidade = CDec(oDataReader("Qt_Unidade"))

                    Else

                        .QtUnidade = 0

                    End If

                    If oDataReader("Vl_Unitario") IsNot DBNull.Value Then

                        .VlUnitario = CDec(oDataReader("Vl_Unitario"))

                    Else

                        .VlUnitario = 0

                    End If

                    If oDataReader("Nm_Produto") IsNot DBNull.Value Then

                        .NmProduto = CStr(oDataReader("Nm_Produto"))

                    Else

                        .NmProduto = String.Empty

                    End If

                    If oDataReader("No_CheckSum") IsNot DBNull.Value Then

                        .NoCheckSum = CInt(oDataReader("No_CheckSum"))

                    Else

                        .NoCheckSum = 0

                    End If

                End With

                oKardexBO = oKardexBO_aux

            End If

        Catch ex As Exception

            Throw ex

        Finally

            If Not oDataReader Is Nothing Then

                oDataReader.Close()

            End If

        End Try

        Return oKardexBO

    End Function

    ''' <summary>
    ''' Saves every changed item of the list in one new transaction, so either all of them are
    ''' written or none are.
    ''' </summary>
    Public Sub Salvar(ByRef KardexBO As List(Of KardexBO))

        Try

            ' The connection is opened here only for the permission check.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed before entering the scope so that the connection reopened inside it is opened
            ' under the new transaction, which ADO.NET providers enlist in automatically.
            BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even when the caller already has an
            ' ambient one; if Complete is not reached, disposing the scope rolls back every item
            ' saved in the loop.
            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each oKardexBO_aux As KardexBO In KardexBO

                    ' Only items whose FoiAtualizado flag is True are written; for example, in a
                    ' list of three where one item changed, _salvar runs once.
                    If oKardexBO_aux.FoiAtualizado Then

                        ' DefinirBDados must come before _salvar so that the item writes through
                        ' the connection opened inside the scope and not through any earlier
                        ' BancoDeDados.
                        oKardexBO_aux.DefinirBDados(BDados)
                        oKardexBO_aux._salvar()

                    End If

                Next

                ' Complete only marks the transaction for commit; the commit itself happens when
                ' End Using disposes the scope.
                oTrans.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            ' Closes the connection again after the scope has ended, including after a rollback.
            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Same transactional sequence as the list overload, but the item is saved whether or not
    ''' FoiAtualizado is set.
    ''' </summary>
    Public Sub Salvar(ByRef KardexBO As KardexBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                KardexBO.DefinirBDados(BDados)
                KardexBO._salvar()
                oTrans.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the Alterar permission, not Incluir. The new KardexBO is bound to BDados, whose
    ''' connection the Finally block closes before the caller gets the object.
    ''' </summary>
    Public Function Novo() As KardexBO

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Finally still runs after this Return, closing the connection.
            Return New KardexBO(BDados)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Inserts without a TransactionScope, so the insert runs over the plain connection and the
    ''' caller gets back the Integer that _incluir returns.
    ''' </summary>
    Public Function Incluir(ByRef Kardex As KardexBO) As Integer

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            Kardex.DefinirBDados(BDados)
            Return Kardex._incluir()

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Updates without a TransactionScope, unlike Salvar, so the write is not grouped with any
    ''' other write made here.
    ''' </summary>
    Public Sub Alterar(ByRef Kardex As KardexBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Kardex.DefinirBDados(BDados)
            Kardex._alterar()

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item of the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction, so a failure on any item rolls back all the deletions before it.
    ''' </summary>
    Public Sub Excluir(ByRef KardexBO As List(Of KardexBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' As in Salvar, the connection is reopened inside the scope so the deletions are part
            ' of the transaction.
            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each oKardexBO_aux As KardexBO In KardexBO

                    oKardexBO_aux.DefinirBDados(BDados)
                    oKardexBO_aux._excluir()

                Next

                oTrans.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-item delete with the same close, scope and reopen sequence as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef KardexBO As KardexBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                KardexBO.DefinirBDados(BDados)
                KardexBO._excluir()

                oTrans.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Reports progress as (steps done, total steps): AtualizaEstoqueKardex raises it with totals
    ''' of 3 and CorrigirErrosNoKardex with a total of 1. RaiseEvent calls the handlers
    ''' synchronously, so a slow handler delays the work.
    ''' </summary>
    Public Event AndamentoDoKardex(ByVal QtRegistroFeito As Integer, ByVal QtRegistroTotal As Integer)

    Private Function _empresaUsuariaBP() As EmpresaUsuariaBP
        Return New EmpresaUsuariaBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Each helper BP gets this instance's BDados and user, so its reads and _alterar calls run
    ''' over the connection the calling method opened.
    ''' </summary>
    Private Function _itemNotaSaidaBP() As ItemNotaSaidaBP
        Return New ItemNotaSaidaBP(BDados, usuarioVO)
    End Function

    Private Function _itemNotaEntradaBP() As ItemNotaEntradaBP
        Return New ItemNotaEntradaBP(BDados, usuarioVO)
    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Callers open BDados before calling this, since the user lookup receives BDados.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim AcessoPermitido As Boolean = False
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Returns True for each of the five listed operation names and throws for any other, so a
        ' misspelled name passed by a caller surfaces as a permission error.
        Select Case dsMetodo

            Case "Consultar"

                AcessoPermitido = True

            Case "Incluir"

                AcessoPermitido = True

            Case "Alterar"

                AcessoPermitido = True

            Case "Excluir"

                AcessoPermitido = True

            Case "Imprimir"

                AcessoPermitido = True

            Case Else

                ' The message joins the operation name with the support hint, for example "...
                ' modulo  : Gravar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return AcessoPermitido

    End Function

    ''' <summary>
    ''' Runs the full rebuild in order: output note items, then input note items, then the
    ''' three-step stock update. Each step opens and closes its own connection, and any exception
    ''' stops the chain.
    ''' </summary>
    Public Function VerificarTodosProdutosVendidosEAtualizarEstoque(ByVal CdPessoaUsuaria As Integer, ByVal DtInicialDeAtualizacao As Date) As Boolean

        ' The Boolean results of the two checks are not tested here; they return True or throw.
        VerificarItemNotaSaidaSemKardex(CdPessoaUsuaria, DtInicialDeAtualizacao)
        VerificarItemNotaEntradaSemKardex(CdPessoaUsuaria, DtInicialDeAtualizacao)

        ' AtualizaEstoqueKardex returns False only if one of its steps returns False without
        ' throwing; this turns that case into an exception.
        If Not AtualizaEstoqueKardex(CdPessoaUsuaria, DtInicialDeAtualizacao) Then
            Throw New Exception("Erro na atualização do estoque")
        End If

        Return True

    End Function

    ''' <summary>
    ''' Runs the DAL kardex correction first, then re-saves each output note item the item BP
    ''' reports as having no kardex. There is no permission check and no TransactionScope.
    ''' </summary>
    Public Function VerificarItemNotaSaidaSemKardex(ByVal CdPessoaUsuaria As Integer, ByVal DtInicialDeAtualizacao As Date) As Boolean

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL
        Dim oListaItemNotaSaidaBO As New List(Of ItemNotaSaidaBO)

        Try

            BDados.AbrirConexao()
            ' Runs before the item list is fetched, so the list reflects the kardex after
            ' correction.
            ioKardexDAL._corrigirErrosNoKardex(BDados, CdPessoaUsuaria, DtInicialDeAtualizacao)

            oListaItemNotaSaidaBO = _itemNotaSaidaBP()._itemNotaSaidaSemKardex(CdPessoaUsuaria, DtInicialDeAtualizacao)

            For Each oItemNotaSaidaBO In oListaItemNotaSaidaBO

                ' Each item is re-saved through its own _alterar over the shared connection; an
                ' exception stops the loop, and items already altered stay altered.
                oItemNotaSaidaBO._alterar()

            Next

            Return True

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try


    End Function

    ''' <summary>
    ''' Mirror of VerificarItemNotaSaidaSemKardex for input notes, and it runs the same DAL
    ''' correction again before fetching its own list.
    ''' </summary>
    Public Function VerificarItemNotaEntradaSemKardex(ByVal CdPessoaUsuaria As Integer, ByVal DtInicialDeAtualizacao As Date) As Boolean

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL
        Dim oListaItemNotaEntradaBO As New List(Of ItemNotaEntradaBO)

        Try

            BDados.AbrirConexao()
            ioKardexDAL._corrigirErrosNoKardex(BDados, CdPessoaUsuaria, DtInicialDeAtualizacao)

            oListaItemNotaEntradaBO = _itemNotaEntradaBP().ItemNotaEntradaSemKardex(CdPessoaUsuaria, DtInicialDeAtualizacao)

            For Each oItemNotaEntradaBO In oListaItemNotaEntradaBO

                oItemNotaEntradaBO._alterar()

            Next

            Return True

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Runs three maintenance steps over one open connection and returns True only when all three
    ''' report success.
    ''' </summary>
    Public Function AtualizaEstoqueKardex(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) As Boolean

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL
        Dim QtRegistrosFeitos As Integer = 0
        ' One count per step below; a handler therefore sees 0/3, 1/3, 2/3 and 3/3 on a full run.
        Dim QtRegistrosTotal As Integer = 3

        Try

            BDados.AbrirConexao()

            RaiseEvent AndamentoDoKardex(QtRegistrosFeitos, QtRegistrosTotal)
            ' Each step runs only if the previous one returned True. The three Friend methods
            ' return True or throw, so in practice either all three run or an exception ends the
            ' method; a False would fall through to the default return value, False.
            If _excluirKardexSemVenda(CdPessoaUsuaria, DtInicial) Then

                QtRegistrosFeitos += 1
                RaiseEvent AndamentoDoKardex(QtRegistrosFeitos, QtRegistrosTotal)
                If _corrigirErroNoKardex(CdPessoaUsuaria, DtInicial) Then

                    QtRegistrosFeitos += 1
                    RaiseEvent AndamentoDoKardex(QtRegistrosFeitos, QtRegistrosTotal)

                    If _atualizaEstoqueKardex(CdPessoaUsuaria, DtInicial) Then

                        QtRegistrosFeitos += 1
                        RaiseEvent AndamentoDoKardex(QtRegistrosFeitos, QtRegistrosTotal)
                        Return True

                    End If

                End If

            End If

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Runs the seven-step correction sequence of _corrigirErroNoKardex over a fresh connection,
    ''' with no permission check.
    ''' </summary>
    Public Function CorrigirErroNoKardex(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) As Boolean

        Try

            BDados.AbrirConexao()
            Return _corrigirErroNoKardex(CdPessoaUsuaria, DtInicial)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Deletes kardex rows with no sale through the DAL over a fresh connection and always returns
    ''' True unless the DAL throws.
    ''' </summary>
    Public Function ExcluirKardexSemVenda(ByVal CdPessoaUsuaria As Integer, ByVal DtUltimoFechamento As Date) As Boolean

        Try

            BDados.AbrirConexao()
            Return _excluirKardexSemVenda(CdPessoaUsuaria, DtUltimoFechamento)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Returns an empty string when the stock check finds nothing, or else a message that describes
    ''' the first product with a difference.
    ''' </summary>
    Public Function ConferirCalculoEstoque(ByVal CdPessoaUsuaria As Integer, ByVal DtInicialDeAtualizacao As Date) As String

        Try

            BDados.AbrirConexao()
            Return _conferirCalculoEstoque(CdPessoaUsuaria, DtInicialDeAtualizacao)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Builds summary rows whose numeric values arrive already formatted as strings, so callers
    ''' cannot do arithmetic on them.
    ''' </summary>
    Public Function ConsultarMargemContribuicaoSintetica(ByVal CdPessoaUsuaria As Integer, ByVal DsSerieHD As String, ByVal DtInicial As Date, ByVal DtFinal As Date) As List(Of BriviLio.Valor.Comum.MargemContribuicaoVO)

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oListaMargemContribuicaoVO As New List(Of BriviLio.Valor.Comum.MargemContribuicaoVO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDataReader = ioKardexDAL._consultarMargemContribuicaoSintetica(BDados, CdPessoaUsuaria, DsSerieHD, DtInicial, DtFinal)

            While oDataReader.Read

                Dim oMargemContribuicaoVO As New BriviLio.Valor.Comum.MargemContribuicaoVO

                With oMargemContribuicaoVO

                    If oDataReader("Cd_Produto") IsNot DBNull.Value Then

                        .CdProduto = CInt(oDataReader("Cd_Produto"))

                    Else

                        .CdProduto = 0

                    End If

                    If oDataReader("Nm_Produto") IsNot DBNull.Value Then

                        .NmProduto = CStr(oDataReader("Nm_Produto"))

                    Else

                        .NmProduto = String.Empty

                    End If

                    If oDataReader("Nm_GrupoProduto") IsNot DBNull.Value Then

                        .NmGrupoProduto = CStr(oDataReader("Nm_GrupoProduto"))

                    Else

                        .NmGrupoProduto = String.Empty

                    End If

                    If oDataReader("Vl_Soma") IsNot DBNull.Value Then

                        ' Format uses the current culture's separators; for example 1234.5 becomes
                        ' "1,234.50" under an en-US culture. A null column gives String.Empty and
                        ' not "0.00".
                        .VlSoma = Format(oDataReader("Vl_Soma"), "###,###,##0.00")

                    Else

                        .VlSoma = String.Empty

                    End If

                    If oDataReader("Qt_Unidade") IsNot DBNull.Value Then

                        .QtUnidade = Format(oDataReader("Qt_Unidade"), "###,###,##0.00")

                    Else

                        .QtUnidade = String.Empty

                    End If

                    If oDataReader("Vl_TotalMargemContribuicao") IsNot DBNull.Value Then

                        .VlTotalMargemContribuicao = Format(oDataReader("Vl_TotalMargemContribuicao"), "###,###,##0.00")

                    Else

                        .VlTotalMargemContribuicao = String.Empty

                    End If

                End With

                oListaMargemContribuicaoVO.Add(oMargemContribuicaoVO)

            End While

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

            If Not oDataReader Is Nothing Then

                oDataReader.Close()

            End If

        End Try

        Return oListaMargemContribuicaoVO

    End Function

    ''' <summary>
    ''' Detail rows for one product; averages, unit margins and rates keep four decimals, while sale
    ''' and cost totals keep two.
    ''' </summary>
    Public Function ConsultarMargemContribuicaoAnalitica(ByVal DsSerieHD As String, ByVal CdProduto As Integer) As List(Of BriviLio.Valor.Comum.MargemContribuicaoVO)

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oListaMargemContribuicaoVO As New List(Of BriviLio.Valor.Comum.MargemContribuicaoVO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDataReader = ioKardexDAL._consultarMargemContribuicaoAnalitica(BDados, DsSerieHD, CdProduto)

            While oDataReader.Read

                Dim oMargemContribuicaoVO As New BriviLio.Valor.Comum.MargemContribuicaoVO

                With oMargemContribuicaoVO

                    If oDataReader("Nm_Produto") IsNot DBNull.Value Then

                        .NmProduto = CStr(oDataReader("Nm_Produto"))

                    Else

                        .NmProduto = String.Empty

                    End If

                    If oDataReader("Qt_Unidade") IsNot DBNull.Value Then

                        .QtUnidade = Format(oDataReader("Qt_Unidade"), "###,###,##0.00")

                    Else

                        .QtUnidade = String.Empty

                    End If

                    If oDataReader("Vl_VendaMedio") IsNot DBNull.Value Then

                        ' For example 2.5 becomes "2.5000" and 12345.678 becomes "12,345.6780"
                        ' under an en-US culture.
                        .VlVendaMedio = Format(oDataReader("Vl_VendaMedio"), "###,###,##0.0000")

                    Else

                        .VlVendaMedio = String.Empty

                    End If

                    If oDataReader("Vl_CustoMedio") IsNot DBNull.Value Then

                        .VlCustoMedio = Format(oDataReader("Vl_CustoMedio"), "###,###,##0.0000")

                    Else

                        .VlCustoMedio = String.Empty

                    End If

                    If oDataReader("Vl_MargemContribuicaoUnitaria") IsNot DBNull.Value Then

                        .VlMargemContribuicaoUnitaria = Format(oDataReader("Vl_MargemContribuicaoUnitaria"), "###,###,##0.0000")

                    Else

                        .VlMargemContribuicaoUnitaria = String.Empty

                    End If

                    If oDataReader("Vl_TotalMargemContribuicao") IsNot DBNull.Value Then

                        .VlTotalMargemContribuicao = Format(oDataReader("Vl_TotalMargemContribuicao"), "###,###,##0.0000")

                    Else

                        .VlTotalMargemContribuicao = String.Empty

                    End If

                    If oDataReader("Vl_TotalVenda") IsNot DBNull.Value Then

                        .VlTotalVenda = Format(oDataReader("Vl_TotalVenda"), "###,###,##0.00")

                    Else

                        .VlTotalVenda = String.Empty

                    End If

                    If oDataReader("Vl_TotalCusto") IsNot DBNull.Value Then

                        .VlTotalCusto = Format(oDataReader("Vl_TotalCusto"), "###,###,##0.00")

                    Else

                        .VlTotalCusto = String.Empty

                    End If

                    If oDataReader("Tx_MargemCompra") IsNot DBNull.Value Then

                        .TxMargemCompra = Format(oDataReader("Tx_MargemCompra"), "###,###,##0.0000")

                    Else

                        .TxMargemCompra = String.Empty

                    End If

                    If oDataReader("Tx_MargemVenda") IsNot DBNull.Value Then

                        .TxMargemVenda = Format(oDataReader("Tx_MargemVenda"), "###,###,##0.0000")

                    Else

                        .TxMargemVenda = String.Empty

                    End If

                End With

                oListaMargemContribuicaoVO.Add(oMargemContribuicaoVO)

            End While

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

            If Not oDataReader Is Nothing Then

                oDataReader.Close()

            End If

        End Try

        Return oListaMargemContribuicaoVO

    End Function

    ''' <summary>
    ''' Runs the single DAL routine _corrigirErrosNoKardex and not the seven-step sequence of
    ''' CorrigirErroNoKardex; the progress event reports 0/1 before it and 1/1 after it.
    ''' </summary>
    Public Sub CorrigirErrosNoKardex(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date)

        Dim QtRegistrosFeitos As Integer = 0
        Dim QtRegistrosTotal As Integer = 1

        Try

            BDados.AbrirConexao()
            RaiseEvent AndamentoDoKardex(QtRegistrosFeitos, QtRegistrosTotal)

            _corrigirErrosNoKardex(CdPessoaUsuaria, DtInicial)

            QtRegistrosFeitos += 1
            RaiseEvent AndamentoDoKardex(QtRegistrosFeitos, QtRegistrosTotal)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Returns the DAL's Integer result unchanged over a fresh connection, with no permission
    ''' check.
    ''' </summary>
    Public Function VericarSeExisteKardexParaProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer) As Integer

        Try

            BDados.AbrirConexao()

            Return _vericarSeExisteKardexParaProduto(CdPessoaUsuaria, CdProduto)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Loads the loss and surplus rows for the date and deletes them one by one; it returns True or
    ''' throws.
    ''' </summary>
    Public Function ExcluirPerdasESobrasDoKardex(ByVal CdPessoaUsuaria As Integer, ByVal DtEmissao As Date) As Boolean

        Dim ioListaKardexBO As New List(Of KardexBO)

        Try

            BDados.AbrirConexao()

            ioListaKardexBO = _perdasESobrasDoKardex(CdPessoaUsuaria, DtEmissao)

            For Each ioKardexBO In ioListaKardexBO

                ' Each KardexBO was built with BDados, so no DefinirBDados is needed. There is no
                ' TransactionScope, so an exception stops the loop and the deletions already made
                ' are not undone here.
                ioKardexBO._excluir()

            Next

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Opens a connection only to run the Friend routine, with no permission check.
    ''' </summary>
    Public Sub ExcluirKardexDasDiferencasDoLmc(ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date)

        Try

            BDados.AbrirConexao()

            Call _excluirKardexDasDiferencasDoLmc(CdPessoaUsuaria, DtLmc)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Returns the DAL's Decimal for the product and date over a fresh connection.
    ''' </summary>
    Public Function ComprasNoKardex(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal Lmc As Date) As Decimal

        Dim ioListaKardexBO As New List(Of KardexBO)

        Try

            BDados.AbrirConexao()

            Return _comprasNoKardex(CdPessoaUsuaria, CdProduto, Lmc)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

#End Region

#Region "Métodos Amigos"

    ''' <summary>
    ''' Serve para atualizar o estoque de todos os produtos
    ''' </summary>    
    Friend Function _atualizaEstoqueKardex(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) As Boolean

        ' Uses the caller's open connection; the DAL result is treated as a status code.
        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL

        ' Zero means success and any other value throws, so this method returns True or raises an
        ' exception.
        If ioKardexDAL._atualizaEstoqueKardex(BDados, CdPessoaUsuaria, DtInicial) <> 0 Then
            Throw New Exception("Erro ao execultar a Proc. Estoque_AtualizarEstoque ")
        End If

        Return True

    End Function

    ''' <summary>
    ''' Reads only the first row the DAL returns; the result is the empty string when there are no
    ''' rows.
    ''' </summary>
    Friend Function _conferirCalculoEstoque(ByVal CdPessoaUsuaria As Integer, ByVal DtInicialDeAtualizacao As Date) As String

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL
        Dim oDataReaderKardex As DbDataReader = Nothing

        Dim strMsgErro As String = String.Empty

        Try

            oDataReaderKardex = ioKardexDAL._conferirCalculoEstoque(BDados, CdPessoaUsuaria, DtInicialDeAtualizacao)

            If oDataReaderKardex.Read = True Then

                ' The difference is initial stock + entries - (exits + final stock); for example
                ' 100 + 50 - (30 + 115) gives 5, shown as "5.0". The start date shown is one month
                ' before DtInicialDeAtualizacao, formatted dd/MM/yy.
                strMsgErro = "Erro na conferencia do cálculo do estoque do produto:" & oDataReaderKardex("Nm_Produto") & ",encontrado diferença de:" & Format(oDataReaderKardex("Qt_EstoqueInicial") + oDataReaderKardex("Qt_Entradas") - (oDataReaderKardex("Qt_Saidas") + oDataReaderKardex("Qt_EstoqueFinal")), "###,###,##0.0") & " " & "(Data Inicio conferencia: " & Format(DateAdd("m", -1, DtInicialDeAtualizacao), "dd/MM/yy") & ", " & "estoque inicial: " & Format(oDataReaderKardex("Qt_EstoqueInicial"), "###,###.###") & ", " & "entradas: " & Format(oDataReaderKardex("Qt_Entradas"), "###,###.###") & ", " & "saídas: " & Format(oDataReaderKardex("Qt_Saidas"), "###,###.###") & ", " & "estoque final: " & Format(oDataReaderKardex("Qt_EstoqueFinal"), "###,###.###") & ")"

            End If

        Finally

            ' There is no Catch, so exceptions pass straight to the caller, and the reader is
            ' closed either way.
            If Not oDataReaderKardex Is Nothing Then

                oDataReaderKardex.Close()

            End If

        End Try

        Return strMsgErro

    End Function

    ''' <summary>
    '''  Nesse método estão todas as rotinas que fazem correções dos itens já lançados no Kardex
    '''  para que o estoque possa ser recalculado com os procedimentos do estoque
    ''' </summary>    
    Friend Sub _corrigirErrosNoKardex(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date)

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL

        ' A single DAL call over the caller's open connection; the public wrapper and both
        ' Verificar methods depend on it.
        ioKardexDAL._corrigirErrosNoKardex(BDados, CdPessoaUsuaria, DtInicial)

    End Sub

    ''' <summary>
    '''  Nesse método estão todas as rotinas que fazem correções dos itens já lançados no Kardex
    '''  para que o estoque possa ser recalculado com os procedimentos do estoque
    ''' </summary>    
    Friend Function _excluirKardexSemVenda(ByVal CdPessoaUsuaria As Integer, ByVal DtUltimoFechamento As Date) As Boolean

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL

        ' The DAL result is not inspected, so this returns True unless the call throws.
        ioKardexDAL._excluirKardexSemVenda(BDados, CdPessoaUsuaria, DtUltimoFechamento)

        Return True

    End Function

    ''' <summary>
    '''  Nesse método estão todas as rotinas que fazem correções dos itens já lançados no Kardex
    '''  para que o estoque possa ser recalculado com os procedimentos do estoque
    ''' </summary>    
    Friend Function _corrigirErroNoKardex(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) As Boolean

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL

        ' The seven DAL routines always run in this order over the caller's connection with no
        ' TransactionScope; if one throws, the ones before it are not undone here and the ones
        ' after it do not run.
        ioKardexDAL._tirarHoraNoLancamentoDoKardex(BDados, CdPessoaUsuaria, DtInicial)
        ioKardexDAL._excluirAbastecimentoRemanscentePendente(BDados, CdPessoaUsuaria, DtInicial)
        ioKardexDAL._excluirKardexDeLancamentoDuplicidadeNoKardex(BDados, CdPessoaUsuaria, DtInicial)
        ioKardexDAL._excluirRelacaoComKardexDeItemExcluido(BDados, CdPessoaUsuaria, DtInicial)
        ioKardexDAL._excluirKardexDeAbastecimentoSemAbastecimentoRelacionado(BDados, CdPessoaUsuaria, DtInicial)
        ' This step takes no date, so it covers every date for the user company, unlike the other
        ' six.
        ioKardexDAL._excluirKardexDeTransferenciaSemItemTransferenciaEmbalagem(BDados, CdPessoaUsuaria)
        ioKardexDAL._corrigirDataDeMovimentoKardex(BDados, CdPessoaUsuaria, DtInicial)

        Return True

    End Function


    ''' <summary>
    ''' Passes the DAL's Integer through unchanged over the caller's connection.
    ''' </summary>
    Friend Function _vericarSeExisteKardexParaProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer) As Integer

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL

        Return ioKardexDAL._vericarSeExisteKardexParaProduto(BDados, CdPessoaUsuaria, CdProduto)

    End Function

    ''' <summary>
    ''' Runs over the caller's open connection, with no permission check.
    ''' </summary>
    Friend Sub _excluirKardexDasDiferencasDoLmc(ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date)

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL

        ioKardexDAL._excluirKardexDasDiferencasDoLmc(BDados, CdPessoaUsuaria, DtLmc)

    End Sub

    ''' <summary>
    ''' Returns the DAL's Decimal unchanged over the caller's connection.
    ''' </summary>
    Friend Function _comprasNoKardex(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal Lmc As Date) As Decimal

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL

        Return ioKardexDAL._comprasNoKardex(BDados, CdPessoaUsuaria, CdProduto, Lmc)

    End Function

    ''' <summary>
    ''' Same work as ExcluirPerdasESobrasDoKardex but over the caller's connection and without a
    ''' Try; it returns True or throws.
    ''' </summary>
    Friend Function _excluirPerdasESobrasDoKardex(ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date) As Boolean

        Dim ioListaKardexBO As New List(Of KardexBO)
        ioListaKardexBO = _perdasESobrasDoKardex(CdPessoaUsuaria, DtLmc)

        For Each ioKardexBO In ioListaKardexBO

            With ioKardexBO

                ._excluir()

            End With

        Next

        Return True

    End Function

    ''' <summary>
    ''' Maps the DAL's loss and surplus rows into KardexBO objects bound to BDados, over the
    ''' caller's open connection.
    ''' </summary>
    Friend Function _perdasESobrasDoKardex(ByVal CdPessoaUsuaria As Integer, ByVal DtEmissao As Date) As List(Of KardexBO)

        Dim ioKardexDAL As IKardexDAL = FabricaDeDados.FabricarKardexDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oListaKardexBO As New List(Of KardexBO)

        Try

            oDataReader = ioKardexDAL._perdasESobrasDoKardex(BDados, CdPessoaUsuaria, DtEmissao)

            While oDataReader.Read

                ' Each object keeps BDados, so _excluir can be called on it directly afterwards.
                Dim oKardexBO As New KardexBO(BDados)

                With oKardexBO

                    If oDataReader("Cd_Almoxarifado") IsNot DBNull.Value Then

                        .CdAlmoxarifado = CInt(oDataReader("Cd_Almoxarifado"))

                    Else

                        .CdAlmoxarifado = 0

                    End If

                    If oDataReader("Cd_Kardex") IsNot DBNull.Value Then

                        .CdKardex = CInt(oDataReader("Cd_Kardex"))

                    Else

                        .CdKardex = 0

                    End If

                    If oDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then

                        .CdPessoaUsuaria = CInt(oDataReader("Cd_PessoaUsuaria"))

                    Else

                        .CdPessoaUsuaria = 0

                    End If

                    If oDataReader("Cd_Produto") IsNot DBNull.Value Then

                        .CdProduto = CInt(oDataReader("Cd_Produto"))

                    Else

                        .CdProduto = 0

                    End If

                    If oDataReader("Cd_SisTubulacao") IsNot DBNull.Value Then

                        .CdSisTubulacao = CByte(oDataReader("Cd_SisTubulacao"))

                    Else

                        .CdSisTubulacao = 0

                    End If

                    If oDataReader("Cd_TipoKardex") IsNot DBNull.Value Then

                        .CdTipoKardex = CInt(oDataReader("Cd_TipoKardex"))

                    Else

                        .CdTipoKardex = 0

                    End If

                    If oDataReader("Cd_TipoMovimentoKardex") IsNot DBNull.Value Then

                        .CdTipoMovimentoKardex = CInt(oDataReader("Cd_TipoMovimentoKardex"))

                    Else

                        .CdTipoMovimentoKardex = 0

                    End If

                    If oDataReader("Dt_Movimento") IsNot DBNull.Value Then

                        .DtMovimento = CDate(oDataReader("Dt_Movimento"))

                    Else

                        .DtMovimento = Nothing

                    End If

                    If oDataReader("Ic_Sincronizado") IsNot DBNull.Value Then

                        .IcSincronizado = CBool(oDataReader("Ic_Sincronizado"))

                    Else

                        .IcSincronizado = False

                    End If

                    If oDataReader("Qt_Unidade") IsNot DBNull.Value Then

                        .QtUnidade = CDec(oDataReader("Qt_Unidade"))

                    Else

                        .QtUnidade = 0

                    End If

                    If oDataReader("Vl_Unitario") IsNot DBNull.Value Then

                        .VlUnitario = CDec(oDataReader("Vl_Unitario"))

                    Else

                        .VlUnitario = 0

                    End If

                    ' No_CheckSum is not read here, so NoCheckSum keeps whatever value a new
                    ' KardexBO starts with.
                    If oDataReader("Nm_Produto") IsNot DBNull.Value Then

                        .NmProduto = CStr(oDataReader("Nm_Produto"))

                    Else

                        .NmProduto = String.Empty

                    End If

                End With

                oListaKardexBO.Add(oKardexBO)

            End While

        Catch ex As Exception

            Throw ex

        Finally

            ' Only the reader is closed; the connection belongs to the caller.
            If Not oDataReader Is Nothing Then

                oDataReader.Close()

            End If

        End Try

        Return oListaKardexBO

    End Function

#End Region

End Class
