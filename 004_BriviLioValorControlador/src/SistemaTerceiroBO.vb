Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Business object holding the name, DsChaveSistemaTerceiro and DsSenhaCripto of a connected
''' third-party system. The data field setters mark the object dirty. Persistence goes through the
''' DAL built by FabricaDeDados, using the BancoDeDados held here.
''' </summary>
Public Class SistemaTerceiroBO
    
    'Propriedades privadas
    Private _conexao As System.Data.Common.DbConnection
    
    Private _dsChaveSistemaTerceiro As String
    Private _dsSenhaCripto As String
    Private _idSistemaTerceiro As Integer
    Private _nmSistemaTerceiro As String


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
    ''' Propriedade que armazena e captura a propriedade DsChaveSistemaTerceiro
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DsChaveSistemaTerceiro As String
        Get
            Return _dsChaveSistemaTerceiro
        End Get
        Set(value As String)
            ' Marks the object dirty only on a real change. Nothing and an empty string compare
            ' equal in VB, so swapping one for the other is not a change.
            If _dsChaveSistemaTerceiro <> value Then
                _dsChaveSistemaTerceiro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Propriedade que armazena e captura a propriedade DsSenhaCripto
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DsSenhaCripto As String
        Get
            Return _dsSenhaCripto
        End Get
        Set(value As String)
            If _dsSenhaCripto <> value Then
                _dsSenhaCripto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Propriedade que armazena e captura a propriedade IdSistemaTerceiro
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IdSistemaTerceiro As Integer
        Get
            Return _idSistemaTerceiro
        End Get
        Set(value As Integer)
            If _idSistemaTerceiro <> value Then
                _idSistemaTerceiro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Propriedade que armazena e captura a propriedade NmSistemaTerceiro
    ''' </summary>
    ''' <remarks></remarks>
    Public Property NmSistemaTerceiro As String
        Get
            Return _nmSistemaTerceiro
        End Get
        Set(value As String)
            If _nmSistemaTerceiro <> value Then
                _nmSistemaTerceiro = value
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
        _dsChaveSistemaTerceiro = String.Empty
        _dsSenhaCripto = String.Empty
        _idSistemaTerceiro = 0
        _nmSistemaTerceiro = String.Empty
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
        If IdSistemaTerceiro = 0 Then
            Throw New Exception("Erro na consulta da SistemaTerceiro, não foi informado o código para pesquisa")
        End If

        Dim dal As ISistemaTerceiroDAL = FabricaDeDados.FabricarSistemaTerceiroDAL
        Dim resultadoDR As System.Data.Common.DbDataReader = Nothing
        Try
            resultadoDR = dal._consultar(BDados, "", IdSistemaTerceiro, "")

            ' When no row matches, the fields keep their current values and the dirty flag is
            ' still cleared below.
            If resultadoDR.Read Then
    
                If Not resultadoDR("DsChaveSistemaTerceiro") Is DBNull.Value Then
                    DsChaveSistemaTerceiro = CStr(resultadoDR("DsChaveSistemaTerceiro"))
                Else
                    DsChaveSistemaTerceiro = String.Empty
                End If
    
                If Not resultadoDR("DsSenhaCripto") Is DBNull.Value Then
                    DsSenhaCripto = CStr(resultadoDR("DsSenhaCripto"))
                Else
                    DsSenhaCripto = String.Empty
                End If
    
                If Not resultadoDR("IdSistemaTerceiro") Is DBNull.Value Then
                    IdSistemaTerceiro = CInt(resultadoDR("IdSistemaTerceiro"))
                Else
                    IdSistemaTerceiro = 0
                End If
    
                If Not resultadoDR("NmSistemaTerceiro") Is DBNull.Value Then
                    NmSistemaTerceiro = CStr(resultadoDR("NmSistemaTerceiro"))
                Else
                    NmSistemaTerceiro = String.Empty
                End If
    
                If Not resultadoDR("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = CInt(resultadoDR("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If
    
            End If

            ' Must stay after the assignments above, which mark the object dirty through the
            ' setters. This leaves a freshly loaded object reporting no change.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' resultadoDR is still Nothing when the DAL call threw, so only a reader that was
            ' returned gets closed.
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
                Dim dal As ISistemaTerceiroDAL = FabricaDeDados.FabricarSistemaTerceiroDAL
                If dal._existe(BDados, Me.IdSistemaTerceiro) Then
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
    ''' Método que salva o objeto SISTEMATERCEIRO novo na base,
    ''' já consultando e preenchendo o ID no objeto.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _incluir() As Integer
        Try
            'Preenche do ID do objeto e cria a DAL
            Dim dal As ISistemaTerceiroDAL = FabricaDeDados.FabricarSistemaTerceiroDAL
            ' A caller-supplied id is kept; only a zero id gets a new one from the DAL. The id is
            ' assigned before validation and stays on the object if the insert fails.
            If IdSistemaTerceiro = 0 Then
                IdSistemaTerceiro = _consultarIdentificadorSistemaTerceiro(dal)
            End If

            'Antes de salvar, valida o objeto
            Me._validar()

            'Executa a inclusão
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        ' Returns the id used for the insert, whether supplied by the caller or by the DAL.
        Return IdSistemaTerceiro
    End Function

    ''' <summary>
    ''' Método que altera o objeto SISTEMATERCEIRO na base.
    ''' Antes de executar valida e verifica se o objeto foi alterado.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _alterar()
        Try
            'Antes de salvar, valida o objeto
            Me._validar()
            
            'Executa a alteração
            Dim dal As ISistemaTerceiroDAL = FabricaDeDados.FabricarSistemaTerceiroDAL
            ' The update is sent only when the stored row differs on the compared fields;
            ' validation above runs either way.
            If Me._registroFoiAlterado Then
                dal._alterar(BDados, Me)
            Else
                ' In this branch the function returns Nothing rather than the id, so the return
                ' value alone does not identify the record.
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return IdSistemaTerceiro
    End Function

    ''' <summary>
    ''' Método que exclui o objeto SISTEMATERCEIRO da base.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _excluir()
        
        Try
            'Executa a exclusão
            Dim dal As ISistemaTerceiroDAL = FabricaDeDados.FabricarSistemaTerceiroDAL
            ' Deletes by key only, with no validation and no change check.
            dal._excluir(BDados, Me.IdSistemaTerceiro)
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
        ' Loads the stored row into a copy and compares it with this object, at the cost of an
        ' extra query on the same BancoDeDados. If no row is found, the copy keeps the copied
        ' values, compares equal, and no update is sent.
        Dim SistemaTerceiroAux As SistemaTerceiroBO = _clonarObjeto()
        SistemaTerceiroAux._consultar()
        Return Not _objetoEIgual(SistemaTerceiroAux)
    End Function

    ''' <summary>
    ''' Metodo que clona o objeto para a comparação
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _clonarObjeto() As SistemaTerceiroBO

        ' Only the four fields checked in _objetoEIgual are copied. IdSistemaTerceiro gives the
        ' copy's _consultar its key. NoCheckSum is neither copied nor compared.
        Dim SistemaTerceiroAux = New SistemaTerceiroBO(BDados)

        With SistemaTerceiroAux
            .DsChaveSistemaTerceiro = Me.DsChaveSistemaTerceiro
            .DsSenhaCripto = Me.DsSenhaCripto
            .IdSistemaTerceiro = Me.IdSistemaTerceiro
            .NmSistemaTerceiro = Me.NmSistemaTerceiro
        End With

        Return SistemaTerceiroAux

    End Function

        ''' <summary>
        ''' Metodo que compara o objeto consultado com o original
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
    Friend Function _objetoEIgual(SistemaTerceiroBO As SistemaTerceiroBO) As Boolean
    
        With SistemaTerceiroBO
            If .DsChaveSistemaTerceiro <> Me.DsChaveSistemaTerceiro Then Return False
            If .DsSenhaCripto <> Me.DsSenhaCripto Then Return False
            If .IdSistemaTerceiro <> Me.IdSistemaTerceiro Then Return False
            If .NmSistemaTerceiro <> Me.NmSistemaTerceiro Then Return False
    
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
    Private Function _consultarIdentificadorSistemaTerceiro(ByRef dal As ISistemaTerceiroDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Método que valida o objeto de negócio, para evitar que seja salvo informações incorretas
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _validar()
        Dim lstErro As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False


        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IdSistemaTerceiro.ToString), Nothing, lstErro)
        End If
    End Sub

#End Region
End Class
