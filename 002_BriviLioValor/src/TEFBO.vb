' Holds one TEF record in memory and moves it to and from the database through the ITEFDAL that
' FabricaDeDados builds; the record is identified by the user code, operation type and
' identification number together. Each data property setter stores a value only when it differs
' and then raises an internal change flag, which _consultar clears after loading a row. _salvar
' chooses between insert and update from NoEdicaoObjeto, or asks the DAL whether the key exists
' when the mode is neither. Both paths run _validar first, and updates are sent only when a copy
' freshly loaded from the database differs in some data field. All database work uses the
' BancoDeDados given to the constructor or to DefinirBDados.
Imports System.Data.Common

''' <summary>Esta classe é responsável por tratar e manter os itens da TEF</summary>
Public Class TEFBO

#Region "Atributos"

    ''' <summary>
    ''' CdPessoaUsuaria, DsTipoOperacao and NoIdentificacao together form the key that _consultar,
    ''' _excluir, _validar and the DAL existence and checksum lookups pass to identify the record.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _dsStatus As String
    Private _dsTipoOperacao As String
    Private _dtPreDatado As DateTime
    Private _dtTransacao As DateTime
    Private _hrTransacaoHost As DateTime
    Private _hrTransacaoLocal As DateTime
    Private _icSincronizado As Boolean
    Private _nmRede As String
    Private _noAutorizacao As Integer
    Private _noIdentificacao As Integer
    Private _noLote As Integer
    Private _noRecebimento As Integer
    Private _noTipoParcelamento As Byte
    Private _noTipoTransacao As Byte
    Private _noTransacao As String
    Private _qtParcelas As Byte
    ''' <summary>
    ''' Read from the row by _consultar; _validar compares it with the database's current checksum
    ''' before an update when NoEdicaoObjeto is Alterar.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Selects the path _salvar takes and whether _validar performs the checksum comparison.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so neither the key fields nor the checksum are checked.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Passed to every DAL call and handed on to the copies made by _clonarObjeto.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by any data setter that changes a value and cleared at the end of _consultar; Limpar
    ''' leaves it as it was.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#End Region

#Region "Construtor"

    ''' <summary>
    ''' Only code in the same assembly can create the object; the caller's BancoDeDados is kept for
    ''' all later database calls.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        '/* Definir o Banco de dados desta classe igual ao Banco de dados da classe fachada */
        Me._BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    '/* Codigo de referência da PessoaUsuaria */
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            ' The value is stored and the change flag raised only on a real change, so assigning
            ' the same number again leaves FoiAtualizado as it was; every data property below
            ' follows this pattern.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DsStatus() As String
        Get
            Return _dsStatus
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so changing DsStatus
            ' from Nothing to "" neither stores the empty string nor raises the flag; the same
            ' holds for the other string properties.
            If _dsStatus <> value Then
                _dsStatus = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DsTipoOperacao() As String
        Get
            Return _dsTipoOperacao
        End Get
        Set(ByVal value As String)
            If _dsTipoOperacao <> value Then
                _dsTipoOperacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DtPreDatado() As DateTime
        Get
            Return _dtPreDatado
        End Get
        Set(ByVal value As DateTime)
            ' Assigning Nothing to a DateTime gives DateTime.MinValue, so clearing a date that
            ' already holds MinValue counts as no change.
            If _dtPreDatado <> value Then
                _dtPreDatado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DtTransacao() As DateTime
        Get
            Return _dtTransacao
        End Get
        Set(ByVal value As DateTime)
            If _dtTransacao <> value Then
                _dtTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property HrTransacaoHost() As DateTime
        Get
            Return _hrTransacaoHost
        End Get
        Set(ByVal value As DateTime)
            If _hrTransacaoHost <> value Then
                _hrTransacaoHost = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property HrTransacaoLocal() As DateTime
        Get
            Return _hrTransacaoLocal
        End Get
        Set(ByVal value As DateTime)
            If _hrTransacaoLocal <> value Then
                _hrTransacaoLocal = value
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


    Public Property NmRede() As String
        Get
            Return _nmRede
        End Get
        Set(ByVal value As String)
            If _nmRede <> value Then
                _nmRede = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoAutorizacao() As Integer
        Get
            Return _noAutorizacao
        End Get
        Set(ByVal value As Integer)
            If _noAutorizacao <> value Then
                _noAutorizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoIdentificacao() As Integer
        Get
            Return _noIdentificacao
        End Get
        Set(ByVal value As Integer)
            If _noIdentificacao <> value Then
                _noIdentificacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoLote() As Integer
        Get
            Return _noLote
        End Get
        Set(ByVal value As Integer)
            If _noLote <> value Then
                _noLote = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoRecebimento() As Integer
        Get
            Return _noRecebimento
        End Get
        Set(ByVal value As Integer)
            If _noRecebimento <> value Then
                _noRecebimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoTipoParcelamento() As Byte
        Get
            Return _noTipoParcelamento
        End Get
        Set(ByVal value As Byte)
            If _noTipoParcelamento <> value Then
                _noTipoParcelamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoTipoTransacao() As Byte
        Get
            Return _noTipoTransacao
        End Get
        Set(ByVal value As Byte)
            If _noTipoTransacao <> value Then
                _noTipoTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoTransacao() As String
        Get
            Return _noTransacao
        End Get
        Set(ByVal value As String)
            If _noTransacao <> value Then
                _noTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property QtParcelas() As Byte
        Get
            Return _qtParcelas
        End Get
        Set(ByVal value As Byte)
            If _qtParcelas <> value Then
                _qtParcelas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


#Region "Utilizado para verificar alterações do Registro com o Banco de Dados"
    ''' <summary>
    ''' Its setter never raises the change flag, and it is neither copied by _clonarObjeto nor
    ''' compared by _objetoEIgual, so a checksum difference alone never causes an update in
    ''' _alterar.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property


#End Region

#Region "Objetos de uso interno no Framework"

    ''' <summary>
    ''' Not tracked by the change flag; callers set it before _salvar to force an insert (Incluir)
    ''' or an update (Alterar).
    ''' </summary>
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; DefinirBDados is the only way to switch the database after construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes the fields directly instead of through the setters, so FoiAtualizado keeps its
    ''' previous value, and NoEdicaoObjeto, IcSincronizando and the database reference are left
    ''' unchanged.
    ''' </summary>
    Public Sub Limpar()
    _cdPessoaUsuaria = 0
    _dsStatus = String.Empty
    _dsTipoOperacao = String.Empty
    ' Nothing on a DateTime yields DateTime.MinValue, and on the Boolean below it yields False.
    _dtPreDatado = Nothing
    _dtTransacao = Nothing
    _hrTransacaoHost = Nothing
    _hrTransacaoLocal = Nothing
    _icSincronizado = Nothing
    _nmRede = String.Empty
    _noAutorizacao = 0
    _noIdentificacao = 0
    _noLote = 0
    _noRecebimento = 0
    _noTipoParcelamento = 0
    _noTipoTransacao = 0
    _noTransacao = String.Empty
    _qtParcelas = 0
    _noCheckSum = 0
  End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Affects only loads and saves made after this call.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos friend"

    ''' <summary>
    ''' Loads the record matching the key fields currently set, overwriting every data property and
    ''' the checksum from the first row the DAL returns.
    ''' </summary>
    Friend Sub _consultar()

        ' All three key parts are required; an empty or Nothing DsTipoOperacao both fail the
        ' String.Empty test, and any missing part raises the same generic exception.
        If Me.CdPessoaUsuaria = 0 OrElse Me.DsTipoOperacao = String.Empty OrElse Me.NoIdentificacao = 0 Then
            '/* Erro, não foi informado todos os parametros necessários para a pesquisa */
            Throw New Exception("Erro na consulta da TEF, não foi informado o código para pesquisa")
        End If

        Dim tEFDAL As ITEFDAL = FabricaDeDados.FabricarTEFDAL()
        Dim rd As DbDataReader = Nothing

        Try

            rd = tEFDAL._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.DsTipoOperacao, Me.NoIdentificacao)

            ' Only the first row is read; if none exists the properties keep their previous
            ' values, yet the change flag is still cleared below.
            If rd.Read() Then
                ' Each column maps to one property, and DBNull becomes 0, String.Empty,
                ' DateTime.MinValue or False; values are converted implicitly, so a column of an
                ' incompatible type raises an InvalidCastException.
                If rd.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = rd.Item("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If rd.Item("Ds_Status") IsNot DBNull.Value Then
                    Me.DsStatus = rd.Item("Ds_Status")
                Else
                    Me.DsStatus = String.Empty
                End If

                If rd.Item("Ds_TipoOperacao") IsNot DBNull.Value Then
                    Me.DsTipoOperacao = rd.Item("Ds_TipoOperacao")
                Else
                    Me.DsTipoOperacao = String.Empty
                End If

                If rd.Item("Dt_PreDatado") IsNot DBNull.Value Then
                    Me.DtPreDatado = rd.Item("Dt_PreDatado")
                Else
                    Me.DtPreDatado = Nothing
                End If

                If rd.Item("Dt_Transacao") IsNot DBNull.Value Then
                    Me.DtTransacao = rd.Item("Dt_Transacao")
                Else
                    Me.DtTransacao = Nothing
                End If

                If rd.Item("Hr_TransacaoHost") IsNot DBNull.Value Then
                    Me.HrTransacaoHost = rd.Item("Hr_TransacaoHost")
                Else
                    Me.HrTransacaoHost = Nothing
                End If

                If rd.Item("Hr_TransacaoLocal") IsNot DBNull.Value Then
                    Me.HrTransacaoLocal = rd.Item("Hr_TransacaoLocal")
                Else
                    Me.HrTransacaoLocal = Nothing
                End If

                If rd.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = rd.Item("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If

                If rd.Item("Nm_Rede") IsNot DBNull.Value Then
                    Me.NmRede = rd.Item("Nm_Rede")
                Else
                    Me.NmRede = String.Empty
                End If

                If rd.Item("No_Autorizacao") IsNot DBNull.Value Then
                    Me.NoAutorizacao = rd.Item("No_Autorizacao")
                Else
                    Me.NoAutorizacao = 0
                End If

                ' Key columns are reassigned too, so after loading the key is whatever the row
                ' holds.
                If rd.Item("No_Identificacao") IsNot DBNull.Value Then
                    Me.NoIdentificacao = rd.Item("No_Identificacao")
                Else
                    Me.NoIdentificacao = 0
                End If

                If rd.Item("No_Lote") IsNot DBNull.Value Then
                    Me.NoLote = rd.Item("No_Lote")
                Else
                    Me.NoLote = 0
                End If

                If rd.Item("No_Recebimento") IsNot DBNull.Value Then
                    Me.NoRecebimento = rd.Item("No_Recebimento")
                Else
                    Me.NoRecebimento = 0
                End If

                ' The Byte properties accept 0 to 255; a larger number from the database, such as
                ' 300, raises an OverflowException during the conversion.
                If rd.Item("No_TipoParcelamento") IsNot DBNull.Value Then
                    Me.NoTipoParcelamento = rd.Item("No_TipoParcelamento")
                Else
                    Me.NoTipoParcelamento = 0
                End If

                If rd.Item("No_TipoTransacao") IsNot DBNull.Value Then
                    Me.NoTipoTransacao = rd.Item("No_TipoTransacao")
                Else
                    Me.NoTipoTransacao = 0
                End If

                If rd.Item("No_Transacao") IsNot DBNull.Value Then
                    Me.NoTransacao = rd.Item("No_Transacao")
                Else
                    Me.NoTransacao = String.Empty
                End If

                If rd.Item("Qt_Parcelas") IsNot DBNull.Value Then
                    Me.QtParcelas = rd.Item("Qt_Parcelas")
                Else
                    Me.QtParcelas = 0
                End If

                ' Assigned without touching the change flag; this is the value _validar later
                ' compares against the database.
                If rd.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = rd.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' The setters above raise the flag for every loaded value that differs from what was
            ' in memory, so it is cleared here to mark the object as matching the database.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            '/* Caso algum erro seja registrado relançar ele para a camada de Negocios */
            Throw ex

        Finally

            '/* Fechar a conexao de leitura */
            If rd IsNot Nothing Then
                ' Runs on success, on failure and when no row was found, so the reader is released
                ' in every case.
                rd.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' For example, with NoEdicaoObjeto neither Incluir nor Alterar and a key already present in
    ''' the database, the record goes to _alterar; with no such key it goes to _incluir.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim dal As ITEFDAL = FabricaDeDados.FabricarTEFDAL()

                ' On this path NoEdicaoObjeto is not Alterar, so the checksum comparison in
                ' _validar is skipped even though an update may follow.
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.DsTipoOperacao, Me.NoIdentificacao) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If

        Catch ex As Exception
            '/* Caso algum erro seja registrado relançar ele para a camada de Negocios */
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Validation runs before the DAL insert, so a failing record raises ErroValidacaoException and
    ''' nothing is written.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try

            Dim dal As ITEFDAL = FabricaDeDados.FabricarTEFDAL()

            Me._validar()

            '/* Chamar o método de inclusão do DAL */
            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            '/* Caso algum erro seja registrado relançar ele para a camada de Negocios */
            Throw ex

        End Try

    End Function

    Friend Function _alterar()

        Try

            Me._validar()

            Dim tEFDAL As ITEFDAL = FabricaDeDados.FabricarTEFDAL()

            ' This reloads the record from the database, so each update costs an extra read in
            ' addition to any checksum lookup done in _validar.
            If Me._registroFoiAlterado() Then
                tEFDAL._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            '/* Caso algum erro seja registrado relançar ele para a camada de Negocios */
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Deletes by the three key fields without validation, so zero or empty key parts reach the DAL
    ''' unchanged.
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim tEFDAL As ITEFDAL = FabricaDeDados.FabricarTEFDAL()
            '/* Chamar o metodo de exclusão */
            tEFDAL._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.DsTipoOperacao, Me.NoIdentificacao)

        Catch ex As Exception
            '/* Caso algum erro seja registrado relançar ele para a camada de Negocios */
            Throw ex

        End Try

    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' If no row matches the key, the copy keeps the copied values, compares equal and the result
    ''' is False, so nothing is written; a zero or empty key part makes the refresh throw.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        '/* Variáel local que recebe um novo objeto do tipo TEF para realizar uma nova consulta no banco */
        Dim tEFCmp As TEFBO = Me._clonarObjeto()
        '/* Consultar o objeto no banco de dados */
        tEFCmp._consultar()
        '/* Retornar se os objetos são diferentes */
        Return Not Me._objetoEIgual(tEFCmp)

    End Function

    ''' <summary>
    ''' Copies the 17 data properties through the setters and shares the same database; NoCheckSum,
    ''' NoEdicaoObjeto and IcSincronizando are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As TEFBO

        '/* Clonar o objeto atual */
        Dim tEFCln As New TEFBO(Me.BDados())
        With tEFCln
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsStatus = Me.DsStatus
            .DsTipoOperacao = Me.DsTipoOperacao
            .DtPreDatado = Me.DtPreDatado
            .DtTransacao = Me.DtTransacao
            .HrTransacaoHost = Me.HrTransacaoHost
            .HrTransacaoLocal = Me.HrTransacaoLocal
            .IcSincronizado = Me.IcSincronizado
            .NmRede = Me.NmRede
            .NoAutorizacao = Me.NoAutorizacao
            .NoIdentificacao = Me.NoIdentificacao
            .NoLote = Me.NoLote
            .NoRecebimento = Me.NoRecebimento
            .NoTipoParcelamento = Me.NoTipoParcelamento
            .NoTipoTransacao = Me.NoTipoTransacao
            .NoTransacao = Me.NoTransacao
            .QtParcelas = Me.QtParcelas
        End With

        '/* Retornar o objeto clonado */
        Return tEFCln

    End Function

    ''' <summary>
    ''' Checks the data fields one at a time and returns False at the first mismatch; NoCheckSum and
    ''' the framework properties take no part, and string fields compare Nothing and "" as equal.
    ''' </summary>
    Friend Function _objetoEIgual(TEFBO As TEFBO) As Boolean

        With TEFBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False

            ElseIf Not .DsStatus = Me.DsStatus Then
                Return False

            ElseIf Not .DsTipoOperacao = Me.DsTipoOperacao Then
                Return False

            ElseIf Not .DtPreDatado = Me.DtPreDatado Then
                Return False

            ElseIf Not .DtTransacao = Me.DtTransacao Then
                Return False

            ElseIf Not .HrTransacaoHost = Me.HrTransacaoHost Then
                Return False

            ElseIf Not .HrTransacaoLocal = Me.HrTransacaoLocal Then
                Return False

            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False

            ElseIf Not .NmRede = Me.NmRede Then
                Return False

            ElseIf Not .NoAutorizacao = Me.NoAutorizacao Then
                Return False

            ElseIf Not .NoIdentificacao = Me.NoIdentificacao Then
                Return False

            ElseIf Not .NoLote = Me.NoLote Then
                Return False

            ElseIf Not .NoRecebimento = Me.NoRecebimento Then
                Return False

            ElseIf Not .NoTipoParcelamento = Me.NoTipoParcelamento Then
                Return False

            ElseIf Not .NoTipoTransacao = Me.NoTipoTransacao Then
                Return False

            ElseIf Not .NoTransacao = Me.NoTransacao Then
                Return False

            ElseIf Not .QtParcelas = Me.QtParcelas Then
                Return False

            End If
        End With

        Return True

    End Function

    Private Function _consultarIdentificadorTEF(ByRef dal As ITEFDAL) As Integer

        Return dal._consultarIdentificador(Me.BDados)

    End Function

    ''' <summary>
    ''' Collects every problem before throwing, so one call can report several fields; for example,
    ''' CdPessoaUsuaria 0 and an empty DsTipoOperacao with a nonzero NoIdentificacao produce two
    ''' ExceptionValidacaoVO entries in a single ErroValidacaoException.
    ''' </summary>
    Private Sub _validar()

        Dim tEFDAL As ITEFDAL = FabricaDeDados.FabricarTEFDAL()
        Dim erros As New List(Of ExceptionValidacaoVO)()
        Dim possuiErros As Boolean = False
        ' A record being synchronised skips all validation, including the required-key checks and
        ' the checksum comparison.
        If Me.IcSincronizando = True Then
            Return
        End If

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then

            '/* Realizar a verificação se o registro está comprometido */
            Dim noCheckSumConsult As Integer = tEFDAL._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.DsTipoOperacao, Me.NoIdentificacao)

            ' A mismatch means the row changed after _consultar loaded it; for example, loaded
            ' with checksum 5 while the database now returns 6, the update is refused with an
            ' error attached to NoIdentificacao.
            If Not noCheckSumConsult = Me.NoCheckSum Then
                '/* Inconsistência no Registro, Conteúdo do Banco de dados atualizado enquanto o usuário alterava * /
                erros.Add(New ExceptionValidacaoVO("NoIdentificacao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                possuiErros = True
            End If

        End If

        ' Zero is treated as missing for both numeric key parts.
        If Me.CdPessoaUsuaria.Equals(0) Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            possuiErros = True
        End If


        If Me.DsTipoOperacao = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("DsTipoOperacao", "Obrigatório"))
            possuiErros = True
        End If


        If Me.NoIdentificacao.Equals(0) Then
            erros.Add(New ExceptionValidacaoVO("NoIdentificacao", "Obrigatório"))
            possuiErros = True
        End If

        ' The message includes NoIdentificacao, and the exception carries the full error list up
        ' to the business layer.
        If possuiErros Then
            '/* Erro na validação do objeto enviado para a camada de negócios */
            Throw New ErroValidacaoException(String.Format("Erro na validação da TEF {0}", Me.NoIdentificacao.ToString()), Nothing, erros)
        End If

    End Sub

#End Region

End Class
