' Reads and writes "insumo de produção" records (a product, the product it consumes as an input,
' the user code, a quantity, a sync flag and a checksum) by pairing a data-access object from
' FabricaDeDados with the BancoDeDados connection held by this class. Public methods open that
' connection, run the _acessoPermitido check, do their work and close the connection in Finally.
' The Friend _consultar and _obter do the same reads but never open or close the connection, so
' the caller must already hold it open. Salvar and Excluir check permission on a first connection,
' close it, then reopen it inside a new TransactionScope so that a whole list of records commits
' or rolls back together. Every record read is turned into an InsumoProducaoBO that carries the
' same BancoDeDados, so later saves on it reuse this connection.
Imports System.Transactions

Public Class InsumoProducaoBP

#Region " Declarações "

   ''' <summary>
   ''' Connection wrapper shared by every method here and handed to each InsumoProducaoBO; it is set
   ''' once by a constructor and only read afterwards through the BDados property.
   ''' </summary>
   Private _BDados As BancoDeDados
   ''' <summary>
   ''' User passed in at construction; _acessoPermitido sends it to Contexto._obterUsuario on each
   ''' permission check.
   ''' </summary>
   Private _usuarioVO As Comum.UsuarioVO

#End Region

#Region " Construtor "

   ''' <summary>
   ''' Always throws, so an instance can only be built with a module (or an existing BancoDeDados)
   ''' and a user.
   ''' </summary>
   Public Sub New()
      Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe InsumoProducaoBP sem informar o módulo do Sistema")
   End Sub

   ''' <summary>
   ''' Builds a fresh BancoDeDados for the given module, always with an empty string as the second
   ''' argument, and keeps the user for later permission checks.
   ''' </summary>
   Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
      ' Each listed module maps to a BancoDeDados built for that same module; a value that is not
      ' listed leaves _BDados as Nothing.
      Select Case NoModuloSistema
         Case Comum.Enumerador.ModuloSistema.Monitor
            _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Monitor, "")
         Case Comum.Enumerador.ModuloSistema.PontoDeVenda
            _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoDeVenda, "")
         Case Comum.Enumerador.ModuloSistema.GestaoAdministrativa
            _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestaoAdministrativa, "")
         Case Comum.Enumerador.ModuloSistema.Suporte
            _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Suporte, "")
         Case Comum.Enumerador.ModuloSistema.CFe
            _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CFe, "")
         Case Comum.Enumerador.ModuloSistema.ControleVeiculos
            _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleVeiculos, "")
         Case Comum.Enumerador.ModuloSistema.ControleDFes
            _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleDFes, "")
         Case Comum.Enumerador.ModuloSistema.ControleSeguros
            _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleSeguros, "")
         Case Comum.Enumerador.ModuloSistema.ContasCorrentes
            _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContasCorrentes, "")
      End Select

      _usuarioVO = UsuarioVO

   End Sub

   ''' <summary>
   ''' Friend overload that reuses a BancoDeDados the caller already owns instead of creating one,
   ''' so this object shares the caller's connection and any transaction it is in.
   ''' </summary>
   Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
      _BDados = BDados
      _usuarioVO = UsuarioVO
   End Sub


#End Region

#Region " Propriedades "

   Public ReadOnly Property BDados() As BancoDeDados
      Get
         Return _BDados
      End Get
   End Property

   Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
      Get
         Return _usuarioVO
      End Get
   End Property

#End Region

#Region " Eventos "

   Public Event AndamentoInsumoProducao(ByVal DsAndamento As String)

#End Region

#Region " Métodos Públicos "

#Region "Consultar"

   ''' <summary>
   ''' Each filter defaults to 0 and is passed to the data-access _consultar unchanged, so filtering
   ''' by zero is left to that layer. Returns a list that is empty, not Nothing, when no row
   ''' matches.
   ''' </summary>
   Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                             Optional ByVal CdProduto As Integer = 0,
                             Optional ByVal CdProdutoInsumo As Integer = 0) As List(Of InsumoProducaoBO)

      Dim _InsumoProducaoDAL As IInsumoProducaoDAL = FabricaDeDados.FabricarInsumoProducaoDAL()
      Dim _DataReader As Common.DbDataReader = Nothing
      Dim _InsumoProducaoList As New List(Of InsumoProducaoBO)

      Try

         ' Opened before the permission check because _acessoPermitido passes BDados to
         ' Contexto._obterUsuario, and the reader below also runs on this connection.
         BDados.AbrirConexao()

         If Not (_acessoPermitido("Consultar")) Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         End If

         _DataReader = _InsumoProducaoDAL._consultar(BDados, CdPessoaUsuaria, CdProduto, CdProdutoInsumo)

         ' One InsumoProducaoBO is built per row, in the order the reader returns them.
         While _DataReader.Read

            ' The new object is bound to the same BancoDeDados, so a later _salvar on it runs
            ' against this connection.
            Dim _InsumoProducao As New InsumoProducaoBO(BDados)

            With _InsumoProducao

               ' Each column is checked for DBNull before assignment; codes, the sync flag and the
               ' quantity fall back to Nothing, which is the default value of the property's type.
               If (_DataReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                  .CdPessoaUsuaria = _DataReader.Item("Cd_PessoaUsuaria")
               Else
                  .CdPessoaUsuaria = Nothing
               End If

               If (_DataReader.Item("Cd_Produto") IsNot DBNull.Value) Then
                  .CdProduto = _DataReader.Item("Cd_Produto")
               Else
                  .CdProduto = Nothing
               End If

               If (_DataReader.Item("Cd_ProdutoInsumo") IsNot DBNull.Value) Then
                  .CdProdutoInsumo = _DataReader.Item("Cd_ProdutoInsumo")
               Else
                  .CdProdutoInsumo = Nothing
               End If

               If (_DataReader.Item("Ic_Sincronizado") IsNot DBNull.Value) Then
                  .IcSincronizado = _DataReader.Item("Ic_Sincronizado")
               Else
                  .IcSincronizado = Nothing
               End If

               If (_DataReader.Item("Qt_Unidade") IsNot DBNull.Value) Then
                  .QtUnidade = _DataReader.Item("Qt_Unidade")
               Else
                  .QtUnidade = Nothing
               End If

               ' Name columns fall back to String.Empty rather than Nothing, so callers can use
               ' the names without a null check.
               If (_DataReader.Item("Nm_Produto") IsNot DBNull.Value) Then
                  .NmProduto = _DataReader.Item("Nm_Produto")
               Else
                  .NmProduto = String.Empty
               End If

               If (_DataReader.Item("Nm_ProdutoInsumo") IsNot DBNull.Value) Then
                  .NmProdutoInsumo = _DataReader.Item("Nm_ProdutoInsumo")
               Else
                  .NmProdutoInsumo = String.Empty
               End If

               ' A missing checksum becomes 0.
               If (_DataReader.Item("No_CheckSum") IsNot DBNull.Value) Then
                  .NoCheckSum = _DataReader.Item("No_CheckSum")
               Else
                  .NoCheckSum = 0
               End If

            End With

            _InsumoProducaoList.Add(_InsumoProducao)

         End While

      Catch ex As Exception
         Throw ex
      Finally
         ' Runs on success and on error, so the connection opened above and the reader are both
         ' released even when the permission check or a column read throws.
         BDados.FecharConexao()
         If (Not _DataReader Is Nothing) Then
            _DataReader.Close()
         End If
      End Try

      Return _InsumoProducaoList

   End Function

   ''' <summary>
   ''' Looks up a single record by the three codes and returns Nothing when no row is found. The
   ''' parameters are ByRef, but the method never assigns them, so the caller's variables are left
   ''' as they were.
   ''' </summary>
   Public Function Obter(ByRef CdPessoaUsuaria As Integer,
                         ByRef CdProduto As Integer,
                         ByRef CdProdutoInsumo As Integer) As InsumoProducaoBO

      ' Rejects the call only when all three codes are 0; for example (0, 12, 0) passes and
      ' reaches the data layer with two zero codes.
      If (CdPessoaUsuaria = 0 And CdProduto = 0 And CdProdutoInsumo = 0) Then
         Throw New Exception("Erro na consulta da InsumoProducao, não foi informado o código para pesquisa")
      End If

      Dim _InsumoProducaoDAL As IInsumoProducaoDAL = FabricaDeDados.FabricarInsumoProducaoDAL()
      Dim _DataReader As Common.DbDataReader = Nothing
      Dim _InsumoProducao As InsumoProducaoBO = Nothing

      Try

         BDados.AbrirConexao()

         If Not (_acessoPermitido("Consultar")) Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         End If

         _DataReader = _InsumoProducaoDAL._obter(BDados, CdPessoaUsuaria, CdProduto, CdProdutoInsumo)

         ' Only the first row is read; any further rows the reader holds are ignored, and with no
         ' row the method returns Nothing.
         If (_DataReader.Read()) Then

            Dim _InsumoProducaoLido As New InsumoProducaoBO(BDados)

            With _InsumoProducaoLido

               If (_DataReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                  .CdPessoaUsuaria = _DataReader.Item("Cd_PessoaUsuaria")
               Else
                  .CdPessoaUsuaria = Nothing
               End If

               If (_DataReader.Item("Cd_Produto") IsNot DBNull.Value) Then
                  .CdProduto = _DataReader.Item("Cd_Produto")
               Else
                  .CdProduto = Nothing
               End If

               If (_DataReader.Item("Cd_ProdutoInsumo") IsNot DBNull.Value) Then
                  .CdProdutoInsumo = _DataReader.Item("Cd_ProdutoInsumo")
               Else
                  .CdProdutoInsumo = Nothing
               End If

               If (_DataReader.Item("Ic_Sincronizado") IsNot DBNull.Value) Then
                  .IcSincronizado = _DataReader.Item("Ic_Sincronizado")
               Else
                  .IcSincronizado = Nothing
               End If

               If (_DataReader.Item("Qt_Unidade") IsNot DBNull.Value) Then
                  .QtUnidade = _DataReader.Item("Qt_Unidade")
               Else
                  .QtUnidade = Nothing
               End If

               If (_DataReader.Item("Nm_Produto") IsNot DBNull.Value) Then
                  .NmProduto = _DataReader.Item("Nm_Produto")
               Else
                  .NmProduto = String.Empty
               End If

               If (_DataReader.Item("Nm_ProdutoInsumo") IsNot DBNull.Value) Then
                  .NmProdutoInsumo = _DataReader.Item("Nm_ProdutoInsumo")
               Else
                  .NmProdutoInsumo = String.Empty
               End If

               If (_DataReader.Item("No_CheckSum") IsNot DBNull.Value) Then
                  .NoCheckSum = _DataReader.Item("No_CheckSum")
               Else
                  .NoCheckSum = 0
               End If

            End With

            _InsumoProducao = _InsumoProducaoLido
         End If

      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If (Not _DataReader Is Nothing) Then
            _DataReader.Close()
         End If
      End Try

      Return _InsumoProducao
   End Function

   ''' <summary>
   ''' Same mapping as Consultar but it leaves the connection alone. Meant for callers that have
   ''' already opened BDados, such as code running inside another business object's transaction;
   ''' called with a closed connection, the reader call depends on BancoDeDados.
   ''' </summary>
   Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal CdProduto As Integer = 0,
                              Optional ByVal CdProdutoInsumo As Integer = 0) As List(Of InsumoProducaoBO)

      Dim _InsumoProducaoDAL As IInsumoProducaoDAL = FabricaDeDados.FabricarInsumoProducaoDAL()
      Dim _DataReader As Common.DbDataReader = Nothing
      Dim _InsumoProducaoList As New List(Of InsumoProducaoBO)

      Try

         ' The permission check still runs, so the user must resolve through Contexto on the
         ' caller's open connection.
         If Not (_acessoPermitido("Consultar")) Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         End If

         _DataReader = _InsumoProducaoDAL._consultar(BDados, CdPessoaUsuaria, CdProduto, CdProdutoInsumo)

         While _DataReader.Read

            Dim _InsumoProducao As New InsumoProducaoBO(BDados)

            With _InsumoProducao

               If (_DataReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                  .CdPessoaUsuaria = _DataReader.Item("Cd_PessoaUsuaria")
               Else
                  .CdPessoaUsuaria = Nothing
               End If

               If (_DataReader.Item("Cd_Produto") IsNot DBNull.Value) Then
                  .CdProduto = _DataReader.Item("Cd_Produto")
               Else
                  .CdProduto = Nothing
               End If

               If (_DataReader.Item("Cd_ProdutoInsumo") IsNot DBNull.Value) Then
                  .CdProdutoInsumo = _DataReader.Item("Cd_ProdutoInsumo")
               Else
                  .CdProdutoInsumo = Nothing
               End If

               If (_DataReader.Item("Ic_Sincronizado") IsNot DBNull.Value) Then
                  .IcSincronizado = _DataReader.Item("Ic_Sincronizado")
               Else
                  .IcSincronizado = Nothing
               End If

               If (_DataReader.Item("Qt_Unidade") IsNot DBNull.Value) Then
                  .QtUnidade = _DataReader.Item("Qt_Unidade")
               Else
                  .QtUnidade = Nothing
               End If

               If (_DataReader.Item("Nm_Produto") IsNot DBNull.Value) Then
                  .NmProduto = _DataReader.Item("Nm_Produto")
               Else
                  .NmProduto = String.Empty
               End If

               If (_DataReader.Item("Nm_ProdutoInsumo") IsNot DBNull.Value) Then
                  .NmProdutoInsumo = _DataReader.Item("Nm_ProdutoInsumo")
               Else
                  .NmProdutoInsumo = String.Empty
               End If

               If (_DataReader.Item("No_CheckSum") IsNot DBNull.Value) Then
                  .NoCheckSum = _DataReader.Item("No_CheckSum")
               Else
                  .NoCheckSum = 0
               End If

            End With

            _InsumoProducaoList.Add(_InsumoProducao)

         End While

      Catch ex As Exception
         Throw ex
      Finally
         ' Only the reader is closed here; the connection stays open for the caller that owns it.
         If (Not _DataReader Is Nothing) Then
            _DataReader.Close()
         End If
      End Try

      Return _InsumoProducaoList

   End Function

   ''' <summary>
   ''' Connection-neutral version of Obter, with the same all-zero guard and the same Nothing result
   ''' when no row is found.
   ''' </summary>
   Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
                          ByRef CdProduto As Integer,
                          ByRef CdProdutoInsumo As Integer) As InsumoProducaoBO

      If (CdPessoaUsuaria = 0 And CdProduto = 0 And CdProdutoInsumo = 0) Then
         Throw New Exception("Erro na consulta da InsumoProducao, não foi informado o código para pesquisa")
      End If

      Dim _InsumoProducaoDAL As IInsumoProducaoDAL = FabricaDeDados.FabricarInsumoProducaoDAL()
      Dim _DataReader As Common.DbDataReader = Nothing
      Dim _InsumoProducao As InsumoProducaoBO = Nothing

      Try

         If Not (_acessoPermitido("Consultar")) Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         End If

         _DataReader = _InsumoProducaoDAL._obter(BDados, CdPessoaUsuaria, CdProduto, CdProdutoInsumo)

         If (_DataReader.Read()) Then

            Dim _InsumoProducaoLido As New InsumoProducaoBO(BDados)

            With _InsumoProducaoLido

               If (_DataReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                  .CdPessoaUsuaria = _DataReader.Item("Cd_PessoaUsuaria")
               Else
                  .CdPessoaUsuaria = Nothing
               End If

               If (_DataReader.Item("Cd_Produto") IsNot DBNull.Value) Then
                  .CdProduto = _DataReader.Item("Cd_Produto")
               Else
                  .CdProduto = Nothing
               End If

               If (_DataReader.Item("Cd_ProdutoInsumo") IsNot DBNull.Value) Then
                  .CdProdutoInsumo = _DataReader.Item("Cd_ProdutoInsumo")
               Else
                  .CdProdutoInsumo = Nothing
               End If

               If (_DataReader.Item("Ic_Sincronizado") IsNot DBNull.Value) Then
                  .IcSincronizado = _DataReader.Item("Ic_Sincronizado")
               Else
                  .IcSincronizado = Nothing
               End If

               If (_DataReader.Item("Qt_Unidade") IsNot DBNull.Value) Then
                  .QtUnidade = _DataReader.Item("Qt_Unidade")
               Else
                  .QtUnidade = Nothing
               End If

               If (_DataReader.Item("Nm_Produto") IsNot DBNull.Value) Then
                  .NmProduto = _DataReader.Item("Nm_Produto")
               Else
                  .NmProduto = String.Empty
               End If

               If (_DataReader.Item("Nm_ProdutoInsumo") IsNot DBNull.Value) Then
                  .NmProdutoInsumo = _DataReader.Item("Nm_ProdutoInsumo")
               Else
                  .NmProdutoInsumo = String.Empty
               End If

               If (_DataReader.Item("No_CheckSum") IsNot DBNull.Value) Then
                  .NoCheckSum = _DataReader.Item("No_CheckSum")
               Else
                  .NoCheckSum = 0
               End If

            End With

            _InsumoProducao = _InsumoProducaoLido
         End If

      Catch ex As Exception
         Throw ex
      Finally
         If (Not _DataReader Is Nothing) Then
            _DataReader.Close()
         End If
      End Try

      Return _InsumoProducao
   End Function

#End Region

#Region "Salvar"

   ''' <summary>
   ''' Saves every changed item of the list in one new transaction; if any item fails, none of the
   ''' list is committed.
   ''' </summary>
   Public Sub Salvar(ByRef InsumoProducaoBO As List(Of InsumoProducaoBO))

      Try
         ' Opened only for the permission check, then closed before the transaction scope starts.
         BDados.AbrirConexao()

         If Not (_acessoPermitido("Alterar")) Then
            Throw New ErroGenericoException("Usuário não tem permissão para salvar")
         End If

         ' Closed so that the next open happens inside the TransactionScope below, while the new
         ' ambient transaction is current.
         BDados.FecharConexao()

         ' RequiresNew starts its own transaction even when the caller is already inside one, so
         ' this save commits or rolls back independently of the caller's scope.
         Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()

            For Each _InsumoProducaoBO As InsumoProducaoBO In InsumoProducaoBO
               ' Items whose FoiAtualizado is false are skipped, so for a list of 5 with 2 marked
               ' as changed only 2 _salvar calls run.
               If _InsumoProducaoBO.FoiAtualizado Then
                  ' Rebinds each item to this object's connection before saving, since items may
                  ' have been created by another InsumoProducaoBP or BancoDeDados.
                  _InsumoProducaoBO.DefinirBDados(BDados)
                  _InsumoProducaoBO._salvar()
               End If
            Next

            ' Reached only when every _salvar returned normally; if an exception leaves the Using
            ' block first, disposing the scope rolls the work back.
            transacao.Complete()

         End Using

      Catch ex As Exception
         Throw ex
      Finally
         ' Closes the connection whether the scope completed or not.
         BDados.FecharConexao()
      End Try

   End Sub

   ''' <summary>
   ''' Single-item overload; unlike the list version it calls _salvar without looking at
   ''' FoiAtualizado.
   ''' </summary>
   Public Sub Salvar(ByRef InsumoProducaoBO As InsumoProducaoBO)

      Try
         BDados.AbrirConexao()

         If Not (_acessoPermitido("Alterar")) Then
            Throw New ErroGenericoException("Usuário não tem permissão para salvar")
         End If

         BDados.FecharConexao()

         Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

            BDados.AbrirConexao()

            ' Binding to BDados must come before _salvar so the write runs on the connection
            ' opened inside the scope.
            InsumoProducaoBO.DefinirBDados(BDados)
            InsumoProducaoBO._salvar()

            transacao.Complete()

         End Using

      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try

   End Sub

#End Region

#Region "Novo, Incluir, Alterar, Excluir"

   ''' <summary>
   ''' Returns an empty InsumoProducaoBO already bound to this BancoDeDados, after checking the
   ''' "Alterar" permission. The connection is opened only for that check and is closed by Finally
   ''' after the new object is returned.
   ''' </summary>
   Public Function Novo() As InsumoProducaoBO

      Try

         BDados.AbrirConexao()

         If Not (_acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

         Return New InsumoProducaoBO(BDados)

      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try

   End Function

   ''' <summary>
   ''' Adds one record and returns the Integer that _incluir gives back. No TransactionScope is
   ''' opened here, so the insert runs in whatever transaction, if any, is current for the caller.
   ''' </summary>
   Public Function Incluir(ByRef InsumoProducao As InsumoProducaoBO) As Integer

      Try

         BDados.AbrirConexao()

         If Not (_acessoPermitido("Incluir")) Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

         InsumoProducao.DefinirBDados(BDados)

         ' The Finally block still closes the connection after _incluir has produced its value.
         Return InsumoProducao._incluir()

      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try

   End Function

   ''' <summary>
   ''' Updates one record through _alterar on this object's connection; like Incluir it does not
   ''' open its own transaction.
   ''' </summary>
   Public Sub Alterar(ByRef InsumoProducao As InsumoProducaoBO)

      Try

         BDados.AbrirConexao()

         If Not (_acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

         InsumoProducao.DefinirBDados(BDados)

         InsumoProducao._alterar()

      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try

   End Sub

   ''' <summary>
   ''' Deletes every item of the list in one new transaction, so a failure on any item rolls back
   ''' the earlier deletions in the same call. IcSincronizando is accepted but nothing in this
   ''' method reads it.
   ''' </summary>
   Public Sub Excluir(ByRef InsumoProducaoBO As List(Of InsumoProducaoBO),
                      Optional ByVal IcSincronizando As Boolean = False)

      Try
         BDados.AbrirConexao()

         If Not (_acessoPermitido("Excluir")) Then
            Throw New ErroGenericoException("Usuário não tem permissão para excluir")
         End If

         BDados.FecharConexao()

         Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

            BDados.AbrirConexao()

            ' Unlike Salvar there is no FoiAtualizado filter: every item in the list is deleted.
            For Each _InsumoProducaoBO As InsumoProducaoBO In InsumoProducaoBO

               _InsumoProducaoBO.DefinirBDados(BDados)

               _InsumoProducaoBO._excluir()

            Next

            ' Commits only after all _excluir calls have returned without error.
            transacao.Complete()

         End Using

      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try

   End Sub

   ''' <summary>
   ''' Single-item delete, run in its own RequiresNew transaction the same way as the list overload.
   ''' </summary>
   Public Sub Excluir(ByRef InsumoProducaoBO As InsumoProducaoBO,
                      Optional ByVal IcSincronizando As Boolean = False)

      Try
         BDados.AbrirConexao()

         If Not (_acessoPermitido("Excluir")) Then
            Throw New ErroGenericoException("Usuário não tem permissão para excluir")
         End If

         BDados.FecharConexao()

         Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

            BDados.AbrirConexao()

            InsumoProducaoBO.DefinirBDados(BDados)

            InsumoProducaoBO._excluir()

            transacao.Complete()

         End Using

      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try

   End Sub

#End Region

#End Region

#Region " Métodos Privados "

   ''' <summary>
   ''' Permission gate used by every public and Friend method. It fetches the current user through
   ''' Contexto on the open BDados, then maps the operation name to a result.
   ''' </summary>
   Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

      Dim _permitido As Boolean = False

      ' Needs BDados already open, which is why public methods call AbrirConexao before this
      ' check.
      Dim _usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

      ' "Consultar", "Incluir", "Alterar", "Excluir" and "Imprimir" each give True, whatever the
      ' fetched user is; the strings must match these exactly, case included.
      Select Case dsMetodo
         Case "Consultar"
            _permitido = True
         Case "Incluir"
            _permitido = True
         Case "Alterar"
            _permitido = True
         Case "Excluir"
            _permitido = True
         Case "Imprimir"
            _permitido = True
         Case Else
            ' Any other operation name, such as a misspelled "consultar", throws instead of
            ' returning False, so callers never see False for an unknown name.
            Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
      End Select

      Return _permitido

   End Function

#End Region

End Class
