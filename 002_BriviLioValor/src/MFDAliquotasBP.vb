''' <summary>
''' Business layer for MFDAliquotas records: it reads rows through an IMFDAliquotasDAL from
''' FabricaDeDados into MFDAliquotasBO objects, and for writes it hands each BO back to that BO's
''' own _salvar, _incluir, _alterar or _excluir. Every public query and write method opens the
''' shared BancoDeDados, runs the _acessoPermitido check and closes the connection in Finally. The
''' Friend _consultar and _obter skip opening and closing, so they can run on a connection a caller
''' already holds. Batch and single saves and deletes close the connection used for the check and
''' reopen it inside a RequiresNew TransactionScope, so all writes of one call commit or roll back
''' together. Before any write, the BO receives this class's BancoDeDados through DefinirBDados.
''' </summary>
Public Class MFDAliquotasBP

    ''' <summary>
    ''' Connection wrapper shared with every BO this class creates or writes; the public methods
    ''' open and close it around each call.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User whose UsuarioVO is passed to Contexto._obterUsuario during each permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Parameterless construction is refused outright, so every instance must be built either with
    ''' a module or with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MFDAliquotasBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given module with an empty second argument; each listed
    ''' module passes itself through unchanged, and a module value not listed in the Select leaves
    ''' _BDados as Nothing while still storing the user.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.WEB
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WEB, "")
            Case Comum.Enumerador.ModuloSistema.INTERNET
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.INTERNET, "")
            Case Comum.Enumerador.ModuloSistema.FRENTE_LOJA
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FRENTE_LOJA, "")
            Case Comum.Enumerador.ModuloSistema.MOBILE_BALCAO
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MOBILE_BALCAO, "")
            Case Comum.Enumerador.ModuloSistema.FAST_MOBILE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FAST_MOBILE, "")
            Case Comum.Enumerador.ModuloSistema.WINDOWS
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WINDOWS, "")
            Case Comum.Enumerador.ModuloSistema.FAST_FRENTE_LOJA
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FAST_FRENTE_LOJA, "")
            Case Comum.Enumerador.ModuloSistema.FAST_FRENTE_LOJA_BROKER
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FAST_FRENTE_LOJA_BROKER, "")
            Case Comum.Enumerador.ModuloSistema.APP_GESTAO_NEGOCIO
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.APP_GESTAO_NEGOCIO, "")
            Case Comum.Enumerador.ModuloSistema.APP_GESTAO_EMPRESARIAL
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.APP_GESTAO_EMPRESARIAL, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a caller's BancoDeDados instead of creating one, which lets the Friend _consultar and
    ''' _obter run on a connection or transaction the caller already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#Region "Metodos Publicos"

    Public Event AndamentoMFDAliquotas(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns every row the DAL yields for IDCodAliquota, where the default 0 stands for an
    ''' omitted argument; how 0 is filtered is decided in the DAL. An empty result gives an empty
    ''' list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal IDCodAliquota As Integer = 0) As List(Of MFDAliquotasBO)
        Dim MFDAliquotasDAL As IMFDAliquotasDAL = FabricaDeDados.FabricarMFDAliquotasDAL()
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim Coll As New List(Of MFDAliquotasBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' the user up through BDados.
            Me.BDados.AbrirConexao()
            'Verificando se o usuário estará autorizado
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = MFDAliquotasDAL._consultar(Me.BDados, IDCodAliquota)
            Do While Reader.Read()
                ' Each BO is bound to this BancoDeDados so it can later save or delete itself
                ' through the same connection.
                Dim MFDAliquotasBO As MFDAliquotasBO = New MFDAliquotasBO(Me.BDados)
                With MFDAliquotasBO
                    ' Every column is checked for DBNull and replaced by a default of empty
                    ' string, 0 or False. For example, a row with Indice NULL and Tipo 2 yields
                    ' Indice 0 and Tipo 2.
                    If Reader("Aliquota") IsNot Convert.DBNull Then
                        .Aliquota = CType(Reader("Aliquota"), String)
                    Else
                        .Aliquota = String.Empty
                    End If
                    If Reader("IDCodAliquota") IsNot Convert.DBNull Then
                        .IDCodAliquota = CType(Reader("IDCodAliquota"), Integer)
                    Else
                        .IDCodAliquota = 0
                    End If
                    If Reader("Indice") IsNot Convert.DBNull Then
                        ' CType to Byte raises an overflow when the stored value lies outside 0 to
                        ' 255, for example 300.
                        .Indice = CType(Reader("Indice"), Byte)
                    Else
                        .Indice = 0
                    End If
                    If Reader("Tipo") IsNot Convert.DBNull Then
                        .Tipo = CType(Reader("Tipo"), Byte)
                    Else
                        .Tipo = 0
                    End If
                    If Reader("Ic_Sincronizado") IsNot Convert.DBNull Then
                        .IcSincronizado = CType(Reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Reader("No_CheckSum") IsNot Convert.DBNull Then
                        .NoCheckSum = CType(Reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Coll.Add(MFDAliquotasBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is released even when the
            ' permission check or a cast throws.
            Me.BDados.FecharConexao()
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
        Return Coll
    End Function

    ''' <summary>
    ''' Reads a single record by code. For an Integer, comparing to Nothing is comparing to 0, so
    ''' passing 0 throws before any database access. A code with no matching row returns Nothing,
    ''' and only the first row read is mapped.
    ''' </summary>
    Public Function Obter(ByRef IDCodAliquota As Integer) As MFDAliquotasBO
        If IDCodAliquota = Nothing Then
            Throw New Exception("Erro na consulta da MFDAliquotas, não foi informado o código para pesquisa")
        End If
        Dim MFDAliquotasDAL As IMFDAliquotasDAL = FabricaDeDados.FabricarMFDAliquotasDAL()
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim MFDAliquotasBO As MFDAliquotasBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = MFDAliquotasDAL._obter(Me.BDados, IDCodAliquota)
            If Reader.Read() Then
                MFDAliquotasBO = New MFDAliquotasBO(Me.BDados)
                With MFDAliquotasBO
                    If Reader("Aliquota") IsNot Convert.DBNull Then
                        .Aliquota = CType(Reader("Aliquota"), String)
                    Else
                        .Aliquota = String.Empty
                    End If
                    If Reader("IDCodAliquota") IsNot Convert.DBNull Then
                        .IDCodAliquota = CType(Reader("IDCodAliquota"), Integer)
                    Else
                        .IDCodAliquota = 0
                    End If
                    If Reader("Indice") IsNot Convert.DBNull Then
                        .Indice = CType(Reader("Indice"), Byte)
                    Else
                        .Indice = 0
                    End If
                    If Reader("Tipo") IsNot Convert.DBNull Then
                        .Tipo = CType(Reader("Tipo"), Byte)
                    Else
                        .Tipo = 0
                    End If
                    If Reader("Ic_Sincronizado") IsNot Convert.DBNull Then
                        .IcSincronizado = CType(Reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Reader("No_CheckSum") IsNot Convert.DBNull Then
                        .NoCheckSum = CType(Reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
        Return MFDAliquotasBO
    End Function

#End Region

#Region "Metodos Friends"

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados, so the caller must
    ''' already hold an open connection, for instance one shared through the Friend constructor;
    ''' only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IDCodAliquota As Integer = 0) As List(Of MFDAliquotasBO)
        Dim MFDAliquotasDAL As IMFDAliquotasDAL = FabricaDeDados.FabricarMFDAliquotasDAL()
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim Coll As New List(Of MFDAliquotasBO)
        Try
            'Verificando se o usuário estará autorizado
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = MFDAliquotasDAL._consultar(Me.BDados, IDCodAliquota)
            Do While Reader.Read()
                Dim MFDAliquotasBO As MFDAliquotasBO = New MFDAliquotasBO(Me.BDados)
                With MFDAliquotasBO
                    If Reader("Aliquota") IsNot Convert.DBNull Then
                        .Aliquota = CType(Reader("Aliquota"), String)
                    Else
                        .Aliquota = String.Empty
                    End If
                    If Reader("IDCodAliquota") IsNot Convert.DBNull Then
                        .IDCodAliquota = CType(Reader("IDCodAliquota"), Integer)
                    Else
                        .IDCodAliquota = 0
                    End If
                    If Reader("Indice") IsNot Convert.DBNull Then
                        .Indice = CType(Reader("Indice"), Byte)
                    Else
                        .Indice = 0
                    End If
                    If Reader("Tipo") IsNot Convert.DBNull Then
                        .Tipo = CType(Reader("Tipo"), Byte)
                    Else
                        .Tipo = 0
                    End If
                    If Reader("Ic_Sincronizado") IsNot Convert.DBNull Then
                        .IcSincronizado = CType(Reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Reader("No_CheckSum") IsNot Convert.DBNull Then
                        .NoCheckSum = CType(Reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Coll.Add(MFDAliquotasBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
        Return Coll
    End Function

    ''' <summary>
    ''' Friend twin of Obter with the same 0 check and single-row mapping, but it relies on the
    ''' caller's open connection and leaves it open.
    ''' </summary>
    Friend Function _obter(ByRef IDCodAliquota As Integer) As MFDAliquotasBO
        If IDCodAliquota = Nothing Then
            Throw New Exception("Erro na consulta da MFDAliquotas, não foi informado o código para pesquisa")
        End If
        Dim MFDAliquotasDAL As IMFDAliquotasDAL = FabricaDeDados.FabricarMFDAliquotasDAL()
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim MFDAliquotasBO As MFDAliquotasBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = MFDAliquotasDAL._obter(Me.BDados, IDCodAliquota)
            If Reader.Read() Then
                MFDAliquotasBO = New MFDAliquotasBO(Me.BDados)
                With MFDAliquotasBO
                    If Reader("Aliquota") IsNot Convert.DBNull Then
                        .Aliquota = CType(Reader("Aliquota"), String)
                    Else
                        .Aliquota = String.Empty
                    End If
                    If Reader("IDCodAliquota") IsNot Convert.DBNull Then
                        .IDCodAliquota = CType(Reader("IDCodAliquota"), Integer)
                    Else
                        .IDCodAliquota = 0
                    End If
                    If Reader("Indice") IsNot Convert.DBNull Then
                        .Indice = CType(Reader("Indice"), Byte)
                    Else
                        .Indice = 0
                    End If
                    If Reader("Tipo") IsNot Convert.DBNull Then
                        .Tipo = CType(Reader("Tipo"), Byte)
                    Else
                        .Tipo = 0
                    End If
                    If Reader("Ic_Sincronizado") IsNot Convert.DBNull Then
                        .IcSincronizado = CType(Reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Reader("No_CheckSum") IsNot Convert.DBNull Then
                        .NoCheckSum = CType(Reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
        Return MFDAliquotasBO
    End Function

#End Region

#Region "Metodos Publicos Salvar MFDAliquotas"

    ''' <summary>
    ''' Saves only the BOs whose FoiAtualizado() is True; untouched items are skipped without a
    ''' database call. An empty list still opens and completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef MFDAliquotasBO As List(Of MFDAliquotasBO))
        Try
            Me.BDados.AbrirConexao()
            'Verificando se o usuário estará autorizado
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed here, so that reopening it
            ' inside the TransactionScope lets it enlist in the new ambient transaction.
            Me.BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even if the caller already has one, so
            ' these writes commit or roll back on their own.
            Using tsEscopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each MFDAliquotas As MFDAliquotasBO In MFDAliquotasBO
                    If MFDAliquotas.FoiAtualizado() Then
                        MFDAliquotas.DefinirBDados(Me.BDados)
                        MFDAliquotas._salvar()
                    End If
                Next
                ' Complete is reached only after every updated item has saved; if any _salvar
                ' throws, the scope is disposed without Complete and all saves of this call roll
                ' back.
                tsEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Salvar: it saves without checking FoiAtualizado, inside its own
    ''' RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef MFDAliquotasBO As MFDAliquotasBO)
        Try
            Me.BDados.AbrirConexao()
            'Verificando se o usuário estará autorizado
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using tsEscopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                MFDAliquotasBO.DefinirBDados(Me.BDados)
                MFDAliquotasBO._salvar()
                tsEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos Publicos para Incluir, Alterar e Excluir MFDAliquotas"

    ''' <summary>
    ''' Returns a new BO bound to BDados after an Alterar permission check; nothing is written to
    ''' the database here.
    ''' </summary>
    Public Function Novo() As MFDAliquotasBO
        Dim MFDAliquotas As MFDAliquotasBO
        Try
            Me.BDados.AbrirConexao()

            'Verificando se o usuário estará autorizado a atualizar
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            MFDAliquotas = New MFDAliquotasBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return MFDAliquotas
    End Function

    ''' <summary>
    ''' Returns whatever the BO's _incluir returns. No TransactionScope is created here, unlike
    ''' Salvar and Excluir.
    ''' </summary>
    Public Function Incluir(ByRef MFDAliquotas As MFDAliquotasBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            'Verificando se o usuário estará autorizado a atualizar
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            MFDAliquotas.DefinirBDados(Me.BDados)
            ' The return value is computed before Finally closes the connection, so _incluir still
            ' runs on the open BDados.
            Return MFDAliquotas._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one BO directly through _alterar, with no TransactionScope opened here; the check
    ''' uses the Alterar permission name.
    ''' </summary>
    Public Sub Alterar(ByRef MFDAliquotas As MFDAliquotasBO)
        Try
            Me.BDados.AbrirConexao()

            'Verificando se o usuário estará autorizado a atualizar
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            MFDAliquotas.DefinirBDados(Me.BDados)
            MFDAliquotas._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list within one RequiresNew transaction; an exception from any
    ''' _excluir leaves Complete uncalled, so every delete of this call rolls back.
    ''' </summary>
    Public Sub Excluir(ByRef MFDAliquotasBO As List(Of MFDAliquotasBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            'Verificando se o usuário estará autorizado a atualizar
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using tsEscopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each MFDAliquotas As MFDAliquotasBO In MFDAliquotasBO
                    MFDAliquotas.DefinirBDados(Me.BDados)
                    MFDAliquotas._excluir()
                Next

                tsEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete with the same close, reopen and RequiresNew sequence as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef MFDAliquotasBO As MFDAliquotasBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            'Verificando se o usuário estará autorizado a atualizar
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using tsEscopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                MFDAliquotasBO.DefinirBDados(Me.BDados)
                MFDAliquotasBO._excluir()
                tsEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Maps a method name to a permission flag. Each of the five names Consultar, Incluir, Alterar,
    ''' Excluir and Imprimir yields True. Any other name, including a mistyped one, throws
    ''' ErroGenericoException rather than returning False. The user lookup through Contexto runs
    ''' before the Select on every call, using BDados.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim blnAcessoPermitido As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                blnAcessoPermitido = True

            Case "Incluir"
                blnAcessoPermitido = True

            Case "Alterar"
                blnAcessoPermitido = True

            Case "Excluir"
                blnAcessoPermitido = True

            Case "Imprimir"
                blnAcessoPermitido = True

            Case Else

                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return blnAcessoPermitido
    End Function

#End Region

#Region "METODOS FRIEND DELETE MFDAliquotas"

    ''' <summary>
    ''' Asks the DAL to delete through BDados, passing no code of its own. It neither opens a
    ''' connection nor checks permission, so the public Excluir methods do both before reaching it
    ''' through each BO.
    ''' </summary>
    Friend Sub _excluir()
        Dim MFDAliquotasDAL As IMFDAliquotasDAL = FabricaDeDados.FabricarMFDAliquotasDAL()
        MFDAliquotasDAL._excluir(Me.BDados)
    End Sub

#End Region

End Class
