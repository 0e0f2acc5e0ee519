' Holds one ParametroModoControleVendaCartao record keyed by CdPessoaUsuaria and
' NoModoControleVendaCartao, and moves it between memory and the database through a DAL built by
' FabricaDeDados on each call. Tracked setters raise a change flag, and _consultar clears that
' flag after loading a row. _salvar chooses insert or update from NoEdicaoObjeto, or otherwise
' from whether the key pair exists. Inserts take a fresh mode number from the DAL when none is
' set. Updates run a checksum check in _validar and write only when a clone reloaded from the
' database differs in the compared fields.
Imports BriviLio.Valor.Comum

Public Class ParametroModoControleVendaCartaoBO
#Region "ATRIBUTOS"

    Private _conexao As Data.Common.DbConnection

    Private _cdPessoaUsuaria As Integer
    Private _dtFinal As DateTime
    Private _dtInicial As DateTime
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Uses -1, not 0, as its empty value in both Limpar and _consultar.
    ''' </summary>
    Private _noBDFezAtualizacao As Integer
    Private _noModoControleVendaCartao As Integer
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the save path in _salvar and enables the checksum check in _validar; setting it
    ''' never raises the change flag.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao

    ''' <summary>
    ''' When True, _validar returns immediately and the checksum check is skipped.
    ''' </summary>
    Private _icSincronizando As Boolean

#End Region

#Region "PROPRIEDADES DE ACESSO A DADOS"

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Starts False. Tracked setters set it True on a real change, and _consultar resets it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#End Region

#Region "CONSTRUTORES"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "PROPRIEDADES PÚBLICAS"

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtFinal() As DateTime
        Get
            Return _dtFinal
        End Get
        Set(ByVal value As DateTime)
            ' Assigning Nothing to a DateTime gives DateTime.MinValue, so clearing an already
            ' empty date does not raise the flag.
            If Not _dtFinal = value Then
                _dtFinal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtInicial() As DateTime
        Get
            Return _dtInicial
        End Get
        Set(ByVal value As DateTime)
            If Not _dtInicial = value Then
                _dtInicial = value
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

    Public Property NoBDFezAtualizacao() As Integer
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(ByVal value As Integer)
            If Not _noBDFezAtualizacao = value Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoModoControleVendaCartao() As Integer
        Get
            Return _noModoControleVendaCartao
        End Get
        Set(ByVal value As Integer)
            If Not _noModoControleVendaCartao = value Then
                _noModoControleVendaCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Untracked: the checksum changes without raising the flag and is only read by
            ' _validar.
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

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "MÉTODOS PÚBLICOS"

    ''' <summary>
    ''' Writes the fields directly and leaves the change flag, edit mode and syncing flag untouched.
    ''' NoBDFezAtualizacao is reset to -1, the other numbers to 0 and the dates to
    ''' DateTime.MinValue.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = 0
        _dtFinal = Nothing
        _dtInicial = Nothing
        _icSincronizado = Nothing
        _noBDFezAtualizacao = -1
        _noModoControleVendaCartao = 0
        _noCheckSum = 0

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "MÉTODOS INTERNOS"

    ''' <summary>
    ''' Needs both key parts non-zero, so a record still waiting for a number from _incluir cannot
    ''' be queried. Only the first row is read, through the setters, and the flag is cleared
    ''' afterwards. With no row the fields stay as they were. The reader is always closed in
    ''' Finally.
    ''' </summary>
    Friend Sub _consultar()
        If (Me.CdPessoaUsuaria = 0 OrElse Me.NoModoControleVendaCartao = 0) Then _
            Throw New Exception("Erro na consulta da ParametroModoControleVendaCartao, não foi informado o código para pesquisa")

        Dim DAL As BriviLio.Valor.IParametroModoControleVendaCartaoDAL = FabricaDeDados.FabricarParametroModoControleVendaCartaoDAL()
        Dim leitor As System.Data.Common.DbDataReader = Nothing

        Try
            leitor = DAL._consultar(BDados, CdPessoaUsuaria, NoModoControleVendaCartao)
            If (leitor.Read()) Then

                If Not leitor("Cd_PessoaUsuaria") Is DBNull.Value Then CdPessoaUsuaria = CType(leitor("Cd_PessoaUsuaria"), Integer) Else CdPessoaUsuaria = 0
                If Not leitor("Dt_Final") Is DBNull.Value Then DtFinal = CType(leitor("Dt_Final"), Date) Else DtFinal = Nothing
                If Not leitor("Dt_Inicial") Is DBNull.Value Then DtInicial = CType(leitor("Dt_Inicial"), Date) Else DtInicial = Nothing
                If Not leitor("Ic_Sincronizado") Is DBNull.Value Then IcSincronizado = CType(leitor("Ic_Sincronizado"), Boolean) Else IcSincronizado = Nothing
                ' A null No_BDFezAtualizacao becomes -1, matching Limpar, while a null mode number
                ' becomes 0.
                If Not leitor("No_BDFezAtualizacao") Is DBNull.Value Then NoBDFezAtualizacao = CType(leitor("No_BDFezAtualizacao"), Integer) Else NoBDFezAtualizacao = -1
                If Not leitor("No_ModoControleVendaCartao") Is DBNull.Value Then NoModoControleVendaCartao = CType(leitor("No_ModoControleVendaCartao"), Integer) Else NoModoControleVendaCartao = 0
                If Not leitor("No_CheckSum") Is DBNull.Value Then NoCheckSum = CType(leitor("No_CheckSum"), Integer) Else NoCheckSum = 0
            End If

            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If Not leitor Is Nothing Then leitor.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Explicit modes skip the existence check, and any other mode lets the DAL's _existe decide.
    ''' On that path the mode is neither Incluir nor Alterar, so _validar performs no checksum
    ''' check.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir) Then
                _incluir()
            ElseIf (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar) Then
                _alterar()
            Else

                Dim DAL As IParametroModoControleVendaCartaoDAL = FabricaDeDados.FabricarParametroModoControleVendaCartaoDAL

                If (DAL._existe(BDados, CdPessoaUsuaria, NoModoControleVendaCartao)) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' A zero mode number is replaced by the DAL's identifier before validation and insert, so the
    ''' returned value is the number the row was inserted with. Example: a new object has
    ''' NoModoControleVendaCartao 0 and the DAL returns 12. This sets 12, which also raises the
    ''' change flag, then inserts and returns 12.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            Dim DAL As IParametroModoControleVendaCartaoDAL = FabricaDeDados.FabricarParametroModoControleVendaCartaoDAL()

            If (NoModoControleVendaCartao = 0) Then _
                NoModoControleVendaCartao = _consultarIdentificadorParametroModoControleVendaCartao(DAL)

            _validar()
            DAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return NoModoControleVendaCartao
    End Function

    ''' <summary>
    ''' Returns Nothing when the reloaded database copy matches and nothing is written. Otherwise it
    ''' returns the mode number after DAL._alterar, so callers can tell the two outcomes apart.
    ''' </summary>
    Friend Function _alterar()
        Try

            _validar()

            Dim DAL As IParametroModoControleVendaCartaoDAL = FabricaDeDados.FabricarParametroModoControleVendaCartaoDAL()
            If (_registroFoiAlterado()) Then
                DAL._alterar(BDados, Me)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return NoModoControleVendaCartao
    End Function

    Friend Sub _excluir()
        Try
            Dim DAL As IParametroModoControleVendaCartaoDAL = FabricaDeDados.FabricarParametroModoControleVendaCartaoDAL()
            DAL._excluir(BDados, CdPessoaUsuaria, NoModoControleVendaCartao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reloads a clone from the database and compares it with this object. Example: DtFinal is
    ''' moved one day in memory; the clone reloads the stored date, the dates differ and this
    ''' returns True.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoClone As ParametroModoControleVendaCartaoBO = _clonarObjeto()
        objetoClone._consultar()
        Return Not _objetoEIgual(objetoClone)
    End Function

    ''' <summary>
    ''' Copies NoBDFezAtualizacao, but _consultar overwrites it from the row when a row is found;
    ''' NoCheckSum is not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ParametroModoControleVendaCartaoBO
        Dim objClone As New ParametroModoControleVendaCartaoBO(BDados)
        With objClone

            .CdPessoaUsuaria = CdPessoaUsuaria
            .DtFinal = DtFinal
            .DtInicial = DtInicial
            .IcSincronizado = IcSincronizado
            .NoBDFezAtualizacao = NoBDFezAtualizacao
            .NoModoControleVendaCartao = NoModoControleVendaCartao
        End With
        Return objClone
    End Function

    ''' <summary>
    ''' NoBDFezAtualizacao and NoCheckSum are not compared, so an edit to NoBDFezAtualizacao alone
    ''' counts as no change and _alterar writes nothing.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ParametroModoControleVendaCartaoBO As ParametroModoControleVendaCartaoBO) As Boolean
        With ParametroModoControleVendaCartaoBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .DtFinal = Me.DtFinal Then Return False
            If Not .DtInicial = Me.DtInicial Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NoModoControleVendaCartao = Me.NoModoControleVendaCartao Then Return False
        End With
        Return True

    End Function

#End Region

#Region "MÉTODOS PRIVADOS"

    ''' <summary>
    ''' Delegates to the DAL's identifier query with the current database handle; _incluir uses the
    ''' result as the new mode number.
    ''' </summary>
    Private Function _consultarIdentificadorParametroModoControleVendaCartao(ByRef dal As IParametroModoControleVendaCartaoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' The only rule is the checksum comparison in Alterar mode. Example: the record is loaded with
    ''' 3 but stored as 4, so a single ErroValidacaoException with one entry is thrown. Unlike
    ''' ParametroLmcBO._validar, zero key parts are not rejected here.
    ''' </summary>
    Private Sub _validar()
        Dim DAL As BriviLio.Valor.IParametroModoControleVendaCartaoDAL = FabricaDeDados.FabricarParametroModoControleVendaCartaoDAL()
        Dim listaExceptionValidacao As New List(Of BriviLio.Valor.ExceptionValidacaoVO)()
        Dim houveErro = False

        If _icSincronizando Then
            Exit Sub
        End If

        If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar) Then
            Dim noCheckSumFromDb As Integer = DAL._obterNoCheckSum(BDados, CdPessoaUsuaria, NoModoControleVendaCartao)
            If (noCheckSumFromDb <> Me.NoCheckSum) Then
                listaExceptionValidacao.Add(New BriviLio.Valor.ExceptionValidacaoVO("CdParametroModoControleVendaCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                houveErro = True
            End If
        End If

        If houveErro Then
            ' The message carries the mode number rather than the user code.
            Throw New BriviLio.Valor.ErroValidacaoException(String.Format("Erro na validação da {0}", NoModoControleVendaCartao.ToString()), Nothing, listaExceptionValidacao)
        End If
    End Sub
#End Region

End Class
