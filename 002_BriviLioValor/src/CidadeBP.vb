''' -----------------------------------------------------------------------------
''' <summary>
''' Classe que serve como um objeto de acesso a dados da CidadeBO
''' </summary>
''' -----------------------------------------------------------------------------
Public Class CidadeBP

#Region " Propriedades Privadas "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Armazena o objeto BDados
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private _BDados As BancoDeDados

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Armazena o objeto UsuarioVO
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Dim _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Construtor 
    ''' </summary>    
    ''' -----------------------------------------------------------------------------
    Public Sub New()
        ' The parameterless constructor always throws. Every instance must be built either with a
        ' system module and a user, or with an existing BancoDeDados through the Friend
        ' constructor.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CidadeBP sem informar o módulo do Sistema")
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Construtor 
    ''' </summary>    
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module creates its own BancoDeDados for that same module, with an empty
        ' second argument. A module value not listed in this Select leaves _BDados as Nothing, and
        ' every later method reaches the database through BDados.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Geral
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Geral, "")
            Case Comum.Enumerador.ModuloSistema.EmissorNotaFiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EmissorNotaFiscal, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Compras
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Compras, "")
            Case Comum.Enumerador.ModuloSistema.EstoqueInventario
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EstoqueInventario, "")
            Case Comum.Enumerador.ModuloSistema.TBOnLineFinanceiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.TBOnLineFinanceiro, "")
            Case Comum.Enumerador.ModuloSistema.SAT
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SAT, "")
            Case Comum.Enumerador.ModuloSistema.Folha
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Folha, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
            Case Comum.Enumerador.ModuloSistema.ControleTransportadoraLite
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleTransportadoraLite, "")
            Case Comum.Enumerador.ModuloSistema.ControleTransportadora
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleTransportadora, "")
        End Select
        ' The user is stored exactly as passed. It is read later by _acessoPermitido, which
        ' resolves it through Contexto together with BDados.
        _usuarioVO = UsuarioVO
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Construtor interno passando os objetos BDados
    ''' </summary>    
    ''' -----------------------------------------------------------------------------
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Taking the caller's BancoDeDados lets this object work on a connection the caller
        ' already manages. That is what the Friend methods _consultar and _obter rely on, since
        ' they neither open nor close it themselves.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Propriedades Públicas "

    ''' <summary>
    ''' Every method opens, closes or passes on the connection through this property. Each CidadeBO
    ''' built here receives this same BancoDeDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read by _acessoPermitido when it resolves the user before each permission decision.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoCidade(ByVal DsAndamento As String)

#End Region


#Region " Métodos Públicos "

    ''' <summary>
    ''' The zero and empty-string defaults are passed unchanged to the DAL, which decides how they
    ''' filter. The method opens its own connection, checks the "Consultar" permission and turns
    ''' every returned row into a CidadeBO. It returns the list, which is empty rather than Nothing
    ''' when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCidade As Int32 = 0, Optional ByVal CdUF As Int32 = 0, Optional ByVal NmCidade As String = "", Optional ByVal DsSiglaUF As String = "") As List(Of CidadeBO)

        Dim CidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()
        Dim dtrReader As Common.DbDataReader = Nothing
        Dim Cidadebo As CidadeBO = Nothing
        Dim lstCidade As New List(Of CidadeBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            'Verificar se usuário tem acesso a executar o metodo
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader is read forward once. Each Read moves to the next row, and the loop ends
            ' when Read returns False.
            dtrReader = CidadeDAL._consultar(BDados, CdCidade, CdUF, NmCidade, DsSiglaUF)
            While dtrReader.Read()
                ' Each row gets a new CidadeBO bound to this same BancoDeDados, so the returned
                ' objects can later be saved or deleted through it.
                Cidadebo = New CidadeBO(BDados)

                With Cidadebo

                    ' Every column is tested against DBNull before it is assigned. A NULL becomes
                    ' 0, False or String.Empty depending on the property, so a row whose Nm_UF is
                    ' NULL, for example, yields NmUF = "" instead of a failed conversion.
                    If dtrReader("Cd_Cidade") IsNot DBNull.Value Then
                        ' The Object read from the reader is converted implicitly to the property
                        ' type. A value that cannot convert raises an error, and that error ends
                        ' the whole query, not just this row.
                        .CdCidade = dtrReader("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If dtrReader("Cd_CidadeIBGE") IsNot DBNull.Value Then
                        .CdCidadeIBGE = dtrReader("Cd_CidadeIBGE")
                    Else
                        .CdCidadeIBGE = 0
                    End If

                    ' Both Cd_EpFinal and Cd_EpInicial fall back to String.Empty, not 0, when the
                    ' column is NULL.
                    If dtrReader("Cd_EpFinal") IsNot DBNull.Value Then
                        .CdEpFinal = dtrReader("Cd_EpFinal")
                    Else
                        .CdEpFinal = String.Empty
                    End If

                    If dtrReader("Cd_EpInicial") IsNot DBNull.Value Then
                        .CdEpInicial = dtrReader("Cd_EpInicial")
                    Else
                        .CdEpInicial = String.Empty
                    End If

                    If dtrReader("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = dtrReader("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    ' A NULL sync flag is read as False.
                    If dtrReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dtrReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If dtrReader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = dtrReader("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If dtrReader("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = dtrReader("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If dtrReader("Nm_UF") IsNot DBNull.Value Then
                        .NmUF = dtrReader("Nm_UF")
                    Else
                        .NmUF = String.Empty
                    End If

                    ' NoCheckSum falls back to 0 when NULL, the same default used for the numeric
                    ' codes above.
                    If dtrReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dtrReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                lstCidade.Add(Cidadebo)

            End While

        Catch ex As Exception
            ' Any failure, including the permission error thrown above, goes back to the caller,
            ' and the Finally block still runs first.
            Throw ex
        Finally

            ' Cleanup runs on success and failure alike. The connection is closed first and the
            ' reader afterwards, and the Nothing test covers a failure that happened before the
            ' DAL returned a reader.
            BDados.FecharConexao()

            If dtrReader IsNot Nothing Then
                dtrReader.Close()
            End If

        End Try

        Return lstCidade

    End Function

    ''' <summary>
    ''' In VB, comparing an Int32 with Nothing compares it with 0, so a code of 0 throws here before
    ''' any connection is opened. Otherwise the method returns the one CidadeBO read for that code,
    ''' or Nothing when the DAL returns no row.
    ''' </summary>
    Public Function Obter(ByRef CdCidade As Int32) As CidadeBO

        If (CdCidade = Nothing) Then Throw New Exception("Erro na consulta da Cidade, não foi informado o código para pesquisa")

        Dim CidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()
        Dim dtrReader As Common.DbDataReader
        Dim Cidade As CidadeBO = Nothing

        Try
            ' Opened before the permission check, which needs the connection to load the user.
            BDados.AbrirConexao()

            'Verificar se usuário tem acesso a executar o metodo
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrReader = CidadeDAL._obter(BDados, CdCidade)

            ' When Read returns False, no object is created and Cidade stays Nothing, which is
            ' what the caller receives.
            If dtrReader.Read() Then
                Cidade = New CidadeBO(BDados)

                With Cidade

                    ' Same NULL-to-default mapping as in Consultar: 0 for codes and checksum,
                    ' False for the sync flag, String.Empty for text columns.
                    If dtrReader("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = dtrReader("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If dtrReader("Cd_CidadeIBGE") IsNot DBNull.Value Then
                        .CdCidadeIBGE = dtrReader("Cd_CidadeIBGE")
                    Else
                        .CdCidadeIBGE = 0
                    End If

                    If dtrReader("Cd_EpFinal") IsNot DBNull.Value Then
                        .CdEpFinal = dtrReader("Cd_EpFinal")
                    Else
                        .CdEpFinal = String.Empty
                    End If

                    If dtrReader("Cd_EpInicial") IsNot DBNull.Value Then
                        .CdEpInicial = dtrReader("Cd_EpInicial")
                    Else
                        .CdEpInicial = String.Empty
                    End If

                    If dtrReader("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = dtrReader("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    If dtrReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dtrReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If dtrReader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = dtrReader("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If dtrReader("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = dtrReader("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If dtrReader("Nm_UF") IsNot DBNull.Value Then
                        .NmUF = dtrReader("Nm_UF")
                    Else
                        .NmUF = String.Empty
                    End If

                    If dtrReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dtrReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed whether or not a row was found, and the reader is then
            ' released if one was obtained.
            BDados.FecharConexao()
            If dtrReader IsNot Nothing Then
                dtrReader.Close()
            End If
        End Try

        Return Cidade

    End Function

    ''' <summary>
    ''' Friend variant of Consultar for code that already holds BDados, such as an object built
    ''' through the Friend constructor. It checks permission and maps rows the same way but never
    ''' opens or closes the connection, so the caller must have it open before calling and close it
    ''' afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCidade As Int32 = 0, Optional ByVal CdUF As Int32 = 0, Optional ByVal NmCidade As String = "", Optional ByVal DsSiglaUF As String = "") As List(Of CidadeBO)

        Dim CidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()
        Dim dtrReader As Common.DbDataReader = Nothing
        Dim Cidadebo As CidadeBO = Nothing
        Dim lstCidade As New List(Of CidadeBO)

        Try
            'Verificar se usuário tem acesso a executar o metodo
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on whatever connection state the caller left in BDados.
            dtrReader = CidadeDAL._consultar(BDados, CdCidade, CdUF, NmCidade, DsSiglaUF)
            While dtrReader.Read()
                Cidadebo = New CidadeBO(BDados)

                With Cidadebo

                    If dtrReader("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = dtrReader("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If dtrReader("Cd_CidadeIBGE") IsNot DBNull.Value Then
                        .CdCidadeIBGE = dtrReader("Cd_CidadeIBGE")
                    Else
                        .CdCidadeIBGE = 0
                    End If

                    If dtrReader("Cd_EpFinal") IsNot DBNull.Value Then
                        .CdEpFinal = dtrReader("Cd_EpFinal")
                    Else
                        .CdEpFinal = String.Empty
                    End If

                    If dtrReader("Cd_EpInicial") IsNot DBNull.Value Then
                        .CdEpInicial = dtrReader("Cd_EpInicial")
                    Else
                        .CdEpInicial = String.Empty
                    End If

                    If dtrReader("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = dtrReader("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    If dtrReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dtrReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If dtrReader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = dtrReader("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If dtrReader("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = dtrReader("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If dtrReader("Nm_UF") IsNot DBNull.Value Then
                        .NmUF = dtrReader("Nm_UF")
                    Else
                        .NmUF = String.Empty
                    End If

                    If dtrReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dtrReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                lstCidade.Add(Cidadebo)

            End While

        Catch ex As Exception
            ' Rethrows to the caller; only the reader is released in Finally, and the connection
            ' is left as the caller had it.
            Throw ex

        Finally

            If dtrReader IsNot Nothing Then
                dtrReader.Close()
            End If

        End Try

        Return lstCidade

    End Function

    ''' <summary>
    ''' Friend counterpart of Obter. It keeps the same check that rejects a code of 0 and the same
    ''' NULL mapping, but leaves the connection entirely to the caller. It returns Nothing when no
    ''' row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdCidade As Int32) As CidadeBO

        If (CdCidade = Nothing) Then Throw New Exception("Erro na consulta da Cidade, não foi informado o código para pesquisa")

        Dim CidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()
        Dim dtrReader As Common.DbDataReader
        Dim Cidade As CidadeBO = Nothing

        Try
            'Verificar se usuário tem acesso a executar o metodo
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrReader = CidadeDAL._obter(BDados, CdCidade)

            ' Only the first row is mapped; with no row, Cidade stays Nothing.
            If dtrReader.Read() Then
                Cidade = New CidadeBO(BDados)

                With Cidade

                    If dtrReader("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = dtrReader("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If dtrReader("Cd_CidadeIBGE") IsNot DBNull.Value Then
                        .CdCidadeIBGE = dtrReader("Cd_CidadeIBGE")
                    Else
                        .CdCidadeIBGE = 0
                    End If

                    If dtrReader("Cd_EpFinal") IsNot DBNull.Value Then
                        .CdEpFinal = dtrReader("Cd_EpFinal")
                    Else
                        .CdEpFinal = String.Empty
                    End If

                    If dtrReader("Cd_EpInicial") IsNot DBNull.Value Then
                        .CdEpInicial = dtrReader("Cd_EpInicial")
                    Else
                        .CdEpInicial = String.Empty
                    End If

                    If dtrReader("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = dtrReader("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    If dtrReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dtrReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If dtrReader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = dtrReader("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If dtrReader("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = dtrReader("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If dtrReader("Nm_UF") IsNot DBNull.Value Then
                        .NmUF = dtrReader("Nm_UF")
                    Else
                        .NmUF = String.Empty
                    End If

                    If dtrReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dtrReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex

        Finally

            ' Only the reader is released here; the caller's connection is not touched.
            If dtrReader IsNot Nothing Then
                dtrReader.Close()
            End If

        End Try
        Return Cidade

    End Function


    ''' <summary>
    ''' Saves every item in the list whose FoiAtualizado is True, all inside one new transaction.
    ''' Unmarked items are skipped, and an empty list runs no save but still completes the scope.
    ''' </summary>
    Public Sub Salvar(ByRef CidadeBO As List(Of CidadeBO))

        Try
            ' Opened only for the "Alterar" permission check, which loads the user through BDados.
            BDados.AbrirConexao()
            'Verificar se usuário tem acesso a executar o metodo
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed before the scope is created and reopened inside it. A
            ' connection opened within a TransactionScope takes part in that scope's transaction,
            ' so the saves below run under it.
            BDados.FecharConexao()
            ' RequiresNew starts a fresh transaction even when the caller already runs inside one.
            ' These saves therefore commit or roll back on their own, apart from any outer scope.
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each lacre As CidadeBO In CidadeBO
                    If lacre.FoiAtualizado Then
                        ' Each item is bound to this object's BancoDeDados before _salvar, so it
                        ' writes through the connection opened inside the scope.
                        lacre.DefinirBDados(BDados)
                        lacre._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar returned normally. If any of them
                ' throws, the scope is disposed without Complete, and all saves of this call are
                ' rolled back together.
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed, on success and on failure.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item Salvar with the same permission check and the same new transaction. The item is
    ''' saved without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef CidadeBO As CidadeBO)

        Try
            BDados.AbrirConexao()
            'Verificar se usuário tem acesso a executar o metodo
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CidadeBO.DefinirBDados(BDados)
                CidadeBO._salvar()
                ' If _salvar throws, this line is skipped and disposing the scope rolls the save
                ' back.
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Checks the "Incluir" permission and returns a new CidadeBO bound to BDados; nothing is
    ''' written to the database here.
    ''' </summary>
    Public Function Novo() As CidadeBO

        Try
            BDados.AbrirConexao()
            'Verificar se usuário tem acesso a executar o metodo
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The Finally block still runs after this Return, so the connection is closed before
            ' the caller receives the object.
            Return New Cidadebo(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one city under the "Incluir" permission and returns whatever Int32 _incluir returns.
    ''' Unlike Salvar and Excluir, it opens no TransactionScope, so the insert runs on the plain
    ''' connection.
    ''' </summary>
    Public Function Incluir(ByRef Cidade As CidadeBO) As Int32

        Try
            BDados.AbrirConexao()
            'Verificar se usuário tem acesso a executar o metodo
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Binding the item to this BancoDeDados makes _incluir use the connection opened
            ' above.
            Cidade.DefinirBDados(BDados)
            Return Cidade._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one city under the "Alterar" permission on the plain connection, with no
    ''' TransactionScope. It calls _alterar directly, not _salvar.
    ''' </summary>
    Public Sub Alterar(ByRef Cidade As CidadeBO)

        Try
            BDados.AbrirConexao()
            'Verificar se usuário tem acesso a executar o metodo
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Cidade.DefinirBDados(BDados)
            Cidade._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list within one new transaction, with no FoiAtualizado filter. If
    ''' any _excluir throws, none of the deletions made in this call are kept.
    ''' </summary>
    Public Sub Excluir(ByRef CidadeBO As List(Of CidadeBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            'Verificar se usuário tem acesso a executar o metodo
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Same close-then-reopen sequence as in Salvar, so the deletions run on a connection
            ' opened within the new scope.
            BDados.FecharConexao()
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Lacre As CidadeBO In CidadeBO
                    Lacre.DefinirBDados(BDados)
                    Lacre._excluir()
                Next
                TS.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item delete with the same permission check and transaction handling as the list
    ''' version.
    ''' </summary>
    Public Sub Excluir(ByRef CidadeBO As CidadeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            'Verificar se usuário tem acesso a executar o metodo
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CidadeBO.DefinirBDados(BDados)
                CidadeBO._excluir()
                ' Reached only when _excluir returned normally; otherwise disposing the scope
                ' rolls the deletion back.
                TS.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an action name to a permission decision. Each name in the Case labels returns True, and
    ''' any other name throws ErroGenericoException, so this never returns False. The user is loaded
    ''' through Contexto with BDados first, and every public caller opens BDados before calling
    ''' here.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim blnRetorno As Boolean = False
        Dim UsuarioBO As UsuarioBO
        UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' For example, _acessoPermitido("Excluir") returns True, while a name missing from the
        ' Case labels throws before the Return is reached.
        Select Case dsMetodo
            Case "Consultar"
                'Regra para modulo
                blnRetorno = True
            Case "Alterar"
                'Regra para modulo
                blnRetorno = True
            Case "Incluir"
                'Regra para modulo
                blnRetorno = True
            Case "Excluir"
                'Regra para modulo
                blnRetorno = True
            Case "Impremir"
                'Regra para modulo
                blnRetorno = True
            Case Else
                ' The message carries the requested action name followed by the support
                ' instruction.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo Cidade : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return blnRetorno

    End Function

    ''' <summary>
    ''' Looks up one city by state code and name. A CdUF of 0 throws before any connection is
    ''' opened, because VB compares an Int32 with Nothing as with 0. An empty name also throws, and
    ''' so does a Nothing name, since VB string comparison treats Nothing as equal to String.Empty.
    ''' </summary>
    Public Function ObterCidade(ByRef CdUF As Int32, ByRef NmCidade As String) As CidadeBO

        If (CdUF = Nothing) OrElse (NmCidade = String.Empty) Then Throw New Exception("Erro na consulta da Cidade, não foi informado o código para pesquisa")

        Dim CidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()
        Dim dtrReader As Common.DbDataReader
        Dim Cidade As CidadeBO = Nothing

        Try
            BDados.AbrirConexao()

            'Verificar se usuário tem acesso a executar o metodo
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Reuses the general DAL query with code 0 and an empty state abbreviation, so only
            ' CdUF and NmCidade are supplied as filters. How the name is matched is decided by the
            ' DAL.
            dtrReader = CidadeDAL._consultar(BDados, 0, CdUF, NmCidade, "")

            ' Only the first returned row is mapped. If several cities match, the others are
            ' ignored; if none matches, the method returns Nothing.
            If dtrReader.Read() Then
                Cidade = New CidadeBO(BDados)

                With Cidade

                    If dtrReader("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = dtrReader("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If dtrReader("Cd_CidadeIBGE") IsNot DBNull.Value Then
                        .CdCidadeIBGE = dtrReader("Cd_CidadeIBGE")
                    Else
                        .CdCidadeIBGE = 0
                    End If

                    If dtrReader("Cd_EpFinal") IsNot DBNull.Value Then
                        .CdEpFinal = dtrReader("Cd_EpFinal")
                    Else
                        .CdEpFinal = String.Empty
                    End If

                    If dtrReader("Cd_EpInicial") IsNot DBNull.Value Then
                        .CdEpInicial = dtrReader("Cd_EpInicial")
                    Else
                        .CdEpInicial = String.Empty
                    End If

                    If dtrReader("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = dtrReader("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    If dtrReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dtrReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If dtrReader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = dtrReader("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If dtrReader("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = dtrReader("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If dtrReader("Nm_UF") IsNot DBNull.Value Then
                        .NmUF = dtrReader("Nm_UF")
                    Else
                        .NmUF = String.Empty
                    End If

                    If dtrReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dtrReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed and the reader released whether or not a city was found.
            BDados.FecharConexao()
            If dtrReader IsNot Nothing Then
                dtrReader.Close()
            End If
        End Try

        Return Cidade

    End Function

#End Region


End Class
