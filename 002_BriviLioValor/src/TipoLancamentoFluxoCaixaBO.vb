' Loads, saves and deletes one TipoLancamentoFluxoCaixa record keyed by the pair CdPessoaUsuaria
' and CdTipoLancamentoFluxoCaixa. Every database step goes through an ITipoLancamentoFluxoCaixaDAL
' from FabricaDeDados, using the BancoDeDados handle set in the constructor or DefinirBDados.
' _consultar fills description, sync flag and checksum from the row for that pair. _salvar inserts
' or updates according to NoEdicaoObjeto, or according to whether the pair already exists. Updates
' are checked against the checksum loaded earlier and skipped when a fresh read finds nothing
' different. Both key parts must be set before any load, save or delete, since nothing here
' assigns them.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class TipoLancamentoFluxoCaixaBO
#Region "Atributos"
    Private _conexao As Common.DbConnection
    ''' <summary>
    ''' First half of the composite key; the lookup, existence check, delete and checksum read all
    ''' pass it together with CdTipoLancamentoFluxoCaixa.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _cdTipoLancamentoFluxoCaixa As Integer
    Private _dsTipoLancamentoFluxoCaixa As String
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Copied from the row by _consultar and compared by _validar with the current database value
    ''' before an update; its setter does not raise the change flag.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Selects the branch in _salvar and whether _validar runs the checksum comparison, which
    ''' happens only for alterar.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns immediately and the checksum is not compared.
    ''' </summary>
    Private _icSincronizando As Boolean
#End Region

#Region "Construtor"
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"    

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            ' Marks the object changed only when the value differs; the other data setters use the
            ' same test, so assigning an equal value leaves FoiAtualizado untouched.
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTipoLancamentoFluxoCaixa() As Integer
        Get
            Return _cdTipoLancamentoFluxoCaixa
        End Get
        Set(ByVal value As Integer)
            If Not _cdTipoLancamentoFluxoCaixa = value Then
                _cdTipoLancamentoFluxoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoLancamentoFluxoCaixa() As String
        Get
            Return _dsTipoLancamentoFluxoCaixa
        End Get
        Set(ByVal value As String)
            If Not _dsTipoLancamentoFluxoCaixa = value Then
                _dsTipoLancamentoFluxoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
#End Region

#Region "Propriedades BDados"
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Metodos"

    ''' <summary>
    ''' Clears the four data fields only; edit mode, sync-in-progress flag, database handle and
    ''' change flag are left as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _cdTipoLancamentoFluxoCaixa = 0
        _dsTipoLancamentoFluxoCaixa = String.Empty
        _icSincronizado = False
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Raised by the key, description and sync flag setters, cleared at the end of _consultar;
    ''' FoiAtualizado exposes it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Both parts are required: CdPessoaUsuaria 3 with type code 0 throws here before the
        ' database is touched.
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdTipoLancamentoFluxoCaixa = 0 Then
            Throw New Exception("Erro na consulta da TipoLancamentoFluxoCaixa, não foi informado o código para pesquisa")
        End If
        Dim _dal As ITipoLancamentoFluxoCaixaDAL = FabricaDeDados.FabricarTipoLancamentoFluxoCaixaDAL()
        Dim _reader As DbDataReader = Nothing
        Try
            _reader = _dal._consultar(Me.BDados, 0, Me.CdPessoaUsuaria, Me.CdTipoLancamentoFluxoCaixa, "")
            ' Reads at most one row; with no match the object keeps its current values and no
            ' error is raised.
            If _reader.Read() Then
                If Not _reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(_reader("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If Not _reader("Cd_TipoLancamentoFluxoCaixa") Is DBNull.Value Then
                    Me.CdTipoLancamentoFluxoCaixa = CInt(_reader("Cd_TipoLancamentoFluxoCaixa"))
                Else
                    Me.CdTipoLancamentoFluxoCaixa = 0
                End If

                If Not _reader("Ds_TipoLancamentoFluxoCaixa") Is DBNull.Value Then
                    Me.DsTipoLancamentoFluxoCaixa = CStr(_reader("Ds_TipoLancamentoFluxoCaixa"))
                Else
                    Me.DsTipoLancamentoFluxoCaixa = String.Empty
                End If

                If Not _reader("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CBool(_reader("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = False
                End If

                If Not _reader("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CInt(_reader("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If
            ' The loading setters raised the change flag, so it is cleared to mark the object as
            ' matching the database.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on every exit path, including when a conversion or the DAL throws.
            If _reader IsNot Nothing Then
                _reader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Explicit modes go straight to insert or update; any other mode lets the DAL's existence
    ''' check on the key pair choose.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.incluir Then
                Me._incluir()
            Else
                If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.alterar Then
                    _alterar()
                Else
                    ' In this branch the mode is not alterar, so an update chosen here passes
                    ' _validar without the checksum comparison.
                    Dim _dal As ITipoLancamentoFluxoCaixaDAL = FabricaDeDados.FabricarTipoLancamentoFluxoCaixaDAL()
                    If _dal._existe(Me.BDados, CdPessoaUsuaria, CdTipoLancamentoFluxoCaixa) Then
                        Me._alterar()
                    Else
                        Me._incluir()
                    End If
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The key pair is written as already set, with no identifier lookup. The function has no
    ''' Return, so its result is the Integer default 0.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim _dal As ITipoLancamentoFluxoCaixaDAL = FabricaDeDados.FabricarTipoLancamentoFluxoCaixaDAL()

            ' Validar
            Me._validar()

            ' Incluir
            _dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function


    Friend Function _alterar()
        Try
            ' Validar
            Me._validar()

            Dim _dal As ITipoLancamentoFluxoCaixaDAL = FabricaDeDados.FabricarTipoLancamentoFluxoCaixaDAL()
            ' Validation runs first, so an outdated checksum is rejected even for unchanged data;
            ' the update is then skipped when a fresh read matches the current values.
            If Not _registroFoiAlterado() Then
                Exit Function
            End If

            ' Alterar
            _dal._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim _dal As ITipoLancamentoFluxoCaixaDAL = FabricaDeDados.FabricarTipoLancamentoFluxoCaixaDAL()
            _dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoLancamentoFluxoCaixa)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone copies both key parts, description and sync flag, then _consultar replaces
        ' them with the stored row; if no row exists the copied values stay, the objects compare
        ' equal and the record counts as unchanged.
        Dim _TipoLancamentoFluxoCaixaBObj As TipoLancamentoFluxoCaixaBO = Me._clonarObjeto()
        _TipoLancamentoFluxoCaixaBObj._consultar()
        Return Not _objetoEIgual(_TipoLancamentoFluxoCaixaBObj)
    End Function

    Friend Function _clonarObjeto() As TipoLancamentoFluxoCaixaBO
        Dim _BDados As BancoDeDados = Me.BDados
        Dim _TipoLancamentoFluxoCaixaBObj As New TipoLancamentoFluxoCaixaBO(_BDados)
        With _TipoLancamentoFluxoCaixaBObj
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTipoLancamentoFluxoCaixa = Me.CdTipoLancamentoFluxoCaixa
            .DsTipoLancamentoFluxoCaixa = Me.DsTipoLancamentoFluxoCaixa
            .IcSincronizado = Me.IcSincronizado
        End With
        Return _TipoLancamentoFluxoCaixaBObj
    End Function

    Friend Function _objetoEIgual(ByVal TipoLancamentoFluxoCaixaBObj As TipoLancamentoFluxoCaixaBO) As Boolean
        With TipoLancamentoFluxoCaixaBObj
            ' Equality covers both key parts, description and sync flag; checksum and edit mode
            ' are not compared.
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .CdTipoLancamentoFluxoCaixa = Me.CdTipoLancamentoFluxoCaixa Then Return False
            If Not .DsTipoLancamentoFluxoCaixa = Me.DsTipoLancamentoFluxoCaixa Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns the identifier the DAL produces for the current database handle.
    ''' </summary>
    Private Function _consultarIdentificadorTipoLancamentoFluxoCaixa(ByRef dal As ITipoLancamentoFluxoCaixaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        ' Em caso de alteração, verifica se o checksum ainda esta batendo
        Dim _dal As ITipoLancamentoFluxoCaixaDAL = FabricaDeDados.FabricarTipoLancamentoFluxoCaixaDAL()
        Dim _erros As New List(Of ExceptionValidacaoVO)
        Dim _icTemErros As Boolean = False
        ' Exits before any check while synchronizing, so no validation error can be raised.
        If Me.IcSincronizando Then Exit Sub

        ' Valida se registro esta atualizado com o banco de dados
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.alterar Then
            Dim _noCheckSumBD As Integer = _dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoLancamentoFluxoCaixa)
            ' Example: the object was loaded with checksum 40 and the stored row now has 41; one
            ' error for CdTipoLancamentoFluxoCaixa is added and the exception below is thrown with
            ' it.
            If Not (_noCheckSumBD = Me.NoCheckSum) Then
                _erros.Add(New ExceptionValidacaoVO("CdTipoLancamentoFluxoCaixa", "Esta alteração não é permitido pois o registro esta desatualizado '" & _
                                                                                                "Obtenha uma nova pesquisa antes de alteralo'"))
                _icTemErros = True
            End If
        End If
        If _icTemErros Then
            ' The message names only CdTipoLancamentoFluxoCaixa, so two records of different users
            ' with the same type code produce the same text.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdTipoLancamentoFluxoCaixa.ToString), Nothing, _erros)
        End If
    End Sub
#End Region

End Class
