' Holds one ConciliadoraCartao row, a code and a name keyed by CdConciliadoraCartao alone, and
' reads and writes it through the IConciliadoraCartaoDAL that FabricaDeDados supplies. _salvar
' goes to _incluir or _alterar according to NoEdicaoObjeto, or according to a key-existence check.
' _validar blocks an edit when the stored NoCheckSum no longer matches, and _alterar writes only
' if the code or name differs from the stored row. Changing setters raise the flag that
' FoiAtualizado reports, and _consultar clears it.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Runtime.Serialization
Imports DFe.Classes.Flags
Imports DFe.Utils
Imports BriviLio.Valor.Controlador
Imports Newtonsoft.Json


Public Class ConciliadoraCartaoBO
    Private _conexao As System.Data.Common.DbConnection

    ''' <summary>
    ''' The constructor is Friend, so instances are created inside this assembly. This BancoDeDados
    ''' is passed to every DAL call until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
        
    '''<Summary>
    '''Campo Cd_ConciliadoraCartao
    '''</Summary>
    <DataMember()> _
    Public Property CdConciliadoraCartao() As Integer
        Get
            Return _cdConciliadoraCartao
        End Get
        Set(ByVal valor As Integer)
            ' The flag is raised only when the value really changes.
            If _cdConciliadoraCartao <> valor Then
                _cdConciliadoraCartao = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdConciliadoraCartao As Integer
        
    '''<Summary>
    '''Campo Nm_ConciliadoraCartao
    '''</Summary>
    <DataMember()> _
    Public Property NmConciliadoraCartao() As String
        Get
            Return _nmConciliadoraCartao
        End Get
        Set(ByVal valor As String)
            ' VB string <> treats Nothing and an empty string as equal, so setting "" over a name
            ' that was never set raises no flag.
            If _nmConciliadoraCartao <> valor Then
                _nmConciliadoraCartao = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _nmConciliadoraCartao As String
        
    '''<Summary>
    '''Campo No_CheckSum
    '''</Summary>
    <DataMember()> _
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal valor As Integer)
            ' Setting the checksum never raises _icFoiAtualizado. It serves only the stale-record
            ' test in _validar.
            _noCheckSum = valor
        End Set
    End Property
    Private _noCheckSum As Integer
        
    '''<Summary>
    '''Configura o modo de edição do objeto
    '''</Summary>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    
    '''<Summary>
    '''Informa se o registro sera sincronizado
    '''</Summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property
    Private _icSincronizando As Boolean

    '''<Summary>
    '''Retorna o objeto da conexão
    '''</Summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    Private _BDados As BancoDeDados
    
    '''<Summary>
    '''Inicializa as propriedades
    '''</Summary>
    Public Sub Limpar()
        _cdConciliadoraCartao = 0
        ' The name is reset to String.Empty rather than Nothing, matching what _consultar loads
        ' for a DBNull column. The setters are bypassed, so FoiAtualizado does not change.
        _nmConciliadoraCartao = String.Empty
        _noCheckSum = 0
    End Sub

    '''<Summary>
    '''Retorna se o objeto foi atualizado
    '''</Summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    Private _icFoiAtualizado As Boolean = False
    
    '''<Summary>
    '''Define o banco de dados 
    '''</Summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
            
    '''<Summary>
    '''Consulta uma ConciliadoraCartao
    '''</Summary>
    Friend Sub _consultar()
        ' The code is the whole key, so a 0 fails before any database access.
        If Me.CdConciliadoraCartao = 0 Then
            Throw New Exception("Erro na consulta da ConciliadoraCartao, não foi informado o código para pesquisa")
        End If
        Dim dal As IConciliadoraCartaoDAL = FabricaDeDados.FabricarConciliadoraCartaoDAL
        Dim reader As System.Data.Common.DbDataReader = Nothing
        
        Try
            reader = dal._consultar(Me.BDados, Me.CdConciliadoraCartao)
            ' Only the first row is used. With no row, the fields keep their previous values.
            If reader.Read Then
                If reader("Cd_ConciliadoraCartao") IsNot DBNull.Value Then
                    _cdConciliadoraCartao = CInt(reader("Cd_ConciliadoraCartao"))
                Else
                    _cdConciliadoraCartao = 0
                End If
                If reader("Nm_ConciliadoraCartao") IsNot DBNull.Value Then
                    ' A DBNull name becomes String.Empty and a DBNull code or checksum becomes 0.
                    _nmConciliadoraCartao = CStr(reader("Nm_ConciliadoraCartao"))
                Else
                    _nmConciliadoraCartao = String.Empty
                End If
                If reader("No_CheckSum") IsNot DBNull.Value Then
                    _noCheckSum = CInt(reader("No_CheckSum"))
                Else
                    _noCheckSum = 0
                End If
            End If
            ' This runs even when no row was found, so FoiAtualizado is False after any successful
            ' query.
            Me._icFoiAtualizado = False
        Catch E As Exception
            
            Throw E
        Finally
            ' Closing the reader in Finally releases it whether the mapping succeeds or throws.
            If Not reader Is Nothing Then
                reader.Close()
            End If
        End Try
    End Sub
    
    '''<Summary>
    '''Salva o objeto, deve ser usado dentro de um bloco de transação para TransactionScope.
    '''</Summary>
    Friend Sub _salvar()
        Try

            ' INCLUSAO always inserts and ALTERACAO always updates, without first checking whether
            ' the row exists.
            If Me.NoEdicaoObjeto = TipoEdicao.INCLUSAO Then
                _incluir()
                Return
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.ALTERACAO Then
                _alterar()
                Return
            End If

            Dim dal As IConciliadoraCartaoDAL = FabricaDeDados.FabricarConciliadoraCartaoDAL()

            ' Other modes decide by whether the code already exists. Since the mode is not
            ' ALTERACAO here, _validar skips the checksum comparison on this update path.
            If dal._existe(Me.BDados, Me.CdConciliadoraCartao) Then
                _alterar()
            Else
                _incluir()
            End If
        Catch E As Exception
            Throw E
        End Try
    End Sub
    
    '''<Summary>
    '''Inclui a ConciliadoraCartao
    '''</Summary>
    Friend Function _incluir() As Integer
        Try

            Dim dal As IConciliadoraCartaoDAL = FabricaDeDados.FabricarConciliadoraCartaoDAL()
            
            ' No identifier is requested here; CdConciliadoraCartao goes to the DAL as it stands.
            ' The only check is the sync bypass, because the checksum test applies to ALTERACAO.
            _validar()
            dal._incluir(Me.BDados, Me)
        Catch E As Exception
           Throw E
        End Try
    End Function

    '''<Summary>
    '''Altera a ConciliadoraCartao
    '''</Summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal As IConciliadoraCartaoDAL = FabricaDeDados.FabricarConciliadoraCartaoDAL()
            ' The update is sent only when the stored code or name differs from this object. A
            ' change to NoCheckSum alone writes nothing.
            If _registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch E As Exception
           Throw E
        End Try
    End Function

    '''<Summary>
    '''Exclui a ConciliadoraCartao
    '''</Summary>
    Friend Sub _excluir()
        Try
            Dim dal As IConciliadoraCartaoDAL = FabricaDeDados.FabricarConciliadoraCartaoDAL()
            dal._excluir(Me.BDados, Me.CdConciliadoraCartao)
        Catch E As Exception
            Throw E
        End Try
    End Sub
    
    '''<Summary>
    '''Verifica se o registro da ConciliadoraCartao seja diferente do registro no banco
    '''</Summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key, and _consultar replaces its fields with the stored ones. If
        ' no row is found, the clone still equals this object and the result is False.
        Dim registroAtualBO As ConciliadoraCartaoBO = _clonarObjeto()
        registroAtualBO._consultar()
        Return Not registroAtualBO._objetoEIgual(Me)
    End Function

    '''<Summary>
    '''Copia as propriedades deste objeto para um novo
    '''</Summary>
    Friend Function _clonarObjeto() As ConciliadoraCartaoBO
        ' Only the code and name are copied, which are the two fields that _objetoEIgual checks.
        Dim objetoClone As New ConciliadoraCartaoBO(Me.BDados)
        With objetoClone
        
            .CdConciliadoraCartao = Me.CdConciliadoraCartao
            
            .NmConciliadoraCartao = Me.NmConciliadoraCartao
            
        End With
        Return objetoClone
    End Function

    '''<Summary>
    '''Verifica se o objeto informado é igual a este
    '''</Summary>
    Friend Function _objetoEIgual(ByVal ConciliadoraCartaoBO As ConciliadoraCartaoBO) As Boolean
        With ConciliadoraCartaoBO
        
            If .CdConciliadoraCartao <> Me.CdConciliadoraCartao Then
                Return False
            End If
            
            ' Because VB treats Nothing and "" as equal here, a local name of Nothing matches a
            ' stored DBNull (loaded as String.Empty), and no update follows.
            If .NmConciliadoraCartao <> Me.NmConciliadoraCartao Then
                Return False
            End If
            
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorConciliadoraCartao(ByRef dal As IConciliadoraCartaoDAL) As Integer
        ' Returns whatever identifier the DAL yields for this BDados.
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    
    '''<Summary>
    '''Valida os dados da ConciliadoraCartao
    '''</Summary>
    Private Sub _validar()
        Dim dal As IConciliadoraCartaoDAL = FabricaDeDados.FabricarConciliadoraCartaoDAL()
        Dim listaDeErros As New System.Collections.Generic.List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False
        Dim noCheckSumAtual As Integer
        ' Synchronizing records skip all validation.
        If Me.IcSincronizando Then
            'Retorna sempre validados os dados de sincronização, pois estes são verificados no Provedor onde é definido os valores de controle.
            Return
        End If
        If Me.NoEdicaoObjeto = TipoEdicao.ALTERACAO Then
            ' Optimistic check: if this object holds checksum 7 but the database now returns 8,
            ' the edit is refused with one error under CdConciliadoraCartao.
            noCheckSumAtual = dal._obterNoCheckSum(Me.BDados, Me.CdConciliadoraCartao)
            If noCheckSumAtual <> Me.NoCheckSum Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdConciliadoraCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If
        ' All collected errors travel in one ErroValidacaoException whose message contains the
        ' code.
        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdConciliadoraCartao.ToString), Nothing, listaDeErros)
        End If
    End Sub
    
End Class
    
