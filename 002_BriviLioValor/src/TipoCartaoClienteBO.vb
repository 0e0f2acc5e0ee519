''' <summary>
''' Classe de representação do objeto da tabela Ci_TipoCartaoCliente
''' </summary>
Public Class TipoCartaoClienteBO

#Region " Atributos "
    ''' <summary>
    ''' Each setter below sets _icFoiAtualizado only when the new value differs from the current
    ''' one. NoCheckSum, NoEdicaoObjeto and IcSincronizando never set it.
    ''' </summary>
    Private _cdCliente As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdTipoCartao As Integer
    Private _icSincronizado As Boolean
    Private _noEstabelecimento As Integer
    Private _noProcedimentoAutorizacao As Integer
    Private _nmCliente As String
    Private _nmEmpresaUsuaria As String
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
    Public Property CdCliente() As Integer
        Get
            Return _cdCliente
        End Get
        Set(ByVal Value As Integer)
            If _cdCliente <> Value Then
                _cdCliente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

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

    Public Property NoEstabelecimento() As Integer
        Get
            Return _noEstabelecimento
        End Get
        Set(ByVal Value As Integer)
            If _noEstabelecimento <> Value Then
                _noEstabelecimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoProcedimentoAutorizacao() As Integer
        Get
            Return _noProcedimentoAutorizacao
        End Get
        Set(ByVal Value As Integer)
            If _noProcedimentoAutorizacao <> Value Then
                _noProcedimentoAutorizacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCliente() As String
        Get
            Return _nmCliente
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, here and in
            ' NmEmpresaUsuaria, so switching between them does not mark the object as updated.
            If _nmCliente <> Value Then
                _nmCliente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEmpresaUsuaria() As String
        Get
            Return _nmEmpresaUsuaria
        End Get
        Set(ByVal Value As String)
            If _nmEmpresaUsuaria <> Value Then
                _nmEmpresaUsuaria = Value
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
    ''' Define o valor padrão de cada atributo de TipoCartaoClienteBO
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Limpar()
        ' Definir o valor Default de cada tributo de acordo com a regra de limpeza 
        ' adotada pelo desenvolvedor
        _cdCliente = Nothing
        ' Only the data fields are reset; _icFoiAtualizado, NoEdicaoObjeto, IcSincronizando and
        ' BDados keep their values. Nothing on Integer and Boolean fields means 0 and False.
        _cdPessoaUsuaria = Nothing
        _cdTipoCartao = Nothing
        _icSincronizado = Nothing
        _noEstabelecimento = Nothing
        _noProcedimentoAutorizacao = Nothing
        _nmCliente = String.Empty
        _nmEmpresaUsuaria = String.Empty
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
    ''' Consulta um TipoCartaoClienteBO existente e aramazena os valores em seus atributos.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()
        ' The lookup, the existence check, the checksum read and the delete all use CdTipoCartao
        ' as their only key, and CdCliente plays no part in finding the row. Since the Integer is
        ' compared with Nothing, code 0 is rejected here.
        If Me.CdTipoCartao = Nothing Then
            Throw New Exception("Erro na consulta da TipoCartaoCliente, não foi informado o código para pesquisa")
        End If

        Dim TipoCartaoClienteDAL As ITipoCartaoClienteDAL = FabricaDeDados.FabricarTipoCartaoClienteDAL()

        Dim rs As Common.DbDataReader = Nothing
        Try
            rs = TipoCartaoClienteDAL._consultar(Me.BDados, Me.CdTipoCartao)


            ' When no row matches, the fields keep their previous values, and the object is still
            ' marked as not updated below.
            If rs.Read() Then
                ' These assignments go through the setters, which set _icFoiAtualizado, so the
                ' reset after the read must stay after them.
                If rs("Cd_Cliente") IsNot DBNull.Value Then Me.CdCliente = rs("Cd_Cliente") Else Me.CdCliente = Nothing
                If rs("Cd_PessoaUsuaria") IsNot DBNull.Value Then Me.CdPessoaUsuaria = rs("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                If rs("Cd_TipoCartao") IsNot DBNull.Value Then Me.CdTipoCartao = rs("Cd_TipoCartao") Else Me.CdTipoCartao = Nothing
                If rs("Ic_Sincronizado") IsNot DBNull.Value Then Me.IcSincronizado = rs("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                If rs("No_Estabelecimento") IsNot DBNull.Value Then Me.NoEstabelecimento = rs("No_Estabelecimento") Else Me.NoEstabelecimento = Nothing
                If rs("No_ProcedimentoAutorizacao") IsNot DBNull.Value Then Me.NoProcedimentoAutorizacao = rs("No_ProcedimentoAutorizacao") Else Me.NoProcedimentoAutorizacao = Nothing
                If rs("Nm_Cliente") IsNot DBNull.Value Then Me.NmCliente = rs("Nm_Cliente") Else Me.NmCliente = String.Empty
                If rs("Nm_EmpresaUsuaria") IsNot DBNull.Value Then Me.NmEmpresaUsuaria = rs("Nm_EmpresaUsuaria") Else Me.NmEmpresaUsuaria = String.Empty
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
    ''' Salva as modificações feitas no objeto TipoCartaoClienteBO.
    ''' Quando o tipo de edição não é informado, consulta o banco para verificar se o objeto já existe e
    ''' dependendo do resultado dessa verificação faz um INSERT ou UPDATE.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try
            ' An explicit edit type decides the path. Any other value asks the data layer whether
            ' a row with this CdTipoCartao exists.
            If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir) Then
                Me._incluir()
            ElseIf (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar) Then
                Me._alterar()
            Else
                With FabricaDeDados.FabricarTipoCartaoClienteDAL()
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
    ''' Inclui no banco de dados um novo registro com os dados presentes nos atributos desta instância de TipoCartaoClienteBO
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _incluir() As Integer
        Try
            With FabricaDeDados.FabricarTipoCartaoClienteDAL()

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
    ''' desta instância do TipoCartaoClienteBO.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _alterar()
        Try

            ' Validation comes first, so an outdated or codeless record is refused before the
            ' stored row is read again.
            _validar()

            With FabricaDeDados.FabricarTipoCartaoClienteDAL()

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
    ''' Exclui em banco utilizando o identificador presente no atributo do objeto TipoCartaoClienteBO
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _excluir()
        Try
            With FabricaDeDados.FabricarTipoCartaoClienteDAL()
                ' The delete is keyed on CdTipoCartao alone and does not use CdCliente.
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
        Dim TipoCartaoCliente As TipoCartaoClienteBO = _clonarObjeto()
        TipoCartaoCliente._consultar()
        Return Not Me._objetoEIgual(TipoCartaoCliente)
    End Function


    ''' <summary>
    ''' Clona os atributos do objeto atual e atribui sobre um novo objeto do tipo TipoCartaoClienteBO
    ''' </summary>
    ''' <returns>Uma nova instância de TipoCartaoClienteBO com os atributos clonados do objeto atual</returns>
    ''' <remarks></remarks>
    Friend Function _clonarObjeto() As TipoCartaoClienteBO
        Dim novoObj As New TipoCartaoClienteBO(Me.BDados)

        With novoObj

            ' Six fields are copied here; the clone's other values come from _consultar.
            .CdCliente = CdCliente
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipoCartao = CdTipoCartao
            .IcSincronizado = IcSincronizado
            .NoEstabelecimento = NoEstabelecimento
            .NoProcedimentoAutorizacao = NoProcedimentoAutorizacao

        End With

        Return novoObj
    End Function

    ''' <summary>
    ''' Analisa se as propriedades do objeto atual estão com os mesmos valores das propriedades do objeto informado
    ''' </summary>
    ''' <param name="TipoCartaoClienteBO">A instância de TipoCartaoClienteBO que será comparada com o objeto Atual</param>
    ''' <returns>True se todas as propriedades estiverem com valores análogos. False se qualquer propriedade TipoCartaoClienteBO diferença</returns>
    ''' <remarks></remarks>
    Friend Function _objetoEIgual(ByVal TipoCartaoClienteBO As TipoCartaoClienteBO) As Boolean
        With TipoCartaoClienteBO

            ' Only these six fields are compared. NoCheckSum and the edit flags are not, so a
            ' difference in them alone counts as equal.
            If .CdCliente <> CdCliente Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .CdTipoCartao <> CdTipoCartao Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NoEstabelecimento <> NoEstabelecimento Then Return False
            If .NoProcedimentoAutorizacao <> NoProcedimentoAutorizacao Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorTipoCartaoCliente(ByRef dal As ITipoCartaoClienteDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim oDal As ITipoCartaoClienteDAL = FabricaDeDados.FabricarTipoCartaoClienteDAL()
        Dim listaDeErros As New List(Of ExceptionValidacaoVO)()

        Dim existeErro As Boolean = False
        Dim valorExistente As Integer

        ' During synchronization all validation is skipped, including the required code and the
        ' checksum.
        If IcSincronizando Then Return

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            valorExistente = oDal._obterNoCheckSum(BDados, CdTipoCartao)

            ' Example: this instance loaded checksum 7 and the stored value for the same
            ' CdTipoCartao now reads 8, so the edit is refused until the record is read again.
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
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Cartão Cliente {0}", CdTipoCartao.ToString), Nothing, listaDeErros)
        End If

    End Sub

#End Region


End Class
