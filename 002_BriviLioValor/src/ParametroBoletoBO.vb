Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class ParametroBoletoBO

#Region "ATRIBUTOS PRIVADOS"

    Private _conexao As System.Data.Common.DbConnection
    Private _icFoiAtualizado As Boolean = False

    #End Region

#Region "Propriedades"

    Private _cdPessoaUsuaria As Int32
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Int32)
            ' Only a real change sets the updated flag; assigning the same value leaves
            ' FoiAtualizado as it was.
            If _cdPessoaUsuaria = value Then
                Exit Property
            End If
            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End Set
    End Property

    Private _cdTipoRecebimentoBaixaBoleto As Byte
    Public Property CdTipoRecebimentoBaixaBoleto() As Byte
        Get
            Return _cdTipoRecebimentoBaixaBoleto
        End Get
        Set(value As Byte)
            If _cdTipoRecebimentoBaixaBoleto = value Then
                Exit Property
            End If
            _cdTipoRecebimentoBaixaBoleto = value
            _icFoiAtualizado = True
        End Set
    End Property

    Private _noCheckSum As Int32
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            ' Unlike the data properties, the checksum, edit mode and sync flag never set the
            ' updated flag.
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
        ' Fields are written directly, so clearing does not set the updated flag; Nothing gives
        ' zero here. Edit mode and sync flag are kept.
        _cdPessoaUsuaria = Nothing
        _cdTipoRecebimentoBaixaBoleto = Nothing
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
            Throw New Exception("Erro na consulta da ParametroBoleto, não foi informado o código para pesquisa")
        End If

        Dim parametroBoletoDAL As IParametroBoletoDAL = FabricaDeDados.FabricarParametroBoletoDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Try

            dr = parametroBoletoDAL._consultar(BDados, CdPessoaUsuaria, 0)
            ' When no row is found, the properties keep their current values.
            If dr.Read Then
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If

                If dr("Cd_TipoRecebimentoBaixaBoleto") IsNot DBNull.Value Then
                    CdTipoRecebimentoBaixaBoleto = dr("Cd_TipoRecebimentoBaixaBoleto")
                Else
                    CdTipoRecebimentoBaixaBoleto = 0
                End If

                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Loading goes through the setters, which may set the flag; it is cleared here so a
            ' fresh load counts as unchanged, even when no row was read.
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
                ' With no explicit mode, whether a row exists for the user decides between update
                ' and insert; the checksum check does not run on this path because the mode is not
                ' Alteracao.
                Dim dal As IParametroBoletoDAL = FabricaDeDados.FabricarParametroBoletoDAL()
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
            Dim dal As IParametroBoletoDAL = FabricaDeDados.FabricarParametroBoletoDAL()

            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Salva um objeto com estado de alteração
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _alterar()
        Try
            ' Validation comes first, so a stale checksum stops the update before the database
            ' comparison.
            _validar()
            Dim dal As IParametroBoletoDAL = FabricaDeDados.FabricarParametroBoletoDAL()
            ' An update is sent only when the stored row differs from this object.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Exclui o objeto do banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _excluir()
        Try
            Dim dal As IParametroBoletoDAL = FabricaDeDados.FabricarParametroBoletoDAL()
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
        Dim objClone As ParametroBoletoBO
        ' The clone starts with this object's values and _consultar overwrites them from the
        ' database; if no row exists, the clone keeps the copied values and compares equal.
        objClone = _clonarObjeto()
        objClone._consultar() ' trazer as informações do banco de dados para conferencia

        Return Not _objetoEIgual(objClone)
    End Function

    ''' <summary>
    ''' Duplica o objeto e retorna uma nova instância
    ''' </summary>
    ''' <returns>novo objeto</returns>
    ''' <remarks></remarks>
    Friend Function _clonarObjeto() As ParametroBoletoBO
        ' NoCheckSum, edit mode and sync flag are not copied.
        Dim parametroBoletoBO As New ParametroBoletoBO(BDados)

        With parametroBoletoBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipoRecebimentoBaixaBoleto = CdTipoRecebimentoBaixaBoleto
        End With

        Return parametroBoletoBO
    End Function

    ''' <summary>
    ''' Verifica se o objeto passado é Igual ao identificado que invocou o método
    ''' </summary>
    ''' <param name="ParametroBoletoBO"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _objetoEIgual(ByVal ParametroBoletoBO As ParametroBoletoBO) As Boolean
        ' Only the user and settlement type are compared; the checksum is ignored.
        With ParametroBoletoBO
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then
                Return False
            End If

            If .CdTipoRecebimentoBaixaBoleto <> CdTipoRecebimentoBaixaBoleto Then
                Return False
            End If
        End With

        Return True
    End Function

#End Region

End Class
