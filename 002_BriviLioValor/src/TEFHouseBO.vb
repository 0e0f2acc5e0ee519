Imports System.Data.Common

''' <summary>
''' Payment network provider record, keyed by CdTefHouse alone.
''' </summary>
Public Class TEFHouseBO


#Region "Atributos"

    Private _conexao As DbConnection
    Private _dsTefHouse As String
    Private _idTefHouse As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    Private _icFoiAtualizado As Boolean = False
#End Region

#Region "Contrutor"

    Friend Sub New(ByRef BDados As BancoDeDados)
        '/* Definir o Banco de dados desta classe igual ao Banco de dados da classe fachada */
        Me._BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' The name is held in _dsTefHouse and loaded from the Nm_TefHouse column.
    ''' </summary>
    Public Property NmTefHouse As String
        Get
            Return _dsTefHouse
        End Get
        Set(ByVal value As String)
            If _dsTefHouse <> value Then
                _dsTefHouse = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property CdTefHouse As Integer
        Get
            Return _idTefHouse
        End Get
        Set(ByVal value As Integer)
            If _idTefHouse <> value Then
                _idTefHouse = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

#Region "Utilizado para verificar alterações do Registro com o Banco de Dados"
    ''' <summary>
    ''' Setting this never marks the object as changed. _validar compares it with the stored
    ''' checksum before an update.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property


#End Region

#Region "Objetos de uso interno no Framework"

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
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

    ''' <summary>
    ''' The object itself, so a "With New TEFHouseBO(...)" block can hand it on (TEFHouseBP).
    ''' </summary>
    Friend ReadOnly Property Self As TEFHouseBO
        Get
            Return Me
        End Get
    End Property

#End Region

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' NoEdicaoObjeto, IcSincronizando and the changed flag are left as they are.
    ''' </summary>
    Public Sub Limpar()
        Me._dsTefHouse = String.Empty
        Me._idTefHouse = 0
        Me._noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos friend"

    ''' <summary>
    ''' A zero CdTefHouse fails before any database access. If no row matches, the fields keep their
    ''' values, but the object is still marked unchanged.
    ''' </summary>
    Friend Sub _consultar()

        If Me.CdTefHouse = 0 Then
            '/* Erro, não foi informado o parametro necessário para a pesquisa */
            Throw New Exception("Erro na consulta da TEFHouse, não foi informado o código para pesquisa")
        End If

        Dim tefHouseDAL As ITEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL()
        Dim rd As DbDataReader = Nothing

        Try
            '/* Chamar o método consultar da Classe DAL */
            rd = tefHouseDAL._consultar(Me.BDados, "", Me.CdTefHouse)

            If (rd.Read()) Then
                '/* Atribuir os valores do DataReader para o objeto TEFHouseBO*/

                If rd.Item("Nm_TefHouse") IsNot DBNull.Value Then
                    Me.NmTefHouse = rd.Item("Nm_TefHouse")
                Else
                    Me.NmTefHouse = String.Empty
                End If

                If rd.Item("Cd_TefHouse") IsNot DBNull.Value Then
                    Me.CdTefHouse = rd.Item("Cd_TefHouse")
                Else
                    Me.CdTefHouse = 0
                End If

                If rd.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = rd.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' The property setters above mark the object as changed, so the flag is cleared to
            ' mean it matches the database.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            '/* Caso algum erro seja registrado relançar ele para a camada de Negocios */
            Throw ex

        Finally

            '/* Fechar a conexao de leitura */
            If rd IsNot Nothing Then
                rd.Close()
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Incluir always inserts and Alterar always updates. Any other mode checks whether CdTefHouse
    ''' exists and updates or inserts accordingly.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim dal As ITEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL()
                If dal._existe(Me.BDados, Me.CdTefHouse) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If

        Catch ex As Exception
            '/* Caso algum erro seja registrado relançar ele para a camada de Negocios */
            Throw ex

        End Try

    End Sub

    Friend Function _incluir() As Integer

        Try

            Dim dal As ITEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL()

            Me._validar()

            '/* Chamar o método de inclusão do DAL */
            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            '/* Caso algum erro seja registrado relançar ele para a camada de Negocios */
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Writes only when the stored record differs. For example, with stored name A and local name B
    ''' the comparison fails and the update runs. With CdTefHouse 0, the re-read in
    ''' _registroFoiAlterado throws.
    ''' </summary>
    Friend Function _alterar()

        Try

            Me._validar()

            Dim dal As ITEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL()

            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            '/* Caso algum erro seja registrado relançar ele para a camada de Negocios */
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Deletes by CdTefHouse without any validation or checksum check.
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim tefHouseDAL As ITEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL()
            '/* Chamar o metodo de exclusão */
            tefHouseDAL._excluir(Me.BDados, Me.CdTefHouse)

        Catch ex As Exception
            '/* Caso algum erro seja registrado relançar ele para a camada de Negocios */
            Throw ex

        End Try

    End Sub

#End Region

#Region "Métodos Privados"


    Friend Function _registroFoiAlterado() As Boolean
        '/* Variáel local que recebe um novo objeto do tipo TEFHouse para realizar uma nova consulta no banco */
        Dim tefHouseCmp As TEFHouseBO = Me._clonarObjeto()
        '/* Consultar o objeto no banco de dados */
        tefHouseCmp._consultar()
        '/* Retornar se os objetos são diferentes */
        Return Not Me._objetoEIgual(tefHouseCmp)

    End Function

    ''' <summary>
    ''' Copies name and code only, so NoCheckSum stays 0 in the copy.
    ''' </summary>
    Friend Function _clonarObjeto() As TEFHouseBO

        '/* Clonar o objeto atual */
        Dim tEFHouseCln As New TEFHouseBO(Me.BDados())
        With tEFHouseCln
            .NmTefHouse = Me.NmTefHouse
            .CdTefHouse = Me.CdTefHouse
        End With

        '/* Retornar o objeto clonado */
        Return tEFHouseCln

    End Function

    ''' <summary>
    ''' Compares name and code; NoCheckSum is not part of the comparison.
    ''' </summary>
    Friend Function _objetoEIgual(TEFHouseBO As TEFHouseBO) As Boolean

        With TEFHouseBO

            If Not .NmTefHouse = Me.NmTefHouse Then
                Return False

            ElseIf Not .CdTefHouse = Me.CdTefHouse Then
                Return False

            End If
        End With

        Return True

    End Function

    Private Function _consultarIdentificadorTEFHouse(ByRef dal As ITEFHouseDAL) As Integer

        Return dal._consultarIdentificador(Me.BDados)

    End Function

    ''' <summary>
    ''' There are no required-field checks here. The only rule is the stale-record check on Alterar,
    ''' and IcSincronizando skips even that.
    ''' </summary>
    Private Sub _validar()

        Dim tefHouseDAL As ITEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL()
        Dim erros As New List(Of ExceptionValidacaoVO)()
        Dim possuiErros As Boolean = False
        If Me.IcSincronizando = True Then
            Return
        End If

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then

            '/* Realizar a verificação se o registro está comprometido */
            Dim noCheckSumConsult As Integer = tefHouseDAL._obterNoCheckSum(Me.BDados, Me.CdTefHouse)

            ' A mismatch means the stored record changed after this object was loaded, and the
            ' error is reported against CdTefHouse.
            If Not noCheckSumConsult = Me.NoCheckSum Then
                '/* Inconsistência no Registro, Conteúdo do Banco de dados atualizado enquanto o usuário alterava * /
                erros.Add(New ExceptionValidacaoVO("CdTefHouse", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                possuiErros = True
            End If

        End If

        If possuiErros Then
            '/* Erro na validação do objeto enviado para a camada de negócios */
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdTefHouse.ToString()), Nothing, erros)
        End If

    End Sub

#End Region

End Class
