' Provides the business-layer entry points for Haver records, tying one BancoDeDados instance and
' the calling user's UsuarioVO to the data-access object that FabricaDeDados.FabricarHaverDAL
' returns. Reads go through a fixed path: open the connection, run _acessoPermitido, call the DAL
' to get a DbDataReader, copy each row into a HaverBO bound to the same BDados, then close the
' connection and the reader. Writes give BDados to the HaverBO through DefinirBDados and let its
' own _salvar, _incluir, _alterar or _excluir do the work, with batch saves and deletes run inside
' a new TransactionScope. Public methods open and close the connection themselves, while the
' Friend variants leave that to their caller. Option Strict Off lets the Object values read from
' the reader be assigned straight to typed HaverBO properties, with conversion at run time.
Option Strict Off
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Public Class HaverBP


#Region " Construtores "

    ''' <summary>
    ''' Always throws, so callers must use a constructor that states the system module or supplies
    ''' an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe HaverBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument. Eleven module
    ''' values are handled, one per Case. Any other ModuloSistema value matches no Case and leaves
    ''' _BDados unset, while _usuarioVO is still stored.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.CadastrosEServicos
                _BDados = New BancoDeDados(ModuloSistema.CadastrosEServicos, "")
            Case ModuloSistema.CRM
                _BDados = New BancoDeDados(ModuloSistema.CRM, "")
            Case ModuloSistema.Estoque
                _BDados = New BancoDeDados(ModuloSistema.Estoque, "")
            Case ModuloSistema.Financeiro
                _BDados = New BancoDeDados(ModuloSistema.Financeiro, "")
            Case ModuloSistema.Frotas
                _BDados = New BancoDeDados(ModuloSistema.Frotas, "")
            Case ModuloSistema.Vendas
                _BDados = New BancoDeDados(ModuloSistema.Vendas, "")
            Case ModuloSistema.OrdemServico
                _BDados = New BancoDeDados(ModuloSistema.OrdemServico, "")
            Case ModuloSistema.CTe
                _BDados = New BancoDeDados(ModuloSistema.CTe, "")
            Case ModuloSistema.MDFe
                _BDados = New BancoDeDados(ModuloSistema.MDFe, "")
            Case ModuloSistema.NFe
                _BDados = New BancoDeDados(ModuloSistema.NFe, "")

            Case ModuloSistema.Recepcao
                _BDados = New BancoDeDados(ModuloSistema.Recepcao, "")

        End Select
        ' Stored here and later passed to Contexto._obterUsuario on every permission check.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets another component hand in a BancoDeDados it already holds, so this class works on that
    ''' same instance, including its connection state, instead of creating its own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Eventos "
    Public Event AndamentoHaver(ByVal DsAndamento As String)
#End Region

#Region " Propriedades "

    ''' <summary>
    ''' The single database object used by every method of this instance. Each HaverBO created or
    ''' saved here is bound to it as well.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Private _usuarioVO As UsuarioVO
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region " Métodos Públicos "

    ''' <summary>
    ''' Método responsável por realizar a consulta das Haveres.
    ''' </summary>
    Public Function Consultar(Optional CdHaver As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional VlHaver As Decimal = 0D, Optional DtInicial As Date = Nothing, Optional DtFinal As Date = Nothing, Optional IcHaverLiquidado As Integer = -1, Optional NoRecebimentoEmitido As Integer = 0, Optional NoRecebimentoRecebido As Integer = 0) As List(Of HaverBO)
        ' Same mapping as the Friend _consultar, but this method opens the connection itself
        ' before the permission check and closes it in Finally. Filter arguments go to the DAL
        ' unchanged; the defaults are 0, Nothing (Date.MinValue) and -1 for IcHaverLiquidado.
        Dim HaverDAL As IHaverDAL = FabricaDeDados.FabricarHaverDAL
        Dim DR As System.Data.Common.DbDataReader = Nothing
        Dim ListaHaverBO As New List(Of HaverBO)

        Try
            ' The connection is opened before _acessoPermitido because that check passes BDados to
            ' Contexto._obterUsuario.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = HaverDAL._consultar(BDados, CdHaver, CdPessoaUsuaria, VlHaver, DtInicial, DtFinal, IcHaverLiquidado, NoRecebimentoEmitido, NoRecebimentoRecebido)
            ' Every row becomes a new HaverBO. An empty result set skips the loop and returns an
            ' empty list, not Nothing.
            Do While DR.Read
                Dim HaverBO As New HaverBO(BDados)
                With HaverBO
                    ' Each column is checked against DBNull and replaced by a neutral value when
                    ' null: 0 for codes, numbers and NoCheckSum, String.Empty for the description,
                    ' Date.MinValue for the date, False for the two flags, and 0D for the value.
                    If DR("Cd_Haver") IsNot DBNull.Value Then
                        .CdHaver = DR("Cd_Haver")
                    Else
                        .CdHaver = 0
                    End If
                    If DR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR("Ds_Haver") IsNot DBNull.Value Then
                        .DsHaver = DR("Ds_Haver")
                    Else
                        .DsHaver = String.Empty
                    End If
                    If DR("Dt_Haver") IsNot DBNull.Value Then
                        .DtHaver = DR("Dt_Haver")
                    Else
                        .DtHaver = Date.MinValue
                    End If

                    ' The column value is assigned to a Boolean-typed flag. Because Option Strict
                    ' is Off, a numeric column converts at run time, so 0 becomes False and any
                    ' nonzero value becomes True.
                    If DR("Ic_HaverLiquidado") IsNot DBNull.Value Then
                        .IcHaverLiquidado = DR("Ic_HaverLiquidado")
                    Else
                        .IcHaverLiquidado = False
                    End If
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If


                    If DR("No_RecebimentoEmitido") IsNot DBNull.Value Then
                        .NoRecebimentoEmitido = DR("No_RecebimentoEmitido")
                    Else
                        .NoRecebimentoEmitido = 0
                    End If
                    If DR("No_RecebimentoRecebido") IsNot DBNull.Value Then
                        .NoRecebimentoRecebido = DR("No_RecebimentoRecebido")
                    Else
                        .NoRecebimentoRecebido = 0
                    End If
                    If DR("Vl_Haver") IsNot DBNull.Value Then
                        .VlHaver = DR("Vl_Haver")
                    Else
                        .VlHaver = 0D
                    End If

                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ListaHaverBO.Add(HaverBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error alike, so the connection is closed even when the
            ' permission check or the mapping throws.
            BDados.FecharConexao()
            If DR IsNot Nothing Then DR.Close()
        End Try
        ' Returned only after Finally has run. The HaverBO objects still keep a reference to
        ' BDados for later saves.
        Return ListaHaverBO
    End Function

    ''' <summary>
    ''' Método responsável por realizar a consulta dos Haveres.
    ''' </summary>
    Public Function Obter(ByRef CdHaver As Integer, ByRef CdPessoaUsuaria As Integer) As HaverBO
        ' The lookup is refused only when both keys are zero. For example, Obter(5, 0) or Obter(0,
        ' 12) goes on to the DAL, but Obter(0, 0) throws.
        If CdHaver = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Haver, não foi informado o código para pesquisa")
        End If

        Dim HaverDAL As IHaverDAL = FabricaDeDados.FabricarHaverDAL
        Dim DR As System.Data.Common.DbDataReader = Nothing
        Dim ListaHaverBO As HaverBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = HaverDAL._obter(BDados, CdHaver, CdPessoaUsuaria)

            ' Only the first row is read. If the DAL returns no rows, the method returns Nothing
            ' instead of an empty HaverBO, so callers must test for Nothing.
            If DR.Read Then
                Dim HaverBO As New HaverBO(BDados)
                With HaverBO
                    If DR("Cd_Haver") IsNot DBNull.Value Then
                        .CdHaver = DR("Cd_Haver")
                    Else
                        .CdHaver = 0
                    End If
                    If DR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR("Ds_Haver") IsNot DBNull.Value Then
                        .DsHaver = DR("Ds_Haver")
                    Else
                        .DsHaver = String.Empty
                    End If
                    If DR("Dt_Haver") IsNot DBNull.Value Then
                        .DtHaver = DR("Dt_Haver")
                    Else
                        .DtHaver = Date.MinValue
                    End If
                    If DR("Ic_HaverLiquidado") IsNot DBNull.Value Then
                        .IcHaverLiquidado = DR("Ic_HaverLiquidado")
                    Else
                        .IcHaverLiquidado = False
                    End If
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If


                    If DR("No_RecebimentoEmitido") IsNot DBNull.Value Then
                        .NoRecebimentoEmitido = DR("No_RecebimentoEmitido")
                    Else
                        .NoRecebimentoEmitido = 0
                    End If
                    If DR("No_RecebimentoRecebido") IsNot DBNull.Value Then
                        .NoRecebimentoRecebido = DR("No_RecebimentoRecebido")
                    Else
                        .NoRecebimentoRecebido = 0
                    End If
                    If DR("Vl_Haver") IsNot DBNull.Value Then
                        .VlHaver = DR("Vl_Haver")
                    Else
                        .VlHaver = 0D
                    End If

                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ListaHaverBO = HaverBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If DR IsNot Nothing Then DR.Close()
        End Try

        Return ListaHaverBO
    End Function


    ''' <summary>
    ''' Método responsável por realizar a consulta das Haveres.
    ''' </summary>
    Friend Function _consultar(Optional CdHaver As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional VlHaver As Decimal = 0D, Optional DtInicial As Date = Nothing, Optional DtFinal As Date = Nothing, Optional IcHaverLiquidado As Integer = -1, Optional NoRecebimentoEmitido As Integer = 0, Optional NoRecebimentoRecebido As Integer = 0) As List(Of HaverBO)
        ' Friend version of Consultar. It never calls AbrirConexao or FecharConexao, so it uses
        ' whatever connection state the caller has set up on BDados, for example inside an open
        ' transaction, and it only closes the reader.
        Dim HaverDAL As IHaverDAL = FabricaDeDados.FabricarHaverDAL
        Dim DR As System.Data.Common.DbDataReader = Nothing
        Dim ListaHaverBO As New List(Of HaverBO)

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = HaverDAL._consultar(BDados, CdHaver, CdPessoaUsuaria, VlHaver, DtInicial, DtFinal, IcHaverLiquidado, NoRecebimentoEmitido, NoRecebimentoRecebido)
            Do While DR.Read
                Dim HaverBO As New HaverBO(BDados)
                With HaverBO
                    If DR("Cd_Haver") IsNot DBNull.Value Then
                        .CdHaver = DR("Cd_Haver")
                    Else
                        .CdHaver = 0
                    End If
                    If DR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR("Ds_Haver") IsNot DBNull.Value Then
                        .DsHaver = DR("Ds_Haver")
                    Else
                        .DsHaver = String.Empty
                    End If
                    If DR("Dt_Haver") IsNot DBNull.Value Then
                        .DtHaver = DR("Dt_Haver")
                    Else
                        .DtHaver = Date.MinValue
                    End If

                    If DR("Ic_HaverLiquidado") IsNot DBNull.Value Then
                        .IcHaverLiquidado = DR("Ic_HaverLiquidado")
                    Else
                        .IcHaverLiquidado = False
                    End If
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If


                    If DR("No_RecebimentoEmitido") IsNot DBNull.Value Then
                        .NoRecebimentoEmitido = DR("No_RecebimentoEmitido")
                    Else
                        .NoRecebimentoEmitido = 0
                    End If
                    If DR("No_RecebimentoRecebido") IsNot DBNull.Value Then
                        .NoRecebimentoRecebido = DR("No_RecebimentoRecebido")
                    Else
                        .NoRecebimentoRecebido = 0
                    End If
                    If DR("Vl_Haver") IsNot DBNull.Value Then
                        .VlHaver = DR("Vl_Haver")
                    Else
                        .VlHaver = 0D
                    End If

                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ListaHaverBO.Add(HaverBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If DR IsNot Nothing Then DR.Close()
        End Try
        Return ListaHaverBO
    End Function

    ''' <summary>
    ''' Método responsável por realizar a consulta dos Haveres.
    ''' </summary>
    Friend Function _obter(ByRef CdHaver As Integer, ByRef CdPessoaUsuaria As Integer) As HaverBO
        ' Same both-zero rule and single-row mapping as Obter, but without opening or closing the
        ' connection; only the reader is closed in Finally.
        If CdHaver = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Haver, não foi informado o código para pesquisa")
        End If

        Dim HaverDAL As IHaverDAL = FabricaDeDados.FabricarHaverDAL
        Dim DR As System.Data.Common.DbDataReader = Nothing
        Dim ListaHaverBO As HaverBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = HaverDAL._obter(BDados, CdHaver, CdPessoaUsuaria)

            If DR.Read Then
                Dim HaverBO As New HaverBO(BDados)
                With HaverBO
                    If DR("Cd_Haver") IsNot DBNull.Value Then
                        .CdHaver = DR("Cd_Haver")
                    Else
                        .CdHaver = 0
                    End If
                    If DR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR("Ds_Haver") IsNot DBNull.Value Then
                        .DsHaver = DR("Ds_Haver")
                    Else
                        .DsHaver = String.Empty
                    End If
                    If DR("Dt_Haver") IsNot DBNull.Value Then
                        .DtHaver = DR("Dt_Haver")
                    Else
                        .DtHaver = Date.MinValue
                    End If
                    If DR("Ic_HaverLiquidado") IsNot DBNull.Value Then
                        .IcHaverLiquidado = DR("Ic_HaverLiquidado")
                    Else
                        .IcHaverLiquidado = False
                    End If
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If DR("No_RecebimentoEmitido") IsNot DBNull.Value Then
                        .NoRecebimentoEmitido = DR("No_RecebimentoEmitido")
                    Else
                        .NoRecebimentoEmitido = 0
                    End If
                    If DR("No_RecebimentoRecebido") IsNot DBNull.Value Then
                        .NoRecebimentoRecebido = DR("No_RecebimentoRecebido")
                    Else
                        .NoRecebimentoRecebido = 0
                    End If
                    If DR("Vl_Haver") IsNot DBNull.Value Then
                        .VlHaver = DR("Vl_Haver")
                    Else
                        .VlHaver = 0D
                    End If

                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ListaHaverBO = HaverBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If DR IsNot Nothing Then DR.Close()
        End Try

        Return ListaHaverBO
    End Function

    ''' <summary>
    ''' Método responsável por Salvar Haveres utilizando Transação.
    ''' </summary>
    Public Sub Salvar(ByRef HaverBO As List(Of HaverBO))
        Try

            ' The permission check runs on its own short-lived connection, which is closed before
            ' the TransactionScope is created.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' RequiresNew starts a transaction that is independent of any ambient transaction of
            ' the caller, so this batch commits or rolls back on its own.
            Using ts As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                ' The connection is opened inside the scope, under the new ambient transaction, so
                ' all the _salvar calls below run within it.
                BDados.AbrirConexao()
                For Each Haver As HaverBO In HaverBO
                    ' Only objects flagged by FoiAtualizado are written; the others are skipped.
                    ' An empty list, or one with no changed items, completes the scope without any
                    ' writes.
                    If Haver.FoiAtualizado Then
                        Haver.DefinirBDados(BDados)
                        Haver._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeded. If any of them throws, the scope is
                ' disposed without Complete and the whole batch is rolled back.
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, on success and on error alike.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Método responsável por Salvar Haveres utilizando Transação.
    ''' </summary>
    Public Sub Salvar(ByRef HaverBO As HaverBO)
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' Same two-phase pattern as the list overload: the permission check runs on its own
            ' connection, then one _salvar runs in a new transaction. Unlike the list version,
            ' this overload does not check FoiAtualizado before saving.
            Using ts As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                HaverBO.DefinirBDados(BDados)
                HaverBO._salvar()
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Método responsável por criar um novo Haver.
    ''' </summary>
    Public Function Novo() As HaverBO
        Try

            ' The connection is opened only so the permission check can query the user; Finally
            ' closes it again before the caller receives the object.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The new HaverBO is bound to BDados, so later Incluir or Salvar calls reuse the same
            ' database object. The Return value is kept while Finally runs.
            Return New HaverBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Método responsável por incluir o Haver
    ''' </summary>
    Public Function Incluir(ByRef Haver As HaverBO) As Integer
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            Haver.DefinirBDados(BDados)
            ' Returns whatever Integer _incluir produces. No TransactionScope is created here, so
            ' the insert runs on the plain connection opened above.
            Return Haver._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Método responsável por alterar o Haver.
    ''' </summary>
    Public Sub Alterar(ByRef Haver As HaverBO)
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Haver.DefinirBDados(BDados)
            ' Runs without a TransactionScope, like Incluir, on the connection opened for this
            ' call and closed in Finally.
            Haver._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Método responsável por realizar a exclusão das Haveres, utilizando Transação.
    ''' </summary>
    Public Sub Excluir(ByRef HaverBO As List(Of HaverBO), Optional IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' RequiresNew makes the whole list delete as one unit: if any _excluir throws,
            ' Complete is skipped and every deletion in the batch is rolled back.
            Using ts As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Every item is deleted, with no FoiAtualizado-style filter. An empty list
                ' completes an empty transaction.
                For Each Haver As HaverBO In HaverBO
                    Haver.DefinirBDados(BDados)
                    Haver._excluir()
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
    ''' Método responsável por realizar a exclusão das Haveres, utilizando Transação.
    ''' </summary>
    Public Sub Excluir(ByRef HaverBO As HaverBO, Optional IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' Same two-phase pattern as the list overload, applied to a single object.
            Using ts As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                HaverBO.DefinirBDados(BDados)
                HaverBO._excluir()
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


#End Region

#Region " Métodos privados "
    ''' <summary>
    ''' The result depends only on dsMetodo. Each of the five listed names returns True, and any
    ''' other name throws ErroGenericoException, so the method never returns False for an unknown
    ''' name.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim CodigoPermissaoAcesso As Boolean = False 'torna-se falso para validação
        Dim UsuarioAtual As UsuarioBO = Nothing
        ' Calls Contexto._obterUsuario with BDados, which is why the public callers open the
        ' connection before checking. The Friend methods rely on the connection state the caller
        ' left.
        UsuarioAtual = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                CodigoPermissaoAcesso = True
            Case "Incluir"
                CodigoPermissaoAcesso = True
            Case "Alterar"
                CodigoPermissaoAcesso = True
            Case "Excluir"
                CodigoPermissaoAcesso = True
            Case "Impremir"
                CodigoPermissaoAcesso = True
            ' Names are matched by exact, case-sensitive text, so a name spelled differently from
            ' the five cases reaches this branch and throws.
            Case Else
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : { dsMetodo & " procure o suporte técnico" }")
        End Select
        Return CodigoPermissaoAcesso
    End Function

#End Region

    ''' <summary>
    ''' Método responsável por alterar a situação do Haver.
    ''' </summary>
    Public Sub AlterarSituacaoDoHaver(CdPessoaUsuaria As Integer, CdHaver As Integer, IcHaverLiquidado As Integer)
        ' Runs without the _acessoPermitido check and without a TransactionScope. It only opens
        ' the connection, passes the three values to the DAL and closes the connection in Finally.
        Dim HaverDAL As IHaverDAL = FabricaDeDados.FabricarHaverDAL
        Try

            BDados.AbrirConexao()
            HaverDAL._alterarSituacaoDoHaver(BDados, CdPessoaUsuaria, CdHaver, IcHaverLiquidado)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Método responsável por obter o Haver pelo número do recebimento.
    ''' </summary>
    Friend Function _obterHaver(ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As HaverBO
        ' Looks a Haver up by receipt number without managing the connection itself, like the
        ' other Friend methods.
        Dim HaverDAL As IHaverDAL = FabricaDeDados.FabricarHaverDAL
        Dim DR As System.Data.Common.DbDataReader = Nothing
        Dim ListaHaverBO As HaverBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Reuses the general query with neutral filters: 0 for the code and value,
            ' Date.MinValue for both dates (the same as Consultar's Nothing defaults), -1 for the
            ' liquidated flag and 0 for the received number. Only the person code and
            ' NoRecebimento, passed as the emitted-receipt number, narrow the search.
            DR = HaverDAL._consultar(BDados, 0, CdPessoaUsuaria, 0D, Date.MinValue, Date.MinValue, -1, NoRecebimento, 0)

            ' Only the first matching row is mapped. If nothing matches, the method returns
            ' Nothing.
            If DR.Read Then
                Dim HaverBO As New HaverBO(BDados)
                With HaverBO
                    If DR("Cd_Haver") IsNot DBNull.Value Then
                        .CdHaver = DR("Cd_Haver")
                    Else
                        .CdHaver = 0
                    End If
                    If DR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR("Ds_Haver") IsNot DBNull.Value Then
                        .DsHaver = DR("Ds_Haver")
                    Else
                        .DsHaver = String.Empty
                    End If
                    If DR("Dt_Haver") IsNot DBNull.Value Then
                        .DtHaver = DR("Dt_Haver")
                    Else
                        .DtHaver = Date.MinValue
                    End If
                    If DR("Ic_HaverLiquidado") IsNot DBNull.Value Then
                        .IcHaverLiquidado = DR("Ic_HaverLiquidado")
                    Else
                        .IcHaverLiquidado = False
                    End If
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If DR("No_RecebimentoEmitido") IsNot DBNull.Value Then
                        .NoRecebimentoEmitido = DR("No_RecebimentoEmitido")
                    Else
                        .NoRecebimentoEmitido = 0
                    End If
                    If DR("No_RecebimentoRecebido") IsNot DBNull.Value Then
                        .NoRecebimentoRecebido = DR("No_RecebimentoRecebido")
                    Else
                        .NoRecebimentoRecebido = 0
                    End If
                    If DR("Vl_Haver") IsNot DBNull.Value Then
                        .VlHaver = DR("Vl_Haver")
                    Else
                        .VlHaver = 0D
                    End If

                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ListaHaverBO = HaverBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If DR IsNot Nothing Then DR.Close()
        End Try

        Return ListaHaverBO
    End Function

End Class
