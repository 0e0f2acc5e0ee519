' Reads, saves, inserts, updates and deletes favorite-report records (RelatorioFavoritoBO) for one
' system module and user. Each public method opens the connection held in BDados, runs the
' _acessoPermitido check, then either reads rows through the data-access object from
' FabricaDeDados or hands BDados to each record and calls that record's own persistence method.
' The Finally block closes the connection again. The Friend readers do the same reading but never
' open or close the connection. Batch saves and deletes run inside a new TransactionScope, so a
' failure part-way leaves none of the batch committed.
Imports BriviLio.Valor.Comum.Enumerador

Public Class RelatorioFavoritoBP




#Region "Propriedades"
    ''' <summary>
    ''' Connection wrapper shared by every operation in this class. It is also given to each
    ''' RelatorioFavoritoBO, through its constructor or DefinirBDados, so the record's own reads and
    ''' writes use the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New BriviLio.Valor.ContrutorBPSemModuloException("Chamada ao Construtor da Classe RelatorioFavoritoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module, with an empty second argument in every case. A
    ''' module value not listed here leaves _BDados as Nothing, and any later method that uses
    ''' BDados then fails with a NullReferenceException.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.ADM
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ADM, "")
            Case ModuloSistema.BOL
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BOL, "")
            Case ModuloSistema.CFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CFE, "")
            Case ModuloSistema.NFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFE, "")
            Case ModuloSistema.OFX
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OFX, "")
            Case ModuloSistema.NFSE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSE, "")
            Case ModuloSistema.CTE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTE, "")
            Case ModuloSistema.INV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.INV, "")
            Case ModuloSistema.ECF
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ECF, "")
            Case ModuloSistema.HIS
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.HIS, "")
            Case ModuloSistema.ORC
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ORC, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Lets code in the same assembly reuse a BancoDeDados it already manages. _consultar and
    ''' _obter are the readers that leave that connection's open or closed state to the caller.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public Event AndamentoRelatorioFavorito(ByVal DsAndamento As String)


#Region "Funções"
    ''' <summary>
    ''' Returns every row the DAL query yields for the three codes, as a new list. The list is empty
    ''' when there are no rows. The zero defaults are passed to the DAL unchanged.
    ''' </summary>
    Public Function Consultar(
                                Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                 Optional ByVal CdRelatorio As Integer = 0, _
                                 Optional ByVal CdUsuario As Integer = 0 _
                             ) As System.Collections.Generic.List(Of RelatorioFavoritoBO)
        Dim DAL As IRelatorioFavoritoDAL = FabricaDeDados.FabricarRelatorioFavoritoDAL()
        Dim LDR As System.Data.Common.DbDataReader = Nothing
        Dim LsRelatorioFavoritoBO As New System.Collections.Generic.List(Of RelatorioFavoritoBO)

        Try

            ' The connection is opened before the permission check, so both the user lookup inside
            ' _acessoPermitido and the query run on it.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")

            ' Each row read becomes one new RelatorioFavoritoBO bound to BDados, added in reader
            ' order.
            LDR = DAL._consultar(BDados, CdPessoaUsuaria, CdRelatorio, CdUsuario)
            While LDR.Read
                Dim RelatorioFavorito As New RelatorioFavoritoBO(BDados)
                With RelatorioFavorito
                    ' Each column is copied only when it is not DBNull. Otherwise Nothing is
                    ' assigned, which for a value-type property gives its default, for example 0
                    ' for an Integer.
                    If LDR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = LDR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If LDR.Item("Cd_Relatorio") IsNot DBNull.Value Then
                        .CdRelatorio = LDR.Item("Cd_Relatorio")
                    Else
                        .CdRelatorio = Nothing
                    End If
                    If LDR.Item("Cd_Usuario") IsNot DBNull.Value Then
                        .CdUsuario = LDR.Item("Cd_Usuario")
                    Else
                        .CdUsuario = Nothing
                    End If
                    If LDR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = LDR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If LDR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = LDR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                LsRelatorioFavoritoBO.Add(RelatorioFavorito)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error. LDR starts as Nothing, so a failure before the query
            ' does not touch a missing reader.
            Me.BDados.FecharConexao()
            If LDR IsNot Nothing Then LDR.Close()
        End Try
        Return LsRelatorioFavoritoBO
    End Function
    ''' <summary>
    ''' Looks up a single record by its codes. Only the first row returned is mapped, and Nothing is
    ''' returned when there is no row.
    ''' </summary>
    Public Function Obter( _
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef CdRelatorio As Integer, _
                              ByRef CdUsuario As Integer _
                            ) As RelatorioFavoritoBO
        ' With And, all three comparisons are evaluated. The exception is raised only when every
        ' code is zero: (0, 7, 0) passes, while (0, 0, 0) throws before any connection is opened.
        If CdPessoaUsuaria = 0 And CdRelatorio = 0 And CdUsuario = 0 Then Throw New Exception("Erro na consulta da RelatorioFavorito, não foi informado o código para pesquisa")
        Dim DAL As IRelatorioFavoritoDAL = FabricaDeDados.FabricarRelatorioFavoritoDAL()
        Dim LDR As System.Data.Common.DbDataReader = Nothing
        Dim RelatorioFavoritoBO As RelatorioFavoritoBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")

            LDR = DAL._obter(BDados, CdPessoaUsuaria, CdRelatorio, CdUsuario)
            ' A single Read, so any further rows from the DAL are ignored.
            If LDR.Read Then
                RelatorioFavoritoBO = New RelatorioFavoritoBO(BDados)
                With RelatorioFavoritoBO
                    If LDR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = LDR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If LDR.Item("Cd_Relatorio") IsNot DBNull.Value Then
                        .CdRelatorio = LDR.Item("Cd_Relatorio")
                    Else
                        .CdRelatorio = Nothing
                    End If
                    If LDR.Item("Cd_Usuario") IsNot DBNull.Value Then
                        .CdUsuario = LDR.Item("Cd_Usuario")
                    Else
                        .CdUsuario = Nothing
                    End If
                    If LDR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = LDR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If LDR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = LDR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If LDR IsNot Nothing Then LDR.Close()
        End Try
        Return RelatorioFavoritoBO
    End Function

#End Region
#Region "Métodos Sobrecarregados"

#End Region
#Region "Métodos Internos"
    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados. The caller must already
    ''' have the connection open, for example through the Friend constructor.
    ''' </summary>
    Friend Function _consultar(
                                Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                 Optional ByVal CdRelatorio As Integer = 0, _
                                 Optional ByVal CdUsuario As Integer = 0 _
                             ) As System.Collections.Generic.List(Of RelatorioFavoritoBO)
        Dim DAL As IRelatorioFavoritoDAL = FabricaDeDados.FabricarRelatorioFavoritoDAL()
        Dim LDR As System.Data.Common.DbDataReader = Nothing
        Dim LsRelatorioFavoritoBO As New System.Collections.Generic.List(Of RelatorioFavoritoBO)

        Try
            If Not _acessoPermitido("Consultar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")


            LDR = DAL._consultar(BDados, CdPessoaUsuaria, CdRelatorio, CdUsuario)
            While LDR.Read
                Dim RelatorioFavorito As New RelatorioFavoritoBO(BDados)
                With RelatorioFavorito
                    If LDR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = LDR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If LDR.Item("Cd_Relatorio") IsNot DBNull.Value Then
                        .CdRelatorio = LDR.Item("Cd_Relatorio")
                    Else
                        .CdRelatorio = Nothing
                    End If
                    If LDR.Item("Cd_Usuario") IsNot DBNull.Value Then
                        .CdUsuario = LDR.Item("Cd_Usuario")
                    Else
                        .CdUsuario = Nothing
                    End If
                    If LDR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = LDR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If LDR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = LDR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                LsRelatorioFavoritoBO.Add(RelatorioFavorito)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here, so the connection stays in whatever state the caller
            ' left it.
            If LDR IsNot Nothing Then LDR.Close()
        End Try
        Return LsRelatorioFavoritoBO
    End Function
    ''' <summary>
    ''' Friend counterpart of Obter: same all-zero guard and single-row mapping, without opening or
    ''' closing BDados.
    ''' </summary>
    Friend Function _obter( _
                        ByRef CdPessoaUsuaria As Integer, _
                        ByRef CdRelatorio As Integer, _
                        ByRef CdUsuario As Integer _
                      ) As RelatorioFavoritoBO
        If CdPessoaUsuaria = 0 And CdRelatorio = 0 And CdUsuario = 0 Then Throw New Exception("Erro na consulta da RelatorioFavorito, não foi informado o código para pesquisa")
        Dim DAL As IRelatorioFavoritoDAL = FabricaDeDados.FabricarRelatorioFavoritoDAL()
        Dim LDR As System.Data.Common.DbDataReader = Nothing
        Dim RelatorioFavoritoBO As RelatorioFavoritoBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")

            LDR = DAL._obter(BDados, CdPessoaUsuaria, CdRelatorio, CdUsuario)
            If LDR.Read Then
                RelatorioFavoritoBO = New RelatorioFavoritoBO(BDados)
                With RelatorioFavoritoBO
                    If LDR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = LDR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If LDR.Item("Cd_Relatorio") IsNot DBNull.Value Then
                        .CdRelatorio = LDR.Item("Cd_Relatorio")
                    Else
                        .CdRelatorio = Nothing
                    End If
                    If LDR.Item("Cd_Usuario") IsNot DBNull.Value Then
                        .CdUsuario = LDR.Item("Cd_Usuario")
                    Else
                        .CdUsuario = Nothing
                    End If
                    If LDR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = LDR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If LDR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = LDR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If LDR IsNot Nothing Then LDR.Close()
        End Try
        Return RelatorioFavoritoBO
    End Function

#End Region
    ''' <summary>
    ''' Saves a list of records in one new transaction. RequiresNew starts a transaction independent
    ''' of any ambient one the caller has.
    ''' </summary>
    Public Sub Salvar( _
                        ByRef RelatorioFavoritoBO As System.Collections.Generic.List(Of RelatorioFavoritoBO) _
                     )
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para salvar")

            ' The connection is closed after the check and reopened inside the scope, so it is
            ' opened while the new transaction is the ambient one.
            BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Relatorio As RelatorioFavoritoBO In RelatorioFavoritoBO
                    ' Only records flagged FoiAtualizado are saved. The rest are skipped without
                    ' touching the database.
                    If Relatorio.FoiAtualizado Then
                        Relatorio.DefinirBDados(BDados)
                        Relatorio._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar succeeded. If any throws, the scope is
                ' disposed without Complete and the whole batch is rolled back.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-record save. Unlike the list overload, it calls _salvar without checking
    ''' FoiAtualizado.
    ''' </summary>
    Public Sub Salvar( _
                        ByRef RelatorioFavoritoBO As RelatorioFavoritoBO _
                     )
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                RelatorioFavoritoBO.DefinirBDados(BDados)
                RelatorioFavoritoBO._salvar()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Returns a new empty RelatorioFavoritoBO bound to BDados, after the "Alterar" permission
    ''' check.
    ''' </summary>
    Function Novo() As RelatorioFavoritoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New RelatorioFavoritoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally runs after the return value is built, so the returned record holds a
            ' BancoDeDados whose connection is already closed.
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record through its _incluir and returns that method's Integer result. There is
    ''' no TransactionScope here, unlike Salvar and Excluir.
    ''' </summary>
    Public Function Incluir( _
                             ByRef RelatorioFavorito As RelatorioFavoritoBO _
                            ) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Incluir")

            RelatorioFavorito.DefinirBDados(BDados)
            Return RelatorioFavorito._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Updates one record through _alterar on the open connection, without a TransactionScope.
    ''' </summary>
    Public Sub Alterar( _
                            ByRef RelatorioFavorito As RelatorioFavoritoBO _
                         )

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Alterar")

            RelatorioFavorito.DefinirBDados(BDados)
            RelatorioFavorito._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every record in the list inside one new transaction. Any failure leaves all of them
    ''' in place. IcSincronizando is not read by this method.
    ''' </summary>
    Public Sub Excluir( _
                        ByRef RelatorioFavoritoBO As System.Collections.Generic.List(Of RelatorioFavoritoBO), _
                        Optional ByVal IcSincronizando As Boolean = False _
                      )
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' No FoiAtualizado filter here: each record in the list is deleted.
                For Each Relatorio As RelatorioFavoritoBO In RelatorioFavoritoBO
                    Relatorio.DefinirBDados(BDados)
                    Relatorio._excluir()
                Next
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record delete, with the same close, reopen and RequiresNew pattern as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir( _
                        ByRef RelatorioFavoritoBO As RelatorioFavoritoBO, _
                        Optional ByVal IcSincronizando As Boolean = False _
                      )
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                RelatorioFavoritoBO.DefinirBDados(BDados)
                RelatorioFavoritoBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an operation name to permission. Each of the five names listed returns True. Any other
    ''' name throws instead of returning False, so a misspelled name at a call site surfaces as an
    ''' exception.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim acesso As Boolean = False

        ' The user is loaded before the name is checked, so any error from Contexto._obterUsuario
        ' propagates out of every public method that calls this.
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                acesso = True 'todo usuário pode consultar seus dados cadastrados ou sejá alterações na sua aplicação
            Case "Incluir"
                acesso = True 'todo usuário pode Incluir no seu cadastro de aplicação
            Case "Alterar"
                acesso = True 'todo usuário pode alterar seu cadastro dos dados de uso da aplicação
            Case "Excluir"
                acesso = True 'todo usuário tem acesso de exluir um dado de sua aplciação
            Case "Imprimir"
                acesso = True 'todos os relatórios do módulo em questão
            ' The message combines the operation name with the support hint. For "Imprimir2" it
            ' reads "O usuário não tem permissão para modulo  : Imprimir2 procure o suporte
            ' técnico".
            Case Else
                Throw New BriviLio.Valor.ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return acesso
    End Function
End Class
