' Business object for a single row of the MFDItensPorCupom table, keyed by Ordem and contCOOCupom,
' that loads, saves and deletes that row through an IMFDItensPorCupomDAL obtained from
' FabricaDeDados on each call. _consultar fills the properties from a data reader and clears the
' change flag. _salvar picks insert or update from NoEdicaoObjeto, asking the DAL whether the row
' exists when the mode is neither. Updates first pass _validar, which compares a stored checksum,
' and are only sent when a fresh database copy differs from this object. All database access goes
' through the BancoDeDados held in _BDados, which the constructor or DefinirBDados sets.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' Regras de Negocio da Tabela MFDItensPorCupom
''' </summary>
Public Class MFDItensPorCupomBO
    Private _conexao As DbConnection

    ''' <summary>
    ''' Data fields mirror table columns one to one; each has a property whose setter raises
    ''' _icFoiAtualizado only when the new value differs from the current one.
    ''' </summary>
    Private _acresDescPosterior As Byte
    Private _cancelado As Boolean
    Private _codigoItem As Integer
    Private _contCOOCupom As Integer
    Private _horaInicioCupom As DateTime
    Private _icSincronizado As Boolean
    Private _ordem As Integer
    Private _quantidade As Decimal
    Private _situacaoTributaria As Integer
    Private _valorAcrescimo As Decimal
    Private _valorDesconto As Decimal
    Private _valorPosterior As Decimal
    Private _valorTotal As Decimal
    Private _valorUnitario As Decimal
    ''' <summary>
    ''' Checksum read from No_CheckSum in _consultar; _validar compares it with the database value
    ''' to reject edits made on a stale copy.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode that drives _salvar's choice between _incluir and _alterar, and whether _validar
    ''' checks the checksum.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and skips the checksum check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set by the data property setters and reset to False at the end of _consultar, so it reports
    ''' changes made after the last load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    
    Friend Sub New(ByRef BDados As BancoDeDados)
         _BDados = BDados
    End Sub

    Public Property AcresDescPosterior() as Byte
        Get
            Return _acresDescPosterior
        End Get
        Set(value As Byte)
           ' The comparison guards the flag: assigning the same value, for example 0 over 0,
           ' leaves _icFoiAtualizado untouched.
           If _acresDescPosterior <> value Then
                _acresDescPosterior = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property Cancelado() as Boolean
        Get
            Return _cancelado
        End Get
        Set(value As Boolean)
           If _cancelado <> value Then
                _cancelado = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property CodigoItem() as Integer
        Get
            Return _codigoItem
        End Get
        Set(value As Integer)
           If _codigoItem <> value Then
                _codigoItem = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property contCOOCupom() as Integer
        Get
            Return _contCOOCupom
        End Get
        Set(value As Integer)
           If _contCOOCupom <> value Then
                _contCOOCupom = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property HoraInicioCupom() as DateTime
        Get
            Return _horaInicioCupom
        End Get
        Set(value As DateTime)
           If _horaInicioCupom <> value Then
                _horaInicioCupom = value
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
    
    Public Property Ordem() as Integer
        Get
            Return _ordem
        End Get
        Set(value As Integer)
           If _ordem <> value Then
                _ordem = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property Quantidade() as Decimal
        Get
            Return _quantidade
        End Get
        Set(value As Decimal)
           If _quantidade <> value Then
                _quantidade = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property SituacaoTributaria() as Integer
        Get
            Return _situacaoTributaria
        End Get
        Set(value As Integer)
           If _situacaoTributaria <> value Then
                _situacaoTributaria = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property ValorAcrescimo() as Decimal
        Get
            Return _valorAcrescimo
        End Get
        Set(value As Decimal)
           If _valorAcrescimo <> value Then
                _valorAcrescimo = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property ValorDesconto() as Decimal
        Get
            Return _valorDesconto
        End Get
        Set(value As Decimal)
           If _valorDesconto <> value Then
                _valorDesconto = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property ValorPosterior() as Decimal
        Get
            Return _valorPosterior
        End Get
        Set(value As Decimal)
           If _valorPosterior <> value Then
                _valorPosterior = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property ValorTotal() as Decimal
        Get
            Return _valorTotal
        End Get
        Set(value As Decimal)
           If _valorTotal <> value Then
                _valorTotal = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property ValorUnitario() as Decimal
        Get
            Return _valorUnitario
        End Get
        Set(value As Decimal)
           If _valorUnitario <> value Then
                _valorUnitario = value
                _icFoiAtualizado = True    
            End If 
        End Set
    End Property
    
    Public Property NoCheckSum() as Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' NoCheckSum, NoEdicaoObjeto and IcSincronizando setters do not touch
            ' _icFoiAtualizado, so changing them never counts as an edit.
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
        ' Defaults match those _consultar assigns for NULL columns, such as DateTime.MinValue for
        ' HoraInicioCupom. Edit mode, the sync flag, BDados and _icFoiAtualizado are left as they
        ' were.
        _acresDescPosterior = 0
        _cancelado = False
        _codigoItem = 0
        _contCOOCupom = 0
        _horaInicioCupom = DateTime.MinValue
        _icSincronizado = False
        _ordem = 0
        _quantidade = Decimal.zero
        _situacaoTributaria = 0
        _valorAcrescimo = Decimal.zero
        _valorDesconto = Decimal.zero
        _valorPosterior = Decimal.zero
        _valorTotal = Decimal.zero
        _valorUnitario = Decimal.zero
        _noCheckSum = 0
        
    End Sub

    ''' <summary>
    ''' Informa se houve alteração no objeto apos a consulta
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        ' Because _consultar's own property assignments raise the flag before it is reset, this
        ' reflects only assignments made by callers after the last load.
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Metodo Utilizado para alterar o banco padrão de acesso as informações
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    
    ''' <summary>
    '''Consulta a tabela MFDItensPorCupom atraves da chave primaria rotina gerada automaticamente.
    ''' </summary>
    Friend Sub _consultar()
        ' Both key parts must be non-zero before any query runs; either one at 0 stops here with
        ' an exception.
        If Ordem = 0 OrElse contCOOCupom = 0 Then
            Throw New Exception("Erro na consulta da MFDItensPorCupom, não foi informado o código para pesquisa")
        End If
        Dim dal As IMFDItensPorCupomDAL = FabricaDeDados.FabricarMFDItensPorCupomDAL()
        Dim dr As DbDataReader = Nothing
        Try
            ' The DAL receives 0 as its second argument, then contCOOCupom, then Ordem; for Ordem
            ' 3 and contCOOCupom 120 the call is (BDados, 0, 120, 3).
            dr = dal._consultar(BDados, 0, contCOOCupom, Ordem)
            ' Only the first row is read. If none comes back, every property keeps its current
            ' value, but the change flag is still cleared below.
            If dr.Read() Then
                ' Each column is checked for DBNull and falls back to the type's default (0,
                ' False, Decimal.Zero or DateTime.MinValue). Values go through the property
                ' setters, so they use the same change tracking as caller assignments.
                If dr("AcresDescPosterior") IsNot DBNull.Value Then
                    AcresDescPosterior = dr("AcresDescPosterior")
                Else
                    AcresDescPosterior = 0
                End If
                If dr("Cancelado") IsNot DBNull.Value Then
                    Cancelado = dr("Cancelado")
                Else
                    Cancelado = False
                End If
                If dr("CodigoItem") IsNot DBNull.Value Then
                    CodigoItem = dr("CodigoItem")
                Else
                    CodigoItem = 0
                End If
                If dr("contCOOCupom") IsNot DBNull.Value Then
                    contCOOCupom = dr("contCOOCupom")
                Else
                    contCOOCupom = 0
                End If
                If dr("HoraInicioCupom") IsNot DBNull.Value Then
                    HoraInicioCupom = dr("HoraInicioCupom")
                Else
                    HoraInicioCupom = DateTime.MinValue
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If dr("Ordem") IsNot DBNull.Value Then
                    Ordem = dr("Ordem")
                Else
                    Ordem = 0
                End If
                If dr("Quantidade") IsNot DBNull.Value Then
                    Quantidade = dr("Quantidade")
                Else
                    Quantidade = Decimal.zero
                End If
                If dr("SituacaoTributaria") IsNot DBNull.Value Then
                    SituacaoTributaria = dr("SituacaoTributaria")
                Else
                    SituacaoTributaria = 0
                End If
                If dr("ValorAcrescimo") IsNot DBNull.Value Then
                    ValorAcrescimo = dr("ValorAcrescimo")
                Else
                    ValorAcrescimo = Decimal.zero
                End If
                If dr("ValorDesconto") IsNot DBNull.Value Then
                    ValorDesconto = dr("ValorDesconto")
                Else
                    ValorDesconto = Decimal.zero
                End If
                If dr("ValorPosterior") IsNot DBNull.Value Then
                    ValorPosterior = dr("ValorPosterior")
                Else
                    ValorPosterior = Decimal.zero
                End If
                If dr("ValorTotal") IsNot DBNull.Value Then
                    ValorTotal = dr("ValorTotal")
                Else
                    ValorTotal = Decimal.zero
                End If
                If dr("ValorUnitario") IsNot DBNull.Value Then
                    ValorUnitario = dr("ValorUnitario")
                Else
                    ValorUnitario = Decimal.zero
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    ' CInt converts whatever numeric type the provider returns for No_CheckSum
                    ' into an Integer.
                    NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If
                
            End If
            ' Cleared after all setters ran, so loading a row is not itself reported as an edit by
            ' FoiAtualizado.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally 
            ' The reader is closed on success, failure or empty result; dr stays Nothing only when
            ' the DAL call itself threw.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    '''Salva as alteracoes da tabela MFDItensPorCupom, o metodo verifica se o registro já existe e executa a função apropriada (alterar ou incluir).
    ''' </summary>
    ''' <remarks>Para que o auto incremento funcione corretamente, deve ser interpretado o retorno da função e atribuido o valor a chave primaria da entidade</remarks>
    Friend Sub _salvar()
        Try 
            ' An explicit edit mode decides the operation without querying the database; only the
            ' remaining mode asks the DAL whether the row exists.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Editando Then 
                _alterar()
            Else
                Dim dal As IMFDItensPorCupomDAL = FabricaDeDados.FabricarMFDItensPorCupomDAL()
                ' The existence check takes the key as Ordem then contCOOCupom, the same order
                ' _excluir and _obterNoCheckSum use.
                If dal._existe(BDados, Ordem, contCOOCupom) Then
                    ' In this path NoEdicaoObjeto is not Editando, so the checksum check in
                    ' _validar does not run for this update.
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
    '''Insere um novo registro na tabela MFDItensPorCupom na base de dados, todos os dados são validados e a rotina é executada transacionada, caso já exista alguma transação aberta a mesma é herdada e a finalização fica sob responsabilidade da mesma.
    ''' </summary>
    ''' <remarks>No caso de autoincremento é necessario interpretar o retorno da função e atribuir o valor a chave primaria da entidade</remarks>
    Friend Function _incluir() As Integer
        Try
             Dim dal As IMFDItensPorCupomDAL = FabricaDeDados.FabricarMFDItensPorCupomDAL()
             ' Validation runs before the insert, so a checksum mismatch or sync state is settled
             ' before any write.
             _validar()
             dal._incluir(BDados, Me)

        Catch ex as Exception
            Throw ex
        End Try 
    End Function

    ''' <summary>
    '''Altera um registro já existente na tabela MFDItensPorCupom na base de dados, todos os dados são validados e rotina é executada transacionada, caso já exista alguma transação aberta a mesma é herdada e a finalização fica sob responsabilidade da mesma. A alteração apenas ocorrerá caso tenha sofrido modificações.
    ''' </summary>
    Friend Function _alterar() As Object
        Try
            ' Validation comes first; with NoEdicaoObjeto = Editando and a loaded NoCheckSum of 57
            ' while the table now holds 58, _validar throws and no update is sent.
            _validar()
            Dim dal As IMFDItensPorCupomDAL = FabricaDeDados.FabricarMFDItensPorCupomDAL()
            ' _registroFoiAlterado costs an extra query. The update is skipped when every compared
            ' field already matches the stored row.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    '''Exclui um registro da tabela MFDItensPorCupom
    ''' </summary>
    friend Sub _excluir()
        Try
            Dim dal As IMFDItensPorCupomDAL = FabricaDeDados.FabricarMFDItensPorCupomDAL()
            ' Deletes by the composite key alone; no validation or checksum check precedes the
            ' delete.
            dal._excluir(BDados, Ordem, contCOOCupom)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a copy carrying this object's key, reloads that copy from the database, and reports
    ''' True when any compared field differs. If the query returns no row, the copy keeps the values
    ''' cloned from this object, compares equal, and the result is False. Throws through _consultar
    ''' when Ordem or contCOOCupom is 0.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim MFDItensPorCupomBookLocal As MFDItensPorCupomBO
        MFDItensPorCupomBookLocal = _clonarObjeto()
        ' The reload overwrites the clone's fields with the stored row, so the comparison below is
        ' between caller state and database state.
        MFDItensPorCupomBookLocal._consultar()
        return Not _objetoEIgual(MFDItensPorCupomBookLocal)
    End Function

    Friend Function _clonarObjeto() As MFDItensPorCupomBO
        ' The copy shares this object's BancoDeDados, so the reload runs against the same
        ' database.
        Dim mFDItensPorCupomBookLocal As MFDItensPorCupomBO =  New MFDItensPorCupomBO(BDados)
        
        With mFDItensPorCupomBookLocal
            ' The fourteen data properties are copied. NoCheckSum, edit mode and the sync flag are
            ' not, so the clone starts with their type defaults.
            .AcresDescPosterior = AcresDescPosterior
            .Cancelado = Cancelado
            .CodigoItem = CodigoItem
            .contCOOCupom = contCOOCupom
            .HoraInicioCupom = HoraInicioCupom
            .IcSincronizado = IcSincronizado
            .Ordem = Ordem
            .Quantidade = Quantidade
            .SituacaoTributaria = SituacaoTributaria
            .ValorAcrescimo = ValorAcrescimo
            .ValorDesconto = ValorDesconto
            .ValorPosterior = ValorPosterior
            .ValorTotal = ValorTotal
            .ValorUnitario = ValorUnitario
            
        End With
        Return mFDItensPorCupomBookLocal
    End Function

    ''' <summary>
    ''' Compares the same fourteen fields that _clonarObjeto copies, returning False at the first
    ''' mismatch. NoCheckSum and edit state are left out, so objects differing only there count as
    ''' equal.
    ''' </summary>
    Friend Function _objetoEIgual(MFDItensPorCupomBO As MFDItensPorCupomBO) As Boolean
        With MFDItensPorCupomBO
            If Not .AcresDescPosterior = AcresDescPosterior Then
                Return False
            ElseIf Not .Cancelado = Cancelado Then
                Return False
            ElseIf Not .CodigoItem = CodigoItem Then
                Return False
            ElseIf Not .contCOOCupom = contCOOCupom Then
                Return False
            ElseIf Not .HoraInicioCupom = HoraInicioCupom Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            ElseIf Not .Ordem = Ordem Then
                Return False
            ElseIf Not .Quantidade = Quantidade Then
                Return False
            ElseIf Not .SituacaoTributaria = SituacaoTributaria Then
                Return False
            ElseIf Not .ValorAcrescimo = ValorAcrescimo Then
                Return False
            ElseIf Not .ValorDesconto = ValorDesconto Then
                Return False
            ElseIf Not .ValorPosterior = ValorPosterior Then
                Return False
            ElseIf Not .ValorTotal = ValorTotal Then
                Return False
            ElseIf Not .ValorUnitario = ValorUnitario Then
                Return False
            Else
                Return True            
            End If
        End With
    End Function
    
    ''' <summary>
    '''Intenal: Consulta o proximo indetificador da tabela MFDItensPorCupom.
    ''' </summary>
    Private Function _consultarIdentificadorMFDItensPorCupom(ByRef dal as IMFDItensPorCupomDAL) As Integer
        ' Returns whatever identifier the DAL computes for BDados; no value is stored on this
        ' object.
        Return dal._consultarIdentificador(BDados)
    End Function 

    ''' <summary>
    '''Valida se as informações são validas para gravaçao, utilize esta função caso criar uma nova função de gravação de informação na pasta Internal, caso contrario não é necessario se preocupar com validações por que as mesmas já é executada automaticamente em todas as operações da PublicInterface.
    ''' </summary>
    Private Sub _validar()
        ' Messages are collected in listaMensagem and thrown together in one
        ' ErroValidacaoException at the end.
        Dim ddal As IMFDItensPorCupomDAL = FabricaDeDados.FabricarMFDItensPorCupomDAL()
        Dim listaMensagem As New List(Of ExceptionValidacaoVO)()
        Dim icErro as boolean = False   
         
        ' Skips every check while IcSincronizando is True, so the checksum check does not run
        ' during synchronization.
        If Me.IcSincronizando Then
            Exit Sub
        End If
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Editando Then
            ' Runs only in Editando mode and compares the stored checksum with the one loaded by
            ' _consultar. A mismatch means the row changed after this object was read.
            if ddal._obterNoCheckSum(BDados,Ordem, contCOOCupom) <> NoCheckSum Then
                listaMensagem.Add(new ExceptionValidacaoVO("CdMFDItensPorCupom", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If 
        End If 
        If icErro Then
            ' The message names the record by Ordem only; the collected ExceptionValidacaoVO list
            ' carries the field key CdMFDItensPorCupom and the detail text.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}",Ordem.ToString()),nothing, listaMensagem)  
        End If
    End Sub

End Class
