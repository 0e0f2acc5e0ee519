''' <summary>
''' Business-layer access to result-center records. Each public method opens the shared
''' BancoDeDados, checks the requested operation with _acessoPermitido, and then takes one of two
''' paths. Reads go through a DAL from FabricaDeDados and map each row into a CentroDeResultadoBO.
''' Writes hand each BO the same BancoDeDados and call its own _salvar, _incluir, _alterar or
''' _excluir. Batch saves and deletes run inside a new TransactionScope, so one failure undoes the
''' whole batch. The Friend _consultar and _obter neither open nor close the connection, so the
''' caller must already have BDados open, for example inside its own transaction.
''' </summary>
Public Class CentroDeResultadoBP
    ''' <summary>
    ''' Set once by a constructor and shared by every method and by every BO this class creates or
    ''' saves, so all of them work on one connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Kept only for _acessoPermitido, which resolves the current user from it together with
    ''' BDados.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
#Region "Construtores"
    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CentroDeResultadoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the chosen module, always passing an empty second argument. A
    ''' module value with no matching Case leaves _BDados as Nothing, and any later call that
    ''' touches BDados then fails with a null reference.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Compras
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Compras, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ContasPagar
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ContasPagar, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ContasReceber
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ContasReceber, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CtaCorrente
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CtaCorrente, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GeralERP
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GeralERP, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Bancario
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Bancario, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Vendas
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Vendas, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Globalizacao
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Globalizacao, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Associacao
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Associacao, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV, "")
        End Select

        ' Stored after the database is chosen, whether or not a Case matched.
        Me._usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Lets code in the same assembly reuse a BancoDeDados it already holds, so both objects work
    ''' on one instance instead of creating a new one per module.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region
#Region "Propriedades da Classe"

    ''' <summary>
    ''' Returns the same instance the methods use, not a copy, so opening or closing it from outside
    ''' affects this object.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property
#End Region

#Region "Eventos Delegados"
    ''' <summary>
    ''' Declared for progress messages, but nothing in this class raises it.
    ''' </summary>
    Public Event AndamentoCentroDeResultado(ByVal DsAndamento As String)
#End Region

#Region "Metodos"

#Region "Métodos Públicos"

    ''' <summary>
    ''' Consultar
    ''' </summary>
    ''' <param name="CdCentroDeResultado">Codigo do CentroDeResultado</param>       
    ''' <returns>Retorna uma coleção de CentroDeResultado</returns>
    Public Function Consultar(Optional CdCentroDeResultado As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As List(Of CentroDeResultadoBO)

        ' A new DAL is obtained from the factory on every call; it keeps no state here beyond the
        ' reader it returns.
        Dim vCentroDeResultado As ICentroDeResultadoDAL = FabricaDeDados.FabricarCentroDeResultadoDAL()

        Dim vDBDataReader As Common.DbDataReader = Nothing
        Dim vColecaoCentroDeResultado As New List(Of CentroDeResultadoBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' the user up through BDados.
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The two codes, zero by default, go straight to the DAL, which decides how zero
            ' filters the rows.
            vDBDataReader = vCentroDeResultado._consultar(BDados, CdCentroDeResultado, CdPessoaUsuaria)

            ' One BO per row. An empty result gives an empty list, never Nothing.
            Do While vDBDataReader.Read

                ' Each BO receives BDados so it can later save or delete itself through the same
                ' connection.
                Dim vCentroDeResultadoBO As New CentroDeResultadoBO(BDados)

                With vCentroDeResultadoBO
                    ' Each column is tested for DBNull before assignment. NULL codes, flag and
                    ' checksum become Nothing, the default of the property type. A NULL name
                    ' becomes String.Empty, so callers always get a non-null name.
                    If Not vDBDataReader("Cd_CentroDeResultado") Is DBNull.Value Then
                        .CdCentroDeResultado = vDBDataReader("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = Nothing
                    End If
                    If Not vDBDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = vDBDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not vDBDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = vDBDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not vDBDataReader("Nm_CentroDeResultado") Is DBNull.Value Then
                        .NmCentroDeResultado = vDBDataReader("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    If Not vDBDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = vDBDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With

                vColecaoCentroDeResultado.Add(vCentroDeResultadoBO)

            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure. The reader is still Nothing if the permission check
            ' or the DAL call threw, hence the test before Close.
            BDados.FecharConexao()
            If Not vDBDataReader Is Nothing Then vDBDataReader.Close()
        End Try

        ' Reached only when no exception was thrown; errors surface to the caller through the
        ' rethrow above.
        Return vColecaoCentroDeResultado

    End Function
    ''' <summary>
    ''' Consultar
    ''' </summary>
    ''' <param name="CdCentroDeResultado">Codigo do CentroDeResultado</param>
    ''' <param name="CdPessoaUsuaria">Codigo da CdPessoaUsuaria</param>
    ''' <returns>Retorna um CentroDeResultado</returns>
    Public Function Obter(ByRef CdCentroDeResultado As Integer, ByRef CdPessoaUsuaria As Integer) As CentroDeResultadoBO

        ' For Integer, "= Nothing" means "= 0". The guard throws only when both codes are zero:
        ' (5, 0) or (0, 7) passes, (0, 0) throws.
        If CdCentroDeResultado = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da CentroDeResultado, não foi informado o código para pesquisa")
        End If

        Dim vCentroDeResultadoDAL As ICentroDeResultadoDAL = FabricaDeDados.FabricarCentroDeResultadoDAL()

        ' Not initialized explicitly, but a VB local starts as Nothing, so the Finally test still
        ' works when the DAL call never ran.
        Dim vDBDataReader As Common.DbDataReader
        Dim vCentroDeResultadoBO As CentroDeResultadoBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            vDBDataReader = vCentroDeResultadoDAL._obter(BDados, CdCentroDeResultado, CdPessoaUsuaria)

            ' Only the first row is read. With no row the method returns Nothing rather than
            ' throwing.
            If vDBDataReader.Read Then
                vCentroDeResultadoBO = New CentroDeResultadoBO(BDados)
                With vCentroDeResultadoBO
                    If Not vDBDataReader("Cd_CentroDeResultado") Is DBNull.Value Then
                        .CdCentroDeResultado = vDBDataReader("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = Nothing
                    End If
                    If Not vDBDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = vDBDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not vDBDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = vDBDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not vDBDataReader("Nm_CentroDeResultado") Is DBNull.Value Then
                        .NmCentroDeResultado = vDBDataReader("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    If Not vDBDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = vDBDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Same cleanup order as Consultar: connection closed, then the reader if one was
            ' obtained.
            BDados.FecharConexao()
            If Not vDBDataReader Is Nothing Then vDBDataReader.Close()
        End Try

        ' Nothing means no record matched the given codes.
        Return vCentroDeResultadoBO

    End Function


#Region "Consultar Com Transação"
    ''' <summary>
    ''' Consultar
    ''' </summary>
    ''' <param name="CdCentroDeResultado">Codigo do CentroDeResultado</param>       
    ''' <returns>Retorna uma coleção de CentroDeResultado</returns>
    Friend Function _consultar(Optional CdCentroDeResultado As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As List(Of CentroDeResultadoBO)

        ' Same mapping as Consultar, but it never opens or closes the connection. BDados must
        ' already be open, and it stays open for the caller's further work, such as other steps in
        ' the same transaction.
        Dim vCentroDeResultado As ICentroDeResultadoDAL = FabricaDeDados.FabricarCentroDeResultadoDAL()

        Dim vDBDataReader As Common.DbDataReader = Nothing
        Dim vColecaoCentroDeResultado As New List(Of CentroDeResultadoBO)

        Try

            ' Runs on the connection the caller opened; an unknown operation name would throw here
            ' before any query.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader comes from the caller's open connection, so closing it below does not end
            ' the caller's session.
            vDBDataReader = vCentroDeResultado._consultar(BDados, CdCentroDeResultado, CdPessoaUsuaria)

            Do While vDBDataReader.Read

                ' Column handling matches Consultar: DBNull becomes Nothing, and a NULL name
                ' becomes String.Empty.
                Dim vCentroDeResultadoBO As New CentroDeResultadoBO(BDados)

                With vCentroDeResultadoBO
                    If Not vDBDataReader("Cd_CentroDeResultado") Is DBNull.Value Then
                        .CdCentroDeResultado = vDBDataReader("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = Nothing
                    End If
                    If Not vDBDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = vDBDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not vDBDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = vDBDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not vDBDataReader("Nm_CentroDeResultado") Is DBNull.Value Then
                        .NmCentroDeResultado = vDBDataReader("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    If Not vDBDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = vDBDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With

                vColecaoCentroDeResultado.Add(vCentroDeResultadoBO)

            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left for the caller to close.
            If Not vDBDataReader Is Nothing Then vDBDataReader.Close()
        End Try

        Return vColecaoCentroDeResultado

    End Function
    ''' <summary>
    ''' Consultar
    ''' </summary>
    ''' <param name="CdCentroDeResultado">Codigo do CentroDeResultado</param>
    ''' <param name="CdPessoaUsuaria">Codigo da CdPessoaUsuaria</param>
    ''' <returns>Retorna um CentroDeResultado</returns>
    Friend Function _obter(ByRef CdCentroDeResultado As Integer, ByRef CdPessoaUsuaria As Integer) As CentroDeResultadoBO

        ' Same zero guard as Obter: at least one code must be non-zero.
        If CdCentroDeResultado = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da CentroDeResultado, não foi informado o código para pesquisa")
        End If

        Dim vCentroDeResultadoDAL As ICentroDeResultadoDAL = FabricaDeDados.FabricarCentroDeResultadoDAL()

        Dim vDBDataReader As Common.DbDataReader
        Dim vCentroDeResultadoBO As CentroDeResultadoBO = Nothing

        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            ' Uses the caller's open connection, as in _consultar.
            vDBDataReader = vCentroDeResultadoDAL._obter(BDados, CdCentroDeResultado, CdPessoaUsuaria)

            ' First row only; no row leaves the result as Nothing.
            If vDBDataReader.Read Then
                vCentroDeResultadoBO = New CentroDeResultadoBO(BDados)
                With vCentroDeResultadoBO
                    If Not vDBDataReader("Cd_CentroDeResultado") Is DBNull.Value Then
                        .CdCentroDeResultado = vDBDataReader("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = Nothing
                    End If
                    If Not vDBDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = vDBDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not vDBDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = vDBDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not vDBDataReader("Nm_CentroDeResultado") Is DBNull.Value Then
                        .NmCentroDeResultado = vDBDataReader("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If
                    If Not vDBDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = vDBDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released; connection lifetime belongs to the caller.
            If Not vDBDataReader Is Nothing Then vDBDataReader.Close()
        End Try

        Return vCentroDeResultadoBO

    End Function

#End Region
    ''' <summary>
    ''' Salvar
    ''' </summary>
    ''' <param name="CentroDeResultadoBO">Objeto Bo com dados a serem Salvos</param>

    Public Sub Salvar(ByRef CentroDeResultadoBO As List(Of CentroDeResultadoBO))
        ' Saves only the modified items of a list as one all-or-nothing unit.
        Try

            ' Opened only so the permission check can reach the user data.
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed here so it is reopened inside the TransactionScope below, where the ambient
            ' transaction exists.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction separate from any ambient one the caller may have,
            ' so this batch commits or rolls back on its own.
            Using vTransaction As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Items whose FoiAtualizado is False are skipped. A list with nothing modified
                ' still opens and completes an empty scope.
                For Each vItem As CentroDeResultadoBO In CentroDeResultadoBO
                    If vItem.FoiAtualizado Then
                        ' Rebinds each item to this BP's BancoDeDados, whichever connection it
                        ' held before.
                        vItem.DefinirBDados(BDados)
                        vItem._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeded. An exception skips Complete, and
                ' disposing the scope then rolls back all items saved so far.
                vTransaction.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether the batch committed, rolled back or failed the
            ' permission check.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Salvar
    ''' </summary>
    ''' <param name="CentroDeResultadoBO">Objeto Bo com dados a serem Salvos</param>

    Public Sub Salvar(ByRef CentroDeResultadoBO As CentroDeResultadoBO)
        ' Single-item version of the batch save. It calls _salvar without looking at
        ' FoiAtualizado.
        Try

            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed before the scope for the same reason as in the list overload: the reopen must
            ' happen inside the transaction.
            BDados.FecharConexao()

            Using vTransaction As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CentroDeResultadoBO.DefinirBDados(BDados)
                CentroDeResultadoBO._salvar()
                ' Without this call the scope rolls back on dispose even when _salvar succeeded.
                vTransaction.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Novo
    ''' </summary>    
    ''' <returns>na Memória um CentroDeResultado</returns>
    Public Function Novo() As CentroDeResultadoBO

        ' Opens the connection only for the "Incluir" permission check. The returned BO is not
        ' saved; it keeps BDados for a later Incluir or Salvar.
        Try
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New CentroDeResultadoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the return value is built, so the new BO holds a BancoDeDados that is
            ' closed by the time the caller receives it.
            BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Incluir
    ''' </summary>
    ''' <param name="CentroDeResultado">Objeto CentroDeResultado com dados a serem Incluídos</param>
    Public Function Incluir(ByRef CentroDeResultado As CentroDeResultadoBO) As Integer
        ' Inserts one record directly, with no TransactionScope, so it joins whatever transaction
        ' the caller has in effect. It returns the Integer produced by the BO's _incluir.
        Try
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Binds the BO to this BP's connection before inserting, so the insert runs on the
            ' connection just opened.
            CentroDeResultado.DefinirBDados(BDados)
            Return CentroDeResultado._incluir

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Alterar
    ''' </summary>
    ''' <param name="CentroDeResultado">Objeto CentroDeResultado com dados a serem Alterados</param>
    Public Sub Alterar(ByRef CentroDeResultado As CentroDeResultadoBO)
        ' Updates one record with no TransactionScope and without checking FoiAtualizado; _alterar
        ' is always called.
        Try
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Same rebinding as in Incluir, so the update uses the open connection.
            CentroDeResultado.DefinirBDados(BDados)
            CentroDeResultado._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Excluir
    ''' </summary>
    ''' <param name="CentroDeResultadoBO">Objeto Bo com dados a serem Salvos</param>

    Public Sub Excluir(ByRef CentroDeResultadoBO As List(Of CentroDeResultadoBO), Optional IcSincronizando As Boolean = False)
        ' Deletes every item in the list, modified or not, inside one new transaction. A failure
        ' on any item rolls back the deletes already made.
        Try

            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed here so the reopen at the start of the scope happens inside the new
            ' transaction.
            BDados.FecharConexao()

            Using vTransaction As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each vItem As CentroDeResultadoBO In CentroDeResultadoBO
                    vItem.DefinirBDados(BDados)
                    vItem._excluir()
                Next
                ' Only reached when every _excluir returned normally.
                vTransaction.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Excluir
    ''' </summary>
    ''' <param name="CentroDeResultadoBO">Objeto Bo com dados a serem Salvos</param>
    Public Sub Excluir(ByRef CentroDeResultadoBO As CentroDeResultadoBO, Optional IcSincronizando As Boolean = False)


        ' Single-item delete in its own RequiresNew transaction. The pattern matches the list
        ' overload: permission check, close, reopen inside the scope, then complete.
        Try

            BDados.AbrirConexao()


            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using vTransaction As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CentroDeResultadoBO.DefinirBDados(BDados)
                ' If this throws, Complete is skipped and the scope rolls back on dispose.
                CentroDeResultadoBO._excluir()
                vTransaction.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every path, including a failed permission check.
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Funções Privadas"
    ''' <summary>
    ''' The operation name must match a Case label exactly as written. The five listed names return
    ''' True; any other name throws ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim vAcessoPermitido As Boolean = False

        ' Runs before the name is checked, through the same BancoDeDados; callers therefore open
        ' BDados before calling this method.
        Dim vUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                vAcessoPermitido = True
            Case "Incluir"
                vAcessoPermitido = True
            Case "Alterar"
                vAcessoPermitido = True
            Case "Excluir"
                vAcessoPermitido = True
            Case "Impremir"
                vAcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Only reached for one of the listed names, so the value returned is True whenever this
        ' line runs.
        Return vAcessoPermitido
    End Function
#End Region

#End Region

End Class
