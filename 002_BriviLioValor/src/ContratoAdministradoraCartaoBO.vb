' Holds one card-administrator contract record, identified by the pair CdAdministradoraCartao and
' CdPessoaUsuaria, with the bank, agency and account codes it is tied to. Property setters record
' whether any data value changed. Loading, saving and deleting go through a DAL from
' FabricaDeDados on the object's BancoDeDados. _salvar chooses insert or update from
' NoEdicaoObjeto or from a key existence check, and an update is written only when a copy re-read
' from the database differs from this object.
Imports BriviLio.Valor.Comum
Imports System.Collections.Generic

Public Class ContratoAdministradoraCartaoBO

#Region "Atributos"
    Private _cdAdministradoraCartao As Integer
    Private _cdAgencia As Integer
    Private _cdBanco As Integer
    Private _cdConta As Integer
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _noCheckSum As Integer
    ''' <summary>
    ''' NoEdicaoObjeto selects the branch in _salvar; a value that is neither include nor alter
    ''' makes _salvar fall back to the DAL existence check.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
#End Region

    ''' <summary>
    ''' The dirty flag is raised by data setters on a real change and reset by _consultar;
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando do not affect it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Integer

#Region "Propriedades"
    Public Property CdAdministradoraCartao As Integer
        Get
            Return _cdAdministradoraCartao
        End Get
        Set(ByVal value As Integer)
            ' The value is only stored and the flag only raised when it differs, so assigning the
            ' same code twice, for example 12 then 12, does not count as an update.
            If Not _cdAdministradoraCartao = value Then
                _cdAdministradoraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdAgencia As Integer
        Get
            Return _cdAgencia
        End Get
        Set(ByVal value As Integer)
            If Not _cdAgencia = value Then
                _cdAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBanco As Integer
        Get
            Return _cdBanco
        End Get
        Set(ByVal value As Integer)
            If Not _cdBanco = value Then
                _cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConta As Integer
        Get
            Return _cdConta
        End Get
        Set(ByVal value As Integer)
            If Not _cdConta = value Then
                _cdConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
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

    Public Property IcSincronizado As Boolean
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

    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' The checksum is stored without raising the dirty flag, and it is neither cloned nor
            ' compared, so it never decides whether an update is sent.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Construtor"
    ''' <summary>
    ''' The constructor is Friend, so instances are created only within this assembly and receive
    ''' their database at construction.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Público"
    ''' <summary>
    ''' Limpa os dados
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Limpar()
        ' The fields are set directly, which bypasses the setters and so leaves the dirty flag,
        ' the edit mode, the sync flag and the database unchanged.
        _cdAdministradoraCartao = 0
        _cdAgencia = 0
        _cdBanco = 0
        _cdConta = 0
        _cdPessoaUsuaria = 0
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Verifica se o registro foi atualizado
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Define o banco de dados utilizado pelo objeto
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Friend"
    ''' <summary>
    ''' Consulta o registro e seta as propriedades com os dados encontrados
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()
        ' Integer = Nothing tests against 0, so a zero in either key part raises the exception
        ' before any database access.
        If CdAdministradoraCartao = Nothing OrElse CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ContratoAdministradoraCartao, não foi informado o código para pesquisa")
        End If

        Dim dal As IContratoAdministradoraCartaoDAL = FabricaDeDados.FabricarContratoAdministradoraCartaoDAL()
        Dim dr As Common.DbDataReader = CType(Nothing, Common.DbDataReader)

        Try
            dr = dal._consultar(BDados, CdAdministradoraCartao, CdPessoaUsuaria)
            ' At most one row is used; when the query returns nothing, all properties keep their
            ' current values.
            If dr.Read Then
                ' DBNull columns become 0 or False, and values are assigned through the setters,
                ' so the dirty flag may be raised here before being reset below.
                If Not dr("Cd_AdministradoraCartao") Is DBNull.Value Then CdAdministradoraCartao = dr("Cd_AdministradoraCartao") Else CdAdministradoraCartao = Nothing
                If Not dr("Cd_Agencia") Is DBNull.Value Then CdAgencia = dr("Cd_Agencia") Else CdAgencia = Nothing
                If Not dr("Cd_Banco") Is DBNull.Value Then CdBanco = dr("Cd_Banco") Else CdBanco = Nothing
                If Not dr("Cd_Conta") Is DBNull.Value Then CdConta = dr("Cd_Conta") Else CdConta = Nothing
                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else CdPessoaUsuaria = Nothing
                If Not dr("Ic_Sincronizado") Is DBNull.Value Then IcSincronizado = dr("Ic_Sincronizado") Else IcSincronizado = Nothing
                If Not dr("No_CheckSum") Is DBNull.Value Then NoCheckSum = dr("No_CheckSum") Else NoCheckSum = 0
            End If
            ' The flag is reset after loading, and also when no row was returned, so freshly
            ' loaded data reads as unchanged.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the reader on both the success path and the exception
            ' path.
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Executa a inclusão ou alteração do objeto
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try
            ' The explicit edit mode takes precedence; only when neither mode is set does the
            ' existence of the key pair pick between update and insert.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.TipoEdicaoIncluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.TipoEdicaoAlterar Then
                _alterar()
            Else
                If FabricaDeDados.FabricarContratoAdministradoraCartaoDAL()._existe(BDados, CdAdministradoraCartao, CdPessoaUsuaria) Then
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
    ''' Realiza a inclusão do registro
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IContratoAdministradoraCartaoDAL = FabricaDeDados.FabricarContratoAdministradoraCartaoDAL()

            ' _validar runs before the DAL insert, so an exception from validation prevents the
            ' insert.
            _validar()

            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Executa a alteração do objeto
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _alterar()
        Try
            _validar()

            Dim dal As IContratoAdministradoraCartaoDAL = FabricaDeDados.FabricarContratoAdministradoraCartaoDAL()

            ' The DAL update is called only when the stored row differs from this object, so
            ' saving an unchanged contract sends no update.
            If _registroFoiAlterado() Then dal._alterar(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Realiza a exclusão do registro
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _excluir()
        Try
            Dim dal As IContratoAdministradoraCartaoDAL = FabricaDeDados.FabricarContratoAdministradoraCartaoDAL()
            ' The record to delete is identified only by the administrator code and user code.
            dal._excluir(BDados, CdAdministradoraCartao, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Verifica se o objeto foi alterado
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _registroFoiAlterado() As Boolean
        ' The copy starts with this object's values and is then reloaded from the database. For
        ' example, CdBanco 341 in memory against 237 stored leaves the copy holding 237, the
        ' comparison fails and the method returns True. When no stored row exists, the copy keeps
        ' the in-memory values and the method returns False.
        Dim objCopia As ContratoAdministradoraCartaoBO = _clonarObjeto()

        objCopia._consultar()

        Return Not _objetoEIgual(objCopia)
    End Function

    ''' <summary>
    ''' Retorna um clone do objeto ContratoAdministradoraCartao
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _clonarObjeto() As ContratoAdministradoraCartaoBO
        ' The copy is built on this object's BDados and gets every field later compared, but not
        ' NoCheckSum, NoEdicaoObjeto or IcSincronizando.
        Dim copia As ContratoAdministradoraCartaoBO = New ContratoAdministradoraCartaoBO(BDados)
        With copia
            .CdAdministradoraCartao = CdAdministradoraCartao
            .CdAgencia = CdAgencia
            .CdBanco = CdBanco
            .CdConta = CdConta
            .CdPessoaUsuaria = CdPessoaUsuaria
            .IcSincronizado = IcSincronizado
        End With

        Return copia
    End Function

    ''' <summary>
    ''' Verifica se o objeto é igual
    ''' </summary>
    ''' <param name="ContratoAdministradoraCartaoBO"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _objetoEIgual(ContratoAdministradoraCartaoBO As ContratoAdministradoraCartaoBO) As Boolean
        ' Each compared field must match, and the first difference returns False; NoCheckSum is
        ' not part of the comparison.
        With ContratoAdministradoraCartaoBO
            If Not .CdAdministradoraCartao = CdAdministradoraCartao Then Return False
            If Not .CdAgencia = CdAgencia Then Return False
            If Not .CdBanco = CdBanco Then Return False
            If Not .CdConta = CdConta Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
        End With

        Return True
    End Function
#End Region

#Region "Métodos Privados"
    Private Function _consultarIdentificadorContratoAdministradoraCartao(ByRef dal As IContratoAdministradoraCartaoDAL) As Integer
        ' Returns the identifier the DAL produces for this object's database.
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As IContratoAdministradoraCartaoDAL = FabricaDeDados.FabricarContratoAdministradoraCartaoDAL()

        Dim ListaException As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        ' While IcSincronizando is True, validation ends immediately with no checks and no
        ' exception.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        If icErro Then
            ' The message includes the administrator code, and the exception carries the list of
            ' validation entries.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdAdministradoraCartao.ToString()), Nothing, ListaException)
        End If
    End Sub
#End Region
End Class
