' Reads output register codes from the database into CodRegSaidaBO objects and saves, inserts,
' updates and deletes them through those objects' own methods. Each operation first passes a
' permission check. The public methods open and close the shared BancoDeDados connection
' themselves. The Friend _consultar and _obter leave the connection as the caller left it, and are
' meant for callers that share a BancoDeDados through the Friend constructor. Batch saves and
' deletes, and single saves and deletes, run inside a new TransactionScope, so the writes in one
' call commit together or roll back together.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions

Public Class CodRegSaidaBP

    ''' <summary>
    ''' Single BancoDeDados shared by every method and handed to each CodRegSaidaBO through its
    ''' constructor or DefinirBDados, so the objects read and write through the same connection this
    ''' class opens and closes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public Sub New()
        ' Always throws, so an instance can only be built with a module or with an existing
        ' BancoDeDados.
        Throw New BriviLio.Valor.ContrutorBPSemModuloException("Chamada ao Construtor da Classe CodRegSaidaBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets a BancoDeDados built for that same module; the user is stored
        ' after the Select whichever case matched.
        Select Case NoModuloSistema
            Case ModuloSistema.NFe : _BDados = New BancoDeDados(ModuloSistema.NFe)
            Case ModuloSistema.CTe : _BDados = New BancoDeDados(ModuloSistema.CTe)
            Case ModuloSistema.EFD : _BDados = New BancoDeDados(ModuloSistema.EFD)
            Case ModuloSistema.RH : _BDados = New BancoDeDados(ModuloSistema.RH)
            Case ModuloSistema.GW : _BDados = New BancoDeDados(ModuloSistema.GW)
            Case ModuloSistema.Valor : _BDados = New BancoDeDados(ModuloSistema.Valor)
            Case ModuloSistema.ValorTurismo : _BDados = New BancoDeDados(ModuloSistema.ValorTurismo)
            Case ModuloSistema.ValorAux : _BDados = New BancoDeDados(ModuloSistema.ValorAux)
            Case ModuloSistema.ConsultaNFeDest : _BDados = New BancoDeDados(ModuloSistema.ConsultaNFeDest)
            Case ModuloSistema.SPED : _BDados = New BancoDeDados(ModuloSistema.SPED)
            Case ModuloSistema.MDFe : _BDados = New BancoDeDados(ModuloSistema.MDFe)
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of building one, which lets the Friend _consultar
    ''' and _obter run on a connection the caller already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Exposes the same BancoDeDados used by every method here, so it can be passed to the Friend
    ''' constructor of another instance to share one connection.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoCodRegSaida(ByVal DsAndamento As System.String)

    ''' <summary>
    ''' Opens the connection, checks permission and turns every row of the DAL's reader into a
    ''' CodRegSaidaBO bound to _BDados. The four filters reach ICodRegSaidaDAL._consultar unchanged,
    ''' including the empty string and zero defaults. A query with no rows gives an empty list, not
    ''' Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCfop As String = "", Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal TpProduto As Byte = 0, Optional ByVal TpRecebimento As Byte = 0) As System.Collections.Generic.List(Of CodRegSaidaBO)

        Dim oDAO As ICodRegSaidaDAL
        oDAO = FabricaDeDados.FabricarCodRegSaidaDAL
        Dim read As Common.DbDataReader = Nothing
        Dim lista As New System.Collections.Generic.List(Of CodRegSaidaBO)

        Try
            ' Opened before the permission check and the query so both run on the same open
            ' connection.
            _BDados.AbrirConexao()

            ' Checked after the connection opens and before the DAL is called, so a refused call
            ' never reaches the query.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            '*** Chamada para pegar a lista da camada modelo
            read = oDAO._consultar(_BDados, CdCfop, CdPessoaUsuaria, TpProduto, TpRecebimento)

            ' *** Laço para gerar a lista da camada de negócio
            Do While (read.Read())

                ' *** Preenchendo a camada de negócio
                Dim oBO = New CodRegSaidaBO(_BDados)
                ' A DBNull column becomes String.Empty, 0 or False, so a BO never holds DBNull;
                ' for example a row with Cd_Contabil NULL and Tp_Produto 3 yields CdContabil = ""
                ' and TpProduto = 3.
                With oBO
                    If (read("Cd_Cfop") IsNot DBNull.Value) Then .CdCfop = read("Cd_Cfop") Else .CdCfop = String.Empty
                    If (read("Cd_CodIntegrado") IsNot DBNull.Value) Then .CdCodIntegrado = read("Cd_CodIntegrado") Else .CdCodIntegrado = 0
                    If (read("Cd_Contabil") IsNot DBNull.Value) Then .CdContabil = read("Cd_Contabil") Else .CdContabil = String.Empty
                    If (read("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = read("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (read("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = read("Ic_Sincronizado") Else .IcSincronizado = False
                    If (read("Nm_DescProduto") IsNot DBNull.Value) Then .NmDescProduto = read("Nm_DescProduto") Else .NmDescProduto = String.Empty
                    If (read("Nm_DescRecebimento") IsNot DBNull.Value) Then .NmDescRecebimento = read("Nm_DescRecebimento") Else .NmDescRecebimento = String.Empty
                    If (read("Tp_Produto") IsNot DBNull.Value) Then .TpProduto = read("Tp_Produto") Else .TpProduto = 0
                    If (read("Tp_Recebimento") IsNot DBNull.Value) Then .TpRecebimento = read("Tp_Recebimento") Else .TpRecebimento = 0
                    If (read("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = read("No_CheckSum") Else .NoCheckSum = 0
                End With
                ' *** Adiciona o objeto à lista
                lista.Add(oBO)
            Loop


        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed even when the permission
            ' check or the read throws.
            _BDados.FecharConexao()
            If (read IsNot Nothing) Then read.Close()
        End Try

        Return lista

    End Function

    ''' <summary>
    ''' Returns only the first row that the DAL's _obter yields for the four keys, or Nothing when
    ''' there is none; any further rows are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdCfop As String, ByRef CdPessoaUsuaria As Integer, ByRef TpProduto As Byte, ByRef TpRecebimento As Byte) As CodRegSaidaBO

        ' And does not short-circuit here, and all four tests must hold to throw: Obter("", 0, 0,
        ' 0) fails, while Obter("X", 0, 0, 0) or Obter("", 7, 0, 0) goes on to the database.
        If (CdCfop = String.Empty) And (CdPessoaUsuaria = 0) And (TpProduto = 0) And (TpRecebimento = 0) Then
            Throw New Exception("Erro na consulta da CodRegSaida, não foi informado o código para pesquisa")
        End If

        Dim oDAO As ICodRegSaidaDAL
        oDAO = FabricaDeDados.FabricarCodRegSaidaDAL()
        Dim read As Common.DbDataReader = Nothing
        Dim oBO As CodRegSaidaBO = Nothing

        Try
            _BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            '*** Chamada para pegar a lista da camada modelo

            read = oDAO._obter(_BDados, CdCfop, CdPessoaUsuaria, TpProduto, TpRecebimento)

            ' *** Laço para gerar o objeto a ser retornado para camada de negócio
            If (read.Read()) Then

                ' *** Preenchendo a camada de negócio
                oBO = New CodRegSaidaBO(_BDados)
                With oBO
                    If (read("Cd_Cfop") IsNot DBNull.Value) Then .CdCfop = read("Cd_Cfop") Else .CdCfop = String.Empty
                    If (read("Cd_CodIntegrado") IsNot DBNull.Value) Then .CdCodIntegrado = read("Cd_CodIntegrado") Else .CdCodIntegrado = 0
                    If (read("Cd_Contabil") IsNot DBNull.Value) Then .CdContabil = read("Cd_Contabil") Else .CdContabil = String.Empty
                    If (read("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = read("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (read("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = read("Ic_Sincronizado") Else .IcSincronizado = False
                    If (read("Nm_DescProduto") IsNot DBNull.Value) Then .NmDescProduto = read("Nm_DescProduto") Else .NmDescProduto = String.Empty
                    If (read("Nm_DescRecebimento") IsNot DBNull.Value) Then .NmDescRecebimento = read("Nm_DescRecebimento") Else .NmDescRecebimento = String.Empty
                    If (read("Tp_Produto") IsNot DBNull.Value) Then .TpProduto = read("Tp_Produto") Else .TpProduto = 0
                    If (read("Tp_Recebimento") IsNot DBNull.Value) Then .TpRecebimento = read("Tp_Recebimento") Else .TpRecebimento = 0
                    If (read("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = read("No_CheckSum") Else .NoCheckSum = 0
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
            If (read IsNot Nothing) Then read.Close()
        End Try

        ' Nothing when the reader had no row, so callers must test the result before using it.
        Return oBO

    End Function

#Region " Métodos Friend "

    ''' <summary>
    ''' Same filters and column mapping as Consultar, but it neither opens nor closes the
    ''' connection; the BancoDeDados must already be open, as when it was shared through the Friend
    ''' constructor.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCfop As String = "", Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal TpProduto As Byte = 0, Optional ByVal TpRecebimento As Byte = 0) As System.Collections.Generic.List(Of CodRegSaidaBO)

        Dim oDAO As ICodRegSaidaDAL
        oDAO = FabricaDeDados.FabricarCodRegSaidaDAL
        Dim read As Common.DbDataReader = Nothing
        Dim lista As New System.Collections.Generic.List(Of CodRegSaidaBO)

        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            '*** Chamada para pegar a lista da camada modelo
            read = oDAO._consultar(_BDados, CdCfop, CdPessoaUsuaria, TpProduto, TpRecebimento)

            ' *** Laço para gerar a lista da camada de negócio
            Do While (read.Read())

                ' *** Preenchendo a camada de negócio
                Dim oBO = New CodRegSaidaBO(_BDados)
                With oBO
                    If (read("Cd_Cfop") IsNot DBNull.Value) Then .CdCfop = read("Cd_Cfop") Else .CdCfop = String.Empty
                    If (read("Cd_CodIntegrado") IsNot DBNull.Value) Then .CdCodIntegrado = read("Cd_CodIntegrado") Else .CdCodIntegrado = 0
                    If (read("Cd_Contabil") IsNot DBNull.Value) Then .CdContabil = read("Cd_Contabil") Else .CdContabil = String.Empty
                    If (read("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = read("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (read("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = read("Ic_Sincronizado") Else .IcSincronizado = False
                    If (read("Nm_DescProduto") IsNot DBNull.Value) Then .NmDescProduto = read("Nm_DescProduto") Else .NmDescProduto = String.Empty
                    If (read("Nm_DescRecebimento") IsNot DBNull.Value) Then .NmDescRecebimento = read("Nm_DescRecebimento") Else .NmDescRecebimento = String.Empty
                    If (read("Tp_Produto") IsNot DBNull.Value) Then .TpProduto = read("Tp_Produto") Else .TpProduto = 0
                    If (read("Tp_Recebimento") IsNot DBNull.Value) Then .TpRecebimento = read("Tp_Recebimento") Else .TpRecebimento = 0
                    If (read("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = read("No_CheckSum") Else .NoCheckSum = 0
                End With
                ' *** Adiciona o objeto à lista
                lista.Add(oBO)
            Loop


        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If (read IsNot Nothing) Then read.Close()
        End Try

        Return lista

    End Function

    ''' <summary>
    ''' Friend twin of Obter, with the same all-empty guard and single-row mapping, leaving the
    ''' connection state to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdCfop As String, ByRef CdPessoaUsuaria As Integer, ByRef TpProduto As Byte, ByRef TpRecebimento As Byte) As CodRegSaidaBO

        If (CdCfop = String.Empty) And (CdPessoaUsuaria = 0) And (TpProduto = 0) And (TpRecebimento = 0) Then
            Throw New Exception("Erro na consulta da CodRegSaida, não foi informado o código para pesquisa")
        End If

        Dim oDAO As ICodRegSaidaDAL
        oDAO = FabricaDeDados.FabricarCodRegSaidaDAL()
        Dim read As Common.DbDataReader = Nothing
        Dim oBO As CodRegSaidaBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            '*** Chamada para pegar a lista da camada modelo

            read = oDAO._obter(_BDados, CdCfop, CdPessoaUsuaria, TpProduto, TpRecebimento)

            ' *** Laço para gerar o objeto a ser retornado para camada de negócio
            If (read.Read()) Then

                ' *** Preenchendo a camada de negócio
                oBO = New CodRegSaidaBO(_BDados)
                With oBO
                    If (read("Cd_Cfop") IsNot DBNull.Value) Then .CdCfop = read("Cd_Cfop") Else .CdCfop = String.Empty
                    If (read("Cd_CodIntegrado") IsNot DBNull.Value) Then .CdCodIntegrado = read("Cd_CodIntegrado") Else .CdCodIntegrado = 0
                    If (read("Cd_Contabil") IsNot DBNull.Value) Then .CdContabil = read("Cd_Contabil") Else .CdContabil = String.Empty
                    If (read("Cd_PessoaUsuaria") IsNot DBNull.Value) Then .CdPessoaUsuaria = read("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (read("Ic_Sincronizado") IsNot DBNull.Value) Then .IcSincronizado = read("Ic_Sincronizado") Else .IcSincronizado = False
                    If (read("Nm_DescProduto") IsNot DBNull.Value) Then .NmDescProduto = read("Nm_DescProduto") Else .NmDescProduto = String.Empty
                    If (read("Nm_DescRecebimento") IsNot DBNull.Value) Then .NmDescRecebimento = read("Nm_DescRecebimento") Else .NmDescRecebimento = String.Empty
                    If (read("Tp_Produto") IsNot DBNull.Value) Then .TpProduto = read("Tp_Produto") Else .TpProduto = 0
                    If (read("Tp_Recebimento") IsNot DBNull.Value) Then .TpRecebimento = read("Tp_Recebimento") Else .TpRecebimento = 0
                    If (read("No_CheckSum") IsNot DBNull.Value) Then .NoCheckSum = read("No_CheckSum") Else .NoCheckSum = 0
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If (read IsNot Nothing) Then read.Close()
        End Try

        Return oBO

    End Function

#End Region

    ''' <summary>
    ''' Saves the changed objects of the list in one new transaction: if any _salvar throws,
    ''' Complete is never reached and disposing the scope rolls back every save made in it.
    ''' </summary>
    Public Sub Salvar(ByRef CodRegSaidaBO As System.Collections.Generic.List(Of CodRegSaidaBO))
        Dim oBO As CodRegSaidaBO

        Try
            ' The permission check uses a connection that is closed before the scope starts, so
            ' the connection used for the saves is opened inside the transaction scope.
            _BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            _BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even when the caller already has an
            ' ambient one, so these saves commit or roll back apart from it.
            Using oScope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()

                For Each oBO In CodRegSaidaBO

                    ' Objects whose FoiAtualizado is False are skipped; a list that is empty or
                    ' holds no changed objects completes an empty transaction.
                    If (oBO.FoiAtualizado) Then
                        ' Rebinding to this class's BancoDeDados makes each object save through
                        ' the connection opened inside the scope, whatever it was bound to before.
                        oBO.DefinirBDados(_BDados)
                        oBO._salvar()
                    End If

                Next

                ' Must stay the last step in the Using block; without it, disposing the scope
                ' undoes all the saves.
                oScope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object save; unlike the list overload it calls _salvar without checking
    ''' FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef CodRegSaidaBO As CodRegSaidaBO)

        Try
            _BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            _BDados.FecharConexao()

            Using oScope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()

                CodRegSaidaBO.DefinirBDados(_BDados)
                CodRegSaidaBO._salvar()

                oScope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Checks the Incluir permission and returns a blank CodRegSaidaBO bound to _BDados. The
    ''' Finally closes the connection after the return value is built, so the object comes back with
    ''' a closed connection and is written later through Incluir or Salvar.
    ''' </summary>
    Public Function Novo() As CodRegSaidaBO
        Try
            _BDados.AbrirConexao()
            If (Not _acessoPermitido("Incluir")) Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New CodRegSaidaBO(_BDados)
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts through the object's _incluir and returns its Integer result. No TransactionScope is
    ''' opened here, so the insert runs only under whatever transaction the caller already has.
    ''' </summary>
    Public Function Incluir(ByRef CodRegSaida As CodRegSaidaBO) As Integer
        Try
            _BDados.AbrirConexao()
            If (Not _acessoPermitido("Incluir")) Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            CodRegSaida.DefinirBDados(_BDados)
            ' The Finally runs after _incluir returns, so the value is produced while the
            ' connection is still open.
            Return CodRegSaida._incluir
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one object through _alterar on this class's connection, without a TransactionScope
    ''' of its own.
    ''' </summary>
    Public Sub Alterar(ByRef CodRegSaida As CodRegSaidaBO)
        Try
            _BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            CodRegSaida.DefinirBDados(_BDados)
            CodRegSaida._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter, in one new transaction; a
    ''' failure on any item leaves Complete uncalled, so every deletion in the scope rolls back.
    ''' </summary>
    Public Sub Excluir(ByRef CodRegSaidaBO As System.Collections.Generic.List(Of CodRegSaidaBO), Optional ByVal IcSincronizando As Boolean = False)
        Dim oBO As CodRegSaidaBO

        Try
            _BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            _BDados.FecharConexao()

            Using oScope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()

                For Each oBO In CodRegSaidaBO
                    oBO.DefinirBDados(_BDados)
                    oBO._excluir()
                Next

                oScope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object delete, run in its own RequiresNew transaction like the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef CodRegSaidaBO As CodRegSaidaBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            _BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            _BDados.FecharConexao()

            Using oScope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()

                CodRegSaidaBO.DefinirBDados(_BDados)
                CodRegSaidaBO._excluir()

                oScope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns True for the names Consultar, Incluir, Alterar, Excluir and Impremir, and throws for
    ''' any other name instead of returning False. Contexto._obterUsuario is called with the stored
    ''' user and _BDados before the name is examined, and every public caller opens the connection
    ''' before calling this.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim acessoPermitido As Boolean = False
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(_usuarioVO, _BDados)

        Select Case dsMetodo
            Case "Consultar" : acessoPermitido = True ' --> Para consultar, ele já precisa ter sido validado no login
            Case "Incluir" : acessoPermitido = True
            Case "Alterar" : acessoPermitido = True
            Case "Excluir" : acessoPermitido = True
            Case "Impremir" : acessoPermitido = True
            Case Else
                ' An unknown method name is raised as an error rather than a denial, so the caller
                ' gets this exception instead of its own permission message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select


        Return acessoPermitido

    End Function


End Class
