' Holds one NegociacaoDePrecoProduto record and persists it through the
' INegociacaoDePrecoProdutoDAL that FabricaDeDados builds for each operation. The record is keyed
' by CdNegociacaoDePreco, CdPessoaUsuaria and CdProduto. The data setters raise a change mark, and
' _consultar fills the fields from the first row it reads and then clears that mark. _salvar uses
' NoEdicaoObjeto to route to _incluir or _alterar. Both call _validar, which checks required
' fields and, in Editar mode, the stored checksum. _alterar writes only when a freshly read copy
' differs on the compared fields, so _consultar must run first for the checksum to be current.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador

Imports BriviLio.Valor.DAL

Public Class NegociacaoDePrecoProdutoBO

#Region "Atributos da NegociacaoDePrecoProduto BO"

    Private _conexao As DbConnection

    ''' <summary>
    ''' _cdNegociacaoDePreco, _cdPessoaUsuaria and _cdProduto together form the key every DAL
    ''' lookup, existence check, delete and checksum read receives.
    ''' </summary>
    Private _cdNegociacaoDePreco As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _icSincronizado As Boolean
    Private _noTipoNegociacao As Integer
    Private _vlNegociacao As Decimal
    Private _vlPreco As Decimal
    ''' <summary>
    ''' _nmProduto and _dsTipoNegociacao are filled by _consultar but are neither copied by
    ''' _clonarObjeto nor compared by _objetoEIgual.
    ''' </summary>
    Private _nmProduto As String
    Private _dsTipoNegociacao As String
    ''' <summary>
    ''' Loaded from No_CheckSum; in Editar mode, _validar requires it to match the value stored now.
    ''' </summary>
    Private _noCheckSum As Integer

    ''' <summary>
    ''' Drives the branch in _salvar and enables the checksum check in _validar when it is Editar.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before checking anything, including the required fields.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Stores the database handle passed to every DAL call this object makes.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades da NegociacaoDePrecoProduto BO"

    ''' <summary>
    ''' Raised by each data setter, including VlPrecoVenda's, and cleared by _consultar; Limpar
    ''' writes the fields directly and does not change it.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False

    Public Property CdNegociacaoDePreco As Integer
        Get
            Return _cdNegociacaoDePreco
        End Get
        Set(ByVal Value As Integer)
            ' The change mark is raised only when the value differs, so assigning the value
            ' already held leaves FoiAtualizado unchanged.
            If _cdNegociacaoDePreco <> Value Then
                _cdNegociacaoDePreco = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProduto As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal Value As Integer)
            If _cdProduto <> Value Then
                _cdProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoNegociacao As Integer
        Get
            Return _noTipoNegociacao
        End Get
        Set(ByVal Value As Integer)
            If _noTipoNegociacao <> Value Then
                _noTipoNegociacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlNegociacao As Decimal
        Get
            Return _vlNegociacao
        End Get
        Set(ByVal Value As Decimal)
            If _vlNegociacao <> Value Then
                _vlNegociacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlPreco As Decimal
        Get
            Return _vlPreco
        End Get
        Set(ByVal Value As Decimal)
            If _vlPreco <> Value Then
                _vlPreco = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmProduto As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so moving between
            ' them raises no change mark.
            If _nmProduto <> Value Then
                _nmProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoNegociacao As String
        Get
            Return _dsTipoNegociacao
        End Get
        Set(ByVal Value As String)
            If _dsTipoNegociacao <> Value Then
                _dsTipoNegociacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando setters never raise the change mark.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            _noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos da NegociacaoDePrecoProduto BO"

    ''' <summary>
    ''' Also resets _vlPrecoVenda, which is declared further down; the edit mode, the sync flag and
    ''' the database handle are left as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdNegociacaoDePreco = 0
        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _icSincronizado = False
        _noTipoNegociacao = 0
        _vlNegociacao = 0
        _vlPreco = 0
        _nmProduto = String.Empty
        _dsTipoNegociacao = String.Empty
        _vlPrecoVenda = 0
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        Dim NegociacaoDePrecoProdutoResultado As DbDataReader = Nothing
        ' All three key values must be nonzero, or the lookup is refused before any DAL call.
        If (Me.CdNegociacaoDePreco = 0 OrElse Me.CdPessoaUsuaria = 0) OrElse Me.CdProduto = 0 Then
            Throw New Exception("Erro na consulta da NegociacaoDePrecoProduto, não foi informado o código para pesquisa")
        End If

        Dim dalNegociacaoDePrecoProduto As INegociacaoDePrecoProdutoDAL = FabricaDeDados.FabricarNegociacaoDePrecoProdutoDAL()

        Try

            ' Only the first row of the returned reader is read.
            NegociacaoDePrecoProdutoResultado = dalNegociacaoDePrecoProduto._consultar(Me.BDados, Me.CdNegociacaoDePreco, Me.CdPessoaUsuaria, Me.CdProduto, 0)

            ' When no row matches, the fields keep their lookup values, yet the change mark is
            ' still cleared below.
            If NegociacaoDePrecoProdutoResultado.Read() Then
                If Not NegociacaoDePrecoProdutoResultado.Item("Cd_NegociacaoDePreco") Is DBNull.Value Then
                    Me.CdNegociacaoDePreco = CInt(NegociacaoDePrecoProdutoResultado.Item("Cd_NegociacaoDePreco"))
                Else
                    ' Nothing assigned to a value type gives its default, so a NULL column yields
                    ' 0, False or 0D.
                    Me.CdNegociacaoDePreco = Nothing
                End If
                If Not NegociacaoDePrecoProdutoResultado.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(NegociacaoDePrecoProdutoResultado.Item("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not NegociacaoDePrecoProdutoResultado.Item("Cd_Produto") Is DBNull.Value Then
                    Me.CdProduto = CInt(NegociacaoDePrecoProdutoResultado.Item("Cd_Produto"))
                Else
                    Me.CdProduto = Nothing
                End If
                If Not NegociacaoDePrecoProdutoResultado.Item("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CBool(NegociacaoDePrecoProdutoResultado.Item("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not NegociacaoDePrecoProdutoResultado.Item("No_TipoNegociacao") Is DBNull.Value Then
                    Me.NoTipoNegociacao = CInt(NegociacaoDePrecoProdutoResultado.Item("No_TipoNegociacao"))
                Else
                    Me.NoTipoNegociacao = Nothing
                End If
                If Not NegociacaoDePrecoProdutoResultado.Item("Vl_Negociacao") Is DBNull.Value Then
                    Me.VlNegociacao = CDec(NegociacaoDePrecoProdutoResultado.Item("Vl_Negociacao"))
                Else
                    Me.VlNegociacao = Nothing
                End If
                If Not NegociacaoDePrecoProdutoResultado.Item("Vl_Preco") Is DBNull.Value Then
                    Me.VlPreco = CDec(NegociacaoDePrecoProdutoResultado.Item("Vl_Preco"))
                Else
                    Me.VlPreco = Nothing
                End If
                If Not NegociacaoDePrecoProdutoResultado.Item("Nm_Produto") Is DBNull.Value Then
                    Me.NmProduto = CStr(NegociacaoDePrecoProdutoResultado.Item("Nm_Produto"))
                Else
                    Me.NmProduto = String.Empty
                End If
                If Not NegociacaoDePrecoProdutoResultado.Item("Ds_TipoNegociacao") Is DBNull.Value Then
                    Me.DsTipoNegociacao = CStr(NegociacaoDePrecoProdutoResultado.Item("Ds_TipoNegociacao"))
                Else
                    Me.DsTipoNegociacao = String.Empty
                End If
                ' Vl_PrecoVenda is read into VlPrecoVenda even though the clone and the equality
                ' check ignore it.
                If Not NegociacaoDePrecoProdutoResultado.Item("Vl_PrecoVenda") Is DBNull.Value Then
                    Me.VlPrecoVenda = CDec(NegociacaoDePrecoProdutoResultado.Item("Vl_PrecoVenda"))
                Else
                    Me.VlPrecoVenda = Nothing
                End If
                If Not NegociacaoDePrecoProdutoResultado.Item("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CInt(NegociacaoDePrecoProdutoResultado.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Loading went through the setters and raised the change mark, so it is reset to make
            ' the stored state the unchanged baseline.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block closes the reader on success and on exception alike.
            If Not NegociacaoDePrecoProdutoResultado Is Nothing Then NegociacaoDePrecoProdutoResultado.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Editar Then
                _alterar()
            Else
                ' With no explicit mode, an existence check by key decides the path; since the
                ' mode is not Editar, _validar skips the checksum comparison but still checks the
                ' required fields.
                Dim dalNegociacaoDePrecoProduto As INegociacaoDePrecoProdutoDAL = FabricaDeDados.FabricarNegociacaoDePrecoProdutoDAL()
                If dalNegociacaoDePrecoProduto._existe(Me.BDados, Me.CdNegociacaoDePreco, Me.CdPessoaUsuaria, Me.CdProduto) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim dalNegociacaoDePrecoProduto As INegociacaoDePrecoProdutoDAL = FabricaDeDados.FabricarNegociacaoDePrecoProdutoDAL()
            ' The required-field rules in _validar apply to inserts too, so a missing key or
            ' NoTipoNegociacao stops the insert before the DAL runs.
            _validar()
            dalNegociacaoDePrecoProduto._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation comes first, so a stale checksum or a missing field aborts before the
            ' comparison read. The DAL update runs only if a compared field differs.
            _validar()
            Dim dalNegociacaoDePrecoProduto As INegociacaoDePrecoProdutoDAL = FabricaDeDados.FabricarNegociacaoDePrecoProdutoDAL()
            If _registroFoiAlterado() Then
                    dalNegociacaoDePrecoProduto._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dalNegociacaoDePrecoProduto As INegociacaoDePrecoProdutoDAL = FabricaDeDados.FabricarNegociacaoDePrecoProdutoDAL()
            ' Deletes by key alone; no validation runs.
            dalNegociacaoDePrecoProduto._excluir(Me.BDados, Me.CdNegociacaoDePreco, Me.CdPessoaUsuaria, Me.CdProduto)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone carries the key, _consultar replaces its fields with the stored row, and the two
    ''' are compared. For example, VlPreco is 12.50 in memory and 10.00 stored, so this returns
    ''' True. A change only to VlPrecoVenda, NmProduto or DsTipoNegociacao returns False, so
    ''' _alterar skips the update.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim NegociacaoDePrecoProdutoBOBase As NegociacaoDePrecoProdutoBO = _clonarObjeto()
        NegociacaoDePrecoProdutoBOBase._consultar()
        Return Not _objetoEIgual(NegociacaoDePrecoProdutoBOBase)
    End Function

    ''' <summary>
    ''' Copies the seven fields that _objetoEIgual compares, plus the database handle; the checksum,
    ''' the mode and the three descriptive fields are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As NegociacaoDePrecoProdutoBO
        Dim Objeto As NegociacaoDePrecoProdutoBO
        With Me
            Objeto = New NegociacaoDePrecoProdutoBO(Me.BDados)
            Objeto.CdNegociacaoDePreco = .CdNegociacaoDePreco
            Objeto.CdPessoaUsuaria = .CdPessoaUsuaria
            Objeto.CdProduto = .CdProduto
            Objeto.IcSincronizado = .IcSincronizado
            Objeto.NoTipoNegociacao = .NoTipoNegociacao
            Objeto.VlNegociacao = .VlNegociacao
            Objeto.VlPreco = .VlPreco
        End With
        Return Objeto
    End Function

    ''' <summary>
    ''' Stops at the first differing field; NoCheckSum, NmProduto, DsTipoNegociacao and VlPrecoVenda
    ''' are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal NegociacaoDePrecoProdutoBO As NegociacaoDePrecoProdutoBO) As Boolean
        With NegociacaoDePrecoProdutoBO
            If Not .CdNegociacaoDePreco = Me.CdNegociacaoDePreco Then
                Return False
            ElseIf Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdProduto = Me.CdProduto Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf Not .NoTipoNegociacao = Me.NoTipoNegociacao Then
                Return False
            ElseIf Not .VlNegociacao = Me.VlNegociacao Then
                Return False
            ElseIf Not .VlPreco = Me.VlPreco Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    Private Function _consultarIdentificadorNegociacaoDePrecoProduto(ByRef dal As INegociacaoDePrecoProdutoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Declared at this point in the class but reset by Limpar and filled by _consultar like the
    ''' other fields.
    ''' </summary>
    Dim _vlPrecoVenda As Decimal
    Public Property VlPrecoVenda As Decimal
        Get
            Return _vlPrecoVenda
        End Get
        Set(value As Decimal)
            If _vlPrecoVenda <> value Then
                _vlPrecoVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
#End Region

#Region "Validação"

    Private Sub _validar()
        Dim dalNegociacaoDePrecoProduto As INegociacaoDePrecoProdutoDAL = FabricaDeDados.FabricarNegociacaoDePrecoProdutoDAL()
        Dim validacoes As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim gerarException As Boolean = False

        If Me.IcSincronizando Then
            Return
        End If

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Editar Then
            ' The empty first Case accepts a matching checksum. For example, the object was loaded
            ' with checksum 8 and the row now stores 9, so Case Else records that the record is
            ' out of date.
            Select Case dalNegociacaoDePrecoProduto._obterNoCheckSum(Me.BDados, Me.CdNegociacaoDePreco, Me.CdPessoaUsuaria, Me.CdProduto)
                Case Me.NoCheckSum
                Case Else
                    validacoes.Add(New ExceptionValidacaoVO("CdNegociacaoDePreco", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    gerarException = True
            End Select
        End If


        ' The checks below all run and add to the same list, so a single exception can report
        ' several fields at once.
        If Me.CdPessoaUsuaria = 0 Then
            validacoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            gerarException = True
        End If


        If Me.CdNegociacaoDePreco = 0 Then
            validacoes.Add(New ExceptionValidacaoVO("CdNegociacaoDePreco", "Obrigatório"))
            gerarException = True
        End If

        If Me.CdProduto = 0 Then
            validacoes.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório"))
            gerarException = True
        End If

        If Me.NoTipoNegociacao = 0 Then
            validacoes.Add(New ExceptionValidacaoVO("NoTipoNegociacao", "Obrigatório"))
            gerarException = True
        End If

        ' Outside NoTipoNegociacao 31, a zero VlNegociacao is rejected. For example, type 31 with
        ' value 0 passes, while type 5 with value 0 fails.
        If Me.NoTipoNegociacao <> 31 Then
            If Me.VlNegociacao = 0 Then
                validacoes.Add(New ExceptionValidacaoVO("VlNegociacao", "Obrigatório"))
                gerarException = True
            End If
        End If

        If gerarException Then
            ' Throws every collected entry together, with CdNegociacaoDePreco in the message.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdNegociacaoDePreco.ToString()), Nothing, validacoes)
        End If
    End Sub

#End Region

End Class
