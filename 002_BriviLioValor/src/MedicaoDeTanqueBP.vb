' Business layer for tank measurement records. It checks the caller's permission, asks a DAL built
' by FabricaDeDados for rows, and hands MedicaoDeTanqueBO objects the shared database object so
' they can persist themselves. Read paths turn each data reader row into a MedicaoDeTanqueBO and
' replace NULL columns with 0, False or DateTime.MinValue. Save and delete open the connection
' inside a new TransactionScope, so a batch commits or rolls back as a whole. Public data methods
' open the connection before touching data and close it in Finally, while the Friend methods leave
' the connection as the caller set it.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common

Public Class MedicaoDeTanqueBP
#Region "Declarações"
    ''' <summary>
    ''' Database object shared by every operation of this instance. It is handed to each
    ''' MedicaoDeTanqueBO through its constructor or DefinirBDados, so the objects work on the same
    ''' connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User supplied at construction. _acessoPermitido passes it to Contexto to load the user
    ''' before deciding access.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    Public Event AndamentoMedicaoDeTanque(ByVal DsAndamento As String)

#End Region
#Region "Propriedades"

    ''' <summary>
    ''' Read-only, and _BDados is assigned only in the constructors, so every method and every BO
    ''' built here share one database object.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Parameterless construction is rejected outright, so callers must either pick a system module
    ''' or supply an existing database object.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MedicaoDeTanqueBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module, with an empty second argument. Only the
    ''' eleven listed modules are matched; any other value skips every Case and leaves _BDados
    ''' Nothing, while the user is still stored.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Gestor
                _BDados = New BancoDeDados(ModuloSistema.Gestor, "")
            Case Enumerador.ModuloSistema.Frota
                _BDados = New BancoDeDados(ModuloSistema.Frota, "")
            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.Foco
                _BDados = New BancoDeDados(ModuloSistema.Foco, "")
            Case Enumerador.ModuloSistema.AreaDeTI
                _BDados = New BancoDeDados(ModuloSistema.AreaDeTI, "")
            Case Enumerador.ModuloSistema.MovInterno
                _BDados = New BancoDeDados(ModuloSistema.MovInterno, "")
            Case Enumerador.ModuloSistema.PalmFrota
                _BDados = New BancoDeDados(ModuloSistema.PalmFrota, "")
            Case Enumerador.ModuloSistema.PalmFoco
                _BDados = New BancoDeDados(ModuloSistema.PalmFoco, "")
            Case Enumerador.ModuloSistema.ContratoRepresentante
                _BDados = New BancoDeDados(ModuloSistema.ContratoRepresentante, "")
            Case Enumerador.ModuloSistema.ContratoTransportador
                _BDados = New BancoDeDados(ModuloSistema.ContratoTransportador, "")
            Case Enumerador.ModuloSistema.ContratoReboque
                _BDados = New BancoDeDados(ModuloSistema.ContratoReboque, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses an existing database object instead of creating one. This lets code in the same
    ''' assembly run these operations, including the Friend methods below that neither open nor
    ''' close it, on a database object it already holds.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#Region "Métodos - Públicos"

    ''' <summary>
    ''' Returns every matching measurement as a new list of BOs. It opens the connection, checks the
    ''' Consultar permission, reads the DAL's reader row by row and closes both in Finally.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdMedicaoDeTanque As Integer = 0, Optional ByVal CdMedidorDeTanque As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Collections.Generic.List(Of MedicaoDeTanqueBO)
        Dim iDAL As IMedicaoDeTanqueDAL = FabricaDeDados.FabricarMedicaoDeTanqueDAL()
        Dim dr As DbDataReader = Nothing
        Dim lista As New System.Collections.Generic.List(Of MedicaoDeTanqueBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The three codes go to the DAL unchanged; which rows a zero code matches is decided
            ' there.
            dr = iDAL._consultar(BDados, CdMedicaoDeTanque, CdMedidorDeTanque, CdPessoaUsuaria)
            While dr.Read
                ' Each row gets its own object bound to the same database object, so it can later
                ' save or delete itself through this instance's connection.
                Dim oMedicaoDeTanqueBO As New MedicaoDeTanqueBO(BDados)
                With oMedicaoDeTanqueBO
                    ' NULL columns become neutral values: 0 for codes, tank number, litres and
                    ' checksum, DateTime.MinValue for the date, and False for the two flags. For
                    ' example, a row with No_Tanque 3 and Qt_Litros NULL yields NoTanque 3 and
                    ' QtLitros 0.
                    If Not dr("Cd_MedicaoDeTanque") Is DBNull.Value Then
                        .CdMedicaoDeTanque = CInt(dr("Cd_MedicaoDeTanque"))
                    Else
                        .CdMedicaoDeTanque = 0
                    End If
                    If Not dr("Cd_MedidorDeTanque") Is DBNull.Value Then
                        .CdMedidorDeTanque = CInt(dr("Cd_MedidorDeTanque"))
                    Else
                        .CdMedidorDeTanque = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Dt_MedicaoDoTanque") Is DBNull.Value Then
                        .DtMedicaoDoTanque = CDate(dr("Dt_MedicaoDoTanque"))
                    Else
                        .DtMedicaoDoTanque = DateTime.MinValue
                    End If
                    If Not dr("Ic_RecebendoProduto") Is DBNull.Value Then
                        .IcRecebendoProduto = CBool(dr("Ic_RecebendoProduto"))
                    Else
                        .IcRecebendoProduto = False
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("No_Tanque") Is DBNull.Value Then
                        ' CByte accepts only values from 0 to 255 after rounding, so a larger
                        ' stored tank number raises an overflow error that aborts the whole query.
                        .NoTanque = CByte(dr("No_Tanque"))
                    Else
                        .NoTanque = 0
                    End If
                    If Not dr("Qt_Litros") Is DBNull.Value Then
                        .QtLitros = CDec(dr("Qt_Litros"))
                    Else
                        .QtLitros = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                lista.Add(oMedicaoDeTanqueBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection is released even when the permission
            ' check or a column conversion throws.
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        ' An empty list, not Nothing, is returned when no row matches.
        Return lista
    End Function

    ''' <summary>
    ''' Loads a single measurement by up to three codes and returns Nothing when the DAL finds no
    ''' row.
    ''' </summary>
    Public Function Obter(ByRef CdMedicaoDeTanque As Integer, ByRef CdMedidorDeTanque As Integer, ByRef CdPessoaUsuaria As Integer) As MedicaoDeTanqueBO
        ' At least one code must be non-zero. The check runs before any connection is opened, so
        ' all-zero input throws without touching the database.
        If CdMedicaoDeTanque = 0 And CdMedidorDeTanque = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da MedicaoDeTanque, não foi informado o código para pesquisa")
        End If
        Dim iDAL As IMedicaoDeTanqueDAL = FabricaDeDados.FabricarMedicaoDeTanqueDAL()
        Dim dr As DbDataReader = Nothing
        Dim oMedicaoDeTanqueBO As MedicaoDeTanqueBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = iDAL._obter(BDados, CdMedicaoDeTanque, CdMedidorDeTanque, CdPessoaUsuaria)
            ' Only the first row is read. Any further rows are ignored, and with no row the result
            ' stays Nothing.
            If dr.Read Then
                Dim oNovoBO As New MedicaoDeTanqueBO(BDados)
                With oNovoBO
                    If Not dr("Cd_MedicaoDeTanque") Is DBNull.Value Then
                        .CdMedicaoDeTanque = CInt(dr("Cd_MedicaoDeTanque"))
                    Else
                        .CdMedicaoDeTanque = 0
                    End If
                    If Not dr("Cd_MedidorDeTanque") Is DBNull.Value Then
                        .CdMedidorDeTanque = CInt(dr("Cd_MedidorDeTanque"))
                    Else
                        .CdMedidorDeTanque = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Dt_MedicaoDoTanque") Is DBNull.Value Then
                        .DtMedicaoDoTanque = CDate(dr("Dt_MedicaoDoTanque"))
                    Else
                        .DtMedicaoDoTanque = DateTime.MinValue
                    End If
                    If Not dr("Ic_RecebendoProduto") Is DBNull.Value Then
                        .IcRecebendoProduto = CBool(dr("Ic_RecebendoProduto"))
                    Else
                        .IcRecebendoProduto = False
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("No_Tanque") Is DBNull.Value Then
                        .NoTanque = CByte(dr("No_Tanque"))
                    Else
                        .NoTanque = 0
                    End If
                    If Not dr("Qt_Litros") Is DBNull.Value Then
                        .QtLitros = CDec(dr("Qt_Litros"))
                    Else
                        .QtLitros = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                oMedicaoDeTanqueBO = oNovoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return oMedicaoDeTanqueBO
    End Function

    ''' <summary>
    ''' Saves a batch of measurements in one new transaction after an Alterar permission check.
    ''' </summary>
    Public Sub Salvar(ByRef MedicaoDeTanqueBO As System.Collections.Generic.List(Of BriviLio.Valor.MedicaoDeTanqueBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed so it can be reopened inside
            ' the transaction scope below, after the new transaction has become ambient.
            BDados.FecharConexao()
            ' RequiresNew always starts a separate transaction, even inside a caller's scope.
            ' These saves therefore commit or roll back independently of any outer transaction.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each MedicaoDeTanqueEleBO In MedicaoDeTanqueBO
                    ' Items whose FoiAtualizado is False are skipped. Each saved item first
                    ' receives this instance's database object so _salvar uses the connection
                    ' opened inside the scope.
                    If MedicaoDeTanqueEleBO.FoiAtualizado Then
                        MedicaoDeTanqueEleBO.DefinirBDados(BDados)
                        MedicaoDeTanqueEleBO._salvar()
                    End If
                Next
                ' Complete is reached only when every _salvar call returned. If one throws, the
                ' scope is disposed without Complete and the work done inside it is rolled back;
                ' an empty list simply completes with nothing saved.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item save with the same permission check, reconnect and RequiresNew transaction as
    ''' the list overload. The object is saved without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef MedicaoDeTanqueBO As MedicaoDeTanqueBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                MedicaoDeTanqueBO.DefinirBDados(BDados)
                MedicaoDeTanqueBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty MedicaoDeTanqueBO bound to this instance's database object after an Alterar
    ''' permission check. Finally closes the connection after the return value is built, so the
    ''' object comes back with the connection closed.
    ''' </summary>
    Public Function Novo() As BriviLio.Valor.MedicaoDeTanqueBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New MedicaoDeTanqueBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts the given object on the open connection and returns whatever _incluir returns.
    ''' Unlike Salvar and Excluir, this path uses no TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef MedicaoDeTanque As MedicaoDeTanqueBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            MedicaoDeTanque.DefinirBDados(BDados)
            Return MedicaoDeTanque._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Updates the given object through _alterar on the open connection, without a
    ''' TransactionScope. The connection is closed in Finally whether or not the update succeeds.
    ''' </summary>
    Public Sub Alterar(ByRef MedicaoDeTanque As MedicaoDeTanqueBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            MedicaoDeTanque.DefinirBDados(BDados)
            MedicaoDeTanque._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Deletes every item of the list inside one new transaction. Unlike the list Salvar, there is
    ''' no FoiAtualizado filter, and an empty list completes the scope with no deletion.
    ''' </summary>
    Public Sub Excluir(ByRef MedicaoDeTanqueBO As System.Collections.Generic.List(Of BriviLio.Valor.MedicaoDeTanqueBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each MedicaoDeTanqueEleBO In MedicaoDeTanqueBO
                    MedicaoDeTanqueEleBO.DefinirBDados(BDados)
                    ' Each item gets the database object before _excluir, so the deletion runs on
                    ' the connection opened inside the scope and is covered by its transaction.
                    MedicaoDeTanqueEleBO._excluir()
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
    ''' Single-item delete with the same permission check, reconnect and RequiresNew transaction as
    ''' the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef MedicaoDeTanqueBO As MedicaoDeTanqueBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                MedicaoDeTanqueBO.DefinirBDados(BDados)
                MedicaoDeTanqueBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Decides purely from the method name: Consultar, Incluir, Alterar, Excluir and Impremir
    ''' return True, and any other name throws ErroGenericoException instead of returning False. The
    ''' user is loaded through Contexto first, so an error there reaches the caller before any name
    ''' is checked.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Impremir"
                AcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return AcessoPermitido
    End Function

#End Region

#Region "Métodos Internos"

    ''' <summary>
    ''' Mirrors Consultar field by field but neither opens nor closes the connection. The caller
    ''' must already have BDados open, and only the reader is closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdMedicaoDeTanque As Integer = 0, Optional ByVal CdMedidorDeTanque As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Collections.Generic.List(Of MedicaoDeTanqueBO)
        Dim iDAL As IMedicaoDeTanqueDAL = FabricaDeDados.FabricarMedicaoDeTanqueDAL()
        Dim dr As DbDataReader = Nothing
        Dim lista As New System.Collections.Generic.List(Of MedicaoDeTanqueBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = iDAL._consultar(BDados, CdMedicaoDeTanque, CdMedidorDeTanque, CdPessoaUsuaria)
            While dr.Read
                Dim oMedicaoDeTanqueBO As New MedicaoDeTanqueBO(BDados)
                With oMedicaoDeTanqueBO
                    If Not dr("Cd_MedicaoDeTanque") Is DBNull.Value Then
                        .CdMedicaoDeTanque = CInt(dr("Cd_MedicaoDeTanque"))
                    Else
                        .CdMedicaoDeTanque = 0
                    End If
                    If Not dr("Cd_MedidorDeTanque") Is DBNull.Value Then
                        .CdMedidorDeTanque = CInt(dr("Cd_MedidorDeTanque"))
                    Else
                        .CdMedidorDeTanque = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Dt_MedicaoDoTanque") Is DBNull.Value Then
                        .DtMedicaoDoTanque = CDate(dr("Dt_MedicaoDoTanque"))
                    Else
                        .DtMedicaoDoTanque = DateTime.MinValue
                    End If
                    If Not dr("Ic_RecebendoProduto") Is DBNull.Value Then
                        .IcRecebendoProduto = CBool(dr("Ic_RecebendoProduto"))
                    Else
                        .IcRecebendoProduto = False
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("No_Tanque") Is DBNull.Value Then
                        .NoTanque = CByte(dr("No_Tanque"))
                    Else
                        .NoTanque = 0
                    End If
                    If Not dr("Qt_Litros") Is DBNull.Value Then
                        .QtLitros = CDec(dr("Qt_Litros"))
                    Else
                        .QtLitros = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                lista.Add(oMedicaoDeTanqueBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return lista
    End Function

    ''' <summary>
    ''' Behaves like Obter, including the all-zero code check and the first-row-only read, but
    ''' relies on the caller's open connection and closes only the reader.
    ''' </summary>
    Friend Function _obter(ByRef CdMedicaoDeTanque As Integer, ByRef CdMedidorDeTanque As Integer, ByRef CdPessoaUsuaria As Integer) As MedicaoDeTanqueBO
        If CdMedicaoDeTanque = 0 And CdMedidorDeTanque = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da MedicaoDeTanque, não foi informado o código para pesquisa")
        End If
        Dim iDAL As IMedicaoDeTanqueDAL = FabricaDeDados.FabricarMedicaoDeTanqueDAL()
        Dim dr As DbDataReader = Nothing
        Dim oMedicaoDeTanqueBO As MedicaoDeTanqueBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = iDAL._obter(BDados, CdMedicaoDeTanque, CdMedidorDeTanque, CdPessoaUsuaria)
            If dr.Read Then
                Dim oNovoBO As New MedicaoDeTanqueBO(BDados)
                With oNovoBO
                    If Not dr("Cd_MedicaoDeTanque") Is DBNull.Value Then
                        .CdMedicaoDeTanque = CInt(dr("Cd_MedicaoDeTanque"))
                    Else
                        .CdMedicaoDeTanque = 0
                    End If
                    If Not dr("Cd_MedidorDeTanque") Is DBNull.Value Then
                        .CdMedidorDeTanque = CInt(dr("Cd_MedidorDeTanque"))
                    Else
                        .CdMedidorDeTanque = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Dt_MedicaoDoTanque") Is DBNull.Value Then
                        .DtMedicaoDoTanque = CDate(dr("Dt_MedicaoDoTanque"))
                    Else
                        .DtMedicaoDoTanque = DateTime.MinValue
                    End If
                    If Not dr("Ic_RecebendoProduto") Is DBNull.Value Then
                        .IcRecebendoProduto = CBool(dr("Ic_RecebendoProduto"))
                    Else
                        .IcRecebendoProduto = False
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("No_Tanque") Is DBNull.Value Then
                        .NoTanque = CByte(dr("No_Tanque"))
                    Else
                        .NoTanque = 0
                    End If
                    If Not dr("Qt_Litros") Is DBNull.Value Then
                        .QtLitros = CDec(dr("Qt_Litros"))
                    Else
                        .QtLitros = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                oMedicaoDeTanqueBO = oNovoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return oMedicaoDeTanqueBO
    End Function

    ''' <summary>
    ''' Calls the DAL with only the database object and no key, so which measurements are removed is
    ''' decided by the DAL. No permission check, connection handling or transaction happens here.
    ''' </summary>
    Friend Sub _excluirMedicaoDeTanque()
        Dim iDAL As IMedicaoDeTanqueDAL = FabricaDeDados.FabricarMedicaoDeTanqueDAL()
        iDAL._ExcluirMedicaoDeTanque(BDados)
    End Sub

#End Region

End Class
