Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Business object for one web service address of a client. The data field setters mark the object
''' dirty. Loading, saving and deleting go through the DAL built by FabricaDeDados, using the
''' BancoDeDados held here.
''' </summary>
Public Class ServicoWebBO
    
    'Propriedades privadas
    Private _conexao As System.Data.Common.DbConnection
    
    Private _dsUrlServicoWeb As String
    Private _idCliente As Integer
    Private _idServicoWeb As Integer
    Private _nmServicoWeb As String
    
    Private _nmCliente As String

    'Campos de controle
    Private _noCheckSum As Integer

    Private _noEdicaoObjeto As TipoEdicao

    Private _icSincronizando As Boolean

    'Conexão com o BD
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set by the data field setters and cleared only at the end of _consultar. Limpar leaves it as
    ''' it is.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#Region "Construtores"

    ''' <summary>
    ''' Construtor de objetos de negócio, implementado com o banco de dados setado a partir do local onde ela será criada
    ''' </summary>
    ''' <param name="BDados">Objeto de conexão com o banco de dados</param>
    ''' <remarks></remarks>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Get/Set/Is/Tem"

    ''' <summary>
    ''' Propriedade que armazena e captura a propriedade DsUrlServicoWeb
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DsUrlServicoWeb As String
        Get
            Return _dsUrlServicoWeb
        End Get
        Set(value As String)
            ' Marks the object dirty only on a real change. VB string comparison treats Nothing
            ' and an empty string as equal, so assigning String.Empty over Nothing does not count
            ' as a change.
            If _dsUrlServicoWeb <> value Then
                _dsUrlServicoWeb = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Propriedade que armazena e captura a propriedade IdCliente
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IdCliente As Integer
        Get
            Return _idCliente
        End Get
        Set(value As Integer)
            If _idCliente <> value Then
                _idCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Propriedade que armazena e captura a propriedade IdServicoWeb
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IdServicoWeb As Integer
        Get
            Return _idServicoWeb
        End Get
        Set(value As Integer)
            If _idServicoWeb <> value Then
                _idServicoWeb = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Propriedade que armazena e captura a propriedade NmServicoWeb
    ''' </summary>
    ''' <remarks></remarks>
    Public Property NmServicoWeb As String
        Get
            Return _nmServicoWeb
        End Get
        Set(value As String)
            If _nmServicoWeb <> value Then
                _nmServicoWeb = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Propriedade que armazena e captura a propriedade NmCliente
    ''' </summary>
    ''' <remarks></remarks>
    Public Property NmCliente As String
        Get
            Return _nmCliente
        End Get
        Set(value As String)
            If _nmCliente <> value Then
                _nmCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Propriedade que armazena e captura a propriedade NoCheckSum
    ''' </summary>
    ''' <remarks></remarks>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' This field, NoEdicaoObjeto and IcSincronizando are control fields and never mark the
            ' object dirty.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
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

    ''' <summary>
    ''' Método que limpa todas as propriedades do objeto
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Limpar()
        ' Writes the fields directly, so the dirty flag is not touched. NoEdicaoObjeto,
        ' IcSincronizando and the database reference are kept.
        _dsUrlServicoWeb = String.Empty
        _idCliente = 0
        _idServicoWeb = 0
        _nmServicoWeb = String.Empty
        _nmCliente = String.Empty
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Método que controla se o objeto foi alterado
    ''' </summary>
    ''' <returns>Se o objeto foi alterado</returns>
    ''' <remarks></remarks>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Método de definição do banco de dados da classe
    ''' </summary>
    ''' <param name="BDados">Objeto de conexão com o BD</param>
    ''' <remarks></remarks>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos de ação"

    ''' <summary>
    ''' Método que executa uma consulta simples a partir da PK
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()
        ' The key must be set before loading; zero means no key was given.
        If IdServicoWeb = 0 Then
            Throw New Exception("Erro na consulta da ServicoWeb, não foi informado o código para pesquisa")
        End If

        Dim dal As IServicoWebDAL = FabricaDeDados.FabricarServicoWebDAL
        Dim resultadoDR As System.Data.Common.DbDataReader = Nothing
        Try
            resultadoDR = dal._consultar(BDados, IdServicoWeb, 0)

            ' When no row matches, the fields keep their current values and the dirty flag is
            ' still cleared below.
            If resultadoDR.Read Then
    
                If Not resultadoDR("DsUrlServicoWeb") Is DBNull.Value Then
                    DsUrlServicoWeb = CStr(resultadoDR("DsUrlServicoWeb"))
                Else
                    DsUrlServicoWeb = String.Empty
                End If
    
                If Not resultadoDR("IdCliente") Is DBNull.Value Then
                    IdCliente = CInt(resultadoDR("IdCliente"))
                Else
                    IdCliente = 0
                End If
    
                If Not resultadoDR("IdServicoWeb") Is DBNull.Value Then
                    IdServicoWeb = CInt(resultadoDR("IdServicoWeb"))
                Else
                    IdServicoWeb = 0
                End If
    
                If Not resultadoDR("NmServicoWeb") Is DBNull.Value Then
                    NmServicoWeb = CStr(resultadoDR("NmServicoWeb"))
                Else
                    NmServicoWeb = String.Empty
                End If
    
                If Not resultadoDR("NmCliente") Is DBNull.Value Then
                    NmCliente = CStr(resultadoDR("NmCliente"))
                Else
                    NmCliente = String.Empty
                End If
    
                If Not resultadoDR("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = CInt(resultadoDR("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If
    
            End If

            ' Must stay after the assignments above. Loading through the setters marks the object
            ' dirty, and this resets it so a freshly loaded object reports no change. If reading
            ' throws, the flag keeps its earlier value.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' resultadoDR is still Nothing when the DAL call itself threw, so only a reader that
            ' was returned gets closed.
            If resultadoDR IsNot Nothing Then resultadoDR.Close()
            
        End Try
    End Sub

    ''' <summary>
    ''' Método que salva o objeto, decidindo o que fazer a partir do atributo NoEdicaoObjeto
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = TipoEdicao.INCLUSAO Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.ALTERACAO Then
                _alterar()
            Else
                ' Any mode other than INCLUSAO or ALTERACAO asks the database whether the key
                ' exists, then updates or inserts accordingly.
                Dim dal As IServicoWebDAL = FabricaDeDados.FabricarServicoWebDAL
                If dal._existe(BDados, Me.IdServicoWeb) Then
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
    ''' Método que salva o objeto SERVICOWEB novo na base,
    ''' já consultando e preenchendo o ID no objeto.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _incluir() As Integer
        Try
            'Preenche do ID do objeto e cria a DAL
            Dim dal As IServicoWebDAL = FabricaDeDados.FabricarServicoWebDAL
            ' The id always comes from the DAL, overwriting any id already set. It is assigned
            ' before _validar because validation rejects a zero id. If validation or the insert
            ' fails, the new id stays on the object.
            IdServicoWeb = _consultarIdentificadorServicoWeb(dal)

            'Antes de salvar, valida o objeto
            Me._validar()

            'Executa a inclusão
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        
    End Function

    ''' <summary>
    ''' Método que altera o objeto SERVICOWEB na base.
    ''' Antes de executar valida e verifica se o objeto foi alterado.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _alterar()
        Try
            'Antes de salvar, valida o objeto
            Me._validar()
            
            'Executa a alteração
            Dim dal As IServicoWebDAL = FabricaDeDados.FabricarServicoWebDAL
            ' Validation has already run, so an invalid object throws even when nothing would be
            ' written. The update is sent only when the stored row differs on the compared fields.
            If Me._registroFoiAlterado Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
        
    End Function

    ''' <summary>
    ''' Método que exclui o objeto SERVICOWEB da base.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _excluir()
        
        Try
            'Executa a exclusão
            Dim dal As IServicoWebDAL = FabricaDeDados.FabricarServicoWebDAL
            ' Deletes by key only, with no validation and no change check.
            dal._excluir(BDados, Me.IdServicoWeb)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Metodo que verifica se o registro foi alterado na transação
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _registroFoiAlterado() As Boolean
        ' Loads the stored row into a copy and compares it with this object. This costs an extra
        ' query on the same BancoDeDados. If no row is found, the copy keeps the values copied
        ' from this object, compares equal, and no update is sent.
        Dim ServicoWebAux As ServicoWebBO = _clonarObjeto()
        ServicoWebAux._consultar()
        Return Not _objetoEIgual(ServicoWebAux)
    End Function

    ''' <summary>
    ''' Metodo que clona o objeto para a comparação
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _clonarObjeto() As ServicoWebBO

        ' Only the four fields checked in _objetoEIgual are copied. IdServicoWeb gives the copy's
        ' _consultar its key. NmCliente and NoCheckSum are neither copied nor compared, so a
        ' change limited to them never triggers an update.
        Dim ServicoWebAux = New ServicoWebBO(BDados)

        With ServicoWebAux
            .DsUrlServicoWeb = Me.DsUrlServicoWeb
            .IdCliente = Me.IdCliente
            .IdServicoWeb = Me.IdServicoWeb
            .NmServicoWeb = Me.NmServicoWeb
        End With

        Return ServicoWebAux

    End Function

        ''' <summary>
        ''' Metodo que compara o objeto consultado com o original
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
    Friend Function _objetoEIgual(ServicoWebBO As ServicoWebBO) As Boolean
    
        With ServicoWebBO
            If .DsUrlServicoWeb <> Me.DsUrlServicoWeb Then Return False
            If .IdCliente <> Me.IdCliente Then Return False
            If .IdServicoWeb <> Me.IdServicoWeb Then Return False
            If .NmServicoWeb <> Me.NmServicoWeb Then Return False
    
        End With
        Return True
    End Function

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Método que consulta o primeiro indice disponível
    ''' </summary>
    ''' <param name="dal"></param>
    ''' <returns>Valor disponível</returns>
    ''' <remarks></remarks>
    Private Function _consultarIdentificadorServicoWeb(ByRef dal As IServicoWebDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Método que valida o objeto de negócio, para evitar que seja salvo informações incorretas
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _validar()
        ' All failures are collected before throwing, so a single ErroValidacaoException lists
        ' every missing field.
        Dim lstErro As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        If IdServicoWeb = 0 Then
            ' The id failure is reported under the key "IdBD".
            lstErro.Add(New ExceptionValidacaoVO("IdBD", "Obrigatório"))
            icErro = True
        End If
        ' Nothing is caught here as well, since VB compares Nothing equal to an empty string.
        If NmServicoWeb = String.Empty Then
            lstErro.Add(New ExceptionValidacaoVO("NmServicoWeb", "Obrigatório"))
            icErro = True
        End If
        If IdCliente = 0 Then
            lstErro.Add(New ExceptionValidacaoVO("IdCliente", "Obrigatório"))
            icErro = True
        End If
        If DsUrlServicoWeb = String.Empty Then
            lstErro.Add(New ExceptionValidacaoVO("DsUrlServicoWeb", "Obrigatório"))
            icErro = True
        End If

        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IdServicoWeb.ToString), Nothing, lstErro)
        End If
    End Sub

#End Region
End Class
