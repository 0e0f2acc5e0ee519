''' <summary>
''' Holds one card-reconciliation parameter record, keyed by CdPessoaUsuaria, and moves it to and
''' from the database through the DAL built by FabricaDeDados, using whichever BancoDeDados was
''' given to the constructor or to DefinirBDados. The six data setters raise a dirty flag only on a
''' real change, and _consultar clears it after loading. _salvar picks insert or update from
''' NoEdicaoObjeto, or by asking the DAL whether the key exists. Both paths run _validar first,
''' which can compare NoCheckSum with the stored value to reject an update from a stale copy. An
''' update is written only when a fresh copy, made by _clonarObjeto and reloaded by _consultar,
''' differs in one of those six fields.
''' </summary>
Public Class ParametroConciliadoraCartaoBO

#Region "Atributos"


    Private _conexao As Common.DbConnection

    Private _cdConciliadoraCartao As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dsChaveAPI As String
    Private _dsEmpresaNaConciliadora As String
    Private _dsEstabelecimento As String
    Private _dsSenhaNaConciliadora As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so no checksum check runs; _clonarObjeto does not copy
    ''' this value.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set by the six data setters when a value really changes and cleared by _consultar; Limpar
    ''' writes the fields directly and leaves it untouched.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Construtor padrão do objeto, para ter acesso a funções modificadoras e notificadoras
    ''' </summary>
    ''' <param name="BDados">Banco de dados a receber as propriedades do objeto</param>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Public Properties"

    Public Property CdConciliadoraCartao() As Integer
        Get
            Return _cdConciliadoraCartao
        End Get
        Set(value As Integer)
            ' Only a different value marks the object as changed, so assigning the same code again
            ' keeps FoiAtualizado False.
            If Not _cdConciliadoraCartao = value Then
                _cdConciliadoraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsChaveAPI() As String
        Get
            Return _dsChaveAPI
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so replacing Nothing
            ' with an empty string, or the reverse, does not raise the dirty flag.
            If _dsChaveAPI <> value Then
                _dsChaveAPI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsEmpresaNaConciliadora() As String
        Get
            Return _dsEmpresaNaConciliadora
        End Get
        Set(value As String)
            If _dsEmpresaNaConciliadora <> value Then
                _dsEmpresaNaConciliadora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsEstabelecimento() As String
        Get
            Return _dsEstabelecimento
        End Get
        Set(value As String)
            If _dsEstabelecimento <> value Then
                _dsEstabelecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSenhaNaConciliadora() As String
        Get
            Return _dsSenhaNaConciliadora
        End Get
        Set(value As String)
            If _dsSenhaNaConciliadora <> value Then
                _dsSenhaNaConciliadora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, this setter never touches the dirty flag; the value is what
    ''' _validar compares with the database before an update.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the path in _salvar (Incluir, Alterar or existence lookup) and, when Alterar, turns
    ''' on the checksum comparison in _validar.
    ''' </summary>
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Limpa as propriedades do objeto, utilizado para reatribuição de propriedades para novas consultas
    ''' </summary>
    Public Sub Limpar()
        ' The fields are written directly rather than through the setters, so the dirty flag keeps
        ' its previous value; NoEdicaoObjeto, IcSincronizando and the database are kept as well.
        _cdConciliadoraCartao = 0
        _cdPessoaUsuaria = 0
        _dsChaveAPI = String.Empty
        _dsEmpresaNaConciliadora = String.Empty
        _dsEstabelecimento = String.Empty
        _dsSenhaNaConciliadora = String.Empty
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' Indica se o objeto teve suas propriedades alteradas, e se esta disponivel para salvar novamente
    ''' </summary>
    ''' <returns>Boolean, True caso o objeto tenha sido alterado, false caso não</returns>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Define para onde o objeto sera salvo, esta função é utilizada para mudarmos o banco de dados do objeto, 
    ''' evita a criação de um novo objeto para controlar conexões diferentes
    ''' </summary>
    ''' <param name="BDados">Banco de dados a ser definido</param>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Later calls to _consultar, _salvar and _excluir, and the reload inside
        ' _registroFoiAlterado, all use this database, and clones made afterwards inherit it.
        _BDados = BDados
    End Sub
#End Region

#Region "Friend Methods"


    Friend Sub _consultar()
        ' An Integer compared with Nothing is compared with 0, so a user code of 0 is rejected
        ' before any database access.
        If Me.CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da ParametroConciliadoraCartao, não foi informado o código para pesquisa")

        Dim DAL As IParametroConciliadoraCartaoDAL = FabricaDeDados.FabricarParametroConciliadoraCartaoDAL()
        Dim resultado As Common.DbDataReader = Nothing

        Try
            resultado = DAL._consultar(BDados, Me.CdPessoaUsuaria) 'Consulta no banco em função do DAL
            ' Only the first row is read; when no row comes back the fields keep their current
            ' values, so reloading a missing record leaves a clone equal to its source.
            If resultado.Read = True Then
                ' These assignments go through the setters and may raise the dirty flag; DBNull
                ' becomes 0 for the numeric columns and String.Empty for the text ones.
                If Not resultado("Cd_ConciliadoraCartao") Is DBNull.Value Then Me.CdConciliadoraCartao = resultado("Cd_ConciliadoraCartao") Else Me.CdConciliadoraCartao = Nothing
                If Not resultado("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = resultado("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                If Not resultado("Ds_ChaveAPI") Is DBNull.Value Then Me.DsChaveAPI = resultado("Ds_ChaveAPI") Else Me.DsChaveAPI = String.Empty
                If Not resultado("Ds_EmpresaNaConciliadora") Is DBNull.Value Then Me.DsEmpresaNaConciliadora = resultado("Ds_EmpresaNaConciliadora") Else Me.DsEmpresaNaConciliadora = String.Empty
                If Not resultado("Ds_Estabelecimento") Is DBNull.Value Then Me.DsEstabelecimento = resultado("Ds_Estabelecimento") Else Me.DsEstabelecimento = String.Empty
                If Not resultado("Ds_SenhaNaConciliadora") Is DBNull.Value Then Me.DsSenhaNaConciliadora = resultado("Ds_SenhaNaConciliadora") Else Me.DsSenhaNaConciliadora = String.Empty
                If Not resultado("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = resultado("No_CheckSum") Else Me.NoCheckSum = 0
            End If

            ' Cleared after the loads so a freshly queried object reports FoiAtualizado False,
            ' whether or not a row was found.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on failure; it stays Nothing if the DAL call
            ' threw before returning.
            If Not resultado Is Nothing Then
                resultado.Close()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Salva o objeto no banco de dados, conforme configuracao obtido no parametro banco de dados
    ''' </summary>
    Friend Sub _salvar()
        Try

            ' An explicit Incluir or Alterar wins; any other edit mode falls through to the DAL
            ' existence check by CdPessoaUsuaria.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                ' Chama rotina de inclusao
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                ' Chama rotina de alteracao
                Me._alterar()
            Else
                Dim DAL As IParametroConciliadoraCartaoDAL = FabricaDeDados.FabricarParametroConciliadoraCartaoDAL()

                ' In this branch NoEdicaoObjeto is not Alterar, so _validar skips the checksum
                ' comparison whichever way the record is saved.
                If DAL._existe(BDados, Me.CdPessoaUsuaria) Then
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
            Dim DAL As IParametroConciliadoraCartaoDAL = FabricaDeDados.FabricarParametroConciliadoraCartaoDAL()

            ' Validation runs before the insert, so an ErroValidacaoException stops the call
            ' before DAL._incluir is reached.
            _validar()

            DAL._incluir(Me.BDados, Me)
        Catch ex As Exception

            Throw ex
        End Try

    End Function

    Friend Function _alterar()
        Try
            ' Executa validações antes da gravação de dados
            _validar()

            ' Instanciar a classe de manipulação de dados relacionada a classe ParametroConciliadoraCartao
            Dim DAL As IParametroConciliadoraCartaoDAL = FabricaDeDados.FabricarParametroConciliadoraCartaoDAL()

            ' Example: if DsChaveAPI was changed from A to B, the reloaded copy still holds A,
            ' _objetoEIgual returns False and the update runs; if nothing differs, no write is
            ' made even though validation passed.
            If _registroFoiAlterado() Then
                ' Executa alteracao
                DAL._alterar(BDados, Me)
            End If

        Catch ex As Exception

            Throw ex

        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim DAL As IParametroConciliadoraCartaoDAL = FabricaDeDados.FabricarParametroConciliadoraCartaoDAL()

            ' Deletion is keyed only by CdPessoaUsuaria and does not call _validar, so neither the
            ' checksum nor IcSincronizando affects it.
            DAL._excluir(BDados, Me.CdPessoaUsuaria)
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key and the same database, then _consultar overwrites its fields
        ' with the stored values while this object's own values stay as they are.
        Dim _parametroConciliadoraCartaoAntigo As ParametroConciliadoraCartaoBO = _clonarObjeto()
        _parametroConciliadoraCartaoAntigo._consultar()

        Return Not _objetoEIgual(_parametroConciliadoraCartaoAntigo)

    End Function

    Friend Function _clonarObjeto() As ParametroConciliadoraCartaoBO
        ' Only the six data fields are copied; NoCheckSum, NoEdicaoObjeto and IcSincronizando keep
        ' their defaults, and neither the reload nor the comparison reads them.
        Dim _parametroConciliadoraCartaoNovo As New ParametroConciliadoraCartaoBO(BDados)

        With _parametroConciliadoraCartaoNovo
            .CdConciliadoraCartao = Me.CdConciliadoraCartao
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsChaveAPI = Me.DsChaveAPI
            .DsEmpresaNaConciliadora = Me.DsEmpresaNaConciliadora
            .DsEstabelecimento = Me.DsEstabelecimento
            .DsSenhaNaConciliadora = Me.DsSenhaNaConciliadora
        End With

        Return _parametroConciliadoraCartaoNovo

    End Function

    ''' <summary>
    ''' Checks the same six fields that _clonarObjeto copies and stops at the first difference;
    ''' NoCheckSum is not part of equality, and for the text fields Nothing and String.Empty count
    ''' as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ParametroConciliadoraCartaoBO As ParametroConciliadoraCartaoBO) As Boolean
        With ParametroConciliadoraCartaoBO
            If Not .CdConciliadoraCartao = Me.CdConciliadoraCartao Then Return False
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If .DsChaveAPI <> Me.DsChaveAPI Then Return False
            If .DsEmpresaNaConciliadora <> Me.DsEmpresaNaConciliadora Then Return False
            If .DsEstabelecimento <> Me.DsEstabelecimento Then Return False
            If .DsSenhaNaConciliadora <> Me.DsSenhaNaConciliadora Then Return False
            Return True
        End With


    End Function
#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Passes the current database to the DAL and returns its identifier unchanged.
    ''' </summary>
    Private Function _consultarIdentificadorParametroConciliadoraCartao(ByRef dal As IParametroConciliadoraCartaoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim DAL As IParametroConciliadoraCartaoDAL = FabricaDeDados.FabricarParametroConciliadoraCartaoDAL()
        Dim exceptions As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim houveErro = False
        Dim numeroCheckSumAtual As Integer
        ' Returns before anything is checked, so a synchronizing object is saved without the
        ' stale-record test.
        If IcSincronizando = True Then Return

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Example: the object was queried when the stored checksum was 5; if the database now
            ' returns 6, the values differ and the update is refused until the record is queried
            ' again.
            numeroCheckSumAtual = DAL._obterNoCheckSum(BDados, Me.CdPessoaUsuaria)
            If Not numeroCheckSumAtual = Me.NoCheckSum Then
                exceptions.Add(New ExceptionValidacaoVO("CdParametroConciliadoraCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                houveErro = True
            End If
        End If

        ' All collected messages travel in one exception whose text includes CdPessoaUsuaria; here
        ' only a checksum mismatch can add a message.
        If houveErro Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString()), Nothing, exceptions)
    End Sub
#End Region

End Class
