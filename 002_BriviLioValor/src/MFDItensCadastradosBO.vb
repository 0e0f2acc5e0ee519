Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' Regras de Negocio da Tabela MFDItensCadastrados
''' </summary>
Public Class MFDItensCadastradosBO
    Private _conexao As DbConnection

    ''' <summary>
    ''' Row values. Setters of these five fields raise the change flag only when the value really
    ''' differs. The bookkeeping fields below never raise it.
    ''' </summary>
    Private _codigo As String
    Private _descricao As String
    Private _icSincronizado As Boolean
    Private _iDCodigoItem As Integer
    Private _unidMedida As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    Private _icFoiAtualizado As Boolean
    
    Friend Sub New(ByRef BDados As BancoDeDados)
         _BDados = BDados
    End Sub

    Public Property Codigo() as String
        Get
            Return _codigo
        End Get
        Set(value As String)
           ' VB string comparison treats Nothing and an empty string as equal, so swapping one for
           ' the other does not mark the object as changed.
           If _codigo <> value Then
                _codigo = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property Descricao() as String
        Get
            Return _descricao
        End Get
        Set(value As String)
           If _descricao <> value Then
                _descricao = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property IcSincronizado() as Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
           If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property IDCodigoItem() as Integer
        Get
            Return _iDCodigoItem
        End Get
        Set(value As Integer)
           If _iDCodigoItem <> value Then
                _iDCodigoItem = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property UnidMedida() as String
        Get
            Return _unidMedida
        End Get
        Set(value As String)
           If _unidMedida <> value Then
                _unidMedida = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    ''' <summary>
    ''' Not a row field. Setting it never marks the object as changed, and it takes no part in the
    ''' comparison with the stored copy.
    ''' </summary>
    Public Property NoCheckSum() as Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() as Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    
    ''' <summary>
    ''' While true, _validar skips every check, including the stale-copy check done when editing.
    ''' </summary>
    Public Property IcSincronizando() as Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    
    Public ReadOnly Property BDados() as BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    
    ''' <summary>
    ''' Limpa os dados da entidade e seta as propriedades com os valores padrões
    ''' </summary>
    Public Sub Limpar()
        ' Fields are written directly, so the change flag, the edit mode and the sync flag keep
        ' their current values.
        _codigo = String.Empty
        _descricao = String.Empty
        _icSincronizado = False
        _iDCodigoItem = 0
        _unidMedida = String.Empty
        _noCheckSum = 0
        
    End Sub

    ''' <summary>
    ''' Informa se houve alteração no objeto apos a consulta
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Metodo Utilizado para alterar o banco padrão de acesso as informações
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    
    ''' <summary>
    '''Consulta a tabela MFDItensCadastrados atraves da chave primaria rotina gerada automaticamente.
    ''' </summary>
    Friend Sub _consultar()
        ' Nothing compares equal to an empty string here, so an unset code is refused as well.
        If Codigo = String.Empty Then
            Throw New Exception("Erro na consulta da MFDItensCadastrados, não foi informado o código para pesquisa")
        End If
        Dim dal As IMFDItensCadastradosDAL = FabricaDeDados.FabricarMFDItensCadastradosDAL()
        Dim dr As DbDataReader = Nothing
        Try
            dr = dal._consultar(BDados, Codigo)
            ' When no row matches, every field keeps what it had, including the key.
            If dr.Read() Then
                If dr("Codigo") IsNot DBNull.Value Then
                    Codigo = dr("Codigo")
                Else
                    Codigo = String.Empty
                End If
                If dr("Descricao") IsNot DBNull.Value Then
                    Descricao = dr("Descricao")
                Else
                    Descricao = String.Empty
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If dr("IDCodigoItem") IsNot DBNull.Value Then
                    IDCodigoItem = dr("IDCodigoItem")
                Else
                    IDCodigoItem = 0
                End If
                If dr("UnidMedida") IsNot DBNull.Value Then
                    UnidMedida = dr("UnidMedida")
                Else
                    UnidMedida = String.Empty
                End If
                ' A null checksum reads as 0, so it matches an object that never read one.
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If
                
            End If
            ' The assignments above go through the setters and raise the change flag. Clearing it
            ' here makes FoiAtualizado report only edits made after this read. It is cleared even
            ' when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally 
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    '''Salva as alteracoes da tabela MFDItensCadastrados, o metodo verifica se o registro já existe e executa a função apropriada (alterar ou incluir).
    ''' </summary>
    ''' <remarks>Para que o auto incremento funcione corretamente, deve ser interpretado o retorno da função e atribuido o valor a chave primaria da entidade</remarks>
    Friend Sub _salvar()
        Try 
            ' Incluindo inserts without asking whether the key exists, and Editando updates
            ' without asking. Only other modes decide by looking the key up.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Editando Then 
                _alterar()
            Else
                Dim dal As IMFDItensCadastradosDAL = FabricaDeDados.FabricarMFDItensCadastradosDAL()
                If dal._existe(BDados, Codigo) Then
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
    '''Insere um novo registro na tabela MFDItensCadastrados na base de dados, todos os dados são validados e a rotina é executada transacionada, caso já exista alguma transação aberta a mesma é herdada e a finalização fica sob responsabilidade da mesma.
    ''' </summary>
    ''' <remarks>No caso de autoincremento é necessario interpretar o retorno da função e atribuir o valor a chave primaria da entidade</remarks>
    Friend Function _incluir() As Integer
        Try
             Dim dal As IMFDItensCadastradosDAL = FabricaDeDados.FabricarMFDItensCadastradosDAL()
             _validar()
             dal._incluir(BDados, Me)

        Catch ex as Exception
            Throw ex
        End Try 
    End Function

    ''' <summary>
    '''Altera um registro já existente na tabela MFDItensCadastrados na base de dados, todos os dados são validados e rotina é executada transacionada, caso já exista alguma transação aberta a mesma é herdada e a finalização fica sob responsabilidade da mesma. A alteração apenas ocorrerá caso tenha sofrido modificações.
    ''' </summary>
    Friend Function _alterar() As Object
        Try
            ' Validation runs first, so a stale checksum refuses the update before the stored row
            ' is read again.
            _validar()
            Dim dal As IMFDItensCadastradosDAL = FabricaDeDados.FabricarMFDItensCadastradosDAL()
            ' Writes only when the in-memory values differ from the stored ones. An unchanged
            ' object leaves the store untouched.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    '''Exclui um registro da tabela MFDItensCadastrados
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IMFDItensCadastradosDAL = FabricaDeDados.FabricarMFDItensCadastradosDAL()
            dal._excluir(BDados, Codigo)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        Dim MFDItensCadastradosBookLocal As MFDItensCadastradosBO
        ' The clone carries the key, then its read overwrites its fields with the stored values.
        ' The comparison is therefore this object against the stored row. If no row is found, the
        ' clone keeps the copied values and the result is False.
        MFDItensCadastradosBookLocal = _clonarObjeto()
        MFDItensCadastradosBookLocal._consultar()
        return Not _objetoEIgual(MFDItensCadastradosBookLocal)
    End Function

    Friend Function _clonarObjeto() As MFDItensCadastradosBO
        ' Built on the same BDados, so the re-read goes to the same store as this object.
        Dim mFDItensCadastradosBookLocal As MFDItensCadastradosBO =  New MFDItensCadastradosBO(BDados)
        
        With mFDItensCadastradosBookLocal
            ' The key must be copied before the clone's read, or that read throws on an empty
            ' code.
            .Codigo = Codigo
            .Descricao = Descricao
            .IcSincronizado = IcSincronizado
            .IDCodigoItem = IDCodigoItem
            .UnidMedida = UnidMedida
            
        End With
        Return mFDItensCadastradosBookLocal
    End Function

    Friend Function _objetoEIgual(MFDItensCadastradosBO As MFDItensCadastradosBO) As Boolean
        ' NoCheckSum and the bookkeeping fields are not compared. Only the five row fields decide.
        With MFDItensCadastradosBO
            If Not .Codigo = Codigo Then
                Return False
            ElseIf Not .Descricao = Descricao Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            ElseIf Not .IDCodigoItem = IDCodigoItem Then
                Return False
            ElseIf Not .UnidMedida = UnidMedida Then
                Return False
            Else
                Return True            
            End If
        End With
    End Function
    
    ''' <summary>
    '''Intenal: Consulta o proximo indetificador da tabela MFDItensCadastrados.
    ''' </summary>
    Private Function _consultarIdentificadorMFDItensCadastrados(ByRef dal as IMFDItensCadastradosDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function 

    ''' <summary>
    '''Valida se as informações são validas para gravaçao, utilize esta função caso criar uma nova função de gravação de informação na pasta Internal, caso contrario não é necessario se preocupar com validações por que as mesmas já é executada automaticamente em todas as operações da PublicInterface.
    ''' </summary>
    Private Sub _validar()
        Dim ddal As IMFDItensCadastradosDAL = FabricaDeDados.FabricarMFDItensCadastradosDAL()
        Dim listaMensagem As New List(Of ExceptionValidacaoVO)()
        Dim icErro as boolean = False   
         
        ' Sync writes skip validation entirely.
        If Me.IcSincronizando Then
            Exit Sub
        End If
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Editando Then
            ' Stale-copy check. If this object read checksum 5 and the store now holds 6, the edit
            ' is refused. Only the Editando mode is checked, so a save that reached _alterar by
            ' looking the key up is not.
            if ddal._obterNoCheckSum(BDados,Codigo) <> NoCheckSum Then
                listaMensagem.Add(new ExceptionValidacaoVO("CdMFDItensCadastrados", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If 
        End If 
        ' Errors are collected first and thrown together as one ErroValidacaoException carrying
        ' the message list.
        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}",Codigo.ToString()),nothing, listaMensagem)  
        End If
    End Sub

End Class
