' Holds one revenue-item line, identified by user, revenue sequence and item number, with its
' account, result centre, amount and note, and persists it through the DAL that FabricaDeDados
' builds. Data setters raise a dirty flag only on a real change, and _consultar loads the stored
' row and clears that flag. _salvar picks insert or update from NoEdicaoObjeto, or asks the DAL
' whether the key exists when neither mode is set. Every insert and update passes _validar, which
' collects a stale-checksum error and any missing required codes, then raises them together.
' Updates reach the DAL only when a freshly loaded clone differs on the compared fields.
Option Explicit On

Public Class ItemReceitaBO

#Region "Atributos privados da classe ItemReceita"

    Private _cdCentroDeResultado As Integer
    Private _cdContaGerencial As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdSeqReceita As Integer
    ''' <summary>
    ''' Boolean here, read with CBool in _consultar and compared directly in _objetoEIgual.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _nmHistoricoComplementar As String
    Private _noItemReceita As Integer
    Private _vlLancamento As Decimal
    ''' <summary>
    ''' The account and result-centre names are loaded for display only. They are neither cloned nor
    ''' compared, so changing only them never triggers an update.
    ''' </summary>
    Private _nmContaGerencial As String
    Private _nmCentroDeResultado As String
#End Region

#Region "Atributos e métodos uteis a classe"

    ''' <summary>
    ''' Checksum read with the row. In Alterando mode _validar compares it with the database's
    ''' current value, and setting it does not raise the dirty flag.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode read by _salvar to choose insert or update, and by _validar to decide on the
    ''' checksum check.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns immediately, skipping both the checksum check and the
    ''' required-field checks.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the data setters on a change, cleared after _consultar, and reported by
    ''' FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' Keeps the given database handle. Every DAL call and every clone made by this object uses it
    ''' until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Caso seja um atributo que define uma classe podemos marcar com essa propriedade 
    ''' </summary>
    ''' <remarks></remarks>
    Private _idConexaoCarregada As Integer

#End Region

#Region "Propriedades acessiveis da classe "

    Public Property CdCentroDeResultado() As Integer
        Get
            Return _cdCentroDeResultado
        End Get
        Set(ByVal value As Integer)
            ' Only a differing value raises the dirty flag, so writing back an equal value leaves
            ' the flag untouched.
            If _cdCentroDeResultado <> value Then
                _cdCentroDeResultado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdContaGerencial() As Integer
        Get
            Return _cdContaGerencial
        End Get
        Set(ByVal value As Integer)
            If _cdContaGerencial <> value Then
                _cdContaGerencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdSeqReceita() As Integer
        Get
            Return _cdSeqReceita
        End Get
        Set(ByVal value As Integer)
            If _cdSeqReceita <> value Then
                _cdSeqReceita = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmHistoricoComplementar() As String
        Get
            Return _nmHistoricoComplementar
        End Get
        Set(ByVal value As String)
            ' Because VB compares Nothing as equal to an empty string, moving the note from
            ' Nothing to "" does not raise the dirty flag.
            If _nmHistoricoComplementar <> value Then
                _nmHistoricoComplementar = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoItemReceita() As Integer
        Get
            Return _noItemReceita
        End Get
        Set(ByVal value As Integer)
            If _noItemReceita <> value Then
                _noItemReceita = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlLancamento() As Decimal
        Get
            Return _vlLancamento
        End Get
        Set(ByVal value As Decimal)
            If _vlLancamento <> value Then
                _vlLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmContaGerencial() As String
        Get
            Return _nmContaGerencial
        End Get
        Set(ByVal value As String)
            If _nmContaGerencial <> value Then
                _nmContaGerencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmCentroDeResultado() As String
        Get
            Return _nmCentroDeResultado
        End Get
        Set(ByVal value As String)
            If _nmCentroDeResultado <> value Then
                _nmCentroDeResultado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Métodos do objeto " 


    ''' <summary>
    ''' Assigning 0 to the Boolean sync field yields False. The edit mode, sync flag, database
    ''' handle and dirty flag are not reset.
    ''' </summary>
    Public Sub Limpar() 
        _cdCentroDeResultado = 0
        _cdContaGerencial = 0
        _cdPessoaUsuaria = 0
        _cdSeqReceita = 0
        _icSincronizado = 0
        _nmHistoricoComplementar = String.Empty
        _noItemReceita = 0
        _vlLancamento = 0D
        _nmContaGerencial = String.Empty
        _nmCentroDeResultado = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos de persistência"

    Friend Sub _consultar()

        ' Any zero key code throws before the DAL is called, since the lookup needs all three
        ' parts.
        If CdPessoaUsuaria = 0 OrElse CdSeqReceita = 0 OrElse NoItemReceita = 0 Then
            Throw New Exception("Erro na consulta da ItemReceita, não foi informado o código para pesquisa")
        End If

        Dim dal As IItemReceitaDAL = FabricaDeDados.FabricarItemReceitaDAL
        Dim dr As Common.DbDataReader = Nothing
        Try

            dr = dal._consultar(BDados, CdPessoaUsuaria, CdSeqReceita, NoItemReceita)

            ' Only the first row is used. With no row the current values stay, and each DBNull
            ' column becomes 0, False or an empty string.
            If dr.Read Then

                If dr("Cd_CentroDeResultado") IsNot DBNull.Value Then
                    Me.CdCentroDeResultado = CInt(dr("Cd_CentroDeResultado"))
                Else
                    Me.CdCentroDeResultado = 0
                End If
                If dr("Cd_ContaGerencial") IsNot DBNull.Value Then
                    Me.CdContaGerencial = CInt(dr("Cd_ContaGerencial"))
                Else
                    Me.CdContaGerencial = 0
                End If
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If dr("Cd_SeqReceita") IsNot DBNull.Value Then
                    Me.CdSeqReceita = CInt(dr("Cd_SeqReceita"))
                Else
                    Me.CdSeqReceita = 0
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = False
                End If
                If dr("Nm_HistoricoComplementar") IsNot DBNull.Value Then
                    Me.NmHistoricoComplementar = CStr(dr("Nm_HistoricoComplementar"))
                Else
                    Me.NmHistoricoComplementar = String.Empty
                End If
                If dr("No_ItemReceita") IsNot DBNull.Value Then
                    Me.NoItemReceita = CInt(dr("No_ItemReceita"))
                Else
                    Me.NoItemReceita = 0
                End If
                If dr("Vl_Lancamento") IsNot DBNull.Value Then
                    Me.VlLancamento = CDec(dr("Vl_Lancamento"))
                Else
                    Me.VlLancamento = 0D
                End If
                If dr("Nm_ContaGerencial") IsNot DBNull.Value Then
                    Me.NmContaGerencial = CStr(dr("Nm_ContaGerencial"))
                Else
                    Me.NmContaGerencial = String.Empty
                End If
                If dr("Nm_CentroDeResultado") IsNot DBNull.Value Then
                    Me.NmCentroDeResultado = CStr(dr("Nm_CentroDeResultado"))
                Else
                    Me.NmCentroDeResultado = String.Empty
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If
            ' Reached whether or not a row was found. A freshly loaded object therefore reports
            ' not updated, although the setters above raised the flag.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Finally guarantees the reader is closed even when a conversion throws.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()


        Try


            ' An explicit mode decides directly. Otherwise the DAL's existence check by key
            ' chooses, and in that path _validar still checks required fields but not the
            ' checksum, because the mode is not Alterando.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else

                Dim dal As IItemReceitaDAL = FabricaDeDados.FabricarItemReceitaDAL
                If dal._existe(BDados, CdPessoaUsuaria, CdSeqReceita, NoItemReceita) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer

        Try

            Dim dal As IItemReceitaDAL = FabricaDeDados.FabricarItemReceitaDAL
            _validar()
            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar()
        Try
            _validar()

            Dim dal As IItemReceitaDAL = FabricaDeDados.FabricarItemReceitaDAL

            ' The write happens only when the stored row differs from this object on the eight
            ' compared fields; an unchanged line costs a read and no update.
            If _registroFoiAlterado() = False Then
            Else
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try

            Dim dal As IItemReceitaDAL = FabricaDeDados.FabricarItemReceitaDAL
            ' Deletes by the three key codes alone, with no validation or checksum check.
            dal._excluir(BDados, CdPessoaUsuaria, CdSeqReceita, NoItemReceita)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Valida se o registro atual foi alterado em relação ao registro salvo no banco de dados
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone starts with this object's key codes, then _consultar replaces its fields with
        ' the stored row. With no row found, the clone keeps the copied values and no change is
        ' reported.
        Dim objetoAtualDoBancoDeDados As ItemReceitaBO = _clonarObjeto()
        objetoAtualDoBancoDeDados._consultar()
        Return Not _objetoEIgual(objetoAtualDoBancoDeDados)

    End Function
    ''' <summary>
    ''' Copia todas as propriedades desta classe para a ItemReceitaBO retornada
    ''' </summary>
    Friend Function _clonarObjeto() As ItemReceitaBO
        ' Shares this object's BancoDeDados and copies the eight fields that _objetoEIgual
        ' compares; the two display names and NoCheckSum are left out.
        Dim _clone As New ItemReceitaBO(Me.BDados)
        With _clone

            .CdCentroDeResultado = Me.CdCentroDeResultado
            .CdContaGerencial = Me.CdContaGerencial
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdSeqReceita = Me.CdSeqReceita
            .IcSincronizado = Me.IcSincronizado
            .NmHistoricoComplementar = Me.NmHistoricoComplementar
            .NoItemReceita = Me.NoItemReceita
            .VlLancamento = Me.VlLancamento

        End With
        Return _clone
    End Function
    ''' <summary>
    ''' Faz a comparação entre dois objetos para verificar se são iguais
    ''' </summary>
    ''' <param name="ItemReceitaBO">Objeto que deve ser comparado com o objeto atual</param>
    Friend Function _objetoEIgual(ByVal ItemReceitaBO As ItemReceitaBO) As Boolean
        With ItemReceitaBO

            ' Returns False at the first differing field; the display names and NoCheckSum are
            ' never compared.
            If Not .CdCentroDeResultado = Me.CdCentroDeResultado Then Return False
            If Not .CdContaGerencial = Me.CdContaGerencial Then Return False
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .CdSeqReceita = Me.CdSeqReceita Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NmHistoricoComplementar = Me.NmHistoricoComplementar Then Return False
            If Not .NoItemReceita = Me.NoItemReceita Then Return False
            If Not .VlLancamento = Me.VlLancamento Then Return False

        End With
        'Retorna que o resultados são iguais
        Return True
    End Function
    Private Function _consultarIdentificadorItemReceita(ByRef dal As IItemReceitaDAL) As Integer

        ' Returns whatever identifier the DAL reports for the current database handle.
        Return dal._consultarIdentificador(BDados)

    End Function

#End Region

#Region "Validação do objeto ItemReceita"

    Private Sub _validar()

        Dim dal As IItemReceitaDAL = FabricaDeDados.FabricarItemReceitaDAL
        Dim exceptionsDeValidacao As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False


        ' While syncing, no check runs, so a line with zero codes or a stale checksum still
        ' reaches the DAL.
        If IcSincronizando Then
            Exit Sub
        End If


        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then

            ' Example: a line loaded with checksum 7, where the database now returns 8, adds a
            ' stale-record error here. The required-field checks below still run, so all problems
            ' are reported at once.
            Dim noChecksumAtualNoBanco As Integer = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, CdSeqReceita, NoItemReceita)
            If Not noChecksumAtualNoBanco = Me.NoCheckSum Then
                exceptionsDeValidacao.Add(New ExceptionValidacaoVO("NoItemReceita", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If


        ' Each required code must be non-zero. Example: with CdContaGerencial and
        ' CdCentroDeResultado both 0 and the rest filled, the list ends with two "Obrigatório"
        ' entries.
        If CdPessoaUsuaria = 0 Then
            exceptionsDeValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            erro = True
        End If
        If CdSeqReceita = 0 Then
            exceptionsDeValidacao.Add(New ExceptionValidacaoVO("CdSeqReceita", "Obrigatório"))
            erro = True
        End If
        If NoItemReceita = 0 Then
            exceptionsDeValidacao.Add(New ExceptionValidacaoVO("NoItemReceita", "Obrigatório"))
            erro = True
        End If
        If CdContaGerencial = 0 Then
            exceptionsDeValidacao.Add(New ExceptionValidacaoVO("CdContaGerencial", "Obrigatório"))
            erro = True
        End If
        If CdCentroDeResultado = 0 Then
            exceptionsDeValidacao.Add(New ExceptionValidacaoVO("CdCentroDeResultado", "Obrigatório"))
            erro = True
        End If

        ' A single ErroValidacaoException carries the whole list, with a message that names the
        ' item by NoItemReceita.
        If erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Item Receita {0}", NoItemReceita.ToString), Nothing, exceptionsDeValidacao)
        End If

    End Sub

#End Region


End Class
