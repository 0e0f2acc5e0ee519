''' <summary>
''' Classe de representação do objeto da tabela Ci_Tipocartao
''' </summary>
Public Class TipoCartaoBO

#Region " Atributos "
    ''' <summary>
    ''' Each setter below sets _icFoiAtualizado only when the new value differs from the current
    ''' one. NoCheckSum, NoEdicaoObjeto and IcSincronizando never set it.
    ''' </summary>
    Private _cdTipoCartao As Integer
    Private _icSincronizado As Boolean
    Private _nmTipoCartao As String
    Private _noPessoaImpressaNoCupom As Byte
    Private _qtPendenciasPermitidas As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Nothing on a Boolean is False, so a new instance starts as not updated.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer
#End Region

#Region " Construtor da classe "
    ''' <summary>
    ''' Construtor interno da classe que vamos utilizar para passar as informações do banco para baixo.
    ''' Internal = visível apenas pelo próprio Valor e não utilizável pelas integrações
    ''' </summary>
    ''' <param name="BDados">Instância de BancoDeDados que será usada para todos os acessos da classe e classes dependentes</param>
    ''' <remarks></remarks>
    Friend Sub New(ByRef BDados As BancoDeDados)
        MyBase.New()
        _BDados = BDados
    End Sub
#End Region

#Region " Propriedades "
    Public Property CdTipoCartao() As Integer
        Get
            Return _cdTipoCartao
        End Get
        Set(ByVal Value As Integer)
            If _cdTipoCartao <> Value Then
                _cdTipoCartao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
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

    Public Property NmTipoCartao() As String
        Get
            Return _nmTipoCartao
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so switching between
            ' them does not mark the object as updated.
            If _nmTipoCartao <> Value Then
                _nmTipoCartao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoPessoaImpressaNoCupom() As Byte
        Get
            Return _noPessoaImpressaNoCupom
        End Get
        Set(ByVal Value As Byte)
            If _noPessoaImpressaNoCupom <> Value Then
                _noPessoaImpressaNoCupom = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtPendenciasPermitidas() As Integer
        Get
            Return _qtPendenciasPermitidas
        End Get
        Set(ByVal Value As Integer)
            If _qtPendenciasPermitidas <> Value Then
                _qtPendenciasPermitidas = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds the checksum read by _consultar. _validar compares it with the stored value before an
    ''' update, so it must come from the load that preceded the edit.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            _noCheckSum = Value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Comum.Enumerador.TipoEdicao)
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
    ''' <summary>
    ''' Somente leitura, onde poderamos acessar o banco de dados atual
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region " Métodos "

    ''' <summary>
    ''' Define o valor padrão de cada atributo de TipoCartaoBO
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Limpar()
        ' Definir o valor Default de cada tributo de acordo com a regra de limpeza 
        ' adotada pelo desenvolvedor
        _cdTipoCartao = Nothing
        ' Only the data fields are reset; _icFoiAtualizado, NoEdicaoObjeto, IcSincronizando and
        ' BDados keep their values. Nothing on Integer and Boolean fields means 0 and False.
        _icSincronizado = Nothing
        _nmTipoCartao = String.Empty
        _noPessoaImpressaNoCupom = 0
        _qtPendenciasPermitidas = Nothing
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Informa se o objeto foi atualizado desde o último carregamento do banco de dados
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shadows Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Utilizado pelo Valor para trocar a instância de BDados relacionada a classe.
    ''' </summary>
    ''' <param name="BDados">Instância que será usada para todos os acessos da classe e classes dependentes</param>
    ''' <remarks></remarks>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Consulta um TipoCartaoBO existente e aramazena os valores em seus atributos.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()
        ' CdTipoCartao is an Integer, so this is a test for 0, and code 0 can never be looked up.
        If Me.CdTipoCartao = Nothing Then
            Throw New Exception("Erro na consulta da TipoCartao, não foi informado o código para pesquisa")
        End If

        Dim TipoCartaoDAL As ITipoCartaoDAL = FabricaDeDados.FabricarTipoCartaoDAL()

        Dim rs As Common.DbDataReader = Nothing
        Try
            rs = TipoCartaoDAL._consultar(Me.BDados, Me.CdTipoCartao, "")


            ' When no row matches, the fields keep their previous values, and the object is still
            ' marked as not updated below.
            If rs.Read() Then
                ' These assignments go through the setters, which set _icFoiAtualizado, so the
                ' reset after the read must stay after them.
                If rs("Cd_TipoCartao") IsNot DBNull.Value Then Me.CdTipoCartao = rs("Cd_TipoCartao") Else Me.CdTipoCartao = Nothing
                If rs("Ic_Sincronizado") IsNot DBNull.Value Then Me.IcSincronizado = rs("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                If rs("Nm_TipoCartao") IsNot DBNull.Value Then Me.NmTipoCartao = rs("Nm_TipoCartao") Else Me.NmTipoCartao = String.Empty
                If rs("No_PessoaImpressaNoCupom") IsNot DBNull.Value Then Me.NoPessoaImpressaNoCupom = rs("No_PessoaImpressaNoCupom") Else Me.NoPessoaImpressaNoCupom = Nothing
                If rs("Qt_PendenciasPermitidas") IsNot DBNull.Value Then Me.QtPendenciasPermitidas = rs("Qt_PendenciasPermitidas") Else Me.QtPendenciasPermitidas = Nothing
                If rs("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = rs("No_CheckSum") Else Me.NoCheckSum = 0
            End If

            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeded or threw.
            If rs IsNot Nothing Then
                rs.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Salva as modificações feitas no objeto TipoCartaoBO.
    ''' Quando o tipo de edição não é informado, consulta o banco para verificar se o objeto já existe e
    ''' dependendo do resultado dessa verificação faz um INSERT ou UPDATE.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try
            ' An explicit edit type decides the path. Any other value asks the data layer whether
            ' CdTipoCartao already exists.
            If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir) Then
                Me._incluir()
            ElseIf (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar) Then
                Me._alterar()
            Else
                With FabricaDeDados.FabricarTipoCartaoDAL()
                    ' An update reached here runs _validar with NoEdicaoObjeto not set to Alterar,
                    ' so no checksum comparison takes place.
                    If ._existe(Me.BDados, Me.CdTipoCartao) Then
                        Me._alterar()
                    Else
                        Me._incluir()
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Inclui no banco de dados um novo registro com os dados presentes nos atributos desta instância de TipoCartaoBO
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _incluir() As Integer
        Try
            With FabricaDeDados.FabricarTipoCartaoDAL()

                ' Validation runs before the insert, so a missing code leaves the table untouched.
                ' No checksum is checked on insert.
                _validar()

                ._incluir(Me.BDados, Me)


            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Altera no banco de dados um novo registro com os dados presentes nos atributos 
    ''' desta instância do TipoCartaoBO.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _alterar()
        Try

            ' Validation comes first, so an outdated or codeless record is refused before the
            ' stored row is read again.
            _validar()

            With FabricaDeDados.FabricarTipoCartaoDAL()

                ' The update is sent only when a compared field differs from the stored row, so
                ' saving an unchanged object writes nothing.
                If Me._registroFoiAlterado() Then

                    ._alterar(Me.BDados, Me)

                End If

            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Exclui em banco utilizando o identificador presente no atributo do objeto TipoCartaoBO
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _excluir()
        Try
            With FabricaDeDados.FabricarTipoCartaoDAL()
                ._excluir(Me.BDados, Me.CdTipoCartao)
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Verifica se o registro do objeto mudou antes de salvar
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone shares BDados and starts with this object's values, then _consultar overwrites
        ' them with the stored row found by CdTipoCartao. If no row matches, the clone keeps the
        ' copied values, compares equal, and no update is sent.
        Dim TipoCartao As TipoCartaoBO = _clonarObjeto()
        TipoCartao._consultar()
        Return Not Me._objetoEIgual(TipoCartao)
    End Function


    ''' <summary>
    ''' Clona os atributos do objeto atual e atribui sobre um novo objeto do tipo TipoCartaoBO
    ''' </summary>
    ''' <returns>Uma nova instância de TipoCartaoBO com os atributos clonados do objeto atual</returns>
    ''' <remarks></remarks>
    Friend Function _clonarObjeto() As TipoCartaoBO
        Dim novoObj As New TipoCartaoBO(Me.BDados)

        With novoObj

            .CdTipoCartao = CdTipoCartao
            .IcSincronizado = IcSincronizado
            .NmTipoCartao = NmTipoCartao
            .NoPessoaImpressaNoCupom = NoPessoaImpressaNoCupom
            .QtPendenciasPermitidas = QtPendenciasPermitidas

        End With

        Return novoObj
    End Function

    ''' <summary>
    ''' Analisa se as propriedades do objeto atual estão com os mesmos valores das propriedades do objeto informado
    ''' </summary>
    ''' <param name="TipoCartaoBO">A instância de TipoCartaoBO que será comparada com o objeto Atual</param>
    ''' <returns>True se todas as propriedades estiverem com valores análogos. False se qualquer propriedade TipoCartaoBO diferença</returns>
    ''' <remarks></remarks>
    Friend Function _objetoEIgual(ByVal TipoCartaoBO As TipoCartaoBO) As Boolean
        With TipoCartaoBO

            ' NoCheckSum and the edit flags are not compared, so a difference in them alone counts
            ' as equal.
            If .CdTipoCartao <> CdTipoCartao Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NmTipoCartao <> NmTipoCartao Then Return False
            If .NoPessoaImpressaNoCupom <> NoPessoaImpressaNoCupom Then Return False
            If .QtPendenciasPermitidas <> QtPendenciasPermitidas Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorTipoCartao(ByRef dal As ITipoCartaoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim oDal As ITipoCartaoDAL = FabricaDeDados.FabricarTipoCartaoDAL()
        Dim listaDeErros As New List(Of ExceptionValidacaoVO)()

        Dim existeErro As Boolean = False
        Dim valorExistente As Integer

        ' During synchronization all validation is skipped, including the required code and the
        ' checksum.
        If IcSincronizando Then Return

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            valorExistente = oDal._obterNoCheckSum(BDados, CdTipoCartao)

            ' Example: this instance loaded checksum 7 and the stored value now reads 8, so the
            ' edit is refused until the record is read again.
            If valorExistente <> Me.NoCheckSum Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdTipoCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        ' An Integer compared with Nothing means 0, so code 0 counts as missing.
        If CdTipoCartao = Nothing Then
            listaDeErros.Add(New ExceptionValidacaoVO("CdTipoCartao", "Obrigatório"))
            existeErro = True
        End If

        ' Errors are collected first so that one exception carries both the checksum and the
        ' required-code failures. A missing code shows as "0" in the message.
        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Cartão {0}", CdTipoCartao.ToString), Nothing, listaDeErros)
        End If

    End Sub

#End Region


End Class
