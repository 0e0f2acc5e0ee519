Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class ParametroColetaDeSangriaBO

#Region "ATRIBUTOS PRIVADOS"

    Private _conexao As System.Data.Common.DbConnection
    Private _icFoiAtualizado As Boolean = False

    #End Region

#Region "Propriedades"

    Private _cdAgencia As Int32
    Public Property CdAgencia() As Int32
        Get
            Return _cdAgencia
        End Get
        Set(value As Int32)
            ' Only a real change sets the updated flag; the same value leaves FoiAtualizado as it
            ' was.
            If _cdAgencia = value Then
                Exit Property
            End If
            _cdAgencia = value
            _icFoiAtualizado = True
        End Set
    End Property

    Private _cdBanco As Int32
    Public Property CdBanco() As Int32
        Get
            Return _cdBanco
        End Get
        Set(value As Int32)
            If _cdBanco = value Then
                Exit Property
            End If
            _cdBanco = value
            _icFoiAtualizado = True
        End Set
    End Property

    Private _cdConta As Int32
    Public Property CdConta() As Int32
        Get
            Return _cdConta
        End Get
        Set(value As Int32)
            If _cdConta = value Then
                Exit Property
            End If
            _cdConta = value
            _icFoiAtualizado = True
        End Set
    End Property

    Private _cdPessoaUsuaria As Int32
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Int32)
            If _cdPessoaUsuaria = value Then
                Exit Property
            End If
            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End Set
    End Property

    Private _icSincronizado As Boolean
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            ' IcSincronizado counts as data: changing it marks the object updated, and it is
            ' compared when saving.
            If _icSincronizado = value Then
                Exit Property
            End If
            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property

    Private _noCheckSum As Int32
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            ' The checksum, edit mode and sync flag never set the updated flag.
            _noCheckSum = value
        End Set
    End Property

    Private _noEdicaoObjeto As TipoEdicao
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "CONSTRUTOR"

    ''' <summary>
    ''' Crie um novo contexto de banco de dados. 
    ''' Este método deve ser utilizado quando uma reconexao com o banco de dados fo necessária.
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


#End Region

#Region "MÉTODOS PUBLICOS"


    ''' <summary>
    ''' Inicializa todas as propriedades da classe.
    ''' </summary>
    Public Sub Limpar()
        ' Fields are written directly, so clearing leaves the updated flag as it was; Nothing
        ' gives zero and False. Edit mode and sync flag are kept.
        _cdAgencia = Nothing
        _cdBanco = Nothing
        _cdConta = Nothing
        _cdPessoaUsuaria = Nothing
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    end sub

    ''' <summary>
    ''' Retorna um booleano indicando que o objeto foi atualizado e nesse caso deve ser salvo o BINDING
    ''' </summary>
    ''' <returns>boolean, se foi atualizado ou não</returns>
    ''' <remarks></remarks>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Definir uma nova conexao com o banco de dados
    ''' Atenção ao definir o BDados o objeto e seus filhos serâo alterados para essa propriedade
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <remarks></remarks>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "METODOS INTERNOS"

    ''' <summary>
    ''' Consultar um objeto e retorna para ele e suas filhas as propriedades modificadas
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()

        ' The user code is the lookup key; zero is refused before any query.
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroColetaDeSangria, não foi informado o código para pesquisa")
        End If

        Dim parametroColetaDeSangriaDAL As IParametroColetaDeSangriaDAL = FabricaDeDados.FabricarParametroColetaDeSangriaDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Try

            dr = parametroColetaDeSangriaDAL._consultar(BDados, 0, 0, 0, CdPessoaUsuaria)
            ' When no row is found, the properties keep their current values.
            If dr.Read Then
                If dr("Cd_Agencia") IsNot DBNull.Value Then
                    CdAgencia = dr("Cd_Agencia")
                Else
                    CdAgencia = 0
                End If

                If dr("Cd_Banco") IsNot DBNull.Value Then
                    CdBanco = dr("Cd_Banco")
                Else
                    CdBanco = 0
                End If

                If dr("Cd_Conta") IsNot DBNull.Value Then
                    CdConta = dr("Cd_Conta")
                Else
                    CdConta = 0
                End If

                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If

                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    ' A NULL sync flag loads as False.
                    IcSincronizado = Nothing
                End If

                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Setters may set the flag while loading; it is cleared so a fresh load counts as
            ' unchanged, even when no row was read.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on failure.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Método salvar que identifica a partir do estado do objeto se irá incluir ou alterar
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alteracao Then
                _alterar()
            Else
                ' With no explicit mode, whether a row exists for the user decides; the checksum
                ' check is skipped on this path.
                Dim dal As IParametroColetaDeSangriaDAL = FabricaDeDados.FabricarParametroColetaDeSangriaDAL()
                If dal._existe(BDados, CdPessoaUsuaria) Then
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
    ''' Salva um objeto com estado de inclusão
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IParametroColetaDeSangriaDAL = FabricaDeDados.FabricarParametroColetaDeSangriaDAL()

            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

        ' The user code is both the key and the returned identifier.
        Return CdPessoaUsuaria
    End Function

    ''' <summary>
    ''' Salva um objeto com estado de alteração
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _alterar()
        Try
            ' Validation runs first, so a stale checksum stops the update before the database
            ' comparison.
            _validar()
            Dim dal As IParametroColetaDeSangriaDAL = FabricaDeDados.FabricarParametroColetaDeSangriaDAL()
            ' An update is sent only when the stored row differs; either way the user code is
            ' returned.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            Else
                Return CdPessoaUsuaria
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return CdPessoaUsuaria
    End Function

    ''' <summary>
    ''' Exclui o objeto do banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _excluir()
        Try
            Dim dal As IParametroColetaDeSangriaDAL = FabricaDeDados.FabricarParametroColetaDeSangriaDAL()
            dal._excluir(BDados, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Verifica se as propriedades do objeto foram alteradas com relação ao banco de dados
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objClone As ParametroColetaDeSangriaBO
        ' The clone takes this object's values, then _consultar overwrites them from the database;
        ' without a row it keeps the copies and compares equal, so nothing is updated.
        objClone = _clonarObjeto()
        objClone._consultar() ' trazer as informações do banco de dados para conferencia

        Return Not _objetoEIgual(objClone)
    End Function

    ''' <summary>
    ''' Duplica o objeto e retorna uma nova instância
    ''' </summary>
    ''' <returns>novo objeto</returns>
    ''' <remarks></remarks>
    Friend Function _clonarObjeto() As ParametroColetaDeSangriaBO
        ' NoCheckSum, edit mode and sync flag are not copied.
        Dim parametroColetaDeSangriaBO As New ParametroColetaDeSangriaBO(BDados)

        With parametroColetaDeSangriaBO
            .CdAgencia = CdAgencia
            .CdBanco = CdBanco
            .CdConta = CdConta
            .CdPessoaUsuaria = CdPessoaUsuaria
            .IcSincronizado = IcSincronizado
        End With

        Return parametroColetaDeSangriaBO
    End Function

    ''' <summary>
    ''' Verifica se o objeto passado é Igual ao identificado que invocou o método
    ''' </summary>
    ''' <param name="ParametroColetaDeSangriaBO"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _objetoEIgual(ByVal ParametroColetaDeSangriaBO As ParametroColetaDeSangriaBO) As Boolean
        ' All five data fields are compared; the checksum is not.
        With ParametroColetaDeSangriaBO
            If .CdAgencia <> CdAgencia Then
                Return False
            End If

            If .CdBanco <> CdBanco Then
                Return False
            End If

            If .CdConta <> CdConta Then
                Return False
            End If

            If .CdPessoaUsuaria <> CdPessoaUsuaria Then
                Return False
            End If

            If .IcSincronizado <> IcSincronizado Then
                Return False
            End If
        End With

        Return True
    End Function

#End Region

End Class
