' Holds one CondicaoDeUsoCorrecaoCte row (a description and the stored IcSincronizado flag), keyed
' by CdCondecaoDeUsoCorrecaoCte together with CdPessoaUsuaria, and moves it through the
' ICondicaoDeUsoCorrecaoCteDAL that FabricaDeDados supplies. _consultar loads the row, _salvar
' sends it to _incluir or _alterar by NoEdicaoObjeto or by a key-existence check, and _excluir
' deletes by both keys. _validar refuses edits whose NoCheckSum no longer matches the stored one,
' unless IcSincronizando is set. _alterar writes only when a reloaded copy differs in key,
' description or IcSincronizado, and setters raise the flag reported by FoiAtualizado.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Runtime.Serialization
Imports DFe.Classes.Flags
Imports DFe.Utils
Imports BriviLio.Valor.Controlador
Imports Newtonsoft.Json


Public Class CondicaoDeUsoCorrecaoCteBO
    Private _conexao As System.Data.Common.DbConnection

    ''' <summary>
    ''' The constructor is Friend, so instances are created inside this assembly. Every DAL call
    ''' uses the BancoDeDados given here unless DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
        
    ''' <summary>
    ''' First part of the key; it is used with CdPessoaUsuaria in every DAL lookup, and 0 makes
    ''' _consultar throw.
    ''' </summary>
    <DataMember()> _
    Public Property CdCondecaoDeUsoCorrecaoCte() As Integer
        Get
            Return _cdCondecaoDeUsoCorrecaoCte
        End Get
        Set(ByVal valor As Integer)
            ' The flag is raised only on an actual change of value.
            If _cdCondecaoDeUsoCorrecaoCte <> valor Then
                _cdCondecaoDeUsoCorrecaoCte = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdCondecaoDeUsoCorrecaoCte As Integer
        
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
    Public Property DsCondicaoDeUsoCorrecaoCte() As String
        Get
            Return _dsCondicaoDeUsoCorrecaoCte
        End Get
        Set(ByVal valor As String)
            ' With VB string comparison, Nothing and "" count as equal, so replacing one with the
            ' other raises no flag.
            If _dsCondicaoDeUsoCorrecaoCte <> valor Then
                _dsCondicaoDeUsoCorrecaoCte = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _dsCondicaoDeUsoCorrecaoCte As String
        
    ''' <summary>
    ''' A stored column, unlike IcSincronizando. It is cloned and compared, so flipping it alone is
    ''' enough for _alterar to send an update.
    ''' </summary>
    <DataMember()> _
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal valor As Boolean)
            If _icSincronizado <> valor Then
                _icSincronizado = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _icSincronizado As Boolean
        
    <DataMember()> _
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal valor As Integer)
            ' The checksum setter never raises the flag. The value feeds only the stale-record
            ' test in _validar and is not cloned or compared.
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
    ''' Not a DataMember. _salvar and _validar both branch on this mode.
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
    ''' A runtime switch, not a stored column. When True, _validar returns without any check.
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
        ' Resets the row fields through their backing variables, so FoiAtualizado is untouched.
        ' The description becomes String.Empty, matching the DBNull mapping in _consultar.
        _cdCondecaoDeUsoCorrecaoCte = 0
        _cdPessoaUsuaria = 0
        _dsCondicaoDeUsoCorrecaoCte = String.Empty
        _icSincronizado = False
        _noCheckSum = 0
    End Sub

    '''<Summary>
    '''Retorna se o objeto foi atualizado
    '''</Summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Cleared only when _consultar finishes, and raised by any setter that changes a row field.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    
    '''<Summary>
    '''Define o banco de dados 
    '''</Summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
            
    '''<Summary>
    '''Consulta uma CondicaoDeUsoCorrecaoCte
    '''</Summary>
    Friend Sub _consultar()
        ' Both key parts must be non-zero; either being 0 throws before the DAL is reached.
        If Me.CdCondecaoDeUsoCorrecaoCte = 0 OrElse Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da CondicaoDeUsoCorrecaoCte, não foi informado o código para pesquisa")
        End If
        Dim dal As ICondicaoDeUsoCorrecaoCteDAL = FabricaDeDados.FabricarCondicaoDeUsoCorrecaoCteDAL
        Dim reader As System.Data.Common.DbDataReader = Nothing
        
        Try
            reader = dal._consultar(Me.BDados, Me.CdCondecaoDeUsoCorrecaoCte, Me.CdPessoaUsuaria)
            ' Only the first row is read. If there is none, the fields keep what they held,
            ' including the keys.
            If reader.Read Then
                If reader("Cd_CondecaoDeUsoCorrecaoCte") IsNot DBNull.Value Then
                    _cdCondecaoDeUsoCorrecaoCte = CInt(reader("Cd_CondecaoDeUsoCorrecaoCte"))
                Else
                    _cdCondecaoDeUsoCorrecaoCte = 0
                End If
                If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    _cdPessoaUsuaria = CInt(reader("Cd_PessoaUsuaria"))
                Else
                    _cdPessoaUsuaria = 0
                End If
                If reader("Ds_CondicaoDeUsoCorrecaoCte") IsNot DBNull.Value Then
                    _dsCondicaoDeUsoCorrecaoCte = CStr(reader("Ds_CondicaoDeUsoCorrecaoCte"))
                Else
                    _dsCondicaoDeUsoCorrecaoCte = String.Empty
                End If
                ' A DBNull flag reads as False, just as a DBNull description reads as String.Empty
                ' and a DBNull code as 0.
                If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                    _icSincronizado = CBool(reader("Ic_Sincronizado"))
                Else
                    _icSincronizado = False
                End If
                If reader("No_CheckSum") IsNot DBNull.Value Then
                    _noCheckSum = CInt(reader("No_CheckSum"))
                Else
                    _noCheckSum = 0
                End If
            End If
            ' Reached even when no row matched, so FoiAtualizado is False after every successful
            ' query.
            Me._icFoiAtualizado = False
        Catch E As Exception
            
            Throw E
        Finally
            ' The reader is closed whether mapping succeeds or throws. It is still Nothing if the
            ' DAL call failed.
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
            ' An explicit INCLUSAO or ALTERACAO mode is obeyed without checking whether the row
            ' exists.
            If Me.NoEdicaoObjeto = TipoEdicao.INCLUSAO Then
                _incluir()
                Return
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.ALTERACAO Then
                _alterar()
                Return
            End If

            Dim dal As ICondicaoDeUsoCorrecaoCteDAL = FabricaDeDados.FabricarCondicaoDeUsoCorrecaoCteDAL()

            ' Any other mode asks whether both key parts already exist. An update chosen this way
            ' runs _validar with a mode other than ALTERACAO, so no checksum comparison happens.
            If dal._existe(Me.BDados, Me.CdCondecaoDeUsoCorrecaoCte,Me.CdPessoaUsuaria) Then
                _alterar()
            Else
                _incluir()
            End If
        Catch E As Exception
            Throw E
        End Try
    End Sub
    
    '''<Summary>
    '''Inclui a CondicaoDeUsoCorrecaoCte
    '''</Summary>
    Friend Function _incluir() As Integer
        Try

            Dim dal As ICondicaoDeUsoCorrecaoCteDAL = FabricaDeDados.FabricarCondicaoDeUsoCorrecaoCteDAL()
            
            ' The key is passed to the DAL as set, with no identifier request, and validation here
            ' only honours the sync bypass.
            _validar()
            dal._incluir(Me.BDados, Me)
        Catch E As Exception
           Throw E
        End Try
    End Function

    '''<Summary>
    '''Altera a CondicaoDeUsoCorrecaoCte
    '''</Summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal As ICondicaoDeUsoCorrecaoCteDAL = FabricaDeDados.FabricarCondicaoDeUsoCorrecaoCteDAL()
            ' The checksum is validated before the comparison. Reloading a record and saving it
            ' unchanged passes both checks and calls no dal._alterar.
            If _registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch E As Exception
           Throw E
        End Try
    End Function

    '''<Summary>
    '''Exclui a CondicaoDeUsoCorrecaoCte
    '''</Summary>
    Friend Sub _excluir()
        Try
            Dim dal As ICondicaoDeUsoCorrecaoCteDAL = FabricaDeDados.FabricarCondicaoDeUsoCorrecaoCteDAL()
            dal._excluir(Me.BDados, Me.CdCondecaoDeUsoCorrecaoCte,Me.CdPessoaUsuaria)
        Catch E As Exception
            Throw E
        End Try
    End Sub
    
    '''<Summary>
    '''Verifica se o registro da CondicaoDeUsoCorrecaoCte seja diferente do registro no banco
    '''</Summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone provides the keys, and _consultar overwrites its fields with the stored row.
        ' When no row exists, the clone stays identical and the answer is False.
        Dim registroAtualBO As CondicaoDeUsoCorrecaoCteBO = _clonarObjeto()
        registroAtualBO._consultar()
        Return Not registroAtualBO._objetoEIgual(Me)
    End Function

    '''<Summary>
    '''Copia as propriedades deste objeto para um novo
    '''</Summary>
    Friend Function _clonarObjeto() As CondicaoDeUsoCorrecaoCteBO
        ' Copies the two keys, the description and IcSincronizado, which are exactly the fields
        ' that _objetoEIgual compares.
        Dim objetoClone As New CondicaoDeUsoCorrecaoCteBO(Me.BDados)
        With objetoClone
        
            .CdCondecaoDeUsoCorrecaoCte = Me.CdCondecaoDeUsoCorrecaoCte
            
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            
            .DsCondicaoDeUsoCorrecaoCte = Me.DsCondicaoDeUsoCorrecaoCte
            
            .IcSincronizado = Me.IcSincronizado
            
        End With
        Return objetoClone
    End Function

    '''<Summary>
    '''Verifica se o objeto informado é igual a este
    '''</Summary>
    Friend Function _objetoEIgual(ByVal CondicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO) As Boolean
        With CondicaoDeUsoCorrecaoCteBO
        
            If .CdCondecaoDeUsoCorrecaoCte <> Me.CdCondecaoDeUsoCorrecaoCte Then
                Return False
            End If
            
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            End If
            
            ' A stored DBNull description loads as "", which VB treats as equal to a local
            ' Nothing, so this case is no change.
            If .DsCondicaoDeUsoCorrecaoCte <> Me.DsCondicaoDeUsoCorrecaoCte Then
                Return False
            End If
            
            ' Example: the same description with IcSincronizado True locally and False in the
            ' database counts as a change and is written.
            If .IcSincronizado <> Me.IcSincronizado Then
                Return False
            End If
            
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorCondicaoDeUsoCorrecaoCte(ByRef dal As ICondicaoDeUsoCorrecaoCteDAL) As Integer
        ' Returns the DAL's identifier for this BDados.
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    
    '''<Summary>
    '''Valida os dados da CondicaoDeUsoCorrecaoCte
    '''</Summary>
    Private Sub _validar()
        Dim dal As ICondicaoDeUsoCorrecaoCteDAL = FabricaDeDados.FabricarCondicaoDeUsoCorrecaoCteDAL()
        Dim listaDeErros As New System.Collections.Generic.List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False
        Dim noCheckSumAtual As Integer
        ' While synchronizing, the checksum test is skipped entirely.
        If Me.IcSincronizando Then
            'Retorna sempre validados os dados de sincronização, pois estes são verificados no Provedor onde é definido os valores de controle.
            Return
        End If
        If Me.NoEdicaoObjeto = TipoEdicao.ALTERACAO Then
            ' The checksum currently stored for both key parts must equal the loaded one. For
            ' example, if the object holds 3 and the stored value is 4, the edit is refused.
            noCheckSumAtual = dal._obterNoCheckSum(Me.BDados, Me.CdCondecaoDeUsoCorrecaoCte, Me.CdPessoaUsuaria)
            If noCheckSumAtual <> Me.NoCheckSum Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdCondicaoDeUsoCorrecaoCte", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If
        ' The collected error is thrown as one ErroValidacaoException whose message includes
        ' CdCondecaoDeUsoCorrecaoCte.
        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdCondecaoDeUsoCorrecaoCte.ToString), Nothing, listaDeErros)
        End If
    End Sub
    
End Class
    
