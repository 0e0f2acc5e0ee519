' Business logic for card-sale records (VendaCartaoBO) and their reconciliation rows. The public
' methods open the BancoDeDados connection, call _acessoPermitido for the action, get a reader
' from the IVendaCartaoDAL that FabricaDeDados builds, copy its columns onto business objects, and
' close the connection in Finally. The write methods hand each VendaCartaoBO this class's
' BancoDeDados through DefinirBDados and then call the object's own _salvar, _incluir, _alterar or
' _excluir. Salvar and Excluir wrap those calls in a new TransactionScope; Incluir and Alterar do
' not. The Friend methods whose names start with an underscore never open the connection, so they
' need a caller that has already opened the shared BancoDeDados.
Imports BriviLio.Valor.BS.DALFactory
Imports BriviLio.Valor.DAL.Interface
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class VendaCartaoBP
    ''' <summary>
    ''' Database gateway used by every method. It is set once in a constructor and never replaced,
    ''' so all calls on one instance go through the same BancoDeDados object.
    ''' </summary>
    Dim _BDados As BancoDeDados

    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Dim _usuarioVO As UsuarioVO

    Public Event AndamentoVendaCartao(DsAndamento As String)

    Public Sub New()
        ' Construction without a module is refused, so an instance can only come from the
        ' constructors that take a ModuloSistema or an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe VendaCartaoBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets a BancoDeDados built for that same module. A ModuloSistema value
        ' not listed here leaves _BDados as Nothing, and every later method that touches BDados
        ' then fails with a NullReferenceException.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Comercial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercial)
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro)
            Case Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque)
            Case Comum.Enumerador.ModuloSistema.Contabil
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabil)
            Case Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal)
            Case Comum.Enumerador.ModuloSistema.BackOffice
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BackOffice)
            Case Comum.Enumerador.ModuloSistema.SPOT
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SPOT)
            Case Comum.Enumerador.ModuloSistema.PontoDeVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoDeVenda)
            Case Enumerador.ModuloSistema.TrocoSeco
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.TrocoSeco)
            Case Enumerador.ModuloSistema.SuporteCTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SuporteCTe)
            Case Enumerador.ModuloSistema.SuporteBalanca
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SuporteBalanca)
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds instead of building one. The Friend methods
    ''' below depend on this, because they run on a connection that the caller opens and closes.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Read-only access to the shared BancoDeDados. The methods go through this property, so they
    ''' always see the instance chosen by the constructor.
    ''' </summary>
    ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Esta função tem como objetivo consultar Venda de Cartão
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdVendaCartao"></param>
    ''' <returns>List(Of VendaCartaoBO)</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdVendaCartao As Integer = 0) As List(Of VendaCartaoBO)

        Dim _VendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL
        ' Declared outside the Try so that Finally can close it. Nothing means the DAL never
        ' returned a reader, for example because the permission check threw first.
        Dim _dbDataReader As Data.Common.DbDataReader = Nothing
        Dim _listaVendaCartaoBO As New List(Of VendaCartaoBO)

        Try
            ' Opened before the permission check because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario.
            BDados.AbrirConexao()

            'VERIFICAR ACESSO 
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Both filters default to zero and reach the DAL unchanged; the DAL decides how a zero
            ' filter narrows the query.
            _dbDataReader = _VendaCartaoDAL._consultar(BDados, CdPessoaUsuaria, CdVendaCartao)

            ' Every row becomes one VendaCartaoBO bound to BDados. When the reader has no rows,
            ' the method returns an empty list rather than Nothing.
            While _dbDataReader.Read
                Dim _VendaCartao As New VendaCartaoBO(BDados)
                With _VendaCartao
                    ' Each column is tested for DBNull before assignment, so callers never receive
                    ' DBNull. Codes and numbers fall back to 0, flags to False, the name to
                    ' String.Empty and dates to Date.MinValue. Example: a row with NULL
                    ' Vl_VendaCartao and NULL Ic_Fechada yields VlVendaCartao = 0.0 and IcFechada
                    ' = False.
                    If _dbDataReader("Cd_BandeiraCartao") IsNot DBNull.Value Then .CdBandeiraCartao = _dbDataReader("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
                    If _dbDataReader("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = _dbDataReader("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If _dbDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = _dbDataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If _dbDataReader("Cd_VendaCartao") IsNot DBNull.Value Then .CdVendaCartao = _dbDataReader("Cd_VendaCartao") Else .CdVendaCartao = 0
                    ' A NULL date becomes Date.MinValue. Code that reads DtFechamento or
                    ' DtVencimento must treat that value as no date, because it looks the same as
                    ' a stored minimum date.
                    If _dbDataReader("Dt_Fechamento") IsNot DBNull.Value Then .DtFechamento = _dbDataReader("Dt_Fechamento") Else .DtFechamento = Date.MinValue
                    If _dbDataReader("Dt_Vencimento") IsNot DBNull.Value Then .DtVencimento = _dbDataReader("Dt_Vencimento") Else .DtVencimento = Date.MinValue
                    If _dbDataReader("Ic_Fechada") IsNot DBNull.Value Then .IcFechada = _dbDataReader("Ic_Fechada") Else .IcFechada = False
                    If _dbDataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = _dbDataReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If _dbDataReader("No_Parcela") IsNot DBNull.Value Then .NoParcela = _dbDataReader("No_Parcela") Else .NoParcela = 0
                    If _dbDataReader("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = _dbDataReader("No_Recebimento") Else .NoRecebimento = 0
                    If _dbDataReader("Vl_VendaCartao") IsNot DBNull.Value Then .VlVendaCartao = _dbDataReader("Vl_VendaCartao") Else .VlVendaCartao = 0.0
                    If _dbDataReader("Nm_BandeiraCartao") IsNot DBNull.Value Then .NmBandeiraCartao = _dbDataReader("Nm_BandeiraCartao") Else .NmBandeiraCartao = String.Empty
                    If _dbDataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = _dbDataReader("No_CheckSum") Else .NoCheckSum = 0
                End With
                _listaVendaCartaoBO.Add(_VendaCartao)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened above is closed even when
            ' the permission check or a column conversion throws.
            BDados.FecharConexao()
            If _dbDataReader IsNot Nothing Then
                _dbDataReader.Close()
            End If
        End Try
        ' Reached only when nothing threw. The Catch rethrows, so a failure never hands back a
        ' partly filled list.
        Return _listaVendaCartaoBO
    End Function

    ''' <summary>
    ''' Esta função tem como objetivo obter uma Venda de Cartão
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdVendaCartao"></param>
    ''' <returns>VendaCartaoBO</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdVendaCartao As Integer) As VendaCartaoBO

        ' At least one key must be non-zero. Obter(0, 0) throws before any connection is opened,
        ' while Obter(0, 15) or Obter(3, 0) go on to the query.
        If CdPessoaUsuaria = 0 And CdVendaCartao = 0 Then
            Throw New Exception("Erro na consulta da VendaCartao, não foi informado o código para pesquisa")
        End If

        Dim _VendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL
        Dim _dbDataReader As Data.Common.DbDataReader = Nothing
        Dim _VendaCartao As VendaCartaoBO = Nothing

        Try
            BDados.AbrirConexao()

            'VERIFICAR ACESSO 
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dbDataReader = _VendaCartaoDAL._obter(BDados, CdPessoaUsuaria, CdVendaCartao)

            ' Only the first row is mapped. If the reader has no row, _VendaCartao stays Nothing
            ' and that is what the caller gets back, so callers must test for it.
            If _dbDataReader.Read Then

                _VendaCartao = New VendaCartaoBO(BDados)

                With _VendaCartao
                    If _dbDataReader("Cd_BandeiraCartao") IsNot DBNull.Value Then .CdBandeiraCartao = _dbDataReader("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
                    If _dbDataReader("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = _dbDataReader("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If _dbDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = _dbDataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If _dbDataReader("Cd_VendaCartao") IsNot DBNull.Value Then .CdVendaCartao = _dbDataReader("Cd_VendaCartao") Else .CdVendaCartao = 0
                    If _dbDataReader("Dt_Fechamento") IsNot DBNull.Value Then .DtFechamento = _dbDataReader("Dt_Fechamento") Else .DtFechamento = Date.MinValue
                    If _dbDataReader("Dt_Vencimento") IsNot DBNull.Value Then .DtVencimento = _dbDataReader("Dt_Vencimento") Else .DtVencimento = Date.MinValue
                    If _dbDataReader("Ic_Fechada") IsNot DBNull.Value Then .IcFechada = _dbDataReader("Ic_Fechada") Else .IcFechada = False
                    If _dbDataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = _dbDataReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If _dbDataReader("No_Parcela") IsNot DBNull.Value Then .NoParcela = _dbDataReader("No_Parcela") Else .NoParcela = 0
                    If _dbDataReader("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = _dbDataReader("No_Recebimento") Else .NoRecebimento = 0
                    If _dbDataReader("Vl_VendaCartao") IsNot DBNull.Value Then .VlVendaCartao = _dbDataReader("Vl_VendaCartao") Else .VlVendaCartao = 0.0
                    If _dbDataReader("Nm_BandeiraCartao") IsNot DBNull.Value Then .NmBandeiraCartao = _dbDataReader("Nm_BandeiraCartao") Else .NmBandeiraCartao = String.Empty
                    If _dbDataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = _dbDataReader("No_CheckSum") Else .NoCheckSum = 0
                End With


            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If _dbDataReader IsNot Nothing Then
                _dbDataReader.Close()
            End If
        End Try
        ' Either a fully mapped object or Nothing; an exception in the block above never reaches
        ' this line.
        Return _VendaCartao
    End Function

    ''' <summary>
    ''' Esta método é usado para a sincronização dele.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Integer</param>
    ''' <param name="CdVendaCartao">As Integer</param>
    ''' <returns>List(Of VendaCartaoBO)</returns>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdVendaCartao As Integer = 0) As List(Of VendaCartaoBO)

        ' Same mapping as Consultar, but the connection is neither opened nor closed here. The
        ' caller must already have BDados open and remains responsible for closing it; Finally
        ' closes only the reader.
        Dim _VendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL
        Dim _dbDataReader As Data.Common.DbDataReader = Nothing
        Dim _listaVendaCartaoBO As New List(Of VendaCartaoBO)

        Try
            'VERIFICAR ACESSO 
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dbDataReader = _VendaCartaoDAL._consultar(BDados, CdPessoaUsuaria, CdVendaCartao)

            While _dbDataReader.Read
                Dim _VendaCartao As New VendaCartaoBO(BDados)
                With _VendaCartao
                    If _dbDataReader("Cd_BandeiraCartao") IsNot DBNull.Value Then .CdBandeiraCartao = _dbDataReader("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
                    If _dbDataReader("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = _dbDataReader("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If _dbDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = _dbDataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If _dbDataReader("Cd_VendaCartao") IsNot DBNull.Value Then .CdVendaCartao = _dbDataReader("Cd_VendaCartao") Else .CdVendaCartao = 0
                    If _dbDataReader("Dt_Fechamento") IsNot DBNull.Value Then .DtFechamento = _dbDataReader("Dt_Fechamento") Else .DtFechamento = Date.MinValue
                    If _dbDataReader("Dt_Vencimento") IsNot DBNull.Value Then .DtVencimento = _dbDataReader("Dt_Vencimento") Else .DtVencimento = Date.MinValue
                    If _dbDataReader("Ic_Fechada") IsNot DBNull.Value Then .IcFechada = _dbDataReader("Ic_Fechada") Else .IcFechada = False
                    If _dbDataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = _dbDataReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If _dbDataReader("No_Parcela") IsNot DBNull.Value Then .NoParcela = _dbDataReader("No_Parcela") Else .NoParcela = 0
                    If _dbDataReader("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = _dbDataReader("No_Recebimento") Else .NoRecebimento = 0
                    If _dbDataReader("Vl_VendaCartao") IsNot DBNull.Value Then .VlVendaCartao = _dbDataReader("Vl_VendaCartao") Else .VlVendaCartao = 0.0
                    If _dbDataReader("Nm_BandeiraCartao") IsNot DBNull.Value Then .NmBandeiraCartao = _dbDataReader("Nm_BandeiraCartao") Else .NmBandeiraCartao = String.Empty
                    If _dbDataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = _dbDataReader("No_CheckSum") Else .NoCheckSum = 0
                End With
                _listaVendaCartaoBO.Add(_VendaCartao)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If Not _dbDataReader Is Nothing Then _dbDataReader.Close()
        End Try
        Return _listaVendaCartaoBO
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter. It has the same zero-key guard and single-row mapping and
    ''' returns Nothing when nothing matches, but it relies on a connection the caller has already
    ''' opened.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdVendaCartao As Integer) As VendaCartaoBO

        If CdPessoaUsuaria = 0 And CdVendaCartao = 0 Then
            Throw New Exception("Erro na consulta da VendaCartao, não foi informado o código para pesquisa")
        End If

        Dim _VendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL
        Dim _dbDataReader As Data.Common.DbDataReader = Nothing
        Dim _VendaCartao As VendaCartaoBO = Nothing

        Try

            'VERIFICAR ACESSO 
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dbDataReader = _VendaCartaoDAL._obter(BDados, CdPessoaUsuaria, CdVendaCartao)

            If _dbDataReader.Read Then

                _VendaCartao = New VendaCartaoBO(BDados)

                With _VendaCartao
                    If _dbDataReader("Cd_BandeiraCartao") IsNot DBNull.Value Then .CdBandeiraCartao = _dbDataReader("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
                    If _dbDataReader("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = _dbDataReader("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If _dbDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = _dbDataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If _dbDataReader("Cd_VendaCartao") IsNot DBNull.Value Then .CdVendaCartao = _dbDataReader("Cd_VendaCartao") Else .CdVendaCartao = 0
                    If _dbDataReader("Dt_Fechamento") IsNot DBNull.Value Then .DtFechamento = _dbDataReader("Dt_Fechamento") Else .DtFechamento = Date.MinValue
                    If _dbDataReader("Dt_Vencimento") IsNot DBNull.Value Then .DtVencimento = _dbDataReader("Dt_Vencimento") Else .DtVencimento = Date.MinValue
                    If _dbDataReader("Ic_Fechada") IsNot DBNull.Value Then .IcFechada = _dbDataReader("Ic_Fechada") Else .IcFechada = False
                    If _dbDataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = _dbDataReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If _dbDataReader("No_Parcela") IsNot DBNull.Value Then .NoParcela = _dbDataReader("No_Parcela") Else .NoParcela = 0
                    If _dbDataReader("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = _dbDataReader("No_Recebimento") Else .NoRecebimento = 0
                    If _dbDataReader("Vl_VendaCartao") IsNot DBNull.Value Then .VlVendaCartao = _dbDataReader("Vl_VendaCartao") Else .VlVendaCartao = 0.0
                    If _dbDataReader("Nm_BandeiraCartao") IsNot DBNull.Value Then .NmBandeiraCartao = _dbDataReader("Nm_BandeiraCartao") Else .NmBandeiraCartao = String.Empty
                    If _dbDataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = _dbDataReader("No_CheckSum") Else .NoCheckSum = 0
                End With


            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed, leaving the connection in whatever state the caller left
            ' it.
            If Not _dbDataReader Is Nothing Then _dbDataReader.Close()
        End Try
        Return _VendaCartao
    End Function

    ''' <summary>
    ''' Esta função tem como objetivo salvar as VendaCartaos da lista que foram atualizadas
    ''' no banco de dados
    ''' </summary>
    ''' <param name="VendaCartaoBO"></param>
    Public Sub Salvar(ByRef VendaCartaoBO As List(Of VendaCartaoBO))
        Try
            ' The connection is opened only for the permission check and then closed, so that it
            ' is opened again inside the TransactionScope after the new transaction has become
            ' ambient.
            BDados.AbrirConexao()

            'VERIFICAR ACESSO 
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' RequiresNew starts a transaction that is independent of any surrounding one. If any
            ' item's _salvar throws, Complete is skipped, and disposing the scope rolls back the
            ' items already saved in this loop.
            Using _Tran As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()


                For Each item As VendaCartaoBO In VendaCartaoBO
                    ' Only objects flagged FoiAtualizado are written. A list with no flagged items
                    ' opens the transaction and commits nothing.
                    If item.FoiAtualizado Then
                        ' Each item is rebound to this class's BancoDeDados before saving, so it
                        ' writes through the connection opened inside the scope rather than the
                        ' one it was created with.
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next

                ' Complete must stay the last step inside the Using; without it, disposing the
                ' scope rolls the work back.
                _Tran.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection that was opened inside the scope. If the permission check
            ' fails, it closes the connection opened for that check instead.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Esta função tem como objetivo salvar uma VendaCartao no banco de dados
    ''' </summary>
    ''' <param name="VendaCartaoBO"></param>
    Public Sub Salvar(ByRef VendaCartaoBO As VendaCartaoBO)
        Try
            BDados.AbrirConexao()

            'VERIFICAR ACESSO 
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' Same pattern as the list overload for a single object, but without the FoiAtualizado
            ' filter, so _salvar is called whatever the object's flag says.
            Using _Tran As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                VendaCartaoBO.DefinirBDados(BDados)
                VendaCartaoBO._salvar()

                _Tran.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Esta função cria um novo objeto VendaCartao
    ''' </summary>
    ''' <returns>Um objeto VendaCartao</returns>
    Public Function Novo() As VendaCartaoBO

        Try
            BDados.AbrirConexao()

            'VERIFICAR ACESSO 
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Finally still runs after this Return, so the connection is already closed when the
            ' caller receives the object. The new VendaCartaoBO keeps only the BancoDeDados
            ' reference.
            Return New VendaCartaoBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Esta função tem como objetivo incluir uma nova VendaCartao no banco de dados
    ''' </summary>
    ''' <returns>
    ''' Retorna o código do novo VendaCartao
    ''' </returns>
    Public Function Incluir(ByRef VendaCartao As VendaCartaoBO) As Integer
        Try
            BDados.AbrirConexao()
            'VERIFICAR ACESSO 
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Unlike Salvar and Excluir, there is no TransactionScope here. The Integer returned
            ' is whatever _incluir yields, passed straight through.
            VendaCartao.DefinirBDados(BDados)
            Return VendaCartao._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

        End Try
    End Function

    ''' <summary>
    ''' Updates one object through its own _alterar after an Alterar permission check, on a plain
    ''' open connection with no TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef VendaCartao As VendaCartaoBO)
        Try

            BDados.AbrirConexao()

            'VERIFICAR ACESSO 
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            VendaCartao.DefinirBDados(BDados)
            VendaCartao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Esta função tem como objetivo Excluir uma lista de VendaCartaoBO do banco de dados
    ''' </summary>
    ''' <param name="VendaCartaoBO"></param>
    Public Sub Excluir(ByRef VendaCartaoBO As List(Of VendaCartaoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            'VERIFICAR ACESSO 
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' A new independent transaction covers the whole batch. A failure on any item skips
            ' Complete and rolls back the deletions already made in this scope.
            Using _Tran As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Every item in the list is deleted, changed or not. IcSincronizando does not
                ' alter this loop.
                For Each item As VendaCartaoBO In VendaCartaoBO
                    item.DefinirBDados(BDados)
                    item._excluir()
                Next
                _Tran.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Esta função tem como objetivo Excluir um VendaCartaoBO do banco de dados
    ''' </summary>
    ''' <param name="VendaCartaoBO"></param>
    Public Sub Excluir(ByRef VendaCartaoBO As VendaCartaoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            'VERIFICAR ACESSO 
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' Single-object version of the batch delete: the one _excluir call runs under its own
            ' new transaction and is rolled back if it throws before Complete.
            Using _Tran As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                VendaCartaoBO.DefinirBDados(BDados)
                VendaCartaoBO._excluir()
                _Tran.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario, then maps the action name to a permission.
    ''' Consultar, Incluir, Alterar, Excluir and Impremir return True. Any other name throws
    ''' ErroGenericoException instead of returning False, and the exception message includes that
    ''' name.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim _permitido As Boolean = False
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                _permitido = True
            Case "Incluir"
                _permitido = True
            Case "Alterar"
                _permitido = True
            Case "Excluir"
                _permitido = True
            Case "Impremir"
                _permitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return _permitido
    End Function

    ''' <summary>
    ''' Public wrapper that opens the connection around _atualizaVendaCartao and closes it
    ''' afterwards. It returns 0 on success; a non-zero DAL result surfaces as an exception, not as
    ''' a return value.
    ''' </summary>
    Public Function AtualizaVendaCartao(ByVal CdPessoaUsuaria As Integer, ByVal DtEmissao As DateTime, ByVal NoCupomFiscal As Integer, ByVal NoImpressora As Byte) As Integer

        Dim _VendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL

        Try
            BDados.AbrirConexao()
            Return _atualizaVendaCartao(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Esta função retorna uma list de Conciliacao de Venda de Cartao com base em um intervalo
    ''' </summary>
    ''' <returns>
    ''' Retorna uma coleção do tipo List(Of ConciliacaoCartaoVO)
    ''' </returns>
    Public Function ConciliacaoVendaCartao(ByVal CdPessoaUsuaria As Integer,
                                           ByVal DtInicial As DateTime,
                                           ByVal DtFinal As DateTime) As List(Of ConciliacaoCartaoVO)
        Try
            BDados.AbrirConexao()

            ' _conciliacaoVendaCartao already calls FecharConexao in its own Finally, and this
            ' Finally calls it again, so the connection is closed twice on this path.
            Return _conciliacaoVendaCartao(CdPessoaUsuaria, DtInicial, DtFinal)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Any non-zero DAL result counts as failure. A result of 0 makes this method return 0, while 1
    ''' or -1 throws an Exception. The caller must have BDados open.
    ''' </summary>
    Friend Function _atualizaVendaCartao(ByVal CdPessoaUsuaria As Integer, ByVal DtEmissao As DateTime, ByVal NoCupomFiscal As Integer, ByVal NoImpressora As Byte) As Integer
        Dim _VendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL

        If _VendaCartaoDAL._atualizaVendaCartao(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora) <> 0 Then
            Throw New Exception("Erro ao execultar a Proc. pGerarVendaCartaoEmpresaUsuaria ")
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Same contract as _atualizaVendaCartao, keyed by CdTipoNF and NoNota instead of DtEmissao,
    ''' NoCupomFiscal and NoImpressora. Zero returns 0, anything else throws, and the connection
    ''' must already be open.
    ''' </summary>
    Friend Function _atualizaVendaCartaoNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Integer

        Dim _VendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL
        If _VendaCartaoDAL._atualizaVendaCartaoNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota) <> 0 Then
            Throw New Exception("Erro ao execultar a Proc. pGerarVendaCartaoNotaSaidaEmpresaUsuaria ")
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Esta função tem como objetivo obter a Conciliacao de Venda de Cartao com base em um intervalo.
    ''' </summary>
    ''' <returns>
    ''' Retorna uma coleção do tipo List(Of ConciliacaoCartaoVO)
    ''' </returns>
    Public Function _conciliacaoVendaCartao(ByVal CdPessoaUsuaria As Integer,
                                            ByVal DtInicial As DateTime,
                                            ByVal DtFinal As DateTime) As List(Of ConciliacaoCartaoVO)
        ' Public despite the underscore. It needs a connection that is already open but closes it
        ' in Finally, so after this call BDados is closed whatever the caller planned next.
        Dim _VendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL
        Dim _dbDataReader As Data.Common.DbDataReader = Nothing

        Dim _listaConciliacaoCartao As New List(Of ConciliacaoCartaoVO)

        Try

            _dbDataReader = _VendaCartaoDAL._conciliacaoVendaCartao(BDados, CdPessoaUsuaria, DtInicial, DtFinal)

            ' Produces one ConciliacaoCartaoVO per row, in reader order. NULL No_Posicao or No_Dia
            ' become 0, and NULL sums become 0.0; for example, a row with NULL
            ' Vl_SomaExtratoEletronico yields VlSomaExtratoEletronico = 0.0.
            While _dbDataReader.Read
                Dim _ConciliacaoCartao As New ConciliacaoCartaoVO
                With _ConciliacaoCartao
                    If _dbDataReader("No_Posicao") IsNot DBNull.Value Then .NoPosicao = _dbDataReader("No_Posicao") Else .NoPosicao = 0
                    If _dbDataReader("No_Dia") IsNot DBNull.Value Then .NoDia = _dbDataReader("No_Dia") Else .NoDia = 0
                    If _dbDataReader("Vl_SomaRecebimentoCartaoNosCaixa") IsNot DBNull.Value Then .VlSomaRecebimentoCartaoNosCaixa = _dbDataReader("Vl_SomaRecebimentoCartaoNosCaixa") Else .VlSomaRecebimentoCartaoNosCaixa = 0.0
                    If _dbDataReader("Vl_SomaFechamentoCartao") IsNot DBNull.Value Then .VlSomaFechamentoCartao = _dbDataReader("Vl_SomaFechamentoCartao") Else .VlSomaFechamentoCartao = 0.0
                    If _dbDataReader("Vl_SomaExtratoEletronico") IsNot DBNull.Value Then .VlSomaExtratoEletronico = _dbDataReader("Vl_SomaExtratoEletronico") Else .VlSomaExtratoEletronico = 0.0
                End With
                _listaConciliacaoCartao.Add(_ConciliacaoCartao)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If _dbDataReader IsNot Nothing Then
                _dbDataReader.Close()
            End If
        End Try

        ' Empty when the DAL returns no rows, never Nothing. A failure rethrows from the Catch, so
        ' no partial list is returned.
        Return _listaConciliacaoCartao

    End Function
End Class
