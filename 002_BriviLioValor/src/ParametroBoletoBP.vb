' Reads and writes boleto parameter records: it maps data-access reader rows into
' ParametroBoletoBO objects, and hands writes to each BO after attaching this instance's
' BancoDeDados. Each public method opens that shared connection, runs _acessoPermitido and does
' its work. It then closes the connection in Finally, on success and on failure. The Friend
' _consultar and _obter variants do the same mapping but never open or close the connection, so
' their caller must already hold it open. Batch and single Salvar and Excluir check permission
' first, then reopen the connection inside a new TransactionScope, so that a failing item leaves
' the scope uncompleted.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common
Imports System.Transactions

Public Class ParametroBoletoBP
     '' propriedades com acesso privado
     Private _BDados As BancoDeDados
     ''' <summary>
     ''' User passed to Contexto._obterUsuario on each permission check.
     ''' </summary>
     Private _usuarioVO As UsuarioVO
     Public Event AndamentoParametroBoleto (ByVal DsAndamento As String)

     ''' <summary>
     ''' Always throws, so an instance can only be built through a constructor that names the module
     ''' or supplies a BancoDeDados.
     ''' </summary>
     Public Sub New()
          Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroBoletoBP sem informar o módulo do Sistema")
     End  Sub

     ''' <summary>
     ''' Builds a BancoDeDados for the given module, passing the same enum value and an empty string
     ''' in every branch. A module value with no matching Case leaves _BDados as Nothing.
     ''' </summary>
     Public Sub New(ByRef NoModuloSistema as ModuloSistema, ByRef UsuarioVO As UsuarioVO  )
          Select Case NoModuloSistema 
                Case ModuloSistema.PRINCIPAL
               _BDados = New BancoDeDados(ModuloSistema.PRINCIPAL,"")
                Case ModuloSistema.ESTOQUE
               _BDados = New BancoDeDados(ModuloSistema.ESTOQUE,"")
                Case ModuloSistema.LOJA
               _BDados = New BancoDeDados(ModuloSistema.LOJA,"")
                Case ModuloSistema.RESTAURANTE
               _BDados = New BancoDeDados(ModuloSistema.RESTAURANTE,"")
                Case ModuloSistema.RECEPTIVO
               _BDados = New BancoDeDados(ModuloSistema.RECEPTIVO,"")
                Case ModuloSistema.AGENCIAMENTO
               _BDados = New BancoDeDados(ModuloSistema.AGENCIAMENTO,"")
                Case ModuloSistema.COMPRAS
               _BDados = New BancoDeDados(ModuloSistema.COMPRAS,"")
                Case ModuloSistema.PROVISAO
               _BDados = New BancoDeDados(ModuloSistema.PROVISAO,"")
                Case ModuloSistema.COMPRAVENDA_VEICULO
               _BDados = New BancoDeDados(ModuloSistema.COMPRAVENDA_VEICULO,"")
                Case ModuloSistema.PONTO
               _BDados = New BancoDeDados(ModuloSistema.PONTO,"")
          End Select
          _usuarioVO = UsuarioVO
     End Sub

     ''' <summary>
     ''' Reuses the caller's BancoDeDados instead of creating one, so work done through this
     ''' instance runs on that shared connection.
     ''' </summary>
     Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
          _BDados = BDados
          _usuarioVO = UsuarioVO
     End Sub

     Public ReadOnly Property BDados() As BancoDeDados
          Get
               Return _BDados
          End Get
     End  Property

     Public ReadOnly Property usuarioVO() As UsuarioVO
          Get
               Return _usuarioVO
          End Get
     End  Property

     ''' <summary>
     ''' Both filters default to 0 and are passed unchanged to the DAL's _consultar. Returns an
     ''' empty list, not Nothing, when the reader yields no rows.
     ''' </summary>
     Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoRecebimentoBaixaBoleto As Integer = 0) As List(Of ParametroBoletoBO)

          Dim ParametroBoletoDAL As IParametroBoletoDAL = FabricaDeDados.FabricarParametroBoletoDAL()
          Dim reader As DbDataReader = Nothing
          Dim ParametroBoletoBO As List(Of ParametroBoletoBO) = New List(Of ParametroBoletoBO)
          Dim CurrentParametroBoletoBO As ParametroBoletoBO

          Try
               ' The connection is opened before the permission check because _acessoPermitido
               ' loads the user through BDados.
               BDados.AbrirConexao()

               If Not _acessoPermitido(NameOf(Consultar)) Then
                    Throw New ErroGenericoException("Usuário não tem permissão para consultar")
               End If

               reader = ParametroBoletoDAL._consultar(BDados, CdPessoaUsuaria, CdTipoRecebimentoBaixaBoleto)

               ' Each row becomes a new BO bound to BDados, added to the list in reader order.
               Do While reader.Read()
                    CurrentParametroBoletoBO = New ParametroBoletoBO(BDados)

                    With CurrentParametroBoletoBO
                         ' A DBNull in any of the three columns becomes 0, so a null value and a
                         ' stored 0 look the same to callers.
                         If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                              .CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                         Else
                              .CdPessoaUsuaria = 0
                         End If
                         If Not reader("Cd_TipoRecebimentoBaixaBoleto") Is DBNull.Value Then
                              .CdTipoRecebimentoBaixaBoleto = reader("Cd_TipoRecebimentoBaixaBoleto")
                         Else
                              .CdTipoRecebimentoBaixaBoleto = 0
                         End If
                         If Not reader("No_CheckSum") Is DBNull.Value Then
                              .NoCheckSum = reader("No_CheckSum")
                         Else
                              .NoCheckSum = 0
                         End If
                    End With

                    ParametroBoletoBO.Add(CurrentParametroBoletoBO)
               Loop

          Catch ex As Exception
               Throw ex
          Finally
               ' Finally runs whether mapping succeeded or threw, so the connection is closed and
               ' the reader released on every path.
               BDados.FecharConexao()
               If Not (reader Is Nothing) Then
                    reader.Close()
               End If
          End Try

          Return ParametroBoletoBO
     End Function

''' <summary>
''' A code of 0 is rejected before any database work. For example, Obter(0) throws, while Obter(5)
''' with no matching row returns Nothing.
''' </summary>
public Function Obter(ByRef CdPessoaUsuaria As Integer) As ParametroBoletoBO
     If CdPessoaUsuaria = 0 Then
      Throw New Exception("Erro na consulta da ParametroBoleto, não foi informado o código para pesquisa")
     End If

     Dim ParametroBoletoDAL As IParametroBoletoDAL = FabricaDeDados.FabricarParametroBoletoDAL()
     Dim reader As DbDataReader = Nothing
     Dim ParametroBoletoBO As ParametroBoletoBO = Nothing

          Try
               BDados.AbrirConexao()

               ' Checks against the Consultar name, so reading one record needs the same
               ' permission as listing them.
               If Not _acessoPermitido(NameOf(Consultar)) Then
                    Throw New ErroGenericoException("Usuário não tem permissão para consultar")
               End If

               reader = ParametroBoletoDAL._obter(BDados, CdPessoaUsuaria)

          ' Uses If rather than a loop, so only the first row is mapped and any further rows are
          ' ignored.
          If reader.Read() Then
               Dim CurrentParametroBoletoBO As ParametroBoletoBO = New ParametroBoletoBO(BDados)

               With CurrentParametroBoletoBO
                    If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                         .CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                    Else
                         .CdPessoaUsuaria = 0
                    End If
                    If Not reader("Cd_TipoRecebimentoBaixaBoleto") Is DBNull.Value Then
                         .CdTipoRecebimentoBaixaBoleto = reader("Cd_TipoRecebimentoBaixaBoleto")
                    Else
                         .CdTipoRecebimentoBaixaBoleto = 0
                    End If
                    If Not reader("No_CheckSum") Is DBNull.Value Then
                         .NoCheckSum = reader("No_CheckSum")
                    Else
                         .NoCheckSum = 0
                    End If
               End With

               ParametroBoletoBO = CurrentParametroBoletoBO
          End If

          Catch ex As Exception
               Throw ex
          Finally
               BDados.FecharConexao()
               If Not (reader Is Nothing) Then
                    reader.Close()
               End If
          End Try

    Return ParametroBoletoBO
End Function

     ''' <summary>
     ''' Same filtering and mapping as Consultar, but without AbrirConexao or FecharConexao. BDados
     ''' must already be open, both for the permission lookup and for the DAL call, and it stays
     ''' open afterwards.
     ''' </summary>
     Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoRecebimentoBaixaBoleto As Integer = 0) As List(Of ParametroBoletoBO)
          Dim ParametroBoletoDAL As IParametroBoletoDAL = FabricaDeDados.FabricarParametroBoletoDAL()
          Dim reader As DbDataReader = Nothing
          Dim ParametroBoletoBO As List(Of ParametroBoletoBO) = New List(Of ParametroBoletoBO)
          Dim CurrentParametroBoletoBO As ParametroBoletoBO

          Try
               If Not _acessoPermitido(NameOf(Consultar)) Then
                    Throw New ErroGenericoException("Usuário não tem permissão para consultar")
               End If

               reader = ParametroBoletoDAL._consultar(BDados, CdPessoaUsuaria, CdTipoRecebimentoBaixaBoleto)

               Do While reader.Read()
                    CurrentParametroBoletoBO = New ParametroBoletoBO(BDados)

                    With CurrentParametroBoletoBO
                         If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                              .CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                         Else
                              .CdPessoaUsuaria = 0
                         End If
                         If Not reader("Cd_TipoRecebimentoBaixaBoleto") Is DBNull.Value Then
                              .CdTipoRecebimentoBaixaBoleto = reader("Cd_TipoRecebimentoBaixaBoleto")
                         Else
                              .CdTipoRecebimentoBaixaBoleto = 0
                         End If
                         If Not reader("No_CheckSum") Is DBNull.Value Then
                              .NoCheckSum = reader("No_CheckSum")
                         Else
                              .NoCheckSum = 0
                         End If
                    End With

                    ParametroBoletoBO.Add(CurrentParametroBoletoBO)
               Loop

          Catch ex As Exception
               Throw ex
          Finally
               ' Only the reader is closed here; the connection belongs to the caller.
               If Not (reader Is Nothing) Then
                    reader.Close()
               End If
          End Try

          Return ParametroBoletoBO
     End Function

''' <summary>
''' Same as Obter, including rejecting a code of 0 and returning Nothing when no row is found. The
''' connection is neither opened nor closed here, so the caller's open connection is reused.
''' </summary>
Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As ParametroBoletoBO
     If CdPessoaUsuaria = 0 Then
      Throw New Exception("Erro na consulta da ParametroBoleto, não foi informado o código para pesquisa")
     End If

     Dim ParametroBoletoDAL As IParametroBoletoDAL = FabricaDeDados.FabricarParametroBoletoDAL()
     Dim reader As DbDataReader = Nothing
     Dim ParametroBoletoBO As ParametroBoletoBO = Nothing

          Try
               If Not _acessoPermitido(NameOf(Consultar)) Then
                    Throw New ErroGenericoException("Usuário não tem permissão para consultar")
               End If

               reader = ParametroBoletoDAL._obter(BDados, CdPessoaUsuaria)

          If reader.Read() Then
               Dim CurrentParametroBoletoBO As ParametroBoletoBO = New ParametroBoletoBO(BDados)

               With CurrentParametroBoletoBO
                    If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                         .CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                    Else
                         .CdPessoaUsuaria = 0
                    End If
                    If Not reader("Cd_TipoRecebimentoBaixaBoleto") Is DBNull.Value Then
                         .CdTipoRecebimentoBaixaBoleto = reader("Cd_TipoRecebimentoBaixaBoleto")
                    Else
                         .CdTipoRecebimentoBaixaBoleto = 0
                    End If
                    If Not reader("No_CheckSum") Is DBNull.Value Then
                         .NoCheckSum = reader("No_CheckSum")
                    Else
                         .NoCheckSum = 0
                    End If
               End With

               ParametroBoletoBO = CurrentParametroBoletoBO
          End If

          Catch ex As Exception
               Throw ex
          Finally
               If Not (reader Is Nothing) Then
                    reader.Close()
               End If
          End Try

          Return ParametroBoletoBO
End Function

     ''' <summary>
     ''' The permission check runs on a short-lived connection that is closed before the transaction
     ''' starts.
     ''' </summary>
     Public Sub Salvar(ByRef ParametroBoletoBO As List(Of ParametroBoletoBO))
          Try
               BDados.AbrirConexao()
               If Not _acessoPermitido(NameOf(Alterar)) Then
                    Throw New ErroGenericoException("Usuário não tem permissão para salvar")
               End If
               BDados.FecharConexao()

               ' RequiresNew gives this batch its own transaction even when the caller already has
               ' an ambient one. The connection is reopened inside the scope, so it opens while
               ' that transaction is active.
               Using transactionScope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                    BDados.AbrirConexao()

                    For Each CurrentParametroBoletoBO As ParametroBoletoBO In ParametroBoletoBO
                         ' Only BOs flagged FoiAtualizado are written; unchanged items are
                         ' skipped. An empty list, or one with no flagged items, completes the
                         ' scope without writing anything.
                         If CurrentParametroBoletoBO.FoiAtualizado Then
                              ' Attaches this instance's connection before the BO writes, so every
                              ' save in the batch uses the connection opened inside the scope.
                              CurrentParametroBoletoBO.DefinirBDados(BDados)
                              CurrentParametroBoletoBO._salvar()
                         End If
                    Next

                    ' Reached only if every _salvar returned normally. If any of them throws, the
                    ' scope is disposed without Complete and the whole batch is rolled back.
                    transactionScope.Complete()
               End Using
          Catch ex As Exception
               Throw ex
          Finally
               BDados.FecharConexao()
          End Try
     End Sub

     ''' <summary>
     ''' Unlike the list overload, this one does not check FoiAtualizado: the BO is always saved.
     ''' </summary>
     Public Sub Salvar(ByRef ParametroBoletoBO As ParametroBoletoBO)
          Try
               BDados.AbrirConexao()
               If Not _acessoPermitido(NameOf(Alterar)) Then
                    Throw New ErroGenericoException("Usuário não tem permissão para salvar")
               End If
               BDados.FecharConexao()

               Using transactionScope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                    BDados.AbrirConexao()
                    ParametroBoletoBO.DefinirBDados(BDados)
                    ParametroBoletoBO._salvar()
                    transactionScope.Complete()
               End Using
          Catch ex As Exception
               Throw ex
          Finally
               BDados.FecharConexao()
          End Try
     End Sub

     ''' <summary>
     ''' Needs Alterar permission. The connection is opened only for that check and is closed by
     ''' Finally after the new BO has been built. The returned BO therefore holds a closed BDados
     ''' until some later call reopens it.
     ''' </summary>
     Public Function Novo() As ParametroBoletoBO
          Try
               BDados.AbrirConexao()

               If Not _acessoPermitido(NameOf(Alterar)) Then
                    Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
               End If

               Return New ParametroBoletoBO(BDados)
          Catch ex As Exception
               Throw ex
          Finally
               BDados.FecharConexao()
          End Try
     End Function

     ''' <summary>
     ''' Runs without a TransactionScope and returns whatever Integer the BO's _incluir produces.
     ''' Needs Incluir permission, unlike Salvar and Novo, which check Alterar.
     ''' </summary>
     public Function Incluir(ByRef ParametroBoleto As ParametroBoletoBO) As Integer
          Try
               BDados.AbrirConexao()

               if Not _acessoPermitido(NameOf(Incluir)) Then
                    Throw new ErroGenericoException("Usuário não tem permissão para Incluir")
               End if

               ParametroBoleto.DefinirBDados(BDados)
               Return ParametroBoleto._incluir()
          Catch ex As Exception
               Throw ex
          Finally
               BDados.FecharConexao()
          End Try
     End  Function

     ''' <summary>
     ''' Updates one BO directly on the open connection, with no TransactionScope around the write.
     ''' </summary>
     public Sub Alterar(ByRef ParametroBoleto As ParametroBoletoBO)
          Try
               BDados.AbrirConexao()

               if Not _acessoPermitido(NameOf(Alterar)) Then
                    Throw new ErroGenericoException("Usuário não tem permissão para Alterar")
               End if

               ParametroBoleto.DefinirBDados(BDados)
               ParametroBoleto._alterar()
          Catch ex As Exception
               Throw ex
          Finally
               BDados.FecharConexao()
          End Try
     End  Sub

     ''' <summary>
     ''' Deletes every item in the list with no FoiAtualizado filter, all inside one new
     ''' transaction.
     ''' </summary>
     Public Sub Excluir(ByRef ParametroBoletoBO As List(Of ParametroBoletoBO), Optional IcSincronizando As Boolean = False)
          Try
               BDados.AbrirConexao()
               If Not _acessoPermitido(NameOf(Excluir)) Then
                    Throw New ErroGenericoException("Usuário não tem permissão para excluir")
               End If
               BDados.FecharConexao()

               Using transactionScope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                    BDados.AbrirConexao()
                    ' An empty list completes the scope without deleting anything.
                    For Each CurrentParametroBoletoBO As ParametroBoletoBO In ParametroBoletoBO
                         CurrentParametroBoletoBO.DefinirBDados(BDados)
                         CurrentParametroBoletoBO._excluir()
                    Next
                    ' Reached only after every _excluir succeeded. A failure on any item leaves
                    ' the scope uncompleted, so none of the deletes are kept.
                    transactionScope.Complete()
               End Using
          Catch ex As Exception
               Throw ex
          Finally
               BDados.FecharConexao()
          End Try
     End Sub

     ''' <summary>
     ''' Single-record version of the batch delete, running its one _excluir inside its own
     ''' RequiresNew transaction.
     ''' </summary>
     Public Sub Excluir(ByRef ParametroBoletoBO As ParametroBoletoBO, Optional IcSincronizando As Boolean = False)
          Try
               BDados.AbrirConexao()
               If Not _acessoPermitido(NameOf(Excluir)) Then
                    Throw New ErroGenericoException("Usuário não tem permissão para excluir")
               End If
               BDados.FecharConexao()

               Using transactionScope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                    BDados.AbrirConexao()
                         ParametroBoletoBO.DefinirBDados(BDados)
                         ParametroBoletoBO._excluir()
                    transactionScope.Complete()
               End Using
          Catch ex As Exception
               Throw ex
          Finally
               BDados.FecharConexao()
          End Try
     End Sub

     ''' <summary>
     ''' Loads the user through BDados, so the connection must be open at every call. The result
     ''' depends only on dsMetodo: Consultar, Incluir, Alterar, Excluir and "Imprimir" return True,
     ''' and any other name throws instead of returning False.
     ''' </summary>
     Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
          Dim acesso As Boolean = False
          Dim usuariobo As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

     Select Case dsMetodo
          Case NameOf(Consultar)
               acesso = True
          Case NameOf(Incluir)
               acesso = True
          Case NameOf(Alterar)
               acesso = True
          Case NameOf(Excluir)
               acesso = True
          Case "Imprimir"
               acesso = True
          Case Else
               ' The thrown message includes the rejected method name.
               Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo + " procure o suporte técnico"}")
     End  Select

     Return acesso
     End Function
End Class
