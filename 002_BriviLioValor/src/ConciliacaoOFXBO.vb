' Holds one ConciliacaoOFX row, keyed by CdConciliacaoOFX together with CdPessoaUsuaria, and moves
' it between memory and the database through the IConciliacaoOFXDAL that FabricaDeDados supplies.
' _consultar loads the fields from a reader. _salvar chooses _incluir or _alterar from
' NoEdicaoObjeto, or else from whether the key already exists, and _excluir deletes by key. Before
' writing, _validar compares NoCheckSum with the stored value when editing, and _alterar writes
' only if a freshly read copy differs from this object. Changing setters raise the flag that
' FoiAtualizado reports, and _consultar lowers it again.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Runtime.Serialization
Imports DFe.Classes.Flags
Imports DFe.Utils
Imports BriviLio.Valor.Controlador
Imports Newtonsoft.Json


Public Class ConciliacaoOFXBO
    Private _conexao As System.Data.Common.DbConnection

    ''' <summary>
    ''' The constructor is Friend, so instances are created inside this assembly. The BancoDeDados
    ''' given here is the one that every DAL call receives through BDados until DefinirBDados
    ''' replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
        
    ''' <summary>
    ''' First part of the key. _consultar, _existe, _excluir and the checksum lookup all use it
    ''' together with CdPessoaUsuaria. A value of 0 makes _consultar throw and makes _incluir ask
    ''' for a new identifier.
    ''' </summary>
    <DataMember()> _
    Public Property CdConciliacaoOFX() As Integer
        Get
            Return _cdConciliacaoOFX
        End Get
        Set(ByVal valor As Integer)
            ' The flag is raised only on a real change, so assigning 5 over 5 leaves FoiAtualizado
            ' as it was.
            If _cdConciliacaoOFX <> valor Then
                _cdConciliacaoOFX = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdConciliacaoOFX As Integer
        
    ''' <summary>
    ''' Second part of the key; it must be non-zero for _consultar to run.
    ''' </summary>
    <DataMember()> _
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal valor As Integer)
            If _cdPessoaUsuaria <> valor Then
                _cdPessoaUsuaria = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdPessoaUsuaria As Integer
        
    <DataMember()> _
    Public Property CdUsuario() As Integer
        Get
            Return _cdUsuario
        End Get
        Set(ByVal valor As Integer)
            If _cdUsuario <> valor Then
                _cdUsuario = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdUsuario As Integer
        
    ''' <summary>
    ''' This field is part of the _objetoEIgual comparison, so a change here alone makes _alterar
    ''' write. An unset date is Nothing, which is Date.MinValue.
    ''' </summary>
    <DataMember()> _
    Public Property DtAtualizacao() As Date
        Get
            Return _dtAtualizacao
        End Get
        Set(ByVal valor As Date)
            If _dtAtualizacao <> valor Then
                _dtAtualizacao = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _dtAtualizacao As Date
        
    ''' <summary>
    ''' Version stamp loaded by _consultar. Unlike the other row fields, its setter never raises
    ''' _icFoiAtualizado, and it is neither cloned nor compared, so it matters only to the
    ''' stale-record test in _validar.
    ''' </summary>
    <DataMember()> _
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal valor As Integer)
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
    ''' <summary>
    ''' This property is not marked DataMember, so it is not part of the data contract. _salvar and
    ''' _validar branch on it.
    ''' </summary>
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
    ''' <summary>
    ''' When True, _validar returns at once and skips the checksum test.
    ''' </summary>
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
        ' Writes the backing fields directly, bypassing the setters, so FoiAtualizado keeps its
        ' previous value. NoEdicaoObjeto, IcSincronizando and BDados are left unchanged.
        _cdConciliacaoOFX = 0
        _cdPessoaUsuaria = 0
        _cdUsuario = 0
        _dtAtualizacao = Nothing
        _noCheckSum = 0
    End Sub

    '''<Summary>
    '''Retorna se o objeto foi atualizado
    '''</Summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Raised by any changing setter, including the key assignment in _incluir, and cleared only at
    ''' the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    
    '''<Summary>
    '''Define o banco de dados 
    '''</Summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
            
    '''<Summary>
    '''Consulta uma ConciliacaoOFX
    '''</Summary>
    Friend Sub _consultar()
        ' Both key parts are required. A 0 in either, for example a CdPessoaUsuaria that was never
        ' set, fails before any database access.
        If Me.CdConciliacaoOFX = 0 OrElse Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ConciliacaoOFX, não foi informado o código para pesquisa")
        End If
        Dim dal As IConciliacaoOFXDAL = FabricaDeDados.FabricarConciliacaoOFXDAL
        Dim reader As System.Data.Common.DbDataReader = Nothing
        
        Try
            reader = dal._consultar(Me.BDados, Me.CdConciliacaoOFX, Me.CdPessoaUsuaria, 0)
            ' Only the first row is read. If none comes back, every field keeps its previous
            ' value, including the keys used for the query.
            If reader.Read Then
                ' Each column is checked for DBNull and mapped to its type default: 0 for codes
                ' and Nothing for the date.
                If reader("Cd_ConciliacaoOFX") IsNot DBNull.Value Then
                    _cdConciliacaoOFX = CInt(reader("Cd_ConciliacaoOFX"))
                Else
                    _cdConciliacaoOFX = 0
                End If
                If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    _cdPessoaUsuaria = CInt(reader("Cd_PessoaUsuaria"))
                Else
                    _cdPessoaUsuaria = 0
                End If
                If reader("Cd_Usuario") IsNot DBNull.Value Then
                    _cdUsuario = CInt(reader("Cd_Usuario"))
                Else
                    _cdUsuario = 0
                End If
                If reader("Dt_Atualizacao") IsNot DBNull.Value Then
                    _dtAtualizacao = CDate(reader("Dt_Atualizacao"))
                Else
                    _dtAtualizacao = Nothing
                End If
                If reader("No_CheckSum") IsNot DBNull.Value Then
                    _noCheckSum = CInt(reader("No_CheckSum"))
                Else
                    _noCheckSum = 0
                End If
            End If
            ' This runs whether or not a row was found, so after a query FoiAtualizado is False
            ' even when nothing was loaded.
            Me._icFoiAtualizado = False
        Catch E As Exception
            
            Throw E
        Finally
            ' The reader is closed in Finally, so it is released on success and on error alike. It
            ' stays Nothing if the DAL call itself throws.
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
            ' An explicit mode decides on its own: INCLUSAO always inserts and ALTERACAO always
            ' updates, without asking the database whether the row exists.
            If Me.NoEdicaoObjeto = TipoEdicao.INCLUSAO Then
                _incluir()
                Return
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.ALTERACAO Then
                _alterar()
                Return
            End If

            Dim dal As IConciliacaoOFXDAL = FabricaDeDados.FabricarConciliacaoOFXDAL()

            ' Any other mode falls back to an existence check on both key parts. In this path the
            ' mode is not ALTERACAO, so _validar does not compare NoCheckSum before an update.
            If dal._existe(Me.BDados, Me.CdConciliacaoOFX,Me.CdPessoaUsuaria) Then
                _alterar()
            Else
                _incluir()
            End If
        Catch E As Exception
            Throw E
        End Try
    End Sub
    
    '''<Summary>
    '''Inclui a ConciliacaoOFX
    '''</Summary>
    Friend Function _incluir() As Integer
        Try

            Dim dal As IConciliacaoOFXDAL = FabricaDeDados.FabricarConciliacaoOFXDAL()
            ' A key of 0 means no identifier is assigned yet. The DAL supplies one, it is set
            ' through the property (which raises _icFoiAtualizado), and it is returned to the
            ' caller.
            If Me.CdConciliacaoOFX = 0 Then
                Me.CdConciliacaoOFX = _consultarIdentificadorConciliacaoOFX(dal)
            End If
            ' Validation runs after the key is filled, so any error message built in _validar
            ' shows the real code.
            _validar()
            dal._incluir(Me.BDados, Me)
        Catch E As Exception
           Throw E
        End Try

        Return Me.CdConciliacaoOFX
    End Function

    '''<Summary>
    '''Altera a ConciliacaoOFX
    '''</Summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal As IConciliacaoOFXDAL = FabricaDeDados.FabricarConciliacaoOFXDAL()
            ' _validar runs first, so a stale checksum stops the save before the comparison query.
            ' For example, saving an object just loaded by _consultar and left unchanged never
            ' reaches dal._alterar.
            If _registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch E As Exception
           Throw E
        End Try
    End Function

    '''<Summary>
    '''Exclui a ConciliacaoOFX
    '''</Summary>
    Friend Sub _excluir()
        Try
            Dim dal As IConciliacaoOFXDAL = FabricaDeDados.FabricarConciliacaoOFXDAL()
            dal._excluir(Me.BDados, Me.CdConciliacaoOFX,Me.CdPessoaUsuaria)
        Catch E As Exception
            Throw E
        End Try
    End Sub
    
    '''<Summary>
    '''Verifica se o registro da ConciliacaoOFX seja diferente do registro no banco
    '''</Summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone supplies the keys, and _consultar then overwrites its fields with the stored
        ' values. If no row exists, the clone keeps the copied values, compares equal, and this
        ' returns False.
        Dim registroAtualBO As ConciliacaoOFXBO = _clonarObjeto()
        registroAtualBO._consultar()
        Return Not registroAtualBO._objetoEIgual(Me)
    End Function

    '''<Summary>
    '''Copia as propriedades deste objeto para um novo
    '''</Summary>
    Friend Function _clonarObjeto() As ConciliacaoOFXBO
        ' Only the four row fields are copied. NoCheckSum, NoEdicaoObjeto and IcSincronizando stay
        ' at their defaults in the clone, and _objetoEIgual ignores them.
        Dim objetoClone As New ConciliacaoOFXBO(Me.BDados)
        With objetoClone
        
            .CdConciliacaoOFX = Me.CdConciliacaoOFX
            
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            
            .CdUsuario = Me.CdUsuario
            
            .DtAtualizacao = Me.DtAtualizacao
            
        End With
        Return objetoClone
    End Function

    '''<Summary>
    '''Verifica se o objeto informado é igual a este
    '''</Summary>
    Friend Function _objetoEIgual(ByVal ConciliacaoOFXBO As ConciliacaoOFXBO) As Boolean
        With ConciliacaoOFXBO
        
            ' Returns False at the first differing field. NoCheckSum is not compared, so two
            ' objects that differ only in it count as equal.
            If .CdConciliacaoOFX <> Me.CdConciliacaoOFX Then
                Return False
            End If
            
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            End If
            
            If .CdUsuario <> Me.CdUsuario Then
                Return False
            End If
            
            ' Dates are compared to the tick, so a stored value that differs only in milliseconds
            ' counts as a change.
            If .DtAtualizacao <> Me.DtAtualizacao Then
                Return False
            End If
            
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorConciliacaoOFX(ByRef dal As IConciliacaoOFXDAL) As Integer
        ' Asks the DAL for a new identifier on the same BDados; _incluir calls this only when the
        ' key is 0.
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    
    '''<Summary>
    '''Valida os dados da ConciliacaoOFX
    '''</Summary>
    Private Sub _validar()
        Dim dal As IConciliacaoOFXDAL = FabricaDeDados.FabricarConciliacaoOFXDAL()
        Dim listaDeErros As New System.Collections.Generic.List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False
        Dim noCheckSumAtual As Integer
        ' Records being synchronized bypass every check, including the stale-record test below.
        If Me.IcSincronizando Then
            'Retorna sempre validados os dados de sincronização, pois estes são verificados no Provedor onde é definido os valores de controle.
            Return
        End If
        If Me.NoEdicaoObjeto = TipoEdicao.ALTERACAO Then
            ' The checksum now stored for this key is compared with the one this object was loaded
            ' with. For example, if the object was loaded with 12 and the stored value is now 13,
            ' the save is refused with one error under CdConciliacaoOFX.
            noCheckSumAtual = dal._obterNoCheckSum(Me.BDados, Me.CdConciliacaoOFX, Me.CdPessoaUsuaria)
            If noCheckSumAtual <> Me.NoCheckSum Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdConciliacaoOFX", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If
        ' Errors are collected in a list and thrown together in one ErroValidacaoException whose
        ' message carries the key, for example "Erro na validação da 42".
        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdConciliacaoOFX.ToString), Nothing, listaDeErros)
        End If
    End Sub
    
End Class
    
