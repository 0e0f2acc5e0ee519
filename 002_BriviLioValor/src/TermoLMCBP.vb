' Business layer for TermoLMC records. Each read checks the user's permission, asks a DAL built by
' FabricaDeDados for a data reader, and maps each row into a TermoLMCBO bound to the same
' BancoDeDados. Public methods open the connection on BDados themselves and close it in Finally,
' while the Friend _consultar and _obter reuse a connection the caller has already opened. Bulk
' and single Salvar and Excluir do their writes inside a new TransactionScope and reopen the
' connection inside it, while Incluir and Alterar run directly on the open connection. Each
' TermoLMCBO receives BDados through DefinirBDados before its own _salvar, _incluir, _alterar or
' _excluir runs.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class TermoLMCBP

    ''' <summary>
    ''' Connection wrapper shared by every method here and passed into each TermoLMCBO this class
    ''' builds or saves; only the constructors set it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Stored by the constructors and read only when _acessoPermitido looks up the user.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoTermoLMC(DsAndamento As String)

    Public Sub New()
        ' Always throws, so an instance has to come from a constructor that supplies either a
        ' module or an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TermoLMCBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets its own BancoDeDados built for that same module with an empty
        ' second argument; a module value not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Comercial
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Comercial, "")
            Case Enumerador.ModuloSistema.Contabilidade
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabilidade, "")
            Case Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.Ponto
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Ponto, "")
            Case Enumerador.ModuloSistema.Transportes
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Transportes, "")
            Case Enumerador.ModuloSistema.Folha
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Folha, "")
            Case Enumerador.ModuloSistema.APIJava
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.APIJava, "")
            Case Enumerador.ModuloSistema.ClienteJava
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ClienteJava, "")
            Case Enumerador.ModuloSistema.ControleAcesso
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleAcesso, "")
            Case Enumerador.ModuloSistema.Publico
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Publico, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares the caller's BancoDeDados instead of creating one, which is what lets _consultar and
    ''' _obter run on a connection the caller already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#Region "Métodos Referentes TermoLMC"

    ''' <summary>
    ''' Opens BDados, checks the Consultar permission, and returns one TermoLMCBO per row the DAL
    ''' returns for DsTermo; when there are no rows the result is an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal DsTermo As String = "") As List(Of TermoLMCBO)
        Dim _TermoLMCDAL As ITermoLMCDAL = FabricaDeDados.FabricarTermoLMCDAL
        Dim dreTermoLMC As Common.DbDataReader = Nothing
        Dim ListadeTermoLMC As New List(Of TermoLMCBO)
        Dim TermoLMC As TermoLMCBO

        Try
            Me.BDados.AbrirConexao()

            'Valida usuario
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dreTermoLMC = _TermoLMCDAL._consultar(Me.BDados, DsTermo)

            While dreTermoLMC.Read


                ' Every column is tested against DBNull and replaced by a type default: text
                ' fields become String.Empty, Ic_Sincronizado becomes False and the numeric fields
                ' become 0, so a row with a NULL No_PaginaFinal yields NoPaginaFinal = 0. Each
                ' object is built with Me.BDados so it can later save itself on the same
                ' connection.
                TermoLMC = New TermoLMCBO(Me.BDados) With {
                                        .CdCgcCpf = If(dreTermoLMC("Cd_CgcCpf") IsNot DBNull.Value, dreTermoLMC("Cd_CgcCpf"), String.Empty),
                                        .CdIEstRg = If(dreTermoLMC("Cd_IEstRg") IsNot DBNull.Value, dreTermoLMC("Cd_IEstRg"), String.Empty),
                                        .DsDataExtenso = If(dreTermoLMC("Ds_DataExtenso") IsNot DBNull.Value, dreTermoLMC("Ds_DataExtenso"), String.Empty),
                                        .DsEndereco = If(dreTermoLMC("Ds_Endereco") IsNot DBNull.Value, dreTermoLMC("Ds_Endereco"), String.Empty),
                                        .DsTermo = If(dreTermoLMC("Ds_Termo") IsNot DBNull.Value, dreTermoLMC("Ds_Termo"), String.Empty),
                                        .IcSincronizado = If(dreTermoLMC("Ic_Sincronizado") IsNot DBNull.Value, dreTermoLMC("Ic_Sincronizado"), False),
                                        .NmCidade = If(dreTermoLMC("Nm_Cidade") IsNot DBNull.Value, dreTermoLMC("Nm_Cidade"), String.Empty),
                                        .NmCombustivel = If(dreTermoLMC("Nm_Combustivel") IsNot DBNull.Value, dreTermoLMC("Nm_Combustivel"), String.Empty),
                                        .NmDistribuidora = If(dreTermoLMC("Nm_Distribuidora") IsNot DBNull.Value, dreTermoLMC("Nm_Distribuidora"), String.Empty),
                                        .NmPessoa = If(dreTermoLMC("Nm_Pessoa") IsNot DBNull.Value, dreTermoLMC("Nm_Pessoa"), String.Empty),
                                        .NmUF = If(dreTermoLMC("Nm_UF") IsNot DBNull.Value, dreTermoLMC("Nm_UF"), String.Empty),
                                        .NoLivro = If(dreTermoLMC("No_Livro") IsNot DBNull.Value, dreTermoLMC("No_Livro"), 0),
                                        .NoPaginaFinal = If(dreTermoLMC("No_PaginaFinal") IsNot DBNull.Value, dreTermoLMC("No_PaginaFinal"), 0),
                                        .NoPaginaInicial = If(dreTermoLMC("No_PaginaInicial") IsNot DBNull.Value, dreTermoLMC("No_PaginaInicial"), 0),
                                        .QtCapacidadeTanque = If(dreTermoLMC("Qt_CapacidadeTanque") IsNot DBNull.Value, dreTermoLMC("Qt_CapacidadeTanque"), 0),
                                        .QtPaginas = If(dreTermoLMC("Qt_Paginas") IsNot DBNull.Value, dreTermoLMC("Qt_Paginas"), 0),
                                        .NoCheckSum = If(dreTermoLMC("No_CheckSum") IsNot DBNull.Value, dreTermoLMC("No_CheckSum"), 0)
                    }
                ListadeTermoLMC.Add(TermoLMC)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed on every path, including after a permission failure, and
            ' the reader is closed only if the DAL call got far enough to return one.
            Me.BDados.FecharConexao()
            If dreTermoLMC IsNot Nothing Then dreTermoLMC.Close()
        End Try
        Return ListadeTermoLMC
    End Function

    ''' <summary>
    ''' Looks up a single record by DsTermo. An empty DsTermo throws before any connection is
    ''' opened, and when the reader has no row the result is Nothing.
    ''' </summary>
    Public Function Obter(ByRef DsTermo As String) As TermoLMCBO
        If DsTermo = String.Empty Then
            Throw New Exception("Erro na consulta da TermoLMC, não foi informado o código para pesquisa")
        End If

        Dim _TermoLMCDAL As ITermoLMCDAL = FabricaDeDados.FabricarTermoLMCDAL
        Dim dreTermoLMC As Common.DbDataReader
        Dim TermoLMC As TermoLMCBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dreTermoLMC = _TermoLMCDAL._obter(Me.BDados, DsTermo)

            ' Only the first row is read; any further rows the DAL returns are left unread.
            If dreTermoLMC.Read Then
                TermoLMC = New TermoLMCBO(Me.BDados) With {
                                        .CdCgcCpf = If(dreTermoLMC("Cd_CgcCpf") IsNot DBNull.Value, dreTermoLMC("Cd_CgcCpf"), String.Empty),
                                        .CdIEstRg = If(dreTermoLMC("Cd_IEstRg") IsNot DBNull.Value, dreTermoLMC("Cd_IEstRg"), String.Empty),
                                        .DsDataExtenso = If(dreTermoLMC("Ds_DataExtenso") IsNot DBNull.Value, dreTermoLMC("Ds_DataExtenso"), String.Empty),
                                        .DsEndereco = If(dreTermoLMC("Ds_Endereco") IsNot DBNull.Value, dreTermoLMC("Ds_Endereco"), String.Empty),
                                        .DsTermo = If(dreTermoLMC("Ds_Termo") IsNot DBNull.Value, dreTermoLMC("Ds_Termo"), String.Empty),
                                        .IcSincronizado = If(dreTermoLMC("Ic_Sincronizado") IsNot DBNull.Value, dreTermoLMC("Ic_Sincronizado"), False),
                                        .NmCidade = If(dreTermoLMC("Nm_Cidade") IsNot DBNull.Value, dreTermoLMC("Nm_Cidade"), String.Empty),
                                        .NmCombustivel = If(dreTermoLMC("Nm_Combustivel") IsNot DBNull.Value, dreTermoLMC("Nm_Combustivel"), String.Empty),
                                        .NmDistribuidora = If(dreTermoLMC("Nm_Distribuidora") IsNot DBNull.Value, dreTermoLMC("Nm_Distribuidora"), String.Empty),
                                        .NmPessoa = If(dreTermoLMC("Nm_Pessoa") IsNot DBNull.Value, dreTermoLMC("Nm_Pessoa"), String.Empty),
                                        .NmUF = If(dreTermoLMC("Nm_UF") IsNot DBNull.Value, dreTermoLMC("Nm_UF"), String.Empty),
                                        .NoLivro = If(dreTermoLMC("No_Livro") IsNot DBNull.Value, dreTermoLMC("No_Livro"), 0),
                                        .NoPaginaFinal = If(dreTermoLMC("No_PaginaFinal") IsNot DBNull.Value, dreTermoLMC("No_PaginaFinal"), 0),
                                        .NoPaginaInicial = If(dreTermoLMC("No_PaginaInicial") IsNot DBNull.Value, dreTermoLMC("No_PaginaInicial"), 0),
                                        .QtCapacidadeTanque = If(dreTermoLMC("Qt_CapacidadeTanque") IsNot DBNull.Value, dreTermoLMC("Qt_CapacidadeTanque"), 0),
                                        .QtPaginas = If(dreTermoLMC("Qt_Paginas") IsNot DBNull.Value, dreTermoLMC("Qt_Paginas"), 0),
                                        .NoCheckSum = If(dreTermoLMC("No_CheckSum") IsNot DBNull.Value, dreTermoLMC("No_CheckSum"), 0)
                }

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dreTermoLMC IsNot Nothing Then dreTermoLMC.Close()
        End Try
        Return TermoLMC
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados. The caller must already
    ''' hold the connection open, for example through the Friend constructor, and it stays open
    ''' afterwards; only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal DsTermo As String = "") As List(Of TermoLMCBO)
        Dim _TermoLMCDAL As ITermoLMCDAL = FabricaDeDados.FabricarTermoLMCDAL
        Dim dreTermoLMC As Common.DbDataReader = Nothing
        Dim ListadeTermoLMC As New List(Of TermoLMCBO)
        Dim TermoLMC As TermoLMCBO

        Try
            'Valida usuario
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Same DAL call as Consultar, so both return the same rows for the same DsTermo.
            dreTermoLMC = _TermoLMCDAL._consultar(Me.BDados, DsTermo)

            While dreTermoLMC.Read


                TermoLMC = New TermoLMCBO(Me.BDados) With {
                                        .CdCgcCpf = If(dreTermoLMC("Cd_CgcCpf") IsNot DBNull.Value, dreTermoLMC("Cd_CgcCpf"), String.Empty),
                                        .CdIEstRg = If(dreTermoLMC("Cd_IEstRg") IsNot DBNull.Value, dreTermoLMC("Cd_IEstRg"), String.Empty),
                                        .DsDataExtenso = If(dreTermoLMC("Ds_DataExtenso") IsNot DBNull.Value, dreTermoLMC("Ds_DataExtenso"), String.Empty),
                                        .DsEndereco = If(dreTermoLMC("Ds_Endereco") IsNot DBNull.Value, dreTermoLMC("Ds_Endereco"), String.Empty),
                                        .DsTermo = If(dreTermoLMC("Ds_Termo") IsNot DBNull.Value, dreTermoLMC("Ds_Termo"), String.Empty),
                                        .IcSincronizado = If(dreTermoLMC("Ic_Sincronizado") IsNot DBNull.Value, dreTermoLMC("Ic_Sincronizado"), False),
                                        .NmCidade = If(dreTermoLMC("Nm_Cidade") IsNot DBNull.Value, dreTermoLMC("Nm_Cidade"), String.Empty),
                                        .NmCombustivel = If(dreTermoLMC("Nm_Combustivel") IsNot DBNull.Value, dreTermoLMC("Nm_Combustivel"), String.Empty),
                                        .NmDistribuidora = If(dreTermoLMC("Nm_Distribuidora") IsNot DBNull.Value, dreTermoLMC("Nm_Distribuidora"), String.Empty),
                                        .NmPessoa = If(dreTermoLMC("Nm_Pessoa") IsNot DBNull.Value, dreTermoLMC("Nm_Pessoa"), String.Empty),
                                        .NmUF = If(dreTermoLMC("Nm_UF") IsNot DBNull.Value, dreTermoLMC("Nm_UF"), String.Empty),
                                        .NoLivro = If(dreTermoLMC("No_Livro") IsNot DBNull.Value, dreTermoLMC("No_Livro"), 0),
                                        .NoPaginaFinal = If(dreTermoLMC("No_PaginaFinal") IsNot DBNull.Value, dreTermoLMC("No_PaginaFinal"), 0),
                                        .NoPaginaInicial = If(dreTermoLMC("No_PaginaInicial") IsNot DBNull.Value, dreTermoLMC("No_PaginaInicial"), 0),
                                        .QtCapacidadeTanque = If(dreTermoLMC("Qt_CapacidadeTanque") IsNot DBNull.Value, dreTermoLMC("Qt_CapacidadeTanque"), 0),
                                        .QtPaginas = If(dreTermoLMC("Qt_Paginas") IsNot DBNull.Value, dreTermoLMC("Qt_Paginas"), 0),
                                        .NoCheckSum = If(dreTermoLMC("No_CheckSum") IsNot DBNull.Value, dreTermoLMC("No_CheckSum"), 0)
                    }
                ListadeTermoLMC.Add(TermoLMC)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If dreTermoLMC IsNot Nothing Then dreTermoLMC.Close()
        End Try
        Return ListadeTermoLMC
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter that relies on the caller's open connection; it still rejects an
    ''' empty DsTermo and returns Nothing when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef DsTermo As String) As TermoLMCBO
        If DsTermo = String.Empty Then
            Throw New Exception("Erro na consulta da TermoLMC, não foi informado o código para pesquisa")
        End If

        Dim _TermoLMCDAL As ITermoLMCDAL = FabricaDeDados.FabricarTermoLMCDAL
        Dim dreTermoLMC As Common.DbDataReader
        Dim TermoLMC As TermoLMCBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dreTermoLMC = _TermoLMCDAL._obter(Me.BDados, DsTermo)

            If dreTermoLMC.Read Then
                TermoLMC = New TermoLMCBO(Me.BDados) With {
                                        .CdCgcCpf = If(dreTermoLMC("Cd_CgcCpf") IsNot DBNull.Value, dreTermoLMC("Cd_CgcCpf"), String.Empty),
                                        .CdIEstRg = If(dreTermoLMC("Cd_IEstRg") IsNot DBNull.Value, dreTermoLMC("Cd_IEstRg"), String.Empty),
                                        .DsDataExtenso = If(dreTermoLMC("Ds_DataExtenso") IsNot DBNull.Value, dreTermoLMC("Ds_DataExtenso"), String.Empty),
                                        .DsEndereco = If(dreTermoLMC("Ds_Endereco") IsNot DBNull.Value, dreTermoLMC("Ds_Endereco"), String.Empty),
                                        .DsTermo = If(dreTermoLMC("Ds_Termo") IsNot DBNull.Value, dreTermoLMC("Ds_Termo"), String.Empty),
                                        .IcSincronizado = If(dreTermoLMC("Ic_Sincronizado") IsNot DBNull.Value, dreTermoLMC("Ic_Sincronizado"), False),
                                        .NmCidade = If(dreTermoLMC("Nm_Cidade") IsNot DBNull.Value, dreTermoLMC("Nm_Cidade"), String.Empty),
                                        .NmCombustivel = If(dreTermoLMC("Nm_Combustivel") IsNot DBNull.Value, dreTermoLMC("Nm_Combustivel"), String.Empty),
                                        .NmDistribuidora = If(dreTermoLMC("Nm_Distribuidora") IsNot DBNull.Value, dreTermoLMC("Nm_Distribuidora"), String.Empty),
                                        .NmPessoa = If(dreTermoLMC("Nm_Pessoa") IsNot DBNull.Value, dreTermoLMC("Nm_Pessoa"), String.Empty),
                                        .NmUF = If(dreTermoLMC("Nm_UF") IsNot DBNull.Value, dreTermoLMC("Nm_UF"), String.Empty),
                                        .NoLivro = If(dreTermoLMC("No_Livro") IsNot DBNull.Value, dreTermoLMC("No_Livro"), 0),
                                        .NoPaginaFinal = If(dreTermoLMC("No_PaginaFinal") IsNot DBNull.Value, dreTermoLMC("No_PaginaFinal"), 0),
                                        .NoPaginaInicial = If(dreTermoLMC("No_PaginaInicial") IsNot DBNull.Value, dreTermoLMC("No_PaginaInicial"), 0),
                                        .QtCapacidadeTanque = If(dreTermoLMC("Qt_CapacidadeTanque") IsNot DBNull.Value, dreTermoLMC("Qt_CapacidadeTanque"), 0),
                                        .QtPaginas = If(dreTermoLMC("Qt_Paginas") IsNot DBNull.Value, dreTermoLMC("Qt_Paginas"), 0),
                                        .NoCheckSum = If(dreTermoLMC("No_CheckSum") IsNot DBNull.Value, dreTermoLMC("No_CheckSum"), 0)
                }
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If dreTermoLMC IsNot Nothing Then dreTermoLMC.Close()
        End Try
        Return TermoLMC
    End Function

    ''' <summary>
    ''' Saves a batch in one transaction, writing only the items whose FoiAtualizado is True. A list
    ''' with none flagged, or an empty list, completes a transaction with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef TermoLMCBO As List(Of TermoLMCBO))
        Try
            Me.BDados.AbrirConexao()

            'Valida usuario
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The permission check runs on its own short connection, which is closed before the
            ' scope starts so that reopening it inside the Using block does the writes within the
            ' new transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even when the caller already has one. If
            ' any _salvar throws, Complete is skipped, and disposing the scope rolls back every
            ' item already saved in this loop.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each item As TermoLMCBO In TermoLMCBO
                    If item.FoiAtualizado Then
                        ' Binds the item to this class's BancoDeDados so its save runs on the
                        ' connection opened inside the scope.
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next

                ' Reached only after every flagged item has saved, so the scope commits all of
                ' them together.
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item version of Salvar. The item is saved inside its own new transaction whether or
    ''' not FoiAtualizado is set.
    ''' </summary>
    Public Sub Salvar(ByRef TermoLMCBO As TermoLMCBO)
        Try
            Me.BDados.AbrirConexao()

            'Valida usuario
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                TermoLMCBO.DefinirBDados(BDados)
                TermoLMCBO._salvar()

                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection only to check the Alterar permission, then returns an empty TermoLMCBO
    ''' bound to BDados. The Finally still closes the connection after the return value is produced.
    ''' </summary>
    Public Function Novo() As TermoLMCBO
        Try
            Me.BDados.AbrirConexao()

            'Valida usuario
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New TermoLMCBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record on the open connection with no TransactionScope and returns whatever
    ''' integer _incluir produces. The permission checked here is Incluir, whereas Novo checks
    ''' Alterar.
    ''' </summary>
    Public Function Incluir(ByRef TermoLMC As TermoLMCBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            'Valida usuario
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            TermoLMC.DefinirBDados(BDados)
            Return TermoLMC._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record directly on the open connection with no TransactionScope of its own,
    ''' after binding it to BDados.
    ''' </summary>
    Public Sub Alterar(ByRef TermoLMC As TermoLMCBO)
        Try
            Me.BDados.AbrirConexao()

            'Valida usuario
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            TermoLMC.DefinirBDados(BDados)
            TermoLMC._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, without checking any flag, inside one new transaction, so a
    ''' failure on any item rolls back the deletions made before it.
    ''' </summary>
    Public Sub Excluir(ByRef TermoLMCBO As List(Of TermoLMCBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            'Valida usuario
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            ' The scope opens only after the permission connection has been closed, and the
            ' connection is reopened inside it, as in Salvar.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each obj As TermoLMCBO In TermoLMCBO
                    obj.DefinirBDados(BDados)
                    obj._excluir()
                Next
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete in its own new transaction, with the same close-then-reopen sequence as
    ''' the list version.
    ''' </summary>
    Public Sub Excluir(ByRef TermoLMCBO As TermoLMCBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            'Valida usuario
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                TermoLMCBO.DefinirBDados(BDados)
                TermoLMCBO._excluir()
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos Privados          "

    ''' <summary>
    ''' The result depends only on dsMetodo. Consultar, Incluir, Alterar, Excluir and Imprimir each
    ''' return True, and any other string throws instead of returning False, so a misspelled name
    ''' from a caller surfaces as an exception. For example, dsMetodo = "Listar" raises a message
    ''' ending in "Listar procure o suporte técnico".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim ret As Boolean = False
        ' The user lookup goes through Contexto with the current BDados, which each public caller
        ' opens before calling this.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                ret = True
            Case "Incluir"
                ret = True
            Case "Alterar"
                ret = True
            Case "Excluir"
                ret = True
            Case "Imprimir"
                ret = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return ret
    End Function

#End Region

End Class
