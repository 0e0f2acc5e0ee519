' Business-layer access to tax-type records: each public method opens the shared BancoDeDados
' connection, runs a permission check, delegates to a DAL object from FabricaDeDados or to the
' TipoImpostoBO's own save, insert, update or delete methods, and closes the connection in
' Finally. Reads turn each reader row into a TipoImpostoBO, replacing DBNull with defaults. Save
' and delete open a RequiresNew TransactionScope, so the whole batch commits or rolls back
' together. The Friend constructor and the Friend _consultar/_obter variants let other business
' classes reuse their own already-open BancoDeDados without this class opening or closing it.
Imports BriviLio.Valor.Comum

Public Class TipoImpostoBP

    ''' <summary>
    ''' Connection wrapper shared by every method and handed to each TipoImpostoBO built or saved
    ''' here, so all of them talk to the same database object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    Public Sub New()
        ' Always throws, so a TipoImpostoBP can only be built with a module and user, or with an
        ' existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoImpostoBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

        ' Each listed module gets its own BancoDeDados built with that module and an empty second
        ' argument. A module value not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.AC
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.AC, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.AD
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.AD, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CP
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CP, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.EB
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.EB, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.EP
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.EP, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NE
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NE, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PY
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PY, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NW
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NW, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CT
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CT, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CF
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CF, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CZ
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CZ, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, so work done through _consultar
    ''' and _obter runs on whatever connection, and any ambient transaction, the caller already has
    ''' open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#Region "Propriedades"
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

#Region "Andamento Processo"
    ''' <summary>
    ''' Progress notification carrying a text description for subscribers.
    ''' </summary>
    Public Event AndamentoTipoImposto(ByVal DsAndamento As String)


#End Region

#Region "Métodos"

    ''' <summary>
    ''' Passing 0 (the default) hands 0 to the DAL's _consultar. The result is an empty list when
    ''' the reader returns no rows, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdTipoImposto As Integer = 0) As List(Of TipoImpostoBO)
        Dim TipoImpostoDAL As ITipoImpostoDAL = FabricaDeDados.FabricarTipoImpostoDAL()
        Dim dbResult As Common.DbDataReader = Nothing
        Dim TipoImpostoCol As New List(Of TipoImpostoBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto using this BancoDeDados.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dbResult = TipoImpostoDAL._consultar(BDados, CdTipoImposto)

            Do While dbResult.Read()
                ' Each BO is created bound to BDados so later saves on it use the same connection.
                Dim oTipoImposto As New TipoImpostoBO(BDados)
                With oTipoImposto

                    ' Every column is checked for DBNull before assignment. For example, a row
                    ' with Cd_TipoImposto 5 and a NULL Ds_TipoImposto yields CdTipoImposto 5 and
                    ' DsTipoImposto String.Empty, while NULL Ic_Sincronizado and No_CheckSum
                    ' become False and 0.
                    If dbResult.Item("Cd_TipoImposto") IsNot System.DBNull.Value Then
                        oTipoImposto.CdTipoImposto = dbResult.Item("Cd_TipoImposto")
                    Else
                        oTipoImposto.CdTipoImposto = 0
                    End If

                    If dbResult.Item("Ds_TipoImposto") IsNot System.DBNull.Value Then
                        oTipoImposto.DsTipoImposto = dbResult.Item("Ds_TipoImposto")
                    Else
                        oTipoImposto.DsTipoImposto = String.Empty
                    End If

                    If dbResult.Item("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        oTipoImposto.IcSincronizado = dbResult.Item("Ic_Sincronizado")
                    Else
                        oTipoImposto.IcSincronizado = False
                    End If

                    If dbResult.Item("No_CheckSum") IsNot System.DBNull.Value Then
                        oTipoImposto.NoCheckSum = dbResult.Item("No_CheckSum")
                    Else
                        oTipoImposto.NoCheckSum = 0
                    End If

                End With
                TipoImpostoCol.Add(oTipoImposto)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed first and the reader afterwards, and only if the DAL call
            ' got far enough to assign one.
            BDados.FecharConexao()
            If dbResult IsNot Nothing Then
                dbResult.Close()
            End If
        End Try
        Return TipoImpostoCol
    End Function

    ''' <summary>
    ''' A code of 0 is rejected before any connection is opened. A code with no matching row returns
    ''' Nothing rather than throwing.
    ''' </summary>
    Public Function Obter(ByRef CdTipoImposto As Integer) As TipoImpostoBO
        If CdTipoImposto = 0 Then
            Throw New Exception("Erro na consulta da TipoImposto, não foi informado o código para pesquisa")
        End If

        Dim TipoImpostoDAL As ITipoImpostoDAL = FabricaDeDados.FabricarTipoImpostoDAL()
        Dim dbResult As Common.DbDataReader
        Dim oTipoImposto As TipoImpostoBO = Nothing
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dbResult = TipoImpostoDAL._obter(BDados, CdTipoImposto)

            ' Only the first row is read, so any extra rows the DAL returns are ignored.
            If dbResult.Read() Then
                oTipoImposto = New TipoImpostoBO(BDados)
                With oTipoImposto

                    If dbResult.Item("Cd_TipoImposto") IsNot System.DBNull.Value Then
                        oTipoImposto.CdTipoImposto = dbResult.Item("Cd_TipoImposto")
                    Else
                        oTipoImposto.CdTipoImposto = 0
                    End If

                    If dbResult.Item("Ds_TipoImposto") IsNot System.DBNull.Value Then
                        oTipoImposto.DsTipoImposto = dbResult.Item("Ds_TipoImposto")
                    Else
                        oTipoImposto.DsTipoImposto = String.Empty
                    End If

                    If dbResult.Item("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        oTipoImposto.IcSincronizado = dbResult.Item("Ic_Sincronizado")
                    Else
                        oTipoImposto.IcSincronizado = False
                    End If

                    If dbResult.Item("No_CheckSum") IsNot System.DBNull.Value Then
                        oTipoImposto.NoCheckSum = dbResult.Item("No_CheckSum")
                    Else
                        oTipoImposto.NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dbResult IsNot Nothing Then
                dbResult.Close()
            End If
        End Try
        Return oTipoImposto
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing the connection, so the caller must
    ''' already hold BDados open, typically through the Friend constructor. Only the reader is
    ''' closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTipoImposto As Integer = 0) As List(Of TipoImpostoBO)
        Dim TipoImpostoDAL As ITipoImpostoDAL = FabricaDeDados.FabricarTipoImpostoDAL()
        Dim dbResult As Common.DbDataReader = Nothing
        Dim TipoImpostoCol As New List(Of TipoImpostoBO)

        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dbResult = TipoImpostoDAL._consultar(BDados, CdTipoImposto)

            Do While dbResult.Read()
                Dim oTipoImposto As New TipoImpostoBO(BDados)
                With oTipoImposto

                    If dbResult.Item("Cd_TipoImposto") IsNot System.DBNull.Value Then
                        oTipoImposto.CdTipoImposto = dbResult.Item("Cd_TipoImposto")
                    Else
                        oTipoImposto.CdTipoImposto = 0
                    End If

                    If dbResult.Item("Ds_TipoImposto") IsNot System.DBNull.Value Then
                        oTipoImposto.DsTipoImposto = dbResult.Item("Ds_TipoImposto")
                    Else
                        oTipoImposto.DsTipoImposto = String.Empty
                    End If

                    If dbResult.Item("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        oTipoImposto.IcSincronizado = dbResult.Item("Ic_Sincronizado")
                    Else
                        oTipoImposto.IcSincronizado = False
                    End If

                    If dbResult.Item("No_CheckSum") IsNot System.DBNull.Value Then
                        oTipoImposto.NoCheckSum = dbResult.Item("No_CheckSum")
                    Else
                        oTipoImposto.NoCheckSum = 0
                    End If

                End With
                TipoImpostoCol.Add(oTipoImposto)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If dbResult IsNot Nothing Then
                dbResult.Close()
            End If
        End Try
        Return TipoImpostoCol
    End Function

    ''' <summary>
    ''' Connection-neutral form of Obter: zero is still rejected and a missing row still yields
    ''' Nothing, but opening and closing BDados is left to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdTipoImposto As Integer) As TipoImpostoBO
        If CdTipoImposto = 0 Then
            Throw New Exception("Erro na consulta da TipoImposto, não foi informado o código para pesquisa")
        End If

        Dim TipoImpostoDAL As ITipoImpostoDAL = FabricaDeDados.FabricarTipoImpostoDAL()
        Dim dbResult As Common.DbDataReader
        Dim oTipoImposto As TipoImpostoBO = Nothing
        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dbResult = TipoImpostoDAL._obter(BDados, CdTipoImposto)

            If dbResult.Read() Then
                oTipoImposto = New TipoImpostoBO(BDados)
                With oTipoImposto

                    If dbResult.Item("Cd_TipoImposto") IsNot System.DBNull.Value Then
                        oTipoImposto.CdTipoImposto = dbResult.Item("Cd_TipoImposto")
                    Else
                        oTipoImposto.CdTipoImposto = 0
                    End If

                    If dbResult.Item("Ds_TipoImposto") IsNot System.DBNull.Value Then
                        oTipoImposto.DsTipoImposto = dbResult.Item("Ds_TipoImposto")
                    Else
                        oTipoImposto.DsTipoImposto = String.Empty
                    End If

                    If dbResult.Item("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        oTipoImposto.IcSincronizado = dbResult.Item("Ic_Sincronizado")
                    Else
                        oTipoImposto.IcSincronizado = False
                    End If

                    If dbResult.Item("No_CheckSum") IsNot System.DBNull.Value Then
                        oTipoImposto.NoCheckSum = dbResult.Item("No_CheckSum")
                    Else
                        oTipoImposto.NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dbResult IsNot Nothing Then
                dbResult.Close()
            End If
        End Try

        Return oTipoImposto
    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True. All of them share one new transaction, so
    ''' a failure on any item rolls back the ones already saved.
    ''' </summary>
    Public Sub Salvar(ByRef TipoImpostoBO As List(Of TipoImpostoBO))
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed so it can be reopened inside
            ' the TransactionScope, where opening it enlists it in the new ambient transaction.
            BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even if the caller is already inside
            ' one, so this batch commits or rolls back on its own.
            Using trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oTipoImposto As TipoImpostoBO In TipoImpostoBO
                    If oTipoImposto.FoiAtualizado = True Then
                        ' Rebinding each item to this BancoDeDados makes its _salvar run on the
                        ' connection enlisted in the scope, even if the item was built elsewhere.
                        oTipoImposto.DefinirBDados(BDados)
                        oTipoImposto._salvar()
                    End If
                Next
                ' Complete must be the last step inside Using. If an exception skips it, disposing
                ' the scope rolls back every save made in the loop.
                trans.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form: saves unconditionally, without looking at FoiAtualizado, inside its own
    ''' RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef TipoImpostoBO As TipoImpostoBO)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoImpostoBO.DefinirBDados(BDados)
                TipoImpostoBO._salvar()
                trans.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the Alterar permission rather than Incluir. The returned BO is bound to BDados, but
    ''' the Finally block closes the connection before the caller receives it, so the object holds a
    ''' closed connection until a later call reopens it.
    ''' </summary>
    Public Function Novo() As TipoImpostoBO
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New TipoImpostoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' The Integer returned is whatever TipoImpostoBO._incluir produces. Unlike Salvar and Excluir,
    ''' no TransactionScope is opened, so the insert runs directly on the connection.
    ''' </summary>
    Public Function Incluir(ByRef TipoImposto As TipoImpostoBO) As Integer
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            TipoImposto.DefinirBDados(BDados)
            Return TipoImposto._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates through the BO's _alterar on this connection without a TransactionScope, and the
    ''' connection is closed afterwards whether or not it succeeds.
    ''' </summary>
    Public Sub Alterar(ByRef TipoImposto As TipoImpostoBO)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            TipoImposto.DefinirBDados(BDados)
            TipoImposto._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction, so either all deletions commit or none do.
    ''' </summary>
    Public Sub Excluir(ByRef TipoImpostoBO As List(Of TipoImpostoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' As in Salvar, the permission-check connection is closed and reopened inside the
            ' scope so the deletions enlist in the transaction.
            BDados.FecharConexao()
            Using trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                For Each oTipoImposto As TipoImpostoBO In TipoImpostoBO
                    oTipoImposto.DefinirBDados(BDados)
                    oTipoImposto._excluir()
                Next
                trans.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete in its own RequiresNew transaction. Completing the scope before End Using
    ''' is what commits it.
    ''' </summary>
    Public Sub Excluir(ByRef TipoImpostoBO As TipoImpostoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                TipoImpostoBO.DefinirBDados(BDados)
                TipoImpostoBO._excluir()

                trans.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Loads the user through Contexto before checking the method name, so every call needs BDados
    ''' usable at that moment. This is why the public methods open the connection first. Each of the
    ''' five recognised names returns True regardless of the loaded user. Any other string throws
    ''' ErroGenericoException with the name in the message, so callers must pass one of these exact
    ''' literals.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim RetornoValidacao As Boolean = False
        Dim oUsuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                RetornoValidacao = True
            Case "Incluir"
                RetornoValidacao = True
            Case "Alterar"
                RetornoValidacao = True
            Case "Excluir"
                RetornoValidacao = True
            Case "Impremir"
                RetornoValidacao = True
            Case Else
                ' The message is built by appending the support text to the method name before
                ' formatting, so the placeholder receives both together.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return RetornoValidacao
    End Function

#End Region

End Class
