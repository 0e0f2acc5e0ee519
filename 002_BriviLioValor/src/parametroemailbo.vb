' Holds one user's e-mail parameter, keyed only by CdPessoaUsuaria and carrying the address in
' DsEmailEnvioNfe. It is read and written through an IParametroEMailDAL obtained from
' FabricaDeDados on each call, using the BancoDeDados in BDados. _consultar loads the row together
' with its NoCheckSum. _salvar chooses insert or update from NoEdicaoObjeto, or from whether the
' key exists, and _validar refuses an Alterar whose kept checksum no longer matches storage.
Option Explicit On

Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Constante
Imports BriviLio.Valor.Comum.Enumerador

Public Class ParametroEMailBO

#Region " Atributos "
    Private _conexao As DbConnection
    Private _cdPessoaUsuaria As Integer
    Private _dsEmailEnvioNfe As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados     'este é o banco que esta sendo utilizado para fazer as transaçoes
    ''' <summary>
    ''' Dirty flag: raised by the data setters on a real change and cleared at the end of
    ''' _consultar; Limpar leaves it unchanged.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region

#Region " Propriedades "


    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' Assigning the value already held returns early, so only an actual change raises the
            ' flag.
            If _cdPessoaUsuaria = value Then Return
            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DsEmailEnvioNfe() As String
        Get
            Return _dsEmailEnvioNfe
        End Get
        Set(value As String)
            If _dsEmailEnvioNfe = value Then Return
            _dsEmailEnvioNfe = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are stored without raising the dirty flag.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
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

#Region " Construtores "
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region " Metodos Publicos "

    ''' <summary>
    ''' Resets the backing fields without going through the setters, so FoiAtualizado is not
    ''' affected; the edit mode and BDados are kept.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _dsEmailEnvioNfe = String.Empty
        _noCheckSum = 0
    End Sub

    'verificar se existe alteraçôes no objeto
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Metodos Internos "

    Friend Sub _consultar()

        ' A zero key throws before the DAL is called.
        If Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroEMail, não foi informado o código para pesquisa")
        End If

        Dim IParametroEMailDAL As IParametroEMailDAL = FabricaDeDados.FabricarParametroEMailDAL
        Dim drParametroEMail As DbDataReader = Nothing

        Try

            drParametroEMail = IParametroEMailDAL._consultar(Me.BDados, Me.CdPessoaUsuaria)

            'se a pesquisa trouxe um registro, entao preenche
            If drParametroEMail.Read Then

                ' Only the first row is read, and NULL columns become 0 or an empty string. When
                ' nothing is found, the current values stay in place.
                If Not (drParametroEMail("Cd_PessoaUsuaria") Is DBNull.Value) Then Me.CdPessoaUsuaria = CType(drParametroEMail("Cd_PessoaUsuaria"), Integer) Else Me.CdPessoaUsuaria = 0
                If Not (drParametroEMail("Ds_EmailEnvioNfe") Is DBNull.Value) Then Me.DsEmailEnvioNfe = CType(drParametroEMail("Ds_EmailEnvioNfe"), String) Else Me.DsEmailEnvioNfe = String.Empty
                If Not (drParametroEMail("No_CheckSum") Is DBNull.Value) Then Me.NoCheckSum = CType(drParametroEMail("No_CheckSum"), Integer) Else Me.NoCheckSum = 0

            End If
            ' Cleared after the setters above have raised it, so a just-loaded object reports no
            ' changes even if no row matched.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure.
            If Not drParametroEMail Is Nothing Then drParametroEMail.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' Explicit modes are honoured first. Otherwise _existe on CdPessoaUsuaria chooses
            ' _alterar or _incluir, and in that case _validar does no checksum test because the
            ' mode is not Alterar.
            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then      'esta incluindo um novo objeto
                _incluir()

            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then  'esta editando o objeto
                _alterar()

            Else
                Dim _IParametroEMailDAL As IParametroEMailDAL = FabricaDeDados.FabricarParametroEMailDAL
                If _IParametroEMailDAL._existe(Me.BDados, Me.CdPessoaUsuaria) Then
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
            Dim MyIParametroEMailDAL As IParametroEMailDAL = FabricaDeDados.FabricarParametroEMailDAL
            _validar()
            MyIParametroEMailDAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()
            Dim MyIParametroEMailDAL As IParametroEMailDAL = FabricaDeDados.FabricarParametroEMailDAL
            ' The update is written only when the stored CdPessoaUsuaria or DsEmailEnvioNfe
            ' differs from this object; a matching stored row means no write.
            If Me._registroFoiAlterado Then MyIParametroEMailDAL._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim IParametroEMailDAL As IParametroEMailDAL = FabricaDeDados.FabricarParametroEMailDAL
            IParametroEMailDAL._excluir(Me.BDados, Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    'esta rotina server para verificar se o registro foi alterado fora desta instancia
    'por outra estacao. (um usuario diferente alterou o registro)
    Friend Function _registroFoiAlterado() As Boolean
        'cria um objeto desta mesma classe
        Dim MyParametroEMailBODestino As ParametroEMailBO = Me._clonarObjeto
        'consultar o objeto no banco
        MyParametroEMailBODestino._consultar()
        'verifica se o objeto do banco é diferente do objeto da instancia, se for diferente quer dizer que foi alterado
        Return Not Me._objetoEIgual(MyParametroEMailBODestino)
    End Function

    ''' <summary>
    ''' Carries only the two compared fields and the shared BDados, so _consultar can reload the
    ''' stored row by key.
    ''' </summary>
    Friend Function _clonarObjeto() As ParametroEMailBO
        Dim MyParametroEMailClone As New ParametroEMailBO(Me.BDados)

        With MyParametroEMailClone
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsEmailEnvioNfe = Me.DsEmailEnvioNfe
        End With

        Return MyParametroEMailClone
    End Function

    ''' <summary>
    ''' Only CdPessoaUsuaria and DsEmailEnvioNfe are compared, with Nothing equal to an empty string
    ''' under VB's string =; NoCheckSum is ignored.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ParametroEMailBO As ParametroEMailBO) As Boolean
        With ParametroEMailBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .DsEmailEnvioNfe = Me.DsEmailEnvioNfe Then Return False
        End With
        Return True
    End Function

#End Region

#Region " Metodos Privados "
    Private Function _consultarIdentificadorParametroEMail(ByRef dal As IParametroEMailDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()

        Dim IParametroEMailDAL As IParametroEMailDAL = FabricaDeDados.FabricarParametroEMailDAL
        Dim MyListaDeExceptionValidacao As New List(Of ExceptionValidacaoVO)
        Dim _existeCampoObrigatorio As Boolean = False

        'nao faz validacao se estiver sincronizando, pois foi validado junto ao servidor
        If Me.IcSincronizando Then Return

        ' On an Alterar, the stored checksum must equal the one kept at load time. Example: loaded
        ' with 3 and stored as 5, the mismatch adds an entry and the throw below fires until the
        ' object is reloaded.
        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then 'verifica se esta alterando
            Dim NoChecksumDestino = IParametroEMailDAL._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria)
            If Not NoChecksumDestino = Me.NoCheckSum Then
                MyListaDeExceptionValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _existeCampoObrigatorio = True
            End If
        End If

        ' The message carries CdPessoaUsuaria, and the list holds the collected validation
        ' entries.
        If _existeCampoObrigatorio Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, MyListaDeExceptionValidacao)
        End If
    End Sub

#End Region

End Class
