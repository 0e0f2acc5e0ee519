''' <summary>
''' Serves as the business-layer entry point for ECF identification records, each keyed by the three
''' codes CdMarcaECF, CdModelo and CdVersao. Each public operation follows the same sequence: open
''' the BancoDeDados connection, pass _acessoPermitido, call the IIdentificacaoECFDAL from
''' FabricaDeDados or the BO's own persistence method, and close the connection in Finally. The
''' Friend _consultar and _obter variants skip the open/close step, so they run on a connection some
''' caller already holds open on the shared BancoDeDados. Batch Salvar and Excluir, and single-item
''' Salvar and Excluir, run their writes inside a RequiresNew TransactionScope so the changes commit
''' or roll back together. Every IdentificacaoECFBO that is read, created or written is bound to
''' this object's BancoDeDados, so the BP and its items share one connection object.
''' </summary>
Public Class IdentificacaoECFBP

    ''' <summary>
    ''' Connection wrapper shared with every IdentificacaoECFBO this class builds or persists; it is
    ''' either created by the module constructor or handed in by the Friend constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed at construction; _acessoPermitido gives it to Contexto._obterUsuario on every
    ''' permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoIdentificacaoECF(DsAndamento As String)

    ''' <summary>
    ''' Always throws, so every instance must be built with a module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe IdentificacaoECFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given system module, always with an empty second
    ''' argument, and keeps the user for later permission checks.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module maps to a BancoDeDados for the same module. A ModuloSistema value not
        ' listed here matches no Case, so _BDados stays Nothing while the user is still stored.
        Select Case NoModuloSistema
            Case Valor.Comum.Enumerador.ModuloSistema.BD_CMS
                Me._BDados = New Valor.Comum.BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.BD_CMS, "")
            Case Valor.Comum.Enumerador.ModuloSistema.BD_Controle
                Me._BDados = New Valor.Comum.BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.BD_Controle, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Moar
                Me._BDados = New Valor.Comum.BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Moar, "")
            Case Valor.Comum.Enumerador.ModuloSistema.SICTF
                Me._BDados = New Valor.Comum.BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.SICTF, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New Valor.Comum.BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Valor.Comum.Enumerador.ModuloSistema.LogisticaReversa
                Me._BDados = New Valor.Comum.BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.LogisticaReversa, "")
            Case Valor.Comum.Enumerador.ModuloSistema.SNCMS
                Me._BDados = New Valor.Comum.BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.SNCMS, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Nimbi
                Me._BDados = New Valor.Comum.BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Nimbi, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Nimbi2
                Me._BDados = New Valor.Comum.BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Nimbi2, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Valor
                Me._BDados = New Valor.Comum.BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Valor, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Variás
                Me._BDados = New Valor.Comum.BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Variás, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns, so this BP shares its connection and
    ''' transaction state, which is the setup the Friend _consultar and _obter expect.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reads every record the DAL returns for the given codes into new BOs; zero is the default for
    ''' each code, and how the DAL treats a zero filter is decided in the DAL. An empty result set
    ''' yields an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdMarcaECF As Integer = 0, Optional ByVal CdModelo As Integer = 0, Optional ByVal CdVersao As Integer = 0) As List(Of IdentificacaoECFBO)
        ' Gets a DAL instance from the factory on each call; no DAL is cached on the class.
        Dim Dal As IIdentificacaoECFDAL = Valor.FabricaDeDados.FabricarIdentificacaoECFDAL
        Dim _dr As Common.DbDataReader = Nothing
        Dim Colecao As New List(Of IdentificacaoECFBO)
        Try
            ' Opens the connection before the permission check because _acessoPermitido reads the
            ' user through Me.BDados.
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The returned reader stays tied to the open connection, so all rows are mapped inside
            ' this Try before Finally closes anything.
            _dr = Dal._consultar(Me.BDados, CdMarcaECF, CdModelo, CdVersao)

            ' Each row becomes one BO bound to the same BancoDeDados, so the items can later
            ' persist themselves through it.
            Do While _dr.Read
                Dim Item As New IdentificacaoECFBO(Me.BDados)


                With Item
                    ' Each column is checked against DBNull before the cast, because CType on
                    ' DBNull.Value would throw.
                    If Not _dr.Item("Cd_MarcaECF") Is DBNull.Value Then
                        .CdMarcaECF = CType(_dr.Item("Cd_MarcaECF"), Integer)
                    Else
                        ' Assigning Nothing to an Integer stores 0, so a NULL code column reads
                        ' back as 0, the same as a stored zero.
                        .CdMarcaECF = Nothing
                    End If

                    If Not _dr.Item("Cd_Modelo") Is DBNull.Value Then
                        .CdModelo = CType(_dr.Item("Cd_Modelo"), Integer)
                    Else
                        .CdModelo = Nothing
                    End If

                    If Not _dr.Item("Cd_Versao") Is DBNull.Value Then
                        .CdVersao = CType(_dr.Item("Cd_Versao"), Integer)
                    Else
                        .CdVersao = Nothing
                    End If

                    ' NULL text columns become String.Empty, so callers never receive Nothing for
                    ' the Ds_ fields.
                    If Not _dr.Item("Ds_MarcaECF") Is DBNull.Value Then
                        .DsMarcaECF = CType(_dr.Item("Ds_MarcaECF"), String)
                    Else
                        .DsMarcaECF = String.Empty
                    End If

                    If Not _dr.Item("Ds_ModeloECF") Is DBNull.Value Then
                        .DsModeloECF = CType(_dr.Item("Ds_ModeloECF"), String)
                    Else
                        .DsModeloECF = String.Empty
                    End If

                    If Not _dr.Item("Ds_TipoECF") Is DBNull.Value Then
                        .DsTipoECF = CType(_dr.Item("Ds_TipoECF"), String)
                    Else
                        .DsTipoECF = String.Empty
                    End If

                    If Not _dr.Item("Ds_VersaoSoftwareBasicoECF") Is DBNull.Value Then
                        .DsVersaoSoftwareBasicoECF = CType(_dr.Item("Ds_VersaoSoftwareBasicoECF"), String)
                    Else
                        .DsVersaoSoftwareBasicoECF = String.Empty
                    End If

                    ' A NULL Ic_Sincronizado is read as False, not-synchronized.
                    If Not _dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(_dr.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    ' A NULL No_CheckSum is read as 0, so a stored zero and a missing checksum
                    ' look the same.
                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(_dr.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Rows are appended in the order the reader returns them; no sorting happens here.
                Colecao.Add(Item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed even when the permission
            ' check or the mapping throws; the reader is closed only if the DAL call got far
            ' enough to return one.
            Me.BDados.FecharConexao()
            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try

        Return Colecao
    End Function

    ''' <summary>
    ''' Returns the first row the DAL yields for the three codes, or Nothing when no row matches;
    ''' any further rows are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdMarcaECF As Integer,
                          ByRef CdModelo As Integer,
                          ByRef CdVersao As Integer) As IdentificacaoECFBO
        ' Nothing compared to an Integer is 0, so this rejects only the case where all three codes
        ' are 0. For example, (0, 0, 5) passes and goes on to the DAL, while (0, 0, 0) throws
        ' before any connection is opened.
        If CdMarcaECF = Nothing And CdModelo = Nothing And CdVersao = Nothing Then
            Throw New Exception("Erro na consulta da IdentificacaoECF, não foi informado o código para pesquisa")
        End If
        Dim Dal As IIdentificacaoECFDAL = Valor.FabricaDeDados.FabricarIdentificacaoECFDAL
        Dim _dr As Common.DbDataReader = Nothing
        Dim Item As IdentificacaoECFBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The same checks on the codes apply here as in Consultar; the DAL decides how each
            ' code filters.
            _dr = Dal._obter(Me.BDados, CdMarcaECF, CdModelo, CdVersao)

            ' A single Read takes at most one row; if Read is False, Item stays Nothing and is
            ' returned as is.
            If _dr.Read Then
                ' The mapping below matches Consultar field by field, with the same DBNull
                ' defaults (0, String.Empty, False).
                Item = New IdentificacaoECFBO(Me.BDados)
                With Item
                    If Not _dr.Item("Cd_MarcaECF") Is DBNull.Value Then
                        .CdMarcaECF = CType(_dr.Item("Cd_MarcaECF"), Integer)
                    Else
                        .CdMarcaECF = Nothing
                    End If

                    If Not _dr.Item("Cd_Modelo") Is DBNull.Value Then
                        .CdModelo = CType(_dr.Item("Cd_Modelo"), Integer)
                    Else
                        .CdModelo = Nothing
                    End If

                    If Not _dr.Item("Cd_Versao") Is DBNull.Value Then
                        .CdVersao = CType(_dr.Item("Cd_Versao"), Integer)
                    Else
                        .CdVersao = Nothing
                    End If

                    If Not _dr.Item("Ds_MarcaECF") Is DBNull.Value Then
                        .DsMarcaECF = CType(_dr.Item("Ds_MarcaECF"), String)
                    Else
                        .DsMarcaECF = String.Empty
                    End If

                    If Not _dr.Item("Ds_ModeloECF") Is DBNull.Value Then
                        .DsModeloECF = CType(_dr.Item("Ds_ModeloECF"), String)
                    Else
                        .DsModeloECF = String.Empty
                    End If

                    If Not _dr.Item("Ds_TipoECF") Is DBNull.Value Then
                        .DsTipoECF = CType(_dr.Item("Ds_TipoECF"), String)
                    Else
                        .DsTipoECF = String.Empty
                    End If

                    If Not _dr.Item("Ds_VersaoSoftwareBasicoECF") Is DBNull.Value Then
                        .DsVersaoSoftwareBasicoECF = CType(_dr.Item("Ds_VersaoSoftwareBasicoECF"), String)
                    Else
                        .DsVersaoSoftwareBasicoECF = String.Empty
                    End If

                    If Not _dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(_dr.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(_dr.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try
        ' Reached after Finally has closed the connection and reader; the BO keeps its
        ' BancoDeDados reference for later persistence.
        Return Item
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes the connection, so the caller must
    ''' already hold Me.BDados open, for example through the Friend constructor sharing a live
    ''' BancoDeDados.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdMarcaECF As Integer = 0,
                               Optional ByVal CdModelo As Integer = 0,
                               Optional ByVal CdVersao As Integer = 0) As List(Of IdentificacaoECFBO)
        Dim Dal As IIdentificacaoECFDAL = Valor.FabricaDeDados.FabricarIdentificacaoECFDAL
        Dim _dr As Common.DbDataReader = Nothing
        Dim Colecao As New List(Of IdentificacaoECFBO)
        Try
            ' The permission check itself goes through Me.BDados, which is one more reason the
            ' connection must already be open when this is called.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = Dal._consultar(Me.BDados, CdMarcaECF, CdModelo, CdVersao)

            Do While _dr.Read
                Dim Item As New IdentificacaoECFBO(Me.BDados)


                With Item
                    If Not _dr.Item("Cd_MarcaECF") Is DBNull.Value Then
                        .CdMarcaECF = CType(_dr.Item("Cd_MarcaECF"), Integer)
                    Else
                        .CdMarcaECF = Nothing
                    End If

                    If Not _dr.Item("Cd_Modelo") Is DBNull.Value Then
                        .CdModelo = CType(_dr.Item("Cd_Modelo"), Integer)
                    Else
                        .CdModelo = Nothing
                    End If

                    If Not _dr.Item("Cd_Versao") Is DBNull.Value Then
                        .CdVersao = CType(_dr.Item("Cd_Versao"), Integer)
                    Else
                        .CdVersao = Nothing
                    End If

                    If Not _dr.Item("Ds_MarcaECF") Is DBNull.Value Then
                        .DsMarcaECF = CType(_dr.Item("Ds_MarcaECF"), String)
                    Else
                        .DsMarcaECF = String.Empty
                    End If

                    If Not _dr.Item("Ds_ModeloECF") Is DBNull.Value Then
                        .DsModeloECF = CType(_dr.Item("Ds_ModeloECF"), String)
                    Else
                        .DsModeloECF = String.Empty
                    End If

                    If Not _dr.Item("Ds_TipoECF") Is DBNull.Value Then
                        .DsTipoECF = CType(_dr.Item("Ds_TipoECF"), String)
                    Else
                        .DsTipoECF = String.Empty
                    End If

                    If Not _dr.Item("Ds_VersaoSoftwareBasicoECF") Is DBNull.Value Then
                        .DsVersaoSoftwareBasicoECF = CType(_dr.Item("Ds_VersaoSoftwareBasicoECF"), String)
                    Else
                        .DsVersaoSoftwareBasicoECF = String.Empty
                    End If

                    If Not _dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(_dr.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(_dr.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                Colecao.Add(Item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left in whatever state the caller put
            ' it.
            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try

        Return Colecao
    End Function

    ''' <summary>
    ''' Connection-neutral twin of Obter: it applies the same all-zero guard and returns the first
    ''' matching row or Nothing, with the caller owning the open connection.
    ''' </summary>
    Friend Function _obter(ByRef CdMarcaECF As Integer,
                           ByRef CdModelo As Integer,
                           ByRef CdVersao As Integer) As IdentificacaoECFBO
        ' Throws only when all three codes are 0, since Nothing converts to 0 for Integer.
        If CdMarcaECF = Nothing And CdModelo = Nothing And CdVersao = Nothing Then
            Throw New Exception("Erro na consulta da IdentificacaoECF, não foi informado o código para pesquisa")
        End If
        Dim Dal As IIdentificacaoECFDAL = Valor.FabricaDeDados.FabricarIdentificacaoECFDAL
        Dim _dr As Common.DbDataReader = Nothing
        Dim Item As IdentificacaoECFBO = Nothing
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Uses whatever connection state Me.BDados already has; nothing here opens it.
            _dr = Dal._obter(Me.BDados, CdMarcaECF, CdModelo, CdVersao)

            If _dr.Read Then
                Item = New IdentificacaoECFBO(Me.BDados)
                With Item
                    If Not _dr.Item("Cd_MarcaECF") Is DBNull.Value Then
                        .CdMarcaECF = CType(_dr.Item("Cd_MarcaECF"), Integer)
                    Else
                        .CdMarcaECF = Nothing
                    End If

                    If Not _dr.Item("Cd_Modelo") Is DBNull.Value Then
                        .CdModelo = CType(_dr.Item("Cd_Modelo"), Integer)
                    Else
                        .CdModelo = Nothing
                    End If

                    If Not _dr.Item("Cd_Versao") Is DBNull.Value Then
                        .CdVersao = CType(_dr.Item("Cd_Versao"), Integer)
                    Else
                        .CdVersao = Nothing
                    End If

                    If Not _dr.Item("Ds_MarcaECF") Is DBNull.Value Then
                        .DsMarcaECF = CType(_dr.Item("Ds_MarcaECF"), String)
                    Else
                        .DsMarcaECF = String.Empty
                    End If

                    If Not _dr.Item("Ds_ModeloECF") Is DBNull.Value Then
                        .DsModeloECF = CType(_dr.Item("Ds_ModeloECF"), String)
                    Else
                        .DsModeloECF = String.Empty
                    End If

                    If Not _dr.Item("Ds_TipoECF") Is DBNull.Value Then
                        .DsTipoECF = CType(_dr.Item("Ds_TipoECF"), String)
                    Else
                        .DsTipoECF = String.Empty
                    End If

                    If Not _dr.Item("Ds_VersaoSoftwareBasicoECF") Is DBNull.Value Then
                        .DsVersaoSoftwareBasicoECF = CType(_dr.Item("Ds_VersaoSoftwareBasicoECF"), String)
                    Else
                        .DsVersaoSoftwareBasicoECF = String.Empty
                    End If

                    If Not _dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(_dr.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(_dr.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try
        ' Nothing when the reader had no row.
        Return Item
    End Function

    ''' <summary>
    ''' Saves a batch in one transaction. Only items whose FoiAtualizado is True are written;
    ''' untouched items are skipped without error.
    ''' </summary>
    Public Sub Salvar(ByRef IdentificacaoECFBO As List(Of IdentificacaoECFBO))
        Try
            ' The permission check runs on its own short connection, which is closed again before
            ' the transaction starts.
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed here so the next open happens inside the TransactionScope,
            ' where a System.Transactions-aware provider enlists it in the new transaction.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even if the caller already has an ambient
            ' one, so this batch commits or rolls back by itself.
            Using TransScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each Item As Valor.IdentificacaoECFBO In IdentificacaoECFBO
                    ' Each changed item is rebound to this BP's BancoDeDados before saving, so all
                    ' writes go over the connection opened inside the scope.
                    If Item.FoiAtualizado Then
                        Item.DefinirBDados(Me.BDados)
                        Item._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar succeeded. If any one throws, the
                ' Using disposes the scope without Complete and the whole batch rolls back.
                TransScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection that was opened inside the scope, also on failure.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Salvar. It writes the item without checking FoiAtualizado, inside its
    ''' own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef IdentificacaoECFBO As IdentificacaoECFBO)
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            ' Same sequence as the batch version: close the check connection, then reopen inside
            ' the scope so the save is enlisted.
            Using TransScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                IdentificacaoECFBO.DefinirBDados(Me.BDados)
                IdentificacaoECFBO._salvar()
                TransScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Hands back an empty BO bound to this BancoDeDados after an "Alterar" permission check;
    ''' nothing is written to the database.
    ''' </summary>
    Public Function Novo() As IdentificacaoECFBO
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Finally still runs after this Return, so the connection is already closed by the
            ' time the caller receives the new BO.
            Return New IdentificacaoECFBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection used for the permission check, also when the check throws.
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record and returns the Integer produced by the BO's _incluir. There is no
    ''' TransactionScope here, so the insert runs on the plain open connection.
    ''' </summary>
    Public Function Incluir(ByRef IdentificacaoECF As IdentificacaoECFBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            IdentificacaoECF.DefinirBDados(Me.BDados)
            ' The BO is rebound first, so _incluir uses this BP's open connection even if the item
            ' was created from another BancoDeDados.
            Return IdentificacaoECF._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Function

    ''' <summary>
    ''' Updates one record through the BO's _alterar on the plain connection, with no
    ''' TransactionScope, after an "Alterar" permission check.
    ''' </summary>
    Public Sub Alterar(ByRef IdentificacaoECF As IdentificacaoECFBO)
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            IdentificacaoECF.DefinirBDados(Me.BDados)
            ' Any failure propagates to the caller after Finally closes the connection.
            IdentificacaoECF._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one RequiresNew transaction. Unlike batch Salvar,
    ''' there is no FoiAtualizado filter, so every element is removed.
    ''' </summary>
    Public Sub Excluir(ByRef IdentificacaoECFBO As List(Of IdentificacaoECFBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using TransScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' A failure on any item skips Complete, so the deletions already made in this loop
                ' are rolled back together.
                For Each Item As Valor.IdentificacaoECFBO In IdentificacaoECFBO
                    Item.DefinirBDados(Me.BDados)
                    Item._excluir()
                Next
                TransScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete in its own RequiresNew transaction, following the same close-then-reopen
    ''' sequence as the batch version.
    ''' </summary>
    Public Sub Excluir(ByRef IdentificacaoECFBO As IdentificacaoECFBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            ' The connection is reopened inside the scope so the delete is enlisted in the new
            ' transaction.
            Using TransScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                IdentificacaoECFBO.DefinirBDados(Me.BDados)
                IdentificacaoECFBO._excluir()
                TransScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission. Each of the five names listed returns True, and any
    ''' other name, including a differently spelled one, throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False
        ' Resolves the user through Me.BDados, which is why every public caller opens the
        ' connection before checking permission.
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Impremir"
                _acessoPermitido = True
            ' An operation name not matched above ends here with an exception whose message
            ' includes that name.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

    End Function
End Class
