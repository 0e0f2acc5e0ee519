' Holds one product price keyed by CdPessoaUsuaria and CdProduto, and reads or writes it through
' the IPrecoProdutoDAL that FabricaDeDados supplies, on the BancoDeDados given at construction or
' via DefinirBDados. _consultar loads the stored row and clears the change flag that the data
' setters raise. _salvar inserts or updates according to NoEdicaoObjeto, or by the DAL's existence
' check. Both paths validate first. An update needs a matching checksum and is written only when a
' reloaded copy differs. Inserts use the key as given, with no generated identifier.
Imports BriviLio.Valor.Comum

Public Class PrecoProdutoBO
    private _conexao as system.data.common.dbConnection

#Region " Constructor "

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Propriedades "

    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(Value As Integer)
            ' Unchanged assignments leave the change flag alone; every data property here follows
            ' this pattern.
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdProduto As Integer
    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(Value As Integer)
            If _cdProduto <> Value Then
                _cdProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdUsuarioUltimaEdicao As Integer
    Public Property CdUsuarioUltimaEdicao() As Integer
        Get
            Return _cdUsuarioUltimaEdicao
        End Get
        Set(Value As Integer)
            If _cdUsuarioUltimaEdicao <> Value Then
                _cdUsuarioUltimaEdicao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _dtUltimaEdicao As Date
    Public Property DtUltimaEdicao() As Date
        Get
            Return _dtUltimaEdicao
        End Get
        Set(Value As Date)
            ' Date comparison is exact to the tick, so any difference counts as a change.
            If _dtUltimaEdicao <> Value Then
                _dtUltimaEdicao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _vlPreco As Decimal
    Public Property VlPreco() As Decimal
        Get
            Return _vlPreco
        End Get
        Set(Value As Decimal)
            If _vlPreco <> Value Then
                _vlPreco = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept outside change tracking; loaded from No_CheckSum and checked against the database in
    ''' _validar before an update.
    ''' </summary>
    Private _noCheckSum As Integer
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(Value As Integer)
            _noCheckSum = Value
        End Set
    End Property

    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(Value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property

    ''' <summary>
    ''' When true, _validar returns immediately without running any check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region " Métodos Tabela "
    ''' <summary>
    ''' Resets fields without the setters, so FoiAtualizado is unchanged; the date becomes its
    ''' default value and the price 0, while edit mode, the sync flag and BDados are kept.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _cdUsuarioUltimaEdicao = Nothing
        _dtUltimaEdicao = Nothing
        _vlPreco = Nothing
        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' True after any real change through a data setter; cleared only at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Consultar "

    ''' <summary>
    ''' Needs both key parts nonzero; the DAL also receives 0 and Date.MinValue, and only the first
    ''' row is used.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdProduto = 0 Then Throw New System.Exception("Erro na consulta da PrecoProduto, não foi informado o código para pesquisa")
        Dim dal As IPrecoProdutoDAL = FabricaDeDados.FabricarPrecoProdutoDAL
        Dim reader As System.Data.Common.DbDataReader = Nothing
        Try
            reader = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdProduto, 0, Date.MinValue)
            ' No matching row leaves the properties as they were, yet the change flag is still
            ' cleared.
            If reader.Read Then
                If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then : Me.CdPessoaUsuaria = CInt(reader("Cd_PessoaUsuaria")) : Else : Me.CdPessoaUsuaria = Nothing : End If
                If reader("Cd_Produto") IsNot DBNull.Value Then : Me.CdProduto = CInt(reader("Cd_Produto")) : Else : Me.CdProduto = Nothing : End If
                If reader("Cd_UsuarioUltimaEdicao") IsNot DBNull.Value Then : Me.CdUsuarioUltimaEdicao = CInt(reader("Cd_UsuarioUltimaEdicao")) : Else : Me.CdUsuarioUltimaEdicao = Nothing : End If
                ' A DBNull date becomes the default Date, which _validar later treats as missing.
                If reader("Dt_UltimaEdicao") IsNot DBNull.Value Then : Me.DtUltimaEdicao = CDate(reader("Dt_UltimaEdicao")) : Else : Me.DtUltimaEdicao = Nothing : End If
                ' A DBNull price becomes 0, which _validar rejects as missing.
                If reader("Vl_Preco") IsNot DBNull.Value Then : Me.VlPreco = CDec(reader("Vl_Preco")) : Else : Me.VlPreco = Nothing : End If
                If reader("No_CheckSum") IsNot DBNull.Value Then : Me.NoCheckSum = CInt(reader("No_CheckSum")) : Else : Me.NoCheckSum = 0 : End If
            End If
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub

#End Region

#Region " Salvar "

    ''' <summary>
    ''' Example: with NoEdicaoObjeto neither Inclusao nor Alteracao and keys (5, 120) already
    ''' stored, _existe is True and control goes to _alterar; with no stored row it goes to
    ''' _incluir.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                Me._alterar()
            Else
                Dim dal As IPrecoProdutoDAL = FabricaDeDados.FabricarPrecoProdutoDAL
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdProduto) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim dal As IPrecoProdutoDAL = FabricaDeDados.FabricarPrecoProdutoDAL
            ' No identifier is fetched here, so a CdProduto or CdPessoaUsuaria of 0 fails
            ' validation instead of being filled in.
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Checksum and required fields are validated before the change comparison, so a stale
            ' object fails even if it matches the stored row.
            Me._validar()
            Dim dal As IPrecoProdutoDAL = FabricaDeDados.FabricarPrecoProdutoDAL
            ' Reloads the stored row first; if all five data fields match, no write is issued.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IPrecoProdutoDAL = FabricaDeDados.FabricarPrecoProdutoDAL
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdProduto)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone keeps the keys, _consultar replaces its fields with the stored values, and any
    ''' difference from this object makes the result True.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objOriginal As PrecoProdutoBO = Me._clonarObjeto
        objOriginal._consultar()
        Return Not Me._objetoEIgual(objOriginal)
    End Function

    ''' <summary>
    ''' Copies all five data fields and shares this object's BancoDeDados; NoCheckSum and the edit
    ''' mode are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As PrecoProdutoBO
        _clonarObjeto = New PrecoProdutoBO(BDados)
        With _clonarObjeto
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .CdUsuarioUltimaEdicao = Me.CdUsuarioUltimaEdicao
            .DtUltimaEdicao = Me.DtUltimaEdicao
            .VlPreco = Me.VlPreco
        End With
    End Function

    ''' <summary>
    ''' Field-by-field equality over the same five fields the clone copies; the first mismatch
    ''' returns False.
    ''' </summary>
    Friend Function _objetoEIgual(PrecoProdutoBO As PrecoProdutoBO) As Boolean
        With PrecoProdutoBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .CdProduto = Me.CdProduto Then Return False
            If Not .CdUsuarioUltimaEdicao = Me.CdUsuarioUltimaEdicao Then Return False
            If Not .DtUltimaEdicao = Me.DtUltimaEdicao Then Return False
            If Not .VlPreco = Me.VlPreco Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorPrecoProduto(ByRef dal As IPrecoProdutoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region " Validar "

    Private Sub _validar()

        Dim dal As IPrecoProdutoDAL = FabricaDeDados.FabricarPrecoProdutoDAL
        Dim itens As New List(Of ExceptionValidacaoVO)
        Dim possuiErro As Boolean = False

        If Me.IcSincronizando Then Exit Sub

        'VERIFICA SE O REGISTRO FOI ALTERADO APÓS A CARGA
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            ' Example: loaded with NoCheckSum 17 while the stored row now returns 18, the update
            ' is refused and the caller must reload first.
            Dim noCheckSumAtual As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdProduto)
            If noCheckSumAtual <> Me.NoCheckSum Then
                itens.Add(New ExceptionValidacaoVO("CdPrecoProduto", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                possuiErro = True
            End If
        End If

        ' Failures accumulate so one exception lists them all; Nothing compares as 0 for the
        ' Integer keys.
        If Me.CdPessoaUsuaria = Nothing Then
            itens.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no PrecoProduto"))
            possuiErro = True
        End If
        If Me.CdProduto = Nothing Then
            itens.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório CdProduto no PrecoProduto"))
            possuiErro = True
        End If
        ' Because Nothing equals 0 for Decimal, a price of exactly zero is rejected as missing.
        If Me.VlPreco = Nothing Then
            itens.Add(New ExceptionValidacaoVO("VlPreco", "Obrigatório VlPreco no PrecoProduto"))
            possuiErro = True
        End If
        ' Only the default Date value counts as missing; any other date passes.
        If Me.DtUltimaEdicao = Nothing Then
            itens.Add(New ExceptionValidacaoVO("DtUltimaEdicao", "Obrigatório DtUltimaEdicao no PrecoProduto"))
            possuiErro = True
        End If
        If Me.CdUsuarioUltimaEdicao = Nothing Then
            itens.Add(New ExceptionValidacaoVO("CdUsuarioUltimaEdicao", "Obrigatório CdUsuarioUltimaEdicao no PrecoProduto"))
            possuiErro = True
        End If

        ' The message carries CdPessoaUsuaria, and the collected items name each failing field.
        If possuiErro Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, itens)

    End Sub

#End Region

#Region " Existe "
    ''' <summary>
    ''' Asks the DAL whether a row exists for the current key pair, the same test _salvar uses when
    ''' the edit mode is neither insert nor update.
    ''' </summary>
    Friend Function _existe() As Boolean
        Dim dal As IPrecoProdutoDAL = FabricaDeDados.FabricarPrecoProdutoDAL
        Return dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdProduto)
    End Function
#End Region

End Class
