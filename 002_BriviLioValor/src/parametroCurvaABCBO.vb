' Holds one ABC-curve parameter row, keyed by the pair CdParametroCurvaABC and CdPessoaUsuaria,
' and moves it to and from storage. Each call gets an IParametroCurvaABCDAL from FabricaDeDados
' and works against the BancoDeDados held in BDados. _consultar fills the properties and the
' stored NoCheckSum from the first row returned. _salvar then chooses _incluir or _alterar from
' NoEdicaoObjeto, and both run _validar first, so an Alterar whose kept checksum no longer matches
' storage is refused. Data setters raise a dirty flag that FoiAtualizado reports and _consultar
' clears.
Option Explicit On

Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Constante
Imports BriviLio.Valor.Comum.Enumerador

Public Class ParametroCurvaABCBO

#Region " Atributos "
    Private _cdParametroCurvaABC As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dsParametroCurvaABC As String
    Private _icSincronizado As Boolean
    Private _txAcumuladoA As Integer
    Private _txAcumuladoB As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados     'este é o banco que esta sendo utilizado para fazer as transaçoes
    ''' <summary>
    ''' Dirty flag: raised by the data setters only on a real change and cleared at the end of
    ''' _consultar; Limpar does not touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region

#Region " Propriedades "


    Public Property CdParametroCurvaABC() As Integer
        Get
            Return _cdParametroCurvaABC
        End Get
        Set(value As Integer)
            ' Assigning the value already held returns early, so the flag rises only on a real
            ' change; every data setter below follows the same rule.
            If _cdParametroCurvaABC = value Then Return
            _cdParametroCurvaABC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria = value Then Return
            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DsParametroCurvaABC() As String
        Get
            Return _dsParametroCurvaABC
        End Get
        Set(value As String)
            If _dsParametroCurvaABC = value Then Return
            _dsParametroCurvaABC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado = value Then Return
            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property TxAcumuladoA() As Integer
        Get
            Return _txAcumuladoA
        End Get
        Set(value As Integer)
            If _txAcumuladoA = value Then Return
            _txAcumuladoA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property TxAcumuladoB() As Integer
        Get
            Return _txAcumuladoB
        End Get
        Set(value As Integer)
            If _txAcumuladoB = value Then Return
            _txAcumuladoB = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, NoCheckSum, NoEdicaoObjeto and IcSincronizando are assigned
    ''' without raising the dirty flag, so loading a checksum or switching the edit mode does not
    ''' count as a change.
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
    ''' Writes the backing fields directly, bypassing the setters, so the dirty flag keeps its
    ''' current value; NoEdicaoObjeto, IcSincronizando and BDados are left as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdParametroCurvaABC = 0
        _cdPessoaUsuaria = 0
        _dsParametroCurvaABC = String.Empty
        _icSincronizado = False
        _txAcumuladoA = 0
        _txAcumuladoB = 0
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

        ' Both key parts are required: a zero in either one throws before any database access.
        If Me.CdParametroCurvaABC = 0 OrElse Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroCurvaABC, não foi informado o código para pesquisa")
        End If

        Dim IParametroCurvaABCDAL As IParametroCurvaABCDAL = FabricaDeDados.FabricarParametroCurvaABCDAL
        Dim drParametroCurvaABC As DbDataReader = Nothing

        Try

            drParametroCurvaABC = IParametroCurvaABCDAL._consultar(Me.BDados, Me.CdParametroCurvaABC, Me.CdPessoaUsuaria)

            'se a pesquisa trouxe um registro, entao preenche
            If drParametroCurvaABC.Read Then

                ' Only the first row is used. A NULL column becomes 0, an empty string or False
                ' instead of failing the CType. If no row comes back, the properties keep whatever
                ' they held before.
                If Not (drParametroCurvaABC("Cd_ParametroCurvaABC") Is DBNull.Value) Then Me.CdParametroCurvaABC = CType(drParametroCurvaABC("Cd_ParametroCurvaABC"), Integer) Else Me.CdParametroCurvaABC = 0
                If Not (drParametroCurvaABC("Cd_PessoaUsuaria") Is DBNull.Value) Then Me.CdPessoaUsuaria = CType(drParametroCurvaABC("Cd_PessoaUsuaria"), Integer) Else Me.CdPessoaUsuaria = 0
                If Not (drParametroCurvaABC("Ds_ParametroCurvaABC") Is DBNull.Value) Then Me.DsParametroCurvaABC = CType(drParametroCurvaABC("Ds_ParametroCurvaABC"), String) Else Me.DsParametroCurvaABC = String.Empty
                If Not (drParametroCurvaABC("Ic_Sincronizado") Is DBNull.Value) Then Me.IcSincronizado = CType(drParametroCurvaABC("Ic_Sincronizado"), Boolean) Else Me.IcSincronizado = False
                If Not (drParametroCurvaABC("Tx_AcumuladoA") Is DBNull.Value) Then Me.TxAcumuladoA = CType(drParametroCurvaABC("Tx_AcumuladoA"), Integer) Else Me.TxAcumuladoA = 0
                If Not (drParametroCurvaABC("Tx_AcumuladoB") Is DBNull.Value) Then Me.TxAcumuladoB = CType(drParametroCurvaABC("Tx_AcumuladoB"), Integer) Else Me.TxAcumuladoB = 0
                If Not (drParametroCurvaABC("No_CheckSum") Is DBNull.Value) Then Me.NoCheckSum = CType(drParametroCurvaABC("No_CheckSum"), Integer) Else Me.NoCheckSum = 0

            End If
            ' Cleared after the fill because the setters above raise the flag, so a freshly loaded
            ' object reports FoiAtualizado as False whether or not a row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed even when the read or a conversion throws.
            If Not drParametroCurvaABC Is Nothing Then drParametroCurvaABC.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' An explicit Incluir or Alterar wins. For any other mode, the DAL's _existe check on
            ' the current key decides between update and insert. On that path _alterar runs with a
            ' mode other than Alterar, so _validar skips its checksum test.
            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then      'esta incluindo um novo objeto
                _incluir()

            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then  'esta editando o objeto
                _alterar()

            Else
                Dim _IParametroCurvaABCDAL As IParametroCurvaABCDAL = FabricaDeDados.FabricarParametroCurvaABCDAL
                If _IParametroCurvaABCDAL._existe(Me.BDados, Me.CdParametroCurvaABC, Me.CdPessoaUsuaria) Then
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
            Dim MyIParametroCurvaABCDAL As IParametroCurvaABCDAL = FabricaDeDados.FabricarParametroCurvaABCDAL
            ' Validation runs before the insert, so an ErroValidacaoException leaves storage
            ' untouched.
            _validar()
            MyIParametroCurvaABCDAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()
            Dim MyIParametroCurvaABCDAL As IParametroCurvaABCDAL = FabricaDeDados.FabricarParametroCurvaABCDAL
            ' The update is sent only when _registroFoiAlterado finds that the stored row differs
            ' from this object's six compared values. If storage already holds the same values, no
            ' write is issued.
            If Me._registroFoiAlterado Then MyIParametroCurvaABCDAL._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim IParametroCurvaABCDAL As IParametroCurvaABCDAL = FabricaDeDados.FabricarParametroCurvaABCDAL
            IParametroCurvaABCDAL._excluir(Me.BDados, Me.CdParametroCurvaABC, Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    'esta rotina server para verificar se o registro foi alterado fora desta instancia
    'por outra estacao. (um usuario diferente alterou o registro)
    Friend Function _registroFoiAlterado() As Boolean
        'cria um objeto desta mesma classe
        Dim MyParametroCurvaABCBODestino As ParametroCurvaABCBO = Me._clonarObjeto
        'consultar o objeto no banco
        MyParametroCurvaABCBODestino._consultar()
        'verifica se o objeto do banco é diferente do objeto da instancia, se for diferente quer dizer que foi alterado
        Return Not Me._objetoEIgual(MyParametroCurvaABCBODestino)
    End Function

    ''' <summary>
    ''' Copies only the six fields that _objetoEIgual compares and shares the same BDados.
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando stay at their defaults in the clone, which is
    ''' enough for _registroFoiAlterado to reload it by key.
    ''' </summary>
    Friend Function _clonarObjeto() As ParametroCurvaABCBO
        Dim MyParametroCurvaABCClone As New ParametroCurvaABCBO(Me.BDados)

        With MyParametroCurvaABCClone
            .CdParametroCurvaABC = Me.CdParametroCurvaABC
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsParametroCurvaABC = Me.DsParametroCurvaABC
            .IcSincronizado = Me.IcSincronizado
            .TxAcumuladoA = Me.TxAcumuladoA
            .TxAcumuladoB = Me.TxAcumuladoB
        End With

        Return MyParametroCurvaABCClone
    End Function

    ''' <summary>
    ''' Compares both key parts, DsParametroCurvaABC, IcSincronizado and the two accumulated values;
    ''' NoCheckSum plays no part. With VB's = on strings, Nothing and an empty string count as
    ''' equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ParametroCurvaABCBO As ParametroCurvaABCBO) As Boolean
        With ParametroCurvaABCBO
            If Not .CdParametroCurvaABC = Me.CdParametroCurvaABC Then Return False
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .DsParametroCurvaABC = Me.DsParametroCurvaABC Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .TxAcumuladoA = Me.TxAcumuladoA Then Return False
            If Not .TxAcumuladoB = Me.TxAcumuladoB Then Return False
        End With
        Return True
    End Function

#End Region

#Region " Metodos Privados "
    Private Function _consultarIdentificadorParametroCurvaABC(ByRef dal As IParametroCurvaABCDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()

        Dim IParametroCurvaABCDAL As IParametroCurvaABCDAL = FabricaDeDados.FabricarParametroCurvaABCDAL
        Dim MyListaDeExceptionValidacao As New List(Of ExceptionValidacaoVO)
        Dim _existeCampoObrigatorio As Boolean = False

        'nao faz validacao se estiver sincronizando, pois foi validado junto ao servidor
        If Me.IcSincronizando Then Return

        ' Optimistic check: the NoCheckSum kept from the last _consultar must equal the stored
        ' one. Example: the object was loaded with 7 and storage now returns 8; since 8 <> 7, an
        ' entry is added and the exception below is thrown. Calling _consultar again loads 8 and
        ' lets the change through.
        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then 'verifica se esta alterando
            Dim NoChecksumDestino = IParametroCurvaABCDAL._obterNoCheckSum(Me.BDados, Me.CdParametroCurvaABC, Me.CdPessoaUsuaria)
            If Not NoChecksumDestino = Me.NoCheckSum Then
                MyListaDeExceptionValidacao.Add(New ExceptionValidacaoVO("CdParametroCurvaABC", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _existeCampoObrigatorio = True
            End If
        End If

        ' All collected entries travel together in one ErroValidacaoException, whose message names
        ' CdParametroCurvaABC.
        If _existeCampoObrigatorio Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdParametroCurvaABC.ToString), Nothing, MyListaDeExceptionValidacao)
        End If
    End Sub

#End Region

End Class
