' Business-layer access to NCM sub-item records. A BancoDeDados tied to a system module is opened,
' the user's access is checked, and a DAL from FabricaDeDados returns a data reader whose rows are
' mapped into NCMSubItemBO objects. Public methods open and close the connection themselves, while
' the Friend _consultar and _obter variants expect a caller sharing the same BancoDeDados to
' manage it. Writes pass that BancoDeDados to each BO through DefinirBDados and call the BO's
' internal _salvar, _incluir, _alterar or _excluir. The save and delete methods wrap that work in
' a new TransactionScope that is completed only after every call returns.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Transactions

Public Class NCMSubItemBP
    ''' <summary>
    ''' Database handle used by every query, write and access check in this class; it is set once by
    ''' a constructor and never replaced afterwards.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User whose identity is passed to Contexto._obterUsuario on each access check; it is stored
    ''' as given, with no copy or validation.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    ''' <summary>
    ''' Always throws, so every instance must be built with a system module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NCMSubItemBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the same module that was passed in, always with an empty second
    ''' argument. A module value not listed in the Select Case leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Comercial
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Comercial, "")
            Case Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.Estoque
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
            Case Enumerador.ModuloSistema.Administrativo
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Administrativo, "")
            Case Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.Veiculo
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Veiculo, "")
            Case Enumerador.ModuloSistema.Ponto
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Ponto, "")
            Case Enumerador.ModuloSistema.RH
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.RH, "")
            Case Enumerador.ModuloSistema.Relatorios
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Relatorios, "")
            Case Enumerador.ModuloSistema.Servico
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Servico, "")
            Case Enumerador.ModuloSistema.Eventos
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Eventos, "")
        End Select

        Me._usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Lets other types in the assembly share an already created BancoDeDados, which is what the
    ''' Friend _consultar and _obter methods rely on, since they neither open nor close the
    ''' connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoNCMSubItem(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns every matching row as a new NCMSubItemBO, or an empty list when the reader yields no
    ''' rows. The -1 and empty-string defaults are passed unchanged to the DAL's _consultar, which
    ''' decides how they filter.
    ''' </summary>
    Public Function Consultar(Optional CdNCMCapitulo As Integer = -1, Optional CdNCMItem As Integer = -1, Optional CdNCMPosicao As Integer = -1, Optional CdNCMSubItem As Integer = -1, Optional CdNCMSubPosicao As Integer = -1, Optional DsNCM As String = "", Optional NmNCMSubItem As String = "") As List(Of NCMSubItemBO)
        Dim _DAL As INCMSubItemDAL
        Dim _DataReader As DbDataReader = Nothing
        Dim _NCMSubItemBO As NCMSubItemBO
        Dim _listaCTeBO As New List(Of NCMSubItemBO)

        _DAL = FabricaDeDados.FabricarNCMSubItemDAL
        Try
            ' Opened before the access check because _acessoPermitido loads the user through
            ' BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _DataReader = _DAL._consultar(BDados, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao, DsNCM, NmNCMSubItem)
            While _DataReader.Read
                ' Each BO is built with the same BDados, so any later calls it makes go through
                ' this class's handle.
                _NCMSubItemBO = New NCMSubItemBO(BDados)
                With _NCMSubItemBO
                    ' The same DBNull mapping is used for every column in all four readers: text
                    ' columns become String.Empty, No_CheckSum becomes 0, and the other columns
                    ' are set to Nothing, which is the default value of the property's type.
                    If _DataReader("Cd_NCMCapitulo") IsNot DBNull.Value Then
                        .CdNCMCapitulo = _DataReader("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = Nothing
                    End If
                    If _DataReader("Cd_NCMItem") IsNot DBNull.Value Then
                        .CdNCMItem = _DataReader("Cd_NCMItem")
                    Else
                        .CdNCMItem = Nothing
                    End If
                    If _DataReader("Cd_NCMPosicao") IsNot DBNull.Value Then
                        .CdNCMPosicao = _DataReader("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = Nothing
                    End If
                    If _DataReader("Cd_NCMSubItem") IsNot DBNull.Value Then
                        .CdNCMSubItem = _DataReader("Cd_NCMSubItem")
                    Else
                        .CdNCMSubItem = Nothing
                    End If
                    If _DataReader("Cd_NCMSubPosicao") IsNot DBNull.Value Then
                        .CdNCMSubPosicao = _DataReader("Cd_NCMSubPosicao")
                    Else
                        .CdNCMSubPosicao = Nothing
                    End If
                    If _DataReader("Ds_NCM") IsNot DBNull.Value Then
                        .DsNCM = _DataReader("Ds_NCM")
                    Else
                        .DsNCM = String.Empty
                    End If
                    If _DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _DataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _DataReader("Nm_NCMSubItem") IsNot DBNull.Value Then
                        .NmNCMSubItem = _DataReader("Nm_NCMSubItem")
                    Else
                        .NmNCMSubItem = String.Empty
                    End If
                    If _DataReader("Dt_Inicio") IsNot DBNull.Value Then
                        .DtInicio = _DataReader("Dt_Inicio")
                    Else
                        .DtInicio = Nothing
                    End If
                    If _DataReader("Dt_Fim") IsNot DBNull.Value Then
                        .DtFim = _DataReader("Dt_Fim")
                    Else
                        .DtFim = Nothing
                    End If
                    If _DataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _DataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _listaCTeBO.Add(_NCMSubItemBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, so the connection opened above is always
            ' closed, even when the access check or the mapping throws.
            BDados.FecharConexao()
            If _DataReader IsNot Nothing Then
                _DataReader.Close()
            End If
        End Try

        Return _listaCTeBO
    End Function

    ''' <summary>
    ''' Loads a single record by its five codes. At least one code must differ from -1; for example,
    ''' (-1, -1, -1, 5, -1) passes the guard, and only all five set to -1 throws. The codes are
    ''' forwarded to the DAL's _obter as given.
    ''' </summary>
    Public Function Obter(ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As NCMSubItemBO
        Dim _DAL As INCMSubItemDAL
        Dim _DataReader As DbDataReader = Nothing
        Dim _NCMSubItemBO As NCMSubItemBO = Nothing

        ' Uses And, so all five comparisons are evaluated, and the guard fires only when every
        ' code is -1.
        If CdNCMCapitulo = -1 And CdNCMItem = -1 And CdNCMPosicao = -1 And CdNCMSubItem = -1 And CdNCMSubPosicao = -1 Then
            Throw New Exception("Erro na consulta da NCMSubItem, não foi informado o código para pesquisa")
        End If

        _DAL = FabricaDeDados.FabricarNCMSubItemDAL
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DataReader = _DAL._obter(BDados, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao)
            ' Only the first row is read; any further rows are ignored. When there are no rows,
            ' _NCMSubItemBO stays Nothing and Nothing is returned.
            If _DataReader.Read Then
                _NCMSubItemBO = New NCMSubItemBO(BDados)
                With _NCMSubItemBO
                    If _DataReader("Cd_NCMCapitulo") IsNot DBNull.Value Then
                        .CdNCMCapitulo = _DataReader("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = Nothing
                    End If
                    If _DataReader("Cd_NCMItem") IsNot DBNull.Value Then
                        .CdNCMItem = _DataReader("Cd_NCMItem")
                    Else
                        .CdNCMItem = Nothing
                    End If
                    If _DataReader("Cd_NCMPosicao") IsNot DBNull.Value Then
                        .CdNCMPosicao = _DataReader("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = Nothing
                    End If
                    If _DataReader("Cd_NCMSubItem") IsNot DBNull.Value Then
                        .CdNCMSubItem = _DataReader("Cd_NCMSubItem")
                    Else
                        .CdNCMSubItem = Nothing
                    End If
                    If _DataReader("Cd_NCMSubPosicao") IsNot DBNull.Value Then
                        .CdNCMSubPosicao = _DataReader("Cd_NCMSubPosicao")
                    Else
                        .CdNCMSubPosicao = Nothing
                    End If
                    If _DataReader("Ds_NCM") IsNot DBNull.Value Then
                        .DsNCM = _DataReader("Ds_NCM")
                    Else
                        .DsNCM = String.Empty
                    End If
                    If _DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _DataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _DataReader("Nm_NCMSubItem") IsNot DBNull.Value Then
                        .NmNCMSubItem = _DataReader("Nm_NCMSubItem")
                    Else
                        .NmNCMSubItem = String.Empty
                    End If
                    If _DataReader("Dt_Inicio") IsNot DBNull.Value Then
                        .DtInicio = _DataReader("Dt_Inicio")
                    Else
                        .DtInicio = Nothing
                    End If
                    If _DataReader("Dt_Fim") IsNot DBNull.Value Then
                        .DtFim = _DataReader("Dt_Fim")
                    Else
                        .DtFim = Nothing
                    End If
                    If _DataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _DataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed here whether or not a row was found, so the returned BO
            ' holds a BDados whose connection is already closed.
            BDados.FecharConexao()
            If _DataReader IsNot Nothing Then
                _DataReader.Close()
            End If
        End Try

        Return _NCMSubItemBO
    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but it never opens or closes the connection. The caller
    ''' must already have BDados open, typically through the Friend constructor that shares a
    ''' handle, and it stays open afterwards.
    ''' </summary>
    Friend Function _consultar(Optional CdNCMCapitulo As Integer = -1, Optional CdNCMItem As Integer = -1, Optional CdNCMPosicao As Integer = -1, Optional CdNCMSubItem As Integer = -1, Optional CdNCMSubPosicao As Integer = -1, Optional DsNCM As String = "", Optional NmNCMSubItem As String = "") As List(Of NCMSubItemBO)
        Dim _DAL As INCMSubItemDAL
        Dim _DataReader As DbDataReader = Nothing

        Dim _NCMSubItemBO As NCMSubItemBO
        Dim _listaCTeBO As New List(Of NCMSubItemBO)

        _DAL = FabricaDeDados.FabricarNCMSubItemDAL
        Try

            ' The access check still uses BDados, so it also depends on the caller's open
            ' connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _DataReader = _DAL._consultar(BDados, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao, DsNCM, NmNCMSubItem)

            While _DataReader.Read
                _NCMSubItemBO = New NCMSubItemBO(BDados)
                With _NCMSubItemBO
                    If _DataReader("Cd_NCMCapitulo") IsNot DBNull.Value Then
                        .CdNCMCapitulo = _DataReader("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = Nothing
                    End If
                    If _DataReader("Cd_NCMItem") IsNot DBNull.Value Then
                        .CdNCMItem = _DataReader("Cd_NCMItem")
                    Else
                        .CdNCMItem = Nothing
                    End If
                    If _DataReader("Cd_NCMPosicao") IsNot DBNull.Value Then
                        .CdNCMPosicao = _DataReader("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = Nothing
                    End If
                    If _DataReader("Cd_NCMSubItem") IsNot DBNull.Value Then
                        .CdNCMSubItem = _DataReader("Cd_NCMSubItem")
                    Else
                        .CdNCMSubItem = Nothing
                    End If
                    If _DataReader("Cd_NCMSubPosicao") IsNot DBNull.Value Then
                        .CdNCMSubPosicao = _DataReader("Cd_NCMSubPosicao")
                    Else
                        .CdNCMSubPosicao = Nothing
                    End If
                    If _DataReader("Ds_NCM") IsNot DBNull.Value Then
                        .DsNCM = _DataReader("Ds_NCM")
                    Else
                        .DsNCM = String.Empty
                    End If
                    If _DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _DataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _DataReader("Nm_NCMSubItem") IsNot DBNull.Value Then
                        .NmNCMSubItem = _DataReader("Nm_NCMSubItem")
                    Else
                        .NmNCMSubItem = String.Empty
                    End If
                    If _DataReader("Dt_Inicio") IsNot DBNull.Value Then
                        .DtInicio = _DataReader("Dt_Inicio")
                    Else
                        .DtInicio = Nothing
                    End If
                    If _DataReader("Dt_Fim") IsNot DBNull.Value Then
                        .DtFim = _DataReader("Dt_Fim")
                    Else
                        .DtFim = Nothing
                    End If
                    If _DataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _DataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _listaCTeBO.Add(_NCMSubItemBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; closing the connection is left to whoever opened it.
            If _DataReader IsNot Nothing Then
                _DataReader.Close()
            End If
        End Try

        Return _listaCTeBO
    End Function

    ''' <summary>
    ''' Same guard, single-row read and mapping as Obter, but without opening or closing the
    ''' connection; the caller's open BDados is used and left open.
    ''' </summary>
    Friend Function _obter(ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As NCMSubItemBO
        Dim _DAL As INCMSubItemDAL
        Dim _DataReader As DbDataReader = Nothing
        Dim _NCMSubItemBO As NCMSubItemBO = Nothing

        ' Throws only when all five codes are -1, the same rule as Obter.
        If CdNCMCapitulo = -1 And CdNCMItem = -1 And CdNCMPosicao = -1 And CdNCMSubItem = -1 And CdNCMSubPosicao = -1 Then
            Throw New Exception("Erro na consulta da NCMSubItem, não foi informado o código para pesquisa")
        End If

        _DAL = FabricaDeDados.FabricarNCMSubItemDAL
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DataReader = _DAL._obter(BDados, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao)
            If _DataReader.Read Then
                _NCMSubItemBO = New NCMSubItemBO(BDados)
                With _NCMSubItemBO
                    If _DataReader("Cd_NCMCapitulo") IsNot DBNull.Value Then
                        .CdNCMCapitulo = _DataReader("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = Nothing
                    End If
                    If _DataReader("Cd_NCMItem") IsNot DBNull.Value Then
                        .CdNCMItem = _DataReader("Cd_NCMItem")
                    Else
                        .CdNCMItem = Nothing
                    End If
                    If _DataReader("Cd_NCMPosicao") IsNot DBNull.Value Then
                        .CdNCMPosicao = _DataReader("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = Nothing
                    End If
                    If _DataReader("Cd_NCMSubItem") IsNot DBNull.Value Then
                        .CdNCMSubItem = _DataReader("Cd_NCMSubItem")
                    Else
                        .CdNCMSubItem = Nothing
                    End If
                    If _DataReader("Cd_NCMSubPosicao") IsNot DBNull.Value Then
                        .CdNCMSubPosicao = _DataReader("Cd_NCMSubPosicao")
                    Else
                        .CdNCMSubPosicao = Nothing
                    End If
                    If _DataReader("Ds_NCM") IsNot DBNull.Value Then
                        .DsNCM = _DataReader("Ds_NCM")
                    Else
                        .DsNCM = String.Empty
                    End If
                    If _DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _DataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _DataReader("Nm_NCMSubItem") IsNot DBNull.Value Then
                        .NmNCMSubItem = _DataReader("Nm_NCMSubItem")
                    Else
                        .NmNCMSubItem = String.Empty
                    End If
                    If _DataReader("Dt_Inicio") IsNot DBNull.Value Then
                        .DtInicio = _DataReader("Dt_Inicio")
                    Else
                        .DtInicio = Nothing
                    End If
                    If _DataReader("Dt_Fim") IsNot DBNull.Value Then
                        .DtFim = _DataReader("Dt_Fim")
                    Else
                        .DtFim = Nothing
                    End If
                    If _DataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _DataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed; the connection is not touched.
            If _DataReader IsNot Nothing Then
                _DataReader.Close()
            End If
        End Try

        Return _NCMSubItemBO
    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, inside one new transaction scope. An empty
    ''' list, or a list where nothing is marked as updated, simply completes the scope without
    ''' writing anything.
    ''' </summary>
    Public Sub Salvar(ByRef NCMSubItemBO As List(Of NCMSubItemBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed before the scope is created,
            ' so the one opened below is opened after the scope exists.
            BDados.FecharConexao()
            ' RequiresNew starts its own transaction even when the caller already has an ambient
            ' one, so these saves do not join an outer transaction.
            Using ts As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _NCMSubItemBO As NCMSubItemBO In NCMSubItemBO
                    If _NCMSubItemBO.FoiAtualizado Then
                        ' Each BO is pointed at this class's BDados before saving, so all items
                        ' use the connection opened inside the scope.
                        _NCMSubItemBO.DefinirBDados(BDados)
                        _NCMSubItemBO._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally. An exception skips Complete,
                ' and disposing the uncompleted scope rolls it back.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, closing the connection opened inside it and
            ' also covering a failure in the permission check.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one does not look at FoiAtualizado; the BO is always saved
    ''' inside its own new transaction scope.
    ''' </summary>
    Public Sub Salvar(ByRef NCMSubItemBO As NCMSubItemBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using ts As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NCMSubItemBO.DefinirBDados(BDados)
                ' If _salvar throws, Complete is skipped and the scope is disposed uncompleted.
                NCMSubItemBO._salvar()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" permission, not "Incluir", then returns a new BO bound to this BDados.
    ''' The connection is closed in Finally before the caller uses the BO.
    ''' </summary>
    Public Function Novo() As NCMSubItemBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The Finally block still runs after this Return, so the connection is closed even on
            ' this success path.
            Return New NCMSubItemBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one BO without a TransactionScope and returns the Integer produced by the BO's
    ''' _incluir unchanged.
    ''' </summary>
    Public Function Incluir(ByRef NCMSubItem As NCMSubItemBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The BO is bound to this handle so that _incluir uses the connection opened above.
            NCMSubItem.DefinirBDados(BDados)
            Return NCMSubItem._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one BO directly on the open connection, with no TransactionScope, unlike Salvar.
    ''' </summary>
    Public Sub Alterar(ByRef NCMSubItem As NCMSubItemBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            NCMSubItem.DefinirBDados(BDados)
            NCMSubItem._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction
    ''' scope, so items deleted before a failing one are rolled back with it. IcSincronizando is
    ''' accepted, but the body does not read it.
    ''' </summary>
    Public Sub Excluir(ByRef NCMSubItemBO As List(Of NCMSubItemBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed before the scope is created, for the same reason as in Salvar: the connection
            ' that does the deletes is opened inside the scope.
            BDados.FecharConexao()
            Using ts As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _NCMSubItemBO As NCMSubItemBO In NCMSubItemBO
                    _NCMSubItemBO.DefinirBDados(BDados)
                    _NCMSubItemBO._excluir()
                Next
                ' Only reached when every _excluir call returned; otherwise the scope is disposed
                ' uncompleted.
                ts.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete following the same pattern: check permission, close, then reopen inside a
    ''' new transaction scope, call _excluir and complete.
    ''' </summary>
    Public Sub Excluir(ByRef NCMSubItemBO As NCMSubItemBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using ts As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NCMSubItemBO.DefinirBDados(BDados)
                NCMSubItemBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario with BDados, so it needs BDados to be usable
    ''' when called. It returns True for "Consultar", "Incluir", "Alterar", "Excluir" and
    ''' "Imprimir", and throws ErroGenericoException with the method name in the message for any
    ''' other string, including an empty one.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim fValido As Boolean = False

        ' Called on every check, even though the result does not change which value is returned.
        Dim _usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                fValido = True
            Case "Incluir"
                fValido = True
            Case "Alterar"
                fValido = True
            Case "Excluir"
                fValido = True
            Case "Imprimir"
                fValido = True
            Case Else
                ' The exception text is built from the method name followed by a pointer to
                ' technical support, so a misspelled name shows up in the message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return fValido
    End Function


End Class
