Imports System.Data.Common
''' <summary>
''' Objeto de negócio que representa a tabela UsuarioExterno
''' </summary>
Public Class UsuarioExternoBO

#Region "Atributos"
    Private _conexao As DbConnection

    Private _dsCPF As String

    Private _dsTelefone As String

    Private _idUsuarioExterno As Int32

    Private _noCheckSum As Int32

    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao

    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#End Region

#Region "Construtor"
    ''' <summary>
    ''' Cria nova instância de UsuarioExternoBO
    ''' </summary>
    ''' <param name="BDados">Transação que o objeto pertence</param>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' CPF do Usuário Externo
    ''' </summary>
    Public Property DsCPF() As String
        Get
            Return _dsCPF
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and String.Empty as equal, so changing between
            ' them does not set the change flag.
            If Not _dsCPF = value Then
                _dsCPF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Telefone do Usuário Externo
    ''' </summary>
    Public Property DsTelefone() As String
        Get
            Return _dsTelefone
        End Get
        Set(ByVal value As String)
            If Not _dsTelefone = value Then
                _dsTelefone = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Não inclua código para mapeamento do objeto neste arquivo. Alterações
    ''' nos métodos serão sobrescritas quando o código for regenerado.
    '''  Use o arquivo UsuarioExternoEN.vb em vez deste arquivo ou arquivo UsuarioExternoBO_Alteracao.vb.
    '''  Codifica identificador único do UsuarioExterno
    ''' </summary>
    Public Property IdUsuarioExterno() As Int32
        Get
            Return _idUsuarioExterno
        End Get
        Set(ByVal value As Int32)
            If Not _idUsuarioExterno = value Then
                _idUsuarioExterno = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Não inclua código para mapeamento do objeto neste arquivo. Alterações
    ''' nos métodos serão sobrescritas quando o código for regenerado.
    '''  Use o arquivo UsuarioExternoEN.vb em vez deste arquivo ou arquivo UsuarioExternoBO_Alteracao.vb.
    '''  Indica o numero de registros de UsuarioExterno
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            ' Unlike the value properties, NoCheckSum does not set the change flag.
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Não inclua código para mapeamento do objeto neste arquivo. Alterações
    ''' nos métodos serão sobrescritas quando o código for regenerado.
    '''  Use o arquivo UsuarioExternoEN.vb em vez deste arquivo ou arquivo UsuarioExternoBO_Alteracao.vb.
    '''  Indica o tipo de edição em que o objeto de dados se encontra
    ''' </summary>
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Não inclua código para mapeamento do objeto neste arquivo. Alterações
    ''' nos métodos serão sobrescritas quando o código for regenerado.
    '''  Use o arquivo UsuarioExternoEN.vb em vez deste arquivo ou arquivo UsuarioExternoBO_Alteracao.vb.
    '''  Indica que o objeto de dados está sendo criado em uma sincronização
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Não inclua código para mapeamento do objeto neste arquivo. Alterações
    ''' nos métodos serão sobrescritas quando o código for regenerado.
    '''  Use o arquivo UsuarioExternoEN.vb em vez deste arquivo ou arquivo UsuarioExternoBO_Alteracao.vb.
    '''  Transação que o objeto pertence
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Métodos"
    ''' <summary>
    ''' Não inclua código para mapeamento do objeto neste arquivo. Alterações
    ''' nos métodos serão sobrescritas quando o código for regenerado.
    '''  Use o arquivo UsuarioExternoEN.vb em vez deste arquivo ou arquivo UsuarioExternoBO_Alteracao.vb.
    '''  Libera todos os valores do objeto de dados
    ''' </summary>
    Public Sub Limpar()
        ' Limpar does not reset the change flag, NoEdicaoObjeto or IcSincronizando.
        _dsCPF = String.Empty
        _idUsuarioExterno = 0
        _dsTelefone = String.Empty
        _noCheckSum = 0
    End Sub


    ''' <summary>
    ''' Não inclua código para mapeamento do objeto neste arquivo. Alterações
    ''' nos métodos serão sobrescritas quando o código for regenerado.
    '''  Use o arquivo UsuarioExternoEN.vb em vez deste arquivo ou arquivo UsuarioExternoBO_Alteracao.vb.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Não inclua código para mapeamento do objeto neste arquivo. Alterações
    ''' nos métodos serão sobrescritas quando o código for regenerado.
    '''  Use o arquivo UsuarioExternoEN.vb em vez deste arquivo ou arquivo UsuarioExternoBO_Alteracao.vb.
    '''  Define a Transação que o objeto pertence
    ''' </summary>
    ''' <param name="BDados">Objeto de conexão de dados</param>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    '''  Carrega as informações de UsuarioExterno do banco de dados por uma chave primária
    ''' </summary>
    Friend Sub _consultar()
        ' The row is looked up by primary key only, so an ID of 0 is rejected before any query
        ' runs.
        If Me.IdUsuarioExterno = 0 Then
            Throw New Exception("Erro na consulta da UsuarioExterno, não foi informado o código para pesquisa")
        End If
        Dim Dal As IUsuarioExternoDAL = FabricaDeDados.FabricarUsuarioExternoDAL
        Dim resultado As DbDataReader = Nothing
        Try
            resultado = Dal._consultar(BDados, "", "", Me.IdUsuarioExterno)
            ' When no row matches, nothing is assigned and no error is raised.
            If resultado.Read Then
                ' Database nulls become String.Empty or 0, so later comparisons never see DBNull.
                If Not resultado.Item("DsCPF") Is DBNull.Value Then
                    DsCPF = resultado.Item("DsCPF")
                Else
                    DsCPF = String.Empty
                End If
                If Not resultado.Item("DsTelefone") Is DBNull.Value Then
                    DsTelefone = resultado.Item("DsTelefone")
                Else
                    DsTelefone = String.Empty
                End If
                If Not resultado.Item("IdUsuarioExterno") Is DBNull.Value Then
                    IdUsuarioExterno = resultado.Item("IdUsuarioExterno")
                Else
                    IdUsuarioExterno = 0
                End If
                If Not resultado.Item("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = resultado.Item("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If
            ' The property setters set the change flag while fields are loaded, so it is cleared
            ' here. It is also cleared when no row was read, and then the fields keep their
            ' previous values.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure, keeping the shared connection free
            ' for later commands.
            If resultado IsNot Nothing Then
                resultado.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    '''  Salva as informações do Objeto de dados de UsuarioExterno no banco de dados
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' For any other edit state, row existence decides between update and insert.
                Dim Dal As IUsuarioExternoDAL = FabricaDeDados.FabricarUsuarioExternoDAL
                If Dal._existe(BDados, Me.IdUsuarioExterno) Then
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
    '''  Cria as informações do Objeto de dados de UsuarioExterno ao banco de dados
    '''  Retorna ID de UsuarioExterno
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim Dal As IUsuarioExternoDAL = FabricaDeDados.FabricarUsuarioExternoDAL
            ' An ID of 0 means none is assigned yet. The identifier is fetched before _validar so
            ' the required-ID rule can pass.
            If Me.IdUsuarioExterno = 0 Then
                'chamar metodo que obtém ultimo identificador
                Me.IdUsuarioExterno = _consultarIdentificadorUsuarioExterno(Dal)
            End If
            _validar()
            Dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.IdUsuarioExterno
    End Function

    ''' <summary>
    '''  Altera as informações do Objeto de dados de UsuarioExterno no banco de dados
    '''  Retorna uma ID de UsuarioExterno
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Validation runs before the difference check, so a stale NoCheckSum fails even when
            ' no value changed.
            _validar()
            Dim Dal As IUsuarioExternoDAL = FabricaDeDados.FabricarUsuarioExternoDAL
            ' An update is issued only when the in-memory values differ from the stored row.
            ' Otherwise Exit Function leaves the untyped return value as Nothing, not the ID.
            If _registroFoiAlterado() Then
                Dal._alterar(BDados, Me)
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.IdUsuarioExterno
    End Function

    ''' <summary>
    '''  Exclui as informações do Objeto de dados de UsuarioExterno no banco de dados
    ''' </summary>    
    Friend Sub _excluir()
        Try
            Dim Dal As IUsuarioExternoDAL = FabricaDeDados.FabricarUsuarioExternoDAL
            ' The delete uses only the ID. No NoCheckSum or difference check is applied.
            Dal._excluir(BDados, Me.IdUsuarioExterno)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone copies only DsCPF, IdUsuarioExterno and DsTelefone, and _consultar then overwrites
    ''' them with the stored row. The result is True only when one of these three in-memory values
    ''' differs from the database. If no row exists, the clone keeps the copied values and this
    ''' returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim UsuarioA As UsuarioExternoBO = _clonarObjeto()
        UsuarioA._consultar()
        Return Not _objetoEIgual(UsuarioA)
    End Function

    ''' <summary>
    '''  Retorna um objeto clone do objeto de dados UsuarioExterno
    ''' </summary>
    '''  Objeto clonado
    Friend Function _clonarObjeto() As UsuarioExternoBO
        ' The clone shares the same BancoDeDados, so its lookup runs within the same transaction.
        Dim UsuarioA As New UsuarioExternoBO(BDados)
        With UsuarioA
            .DsCPF = DsCPF
            .IdUsuarioExterno = IdUsuarioExterno
            .DsTelefone = DsTelefone
        End With
        Return UsuarioA
    End Function

    ''' <summary>
    ''' Se o objeto de dados do usuário for igual ao objeto corrente retorna verdadeiro.
    ''' </summary>
    ''' <param name="UsuarioExternoBO">Objeto UsuarioExternoBO a ser comparado</param>
    Friend Function _objetoEIgual(ByVal UsuarioExternoBO As UsuarioExternoBO) As Boolean
        With UsuarioExternoBO
            If Not .DsCPF = DsCPF Then Return False
            ' NoCheckSum is left out of this comparison, so it does not count as a data
            ' difference.
            If Not .IdUsuarioExterno = IdUsuarioExterno Then Return False
            If Not .DsTelefone = DsTelefone Then Return False
        End With
        Return True
    End Function
    ''' <summary>
    ''' Não inclua código para mapeamento do objeto neste arquivo. Alterações
    ''' nos métodos serão sobrescritas quando o código for regenerado.
    '''  Use o arquivo UsuarioExternoEN.vb em vez deste arquivo ou arquivo UsuarioExternoBO_Alteracao.vb.
    '''  Retorna último identificador de UsuarioExterno
    ''' </summary>
    ''' <param name="dal">Objeto de acesso a dados DAL de UsuarioExterno</param>
    Private Function _consultarIdentificadorUsuarioExterno(ByRef dal As IUsuarioExternoDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function
    ''' <summary>
    ''' Não inclua código para mapeamento do objeto neste arquivo. Alterações
    ''' nos métodos serão sobrescritas quando o código for regenerado.
    '''  Use o arquivo UsuarioExternoEN.vb em vez deste arquivo ou arquivo UsuarioExternoBO_Alteracao.vb.
    ''' </summary>
    Private Sub _validar()
        Dim Dal As IUsuarioExternoDAL = FabricaDeDados.FabricarUsuarioExternoDAL
        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False
        ' Errors are collected in a list and thrown together, so callers receive every failed rule
        ' at once.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' The stale-record check runs only when NoEdicaoObjeto is Alterar. The fallback path
            ' in _salvar reaches _alterar without it, because that path covers states other than
            ' Incluir and Alterar.
            If Dal._obterNoCheckSum(BDados, IdUsuarioExterno) <> NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("IdUsuarioExterno", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If
        If Me.IdUsuarioExterno = 0 Then
            erros.Add(New ExceptionValidacaoVO("IdUsuarioExterno", "Obrigatório"))
            icErro = True
        End If
        ' String.Empty and Nothing both fail here, because VB string equality treats them as
        ' equal.
        If Me.DsCPF = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("DsCPF", "Obrigatório"))
            icErro = True
        End If
        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IdUsuarioExterno.ToString()), Nothing, erros)
        End If
    End Sub
#End Region

End Class
