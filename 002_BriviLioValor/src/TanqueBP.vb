' Business layer for tank records. Each public method opens the connection held in BDados, checks
' the caller's right through _acessoPermitido, and hands the database work to an ITanqueDAL from
' FabricaDeDados or to the TanqueBO's own _salvar, _incluir, _alterar and _excluir. It then closes
' the connection in a Finally block. Reads turn DbDataReader rows into TanqueBO objects, using
' zero, False or an empty string for DBNull columns. The Friend methods skip connection handling,
' so their caller must already have BDados open. Batch save and delete run in a new
' TransactionScope, so a failure on any item rolls back the whole batch.
Imports System.Transactions

Public Class TanqueBP

    ''' <summary>
    ''' Database object shared by every method and passed into each TanqueBO through its constructor
    ''' or DefinirBDados, so all of them work on the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TanqueBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds its own BancoDeDados for the given module. Each listed case passes the same module
    ''' value through, so the Select only decides whether a database object is created at all. A
    ''' module value not listed here leaves _BDados as Nothing, and later calls then fail as soon as
    ''' they touch BDados.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        With Me
            Select Case NoModuloSistema
                Case Comum.Enumerador.ModuloSistema.VALOR_ECF
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_ECF, "")
                Case Comum.Enumerador.ModuloSistema.VALOR_NFE
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_NFE, "")
                Case Comum.Enumerador.ModuloSistema.VALOR_BOLETO
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_BOLETO, "")
                Case Comum.Enumerador.ModuloSistema.VALOR_POSTO
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_POSTO, "")
                Case Comum.Enumerador.ModuloSistema.VALOR_POSTO_CONTROLE
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_POSTO_CONTROLE, "")
                Case Comum.Enumerador.ModuloSistema.VALOR_NFSE
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_NFSE, "")
                Case Comum.Enumerador.ModuloSistema.VALOR_ATIVO_FIXO
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_ATIVO_FIXO, "")
                Case Comum.Enumerador.ModuloSistema.VALOR_NFCE
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_NFCE, "")
                Case Comum.Enumerador.ModuloSistema.VALOR_ECF_2017
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_ECF_2017, "")
                Case Comum.Enumerador.ModuloSistema.VALOR_CTE
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_CTE, "")
                Case Comum.Enumerador.ModuloSistema.VALOR_MDFE
                    ._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_MDFE, "")
            End Select
             ._usuarioVO = UsuarioVO
        End With
       
       
    End Sub
#Region "METODOS INTERNOS"
    ''' <summary>
    ''' Reuses a BancoDeDados that another business object already owns. Calls through this
    ''' instance, including the Friend methods that never open a connection, then run on that
    ''' caller's connection and inside any transaction it has started.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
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

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Delegate"
    Public Event AndamentoTanque(DsAndamento As String)
#End Region

#Region "Consultar"
    ''' <summary>
    ''' Returns every tank row the DAL yields for these arguments, or an empty list when there are
    ''' none. The default values 0 and -1 are passed unchanged to ITanqueDAL._consultar, which
    ''' decides how they filter.
    ''' </summary>
    Public Function Consultar( _
                        Optional ByVal CdPessoaUsuaria As Integer = 0, _
                        Optional ByVal NoTanque As Byte = 0, _
                        Optional ByVal CdProduto As Integer = 0, _
                        Optional ByVal IcAtivo As Integer = -1 _
                        ) As List(Of TanqueBO)
        Dim ITanque As ITanqueDAL = FabricaDeDados.FabricarTanqueDAL
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim Lista As New List(Of TanqueBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido hands
            ' BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = ITanque._consultar( _
                                        BDados, _
                                        CdPessoaUsuaria, _
                                        NoTanque, _
                                        CdProduto, _
                                        IcAtivo _
                                        )
            While Reader.Read

                Dim Tanque As New TanqueBO(BDados)
                With Tanque
                    ' Each column is tested against DBNull before conversion. A NULL becomes 0,
                    ' False or String.Empty, so callers cannot tell a NULL from a stored zero.
                    If Not Reader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(Reader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If Not Reader("Cd_Produto") Is DBNull.Value Then .CdProduto = CInt(Reader("Cd_Produto")) Else .CdProduto = 0
                    ' CByte throws OverflowException for a value outside 0 to 255, so a larger
                    ' Cd_SisTubulacao aborts the whole query.
                    If Not Reader("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CByte(Reader("Cd_SisTubulacao")) Else .CdSisTubulacao = 0
                    If Not Reader("Ic_Ativo") Is DBNull.Value Then .IcAtivo = CBool(Reader("Ic_Ativo")) Else .IcAtivo = False
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(Reader("Ic_Sincronizado")) Else .IcSincronizado = False
                    If Not Reader("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = CInt(Reader("No_ChecksumPAF")) Else .NoChecksumPAF = 0
                    If Not Reader("No_Tanque") Is DBNull.Value Then .NoTanque = CByte(Reader("No_Tanque")) Else .NoTanque = 0
                    ' Capacity is converted to Decimal but stock to Double. Any arithmetic
                    ' combining the two needs an explicit conversion.
                    If Not Reader("Qt_Capacidade") Is DBNull.Value Then .QtCapacidade = CDec(Reader("Qt_Capacidade")) Else .QtCapacidade = 0
                    If Not Reader("Qt_Estoque") Is DBNull.Value Then .QtEstoque = CDbl(Reader("Qt_Estoque")) Else .QtEstoque = 0
                    If Not Reader("Tp_MedidaTanque") Is DBNull.Value Then .TpMedidaTanque = CByte(Reader("Tp_MedidaTanque")) Else .TpMedidaTanque = 0
                    If Not Reader("Nm_Produto") Is DBNull.Value Then .NmProduto = CStr(Reader("Nm_Produto")) Else .NmProduto = String.Empty
                    If Not Reader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(Reader("No_CheckSum")) Else .NoCheckSum = 0
                End With
                Lista.Add(Tanque)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is always handed back. The reader
            ' is closed here too, but only if the DAL call got far enough to return one.
            BDados.FecharConexao()
            If Not Reader Is Nothing Then Reader.Close()
        End Try
        Return Lista
    End Function
#End Region

#Region "Obter"
    ''' <summary>
    ''' Loads one tank by key, or returns Nothing when the reader has no row. Only the first row is
    ''' read; any further rows are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoTanque As Byte) As TanqueBO
        ' Rejects only the case where both keys are zero. For example (5, 0) or (0, 3) still
        ' reaches the DAL.
        If CdPessoaUsuaria = 0 And NoTanque = 0 Then
            Throw New Exception("Erro na consulta da Tanque, não foi informado o código para pesquisa")
        End If
        Dim ITanque As ITanqueDAL = FabricaDeDados.FabricarTanqueDAL
        Dim Reader As Data.Common.DbDataReader
        Dim Tanque As TanqueBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = ITanque._obter( _
                                BDados, _
                                CdPessoaUsuaria, _
                                NoTanque)
            ' If rather than While: at most one TanqueBO is built.
            If Reader.Read Then

                Tanque = New TanqueBO(BDados)
                With Tanque
                    If Not Reader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(Reader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If Not Reader("Cd_Produto") Is DBNull.Value Then .CdProduto = CInt(Reader("Cd_Produto")) Else .CdProduto = 0
                    If Not Reader("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CByte(Reader("Cd_SisTubulacao")) Else .CdSisTubulacao = 0
                    If Not Reader("Ic_Ativo") Is DBNull.Value Then .IcAtivo = CBool(Reader("Ic_Ativo")) Else .IcAtivo = False
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(Reader("Ic_Sincronizado")) Else .IcSincronizado = False
                    If Not Reader("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = CInt(Reader("No_ChecksumPAF")) Else .NoChecksumPAF = 0
                    If Not Reader("No_Tanque") Is DBNull.Value Then .NoTanque = CByte(Reader("No_Tanque")) Else .NoTanque = 0
                    If Not Reader("Qt_Capacidade") Is DBNull.Value Then .QtCapacidade = CDec(Reader("Qt_Capacidade")) Else .QtCapacidade = 0
                    If Not Reader("Qt_Estoque") Is DBNull.Value Then .QtEstoque = CDbl(Reader("Qt_Estoque")) Else .QtEstoque = 0
                    If Not Reader("Tp_MedidaTanque") Is DBNull.Value Then .TpMedidaTanque = CByte(Reader("Tp_MedidaTanque")) Else .TpMedidaTanque = 0
                    If Not Reader("Nm_Produto") Is DBNull.Value Then .NmProduto = CStr(Reader("Nm_Produto")) Else .NmProduto = String.Empty
                    If Not Reader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(Reader("No_CheckSum")) Else .NoCheckSum = 0

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not Reader Is Nothing Then Reader.Close()
        End Try
        Return Tanque
    End Function
#End Region

#Region "METODOS INTERNOS"

#Region "Consultar"
    ''' <summary>
    ''' Same mapping as Consultar, but with no AbrirConexao or FecharConexao. It is meant for code
    ''' that already holds BDados open, for example inside another business object's transaction.
    ''' Closing the connection here would cut that caller's work short.
    ''' </summary>
    Friend Function _consultar( _
                        Optional ByVal CdPessoaUsuaria As Integer = 0, _
                        Optional ByVal NoTanque As Byte = 0, _
                        Optional ByVal CdProduto As Integer = 0, _
                        Optional ByVal IcAtivo As Integer = -1 _
                        ) As List(Of TanqueBO)
        Dim ITanque As ITanqueDAL = FabricaDeDados.FabricarTanqueDAL
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim Lista As New List(Of TanqueBO)
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = ITanque._consultar( _
                                        BDados, _
                                        CdPessoaUsuaria, _
                                        NoTanque, _
                                        CdProduto, _
                                        IcAtivo _
                                        )
            While Reader.Read

                Dim Tanque As New TanqueBO(BDados)
                With Tanque
                    If Not Reader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(Reader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If Not Reader("Cd_Produto") Is DBNull.Value Then .CdProduto = CInt(Reader("Cd_Produto")) Else .CdProduto = 0
                    If Not Reader("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CByte(Reader("Cd_SisTubulacao")) Else .CdSisTubulacao = 0
                    If Not Reader("Ic_Ativo") Is DBNull.Value Then .IcAtivo = CBool(Reader("Ic_Ativo")) Else .IcAtivo = False
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(Reader("Ic_Sincronizado")) Else .IcSincronizado = False
                    If Not Reader("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = CInt(Reader("No_ChecksumPAF")) Else .NoChecksumPAF = 0
                    If Not Reader("No_Tanque") Is DBNull.Value Then .NoTanque = CByte(Reader("No_Tanque")) Else .NoTanque = 0
                    If Not Reader("Qt_Capacidade") Is DBNull.Value Then .QtCapacidade = CDec(Reader("Qt_Capacidade")) Else .QtCapacidade = 0
                    If Not Reader("Qt_Estoque") Is DBNull.Value Then .QtEstoque = CDbl(Reader("Qt_Estoque")) Else .QtEstoque = 0
                    If Not Reader("Tp_MedidaTanque") Is DBNull.Value Then .TpMedidaTanque = CByte(Reader("Tp_MedidaTanque")) Else .TpMedidaTanque = 0
                    If Not Reader("Nm_Produto") Is DBNull.Value Then .NmProduto = CStr(Reader("Nm_Produto")) Else .NmProduto = String.Empty
                    If Not Reader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(Reader("No_CheckSum")) Else .NoCheckSum = 0
                End With
                Lista.Add(Tanque)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If Not Reader Is Nothing Then Reader.Close()
        End Try
        Return Lista
    End Function
#End Region

#Region "Obter"
    ''' <summary>
    ''' Connection-free counterpart of Obter, with the same zero-key guard. It expects BDados to be
    ''' open already and leaves it open on return.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoTanque As Byte) As TanqueBO
        If CdPessoaUsuaria = 0 And NoTanque = 0 Then
            Throw New Exception("Erro na consulta da Tanque, não foi informado o código para pesquisa")
        End If
        Dim ITanque As ITanqueDAL = FabricaDeDados.FabricarTanqueDAL
        Dim Reader As Data.Common.DbDataReader
        Dim Tanque As TanqueBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = ITanque._obter( _
                                BDados, _
                                CdPessoaUsuaria, _
                                NoTanque)
            If Reader.Read Then

                Tanque = New TanqueBO(BDados)
                With Tanque
                    If Not Reader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(Reader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If Not Reader("Cd_Produto") Is DBNull.Value Then .CdProduto = CInt(Reader("Cd_Produto")) Else .CdProduto = 0
                    If Not Reader("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CByte(Reader("Cd_SisTubulacao")) Else .CdSisTubulacao = 0
                    If Not Reader("Ic_Ativo") Is DBNull.Value Then .IcAtivo = CBool(Reader("Ic_Ativo")) Else .IcAtivo = False
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(Reader("Ic_Sincronizado")) Else .IcSincronizado = False
                    If Not Reader("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = CInt(Reader("No_ChecksumPAF")) Else .NoChecksumPAF = 0
                    If Not Reader("No_Tanque") Is DBNull.Value Then .NoTanque = CByte(Reader("No_Tanque")) Else .NoTanque = 0
                    If Not Reader("Qt_Capacidade") Is DBNull.Value Then .QtCapacidade = CDec(Reader("Qt_Capacidade")) Else .QtCapacidade = 0
                    If Not Reader("Qt_Estoque") Is DBNull.Value Then .QtEstoque = CDbl(Reader("Qt_Estoque")) Else .QtEstoque = 0
                    If Not Reader("Tp_MedidaTanque") Is DBNull.Value Then .TpMedidaTanque = CByte(Reader("Tp_MedidaTanque")) Else .TpMedidaTanque = 0
                    If Not Reader("Nm_Produto") Is DBNull.Value Then .NmProduto = CStr(Reader("Nm_Produto")) Else .NmProduto = String.Empty
                    If Not Reader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(Reader("No_CheckSum")) Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not Reader Is Nothing Then Reader.Close()
        End Try
        Return Tanque
    End Function
#End Region

#End Region

#Region "Salvar"
    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True; the others are skipped. An empty list, or
    ''' one with no changed items, still completes an empty scope without error.
    ''' </summary>
    Public Sub Salvar(ByRef TanqueBO As List(Of TanqueBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The permission check runs on a connection opened outside any transaction. That
            ' connection is closed, and a new one is opened once the scope exists, so the saves
            ' run while the new scope is the ambient transaction.
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even if the caller already has one.
            ' These saves therefore commit or roll back apart from the caller's work.
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Tanque As TanqueBO In TanqueBO
                    If Tanque.FoiAtualizado Then
                        ' Rebinds each item to this instance's database object before saving.
                        ' Items may have been loaded through another BancoDeDados.
                        Tanque.DefinirBDados(BDados)
                        Tanque._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned without throwing. Leaving the Using block
                ' without Complete disposes the scope uncommitted, so no item in the list is
                ' persisted.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Salvar. Unlike the list form, it does not check FoiAtualizado, so
    ''' _salvar is always called.
    ''' </summary>
    Public Sub Salvar(ByRef TanqueBO As TanqueBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TanqueBO.DefinirBDados(BDados)
                TanqueBO._salvar()
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Novo"
    ''' <summary>
    ''' Only checks the "Alterar" right and returns an empty TanqueBO bound to BDados. The
    ''' connection opened for the check is closed by Finally even though Return happens inside Try.
    ''' </summary>
    Public Function Novo() As TanqueBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New TanqueBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Returns whatever Integer TanqueBO._incluir produces. No TransactionScope is created here, so
    ''' the insert runs under whatever transaction, if any, is already ambient.
    ''' </summary>
    Public Function Incluir(ByRef Tanque As TanqueBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            Tanque.DefinirBDados(BDados)
            Return Tanque._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Runs the update on the connection opened for the permission check, without a transaction
    ''' scope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef Tanque As TanqueBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Tanque.DefinirBDados(BDados)
            Tanque._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes every item in the list inside one new transaction. If any _excluir throws, Complete
    ''' is skipped and none of the deletions are kept. IcSincronizando is accepted but not read in
    ''' this method.
    ''' </summary>
    Public Sub Excluir(ByRef TanqueBO As List(Of TanqueBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Every item is rebound to this instance's BDados so all deletions share the
                ' connection opened inside the scope.
                For Each Tanque In TanqueBO
                    Tanque.DefinirBDados(BDados)
                    Tanque._excluir()
                Next
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Excluir, with the same close, reopen and RequiresNew scope sequence as
    ''' the list form.
    ''' </summary>
    Public Sub Excluir(ByRef TanqueBO As TanqueBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TanqueBO.DefinirBDados(BDados)
                TanqueBO._excluir()
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Acesso"
    ''' <summary>
    ''' Each of the five recognised names sets Autorizado to True. Any other string throws
    ''' ErroGenericoException instead of returning False, so a caller that passes an unlisted name
    ''' fails immediately. Names must match exactly as written, including "Impremir".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Autorizado As Boolean = False
        ' Needs BDados, which is why every public caller opens the connection before calling this
        ' method.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                Autorizado = True
            Case "Incluir"
                Autorizado = True
            Case "Alterar"
                Autorizado = True
            Case "Excluir"
                Autorizado = True
            Case "Impremir"
                Autorizado = True
            Case Else
                ' The message embeds the requested name, e.g. "Imprimir" would produce "...modulo
                ' : Imprimir procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", (dsMetodo + " procure o suporte técnico")))
        End Select

        Return Autorizado
    End Function
#End Region

    ''' <summary>
    ''' Checks the "Consultar" right, then returns the Decimal computed by
    ''' ITanqueDAL._obterMedidaRegua for this tank and QtCentimetro. Here NoTanque is an Integer,
    ''' whereas Obter and Consultar take a Byte.
    ''' </summary>
    Public Function ObterMedidaRegua(ByVal CdPessoaUsuaria As Integer, ByVal NoTanque As Integer, ByVal QtCentimetro As Decimal) As Decimal
        Dim DAL As ITanqueDAL = FabricaDeDados.FabricarTanqueDAL
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Return DAL._obterMedidaRegua(BDados, CdPessoaUsuaria, NoTanque, QtCentimetro)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#Region "METODOS INTERNOS"
    ''' <summary>
    ''' Lists the tanks that the DAL links to the given CdSisTubulacao. There is no permission check
    ''' and no connection handling, so BDados must already be open. Only eight columns are mapped.
    ''' NmProduto, NoCheckSum, NoChecksumPAF and IcSincronizado are not set here and keep whatever
    ''' value a new TanqueBO starts with.
    ''' </summary>
    Friend Function _tanquesLigadosAoSistemaDeTubulacao(CdPessoaUsuaria As Integer, CdSisTubulacao As Integer) As List(Of TanqueBO)
        Dim ITanque As ITanqueDAL = FabricaDeDados.FabricarTanqueDAL
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim Lista As New List(Of TanqueBO)
        Try

            Reader = ITanque._tanquesLigadosAoSistemaDeTubulacao(BDados, CdPessoaUsuaria, CdSisTubulacao)
            While Reader.Read

                Dim Tanque As New TanqueBO(BDados)
                With Tanque
                    If Not Reader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(Reader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If Not Reader("Cd_Produto") Is DBNull.Value Then .CdProduto = CInt(Reader("Cd_Produto")) Else .CdProduto = 0
                    ' The filter arrives as an Integer but is read back through CByte, so a stored
                    ' value above 255 throws OverflowException while the list is being built.
                    If Not Reader("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CByte(Reader("Cd_SisTubulacao")) Else .CdSisTubulacao = 0
                    If Not Reader("Ic_Ativo") Is DBNull.Value Then .IcAtivo = CBool(Reader("Ic_Ativo")) Else .IcAtivo = False
                    If Not Reader("No_Tanque") Is DBNull.Value Then .NoTanque = CByte(Reader("No_Tanque")) Else .NoTanque = 0
                    If Not Reader("Qt_Capacidade") Is DBNull.Value Then .QtCapacidade = CDec(Reader("Qt_Capacidade")) Else .QtCapacidade = 0
                    If Not Reader("Qt_Estoque") Is DBNull.Value Then .QtEstoque = CDbl(Reader("Qt_Estoque")) Else .QtEstoque = 0
                    If Not Reader("Tp_MedidaTanque") Is DBNull.Value Then .TpMedidaTanque = CByte(Reader("Tp_MedidaTanque")) Else .TpMedidaTanque = 0

                End With
                Lista.Add(Tanque)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader. The connection stays open for the caller that opened it.
            If Not Reader Is Nothing Then Reader.Close()
        End Try
        Return Lista
    End Function
#End Region


End Class
