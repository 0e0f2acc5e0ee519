''' <summary>
''' Holds one payroll-per-employee record keyed by CdFolhaDePagamento, CdFuncionario and
''' CdPessoaUsuaria, and moves it between memory and the database through the
''' IFolhaDePagamentoFuncionarioDAL that FabricaDeDados supplies. _consultar fills the fields from
''' the first row the DAL returns. _salvar picks _incluir or _alterar from NoEdicaoObjeto, or from
''' whether the key already exists, and both run _validar first. _alterar writes only when
''' _registroFoiAlterado finds that the stored row differs, which it decides by cloning this object,
''' reloading the clone and comparing the two with _objetoEIgual. Every data setter marks the object
''' dirty on a real change, and all database calls share the BancoDeDados given to the constructor
''' or DefinirBDados.
''' </summary>
Public Class FolhaDePagamentoFuncionarioBO
#Region "Atributos"
    ''' <summary>
    ''' First of the three key parts. Together with CdFuncionario and CdPessoaUsuaria it identifies
    ''' the row in every DAL call this class makes.
    ''' </summary>
    Private _cdFolhaDePagamento As Int32
    Private _cdFuncionario As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdVale As Int32
    Private _icSincronizado As Boolean
    Private _noContasAPagar As Int32
    ''' <summary>
    ''' Monetary values read from the Vl_ columns. Each becomes zero when its column is NULL.
    ''' </summary>
    Private _vlContaRecebida As Decimal
    Private _vlDescontos As Decimal
    Private _vlSalario As Decimal
    Private _vlSaldo As Decimal
    Private _dsFolhaDePagamento As String
    Private _nmPessoa As String
    Private _cdTipoDocumentoDespesa As Int32
    Private _nmTipoDocumentoDespesa As String
    ''' <summary>
    ''' Version value loaded with the row. _validar compares it with the stored value before an
    ''' update and reports an error when they differ.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Chooses the path taken in _salvar and whether _validar runs the checksum comparison. Limpar
    ''' does not reset it.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and none of its checks run.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Connection wrapper passed to every DAL call and to the objects this class creates, namely
    ''' the clone and the event BOs.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty mark, set by the data property setters when a value really changes and cleared at the
    ''' end of _consultar. FoiAtualizado reports it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer
#End Region
#Region "Propriedades"
    Public Property CdFolhaDePagamento As Int32
        Get
            Return _cdFolhaDePagamento
        End Get
        Set(ByVal value As Int32)
            ' Assigning an equal value leaves the dirty mark untouched, so reassigning the same
            ' key after a load does not count as a change.
            If Not _cdFolhaDePagamento = value Then
                _cdFolhaDePagamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdFuncionario As Int32
        Get
            Return _cdFuncionario
        End Get
        Set(ByVal value As Int32)
            If Not _cdFuncionario = value Then
                _cdFuncionario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdVale As Int32
        Get
            Return _cdVale
        End Get
        Set(ByVal value As Int32)
            If Not _cdVale = value Then
                _cdVale = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoContasAPagar As Int32
        Get
            Return _noContasAPagar
        End Get
        Set(ByVal value As Int32)
            If Not _noContasAPagar = value Then
                _noContasAPagar = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlContaRecebida As Decimal
        Get
            Return _vlContaRecebida
        End Get
        Set(ByVal value As Decimal)
            If Not _vlContaRecebida = value Then
                _vlContaRecebida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlDescontos As Decimal
        Get
            Return _vlDescontos
        End Get
        Set(ByVal value As Decimal)
            If Not _vlDescontos = value Then
                _vlDescontos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlSalario As Decimal
        Get
            Return _vlSalario
        End Get
        Set(ByVal value As Decimal)
            If Not _vlSalario = value Then
                _vlSalario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlSaldo As Decimal
        Get
            Return _vlSaldo
        End Get
        Set(ByVal value As Decimal)
            If Not _vlSaldo = value Then
                _vlSaldo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsFolhaDePagamento As String
        Get
            Return _dsFolhaDePagamento
        End Get
        Set(ByVal value As String)
            ' The VB string = operator treats Nothing and an empty string as equal, so replacing
            ' Nothing with String.Empty does not set the dirty mark.
            If Not _dsFolhaDePagamento = value Then
                _dsFolhaDePagamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmPessoa As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal value As String)
            If Not _nmPessoa = value Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTipoDocumentoDespesa As Int32
        Get
            Return _cdTipoDocumentoDespesa
        End Get
        Set(ByVal value As Int32)
            If Not _cdTipoDocumentoDespesa = value Then
                _cdTipoDocumentoDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmTipoDocumentoDespesa As String
        Get
            Return _nmTipoDocumentoDespesa
        End Get
        Set(ByVal value As String)
            If Not _nmTipoDocumentoDespesa = value Then
                _nmTipoDocumentoDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal pValor As Int32)
            ' Unlike the data properties, this setter and the two below never touch the dirty
            ' mark.
            _noCheckSum = pValor
        End Set
    End Property
    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal pValor As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = pValor
        End Set
    End Property
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal pValor As Boolean)
            _icSincronizando = pValor
        End Set
    End Property
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region
#Region "Métodos"
    ''' <summary>
    ''' Resets the data fields to 0, False or String.Empty. NoEdicaoObjeto, IcSincronizando, BDados
    ''' and the dirty mark keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdFolhaDePagamento = 0
        _cdFuncionario = 0
        _cdPessoaUsuaria = 0
        _cdVale = 0
        ' The integer 0 converts to False for this Boolean field.
        _icSincronizado = 0
        _noContasAPagar = 0
        _vlContaRecebida = 0
        _vlDescontos = 0
        _vlSalario = 0
        _vlSaldo = 0
        _dsFolhaDePagamento = String.Empty
        _nmPessoa = String.Empty
        _cdTipoDocumentoDespesa = 0
        _nmTipoDocumentoDespesa = String.Empty
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' Reports whether any data property changed since the object was built or last loaded by
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the connection used by later DAL calls. Objects created earlier keep the reference
    ''' they were given.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    ''' <summary>
    ''' Construtor
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' The given BancoDeDados is stored and used by every later DAL call, by the clone and by
        ' the event objects built from this instance.
        _BDados = BDados
    End Sub
    ''' <summary>
    ''' Consultar através da PK
    ''' </summary>
    Friend Sub _consultar()
        ' All three key parts are required, and any zero aborts before the DAL is reached. For
        ' example, CdFuncionario = 0 throws even when the other two parts are set.
        If (CdFolhaDePagamento = 0 OrElse CdFuncionario = 0) OrElse CdPessoaUsuaria = 0 Then _
                Throw New Exception("Erro na consulta da FolhaDePagamentoFuncionario, não foi informado o código para pesquisa")

        Dim FolhaDePagamentoFuncionarioDAL As IFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarFolhaDePagamentoFuncionarioDAL
        Dim DbdReader As Common.DbDataReader = Nothing

        Try
            ' Unlike ConsultarEventoFolhaDePagamentoFuncionario, this method opens no connection
            ' itself.
            DbdReader = FolhaDePagamentoFuncionarioDAL._consultar(Me.BDados, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria, 0, 0, "")
            ' Only the first row is read. When no row comes back, the fields keep their current
            ' values.
            If DbdReader.Read Then

                ' Each column is checked for DBNull and falls back to 0, False or String.Empty.
                ' Assignment goes through the properties, which sets the dirty mark that the end
                ' of the Try block clears.
                If Not DbdReader("Cd_FolhaDePagamento") Is DBNull.Value Then
                    CdFolhaDePagamento = DbdReader("Cd_FolhaDePagamento")
                Else
                    CdFolhaDePagamento = 0

                End If

                If Not DbdReader("Cd_Funcionario") Is DBNull.Value Then
                    CdFuncionario = DbdReader("Cd_Funcionario")
                Else
                    CdFuncionario = 0

                End If

                If Not DbdReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = DbdReader("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0

                End If

                If Not DbdReader("Cd_Vale") Is DBNull.Value Then
                    CdVale = DbdReader("Cd_Vale")
                Else
                    CdVale = 0

                End If

                If Not DbdReader("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = DbdReader("Ic_Sincronizado")
                Else
                    IcSincronizado = False

                End If

                If Not DbdReader("No_ContasAPagar") Is DBNull.Value Then
                    NoContasAPagar = DbdReader("No_ContasAPagar")
                Else
                    NoContasAPagar = 0

                End If

                If Not DbdReader("Vl_ContaRecebida") Is DBNull.Value Then
                    VlContaRecebida = DbdReader("Vl_ContaRecebida")
                Else
                    VlContaRecebida = 0.0@

                End If

                If Not DbdReader("Vl_Descontos") Is DBNull.Value Then
                    VlDescontos = DbdReader("Vl_Descontos")
                Else
                    VlDescontos = 0.0@

                End If

                If Not DbdReader("Vl_Salario") Is DBNull.Value Then
                    VlSalario = DbdReader("Vl_Salario")
                Else
                    VlSalario = 0.0@

                End If

                If Not DbdReader("Vl_Saldo") Is DBNull.Value Then
                    VlSaldo = DbdReader("Vl_Saldo")
                Else
                    VlSaldo = 0.0@

                End If

                If Not DbdReader("Ds_FolhaDePagamento") Is DBNull.Value Then
                    DsFolhaDePagamento = DbdReader("Ds_FolhaDePagamento")
                Else
                    DsFolhaDePagamento = String.Empty

                End If

                If Not DbdReader("Nm_Pessoa") Is DBNull.Value Then
                    NmPessoa = DbdReader("Nm_Pessoa")
                Else
                    NmPessoa = String.Empty

                End If

                If Not DbdReader("Cd_TipoDocumentoDespesa") Is DBNull.Value Then
                    CdTipoDocumentoDespesa = DbdReader("Cd_TipoDocumentoDespesa")
                Else
                    CdTipoDocumentoDespesa = 0

                End If

                If Not DbdReader("Nm_TipoDocumentoDespesa") Is DBNull.Value Then
                    NmTipoDocumentoDespesa = DbdReader("Nm_TipoDocumentoDespesa")
                Else
                    NmTipoDocumentoDespesa = String.Empty

                End If

                If Not DbdReader("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = DbdReader("No_CheckSum")
                Else
                    NoCheckSum = 0

                End If

            End If
            ' Cleared even when no row was read, so a load that finds nothing still reports the
            ' object as unchanged.
            _icFoiAtualizado = False
        Catch pException As Exception

            Throw pException
        Finally
            ' The reader is closed on success and on error alike. It stays Nothing if the DAL call
            ' itself failed, hence the check.
            If Not DbdReader Is Nothing Then
                DbdReader.Close()
            End If
        End Try
    End Sub
    Friend Sub _salvar()
        Try
            ' Explicit edit modes decide the path directly. Any other value falls back to an
            ' existence check on the three-part key.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.INCLUSAO Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERACAO Then
                _alterar()
            Else
                Dim FolhaDePagamentoFuncionarioDAL As IFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarFolhaDePagamentoFuncionarioDAL
                ' An update reached this way runs while NoEdicaoObjeto is not ALTERACAO, so
                ' _validar skips its checksum comparison.
                If FolhaDePagamentoFuncionarioDAL._existe(Me.BDados, Me.CdFolhaDePagamento, Me.CdFuncionario, Me.CdPessoaUsuaria) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch pException As Exception
            Throw pException
        End Try
    End Sub
    Friend Function _incluir() As Int32
        Try
            Dim FolhaDePagamentoFuncionarioDAL As IFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarFolhaDePagamentoFuncionarioDAL
            ' Validation runs before the DAL call, so a validation error leaves the database
            ' untouched.
            Me._validar()
            FolhaDePagamentoFuncionarioDAL._incluir(Me.BDados, Me)
        Catch pException As Exception
            Throw pException
        End Try
    End Function
    Friend Function _alterar()
        Try
            ' Validation comes before the change check, so required keys and the checksum are
            ' enforced even when nothing would be written.
            Me._validar()
            Dim FolhaDePagamentoFuncionarioDAL As IFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarFolhaDePagamentoFuncionarioDAL
            ' _registroFoiAlterado reloads the stored row, so an unchanged record costs one read
            ' but no write.
            If Me._registroFoiAlterado Then
                FolhaDePagamentoFuncionarioDAL._alterar(Me.BDados, Me)

            End If

        Catch pException As Exception
            Throw pException
        End Try
    End Function
    ''' <summary>
    ''' Exclui uma FolhaDePagamentoFuncionario
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim FolhaDePagamentoFuncionarioDAL As IFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarFolhaDePagamentoFuncionarioDAL
            Dim FolhaDePagamentoFuncionarioBO As IFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarFolhaDePagamentoFuncionarioDAL
            ' Deletion uses only the three key parts. No validation or checksum comparison runs
            ' first.
            FolhaDePagamentoFuncionarioDAL._excluir(Me.BDados, Me.CdFolhaDePagamento, Me.CdFuncionario, Me.CdPessoaUsuaria)
        Catch pException As Exception
            Throw pException
        End Try
    End Sub
    ''' <summary>
    ''' Responsavel por comparar o objeto com o banco para saber se algo foi alterado
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone first copies the key and the compared fields, then _consultar overwrites them
        ' with the stored row, so comparing it with Me shows whether memory and database differ.
        ' If no row matches the key, the clone keeps the copied values, compares equal, and no
        ' update is sent.
        Dim _FolhaDePagamentoFuncionario As FolhaDePagamentoFuncionarioBO = Me._clonarObjeto
        _FolhaDePagamentoFuncionario._consultar()
        Return Not Me._objetoEIgual(_FolhaDePagamentoFuncionario)
    End Function
    ''' <summary>
    ''' Clona as propriedades da classe usadas na comparação
    ''' </summary>
    Friend Function _clonarObjeto() As FolhaDePagamentoFuncionarioBO
        ' Built on the same BancoDeDados, so the reload in _registroFoiAlterado uses the same
        ' connection.
        Dim _FolhaDePagamentoFuncionario As New FolhaDePagamentoFuncionarioBO(Me.BDados)
        With _FolhaDePagamentoFuncionario
            .CdFolhaDePagamento = Me.CdFolhaDePagamento
            .CdFuncionario = Me.CdFuncionario
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdVale = Me.CdVale
            .IcSincronizado = Me.IcSincronizado
            .NoContasAPagar = Me.NoContasAPagar
            .VlContaRecebida = Me.VlContaRecebida
            .VlDescontos = Me.VlDescontos
            .VlSalario = Me.VlSalario
            .VlSaldo = Me.VlSaldo
            ' Only the fields that _objetoEIgual compares are copied. The name, description and
            ' checksum fields are left out.
            .CdTipoDocumentoDespesa = Me.CdTipoDocumentoDespesa

        End With
        Return _FolhaDePagamentoFuncionario
    End Function
    ''' <summary>
    ''' Verifica se dois objetos são iguais
    ''' </summary>
    Friend Function _objetoEIgual(ByVal FolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO) As Boolean
        With FolhaDePagamentoFuncionarioBO
            ' Fields are compared in order, and the first mismatch returns False. For example,
            ' equal keys with VlSaldo 100.00 against 90.00 give False. Text fields and NoCheckSum
            ' take no part in the comparison.
            If Not .CdFolhaDePagamento = Me.CdFolhaDePagamento Then Return False
            If Not .CdFuncionario = Me.CdFuncionario Then Return False
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .CdVale = Me.CdVale Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NoContasAPagar = Me.NoContasAPagar Then Return False
            If Not .VlContaRecebida = Me.VlContaRecebida Then Return False
            If Not .VlDescontos = Me.VlDescontos Then Return False
            If Not .VlSalario = Me.VlSalario Then Return False
            If Not .VlSaldo = Me.VlSaldo Then Return False
            If Not .CdTipoDocumentoDespesa = Me.CdTipoDocumentoDespesa Then Return False

            Return True
        End With
    End Function
    ''' <summary>
    ''' Passes the shared connection to the DAL's identifier lookup and returns its Int32 result
    ''' unchanged.
    ''' </summary>
    Private Function _consultarIdentificadorFolhaDePagamentoFuncionario(ByRef dal As IFolhaDePagamentoFuncionarioDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function
#Region "Apoio"
    Public Function ConsultarEventoFolhaDePagamentoFuncionario() As List(Of EventoFolhaDePagamentoFuncionarioBO)
        Try
            ' Opens the connection around the Friend query and closes it in Finally, which runs on
            ' the Return path and on error.
            BDados.AbrirConexao()
            Return Me._consultarEventoFolhaDePagamentoFuncionario
        Catch pException As Exception
            Throw pException
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Consultar através da PK
    ''' </summary>
    Friend Function _consultarEventoFolhaDePagamentoFuncionario() As List(Of EventoFolhaDePagamentoFuncionarioBO)
        Dim EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO
        Dim DbdReader As Common.DbDataReader = Nothing
        Dim EventoFolhaDePagamentoFuncionarioDAL As IEventoFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoFuncionarioDAL
        Dim EventoFolhaDePagamentoFuncionarios As New List(Of EventoFolhaDePagamentoFuncionarioBO)

        ' Requires CdFolhaDePagamento and CdPessoaUsuaria. CdFuncionario may be 0 and is passed to
        ' the DAL as it stands.
        If CdFolhaDePagamento = 0 OrElse CdPessoaUsuaria = 0 Then _
                  Throw New Exception("Erro na consulta da FolhaDePagamentoFuncionario, não foi informado o código para pesquisa")

        Try
            ' The three key parts go in the fourth to sixth arguments, and the other positions are
            ' passed as 0.
            DbdReader = EventoFolhaDePagamentoFuncionarioDAL._consultar(Me.BDados, 0, 0, 0, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria, 0, 0, 0)
            ' Each row becomes a new EventoFolhaDePagamentoFuncionarioBO that shares this object's
            ' BancoDeDados. When no rows come back, the result is an empty list, not Nothing.
            While DbdReader.Read


                EventoFolhaDePagamentoFuncionarioBO = New EventoFolhaDePagamentoFuncionarioBO(Me.BDados)

                With EventoFolhaDePagamentoFuncionarioBO
                    ' Uses the same DBNull fallback pattern as _consultar.
                    ' NoTipoEventoFolhaDePagamento falls back to String.Empty.
                    If Not DbdReader("Cd_ContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = DbdReader("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0

                    End If

                    If Not DbdReader("Cd_ContaGerencial") Is DBNull.Value Then
                        .CdContaGerencial = DbdReader("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0

                    End If

                    If Not DbdReader("Cd_EventoFolhaDePagamento") Is DBNull.Value Then
                        .CdEventoFolhaDePagamento = DbdReader("Cd_EventoFolhaDePagamento")
                    Else
                        .CdEventoFolhaDePagamento = 0

                    End If

                    If Not DbdReader("Cd_FolhaDePagamento") Is DBNull.Value Then
                        .CdFolhaDePagamento = DbdReader("Cd_FolhaDePagamento")
                    Else
                        .CdFolhaDePagamento = 0

                    End If

                    If Not DbdReader("Cd_Funcionario") Is DBNull.Value Then
                        .CdFuncionario = DbdReader("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0

                    End If

                    If Not DbdReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = DbdReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0

                    End If

                    If Not DbdReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DbdReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False

                    End If

                    If Not DbdReader("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = DbdReader("No_Recebimento")
                    Else
                        .NoRecebimento = 0

                    End If

                    If Not DbdReader("Vl_Evento") Is DBNull.Value Then
                        .VlEvento = DbdReader("Vl_Evento")
                    Else
                        .VlEvento = 0.0@

                    End If

                    If Not DbdReader("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = DbdReader("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty

                    End If

                    If Not DbdReader("Nm_ContaGerencial") Is DBNull.Value Then
                        .NmContaGerencial = DbdReader("Nm_ContaGerencial")
                    Else
                        .NmContaGerencial = String.Empty

                    End If

                    If Not DbdReader("Nm_EventoFolhaDePagamento") Is DBNull.Value Then
                        .NmEventoFolhaDePagamento = DbdReader("Nm_EventoFolhaDePagamento")
                    Else
                        .NmEventoFolhaDePagamento = String.Empty

                    End If

                    If Not DbdReader("No_TipoEventoFolhaDePagamento") Is DBNull.Value Then
                        .NoTipoEventoFolhaDePagamento = DbdReader("No_TipoEventoFolhaDePagamento")
                    Else
                        .NoTipoEventoFolhaDePagamento = String.Empty

                    End If

                    If Not DbdReader("Cd_SeqDespesa") Is DBNull.Value Then
                        .CdSeqDespesa = DbdReader("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = 0

                    End If

                    If Not DbdReader("No_ItemDespesa") Is DBNull.Value Then
                        .NoItemDespesa = DbdReader("No_ItemDespesa")
                    Else
                        .NoItemDespesa = 0

                    End If

                    If Not DbdReader("Vl_Sistema") Is DBNull.Value Then
                        .VlSistema = DbdReader("Vl_Sistema")
                    Else
                        .VlSistema = 0.0@

                    End If

                End With

                EventoFolhaDePagamentoFuncionarios.Add(EventoFolhaDePagamentoFuncionarioBO)

            End While
        Catch pException As Exception


            Throw pException
        Finally
            If Not DbdReader Is Nothing Then
                DbdReader.Close()
            End If
        End Try
        ' Returned only after Finally has closed the reader.
        Return EventoFolhaDePagamentoFuncionarios
    End Function
#End Region

#End Region
#Region "Validação"
    ''' <summary>
    ''' Valida o objeto
    ''' </summary>
    Private Sub _validar()
        ' Errors are collected in this list rather than thrown one by one, so a single exception
        ' reports every failed rule.
        Dim ListaDeExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim FolhaDePagamentoFuncionarioDAL As IFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarFolhaDePagamentoFuncionarioDAL
        Dim ErroValidacao As Boolean = False
        ' Sync mode skips every check, including the required keys.
        If Me.IcSincronizando Then
            Exit Sub

        End If
        Dim _noCheckSum As Int32
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERACAO Then
            ' This runs only in ALTERACAO mode. The stored checksum for the key must match the one
            ' loaded. For example, loaded 5 against a stored 6 adds an error on
            ' CdFolhaDePagamento.
            _noCheckSum = FolhaDePagamentoFuncionarioDAL._obterNoCheckSum(Me.BDados, Me.CdFolhaDePagamento, Me.CdFuncionario, Me.CdPessoaUsuaria)
            If _noCheckSum <> Me.NoCheckSum Then
                ListaDeExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdFolhaDePagamento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ErroValidacao = True
            End If
        End If

        ' Each key part must be nonzero. For example, CdPessoaUsuaria = 0 and CdFuncionario = 0
        ' together add two entries to the list.
        If Me.CdPessoaUsuaria = 0 Then
            ListaDeExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            ErroValidacao = True
        End If

        If Me.CdFolhaDePagamento = 0 Then
            ListaDeExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdFolhaDePagamento", "Obrigatório CdFolhaDePagamento"))
            ErroValidacao = True
        End If

        If Me.CdFuncionario = 0 Then
            ListaDeExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdFuncionario", "Obrigatório CdFuncionario"))
            ErroValidacao = True
        End If

        If ErroValidacao Then
            ' The message carries CdFolhaDePagamento, so 12 gives "Erro na validação da 12". The
            ' inner exception is Nothing, and the list holds the per-field errors.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdFolhaDePagamento.ToString), Nothing, ListaDeExceptionValidacaoVO)
        End If
    End Sub
#End Region

End Class
