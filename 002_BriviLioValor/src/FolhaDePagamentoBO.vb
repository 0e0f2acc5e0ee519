' Keeps one payroll sheet record, keyed by sheet code and user code, and reads and writes it
' through DAL objects that FabricaDeDados creates. Every child object it builds shares the same
' BancoDeDados. The Friend underscore methods expect the connection to be open already. Each
' Public wrapper opens it, calls the matching underscore method and closes it in a Finally block.
' Saving picks insert or update from NoEdicaoObjeto, or else from whether the row already exists;
' an insert may also create a linked expense whose number goes into NoDespesa. The class also
' loads, saves and deletes the sheet's employee entries and event entries, and the list queries
' filter them by this sheet's codes.
Imports BriviLio.Valor.Comum

''' <summary>
''' Instances come only from the Friend constructor in this assembly or from clones. Change
''' tracking, the checksum and the edit state below decide what _salvar and _alterar actually send
''' to the database.
''' </summary>
Public Class FolhaDePagamentoBO

    ''' <summary>
    ''' Together with _cdPessoaUsuaria, this is the key passed to the DAL's _consultar, _existe,
    ''' _excluir and _obterNoCheckSum calls. A 0 in either one makes _consultar throw before any
    ''' query runs.
    ''' </summary>
    Private _cdFolhaDePagamento As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dsFolhaDePagamento As String
    Private _icConcluido As Boolean
    Private _icSincronizado As Boolean
    Private _noAnoReferencia As Integer
    ''' <summary>
    ''' Number of the expense record linked to this sheet. When it is 0, _incluir creates an expense
    ''' first. Both delete paths pass it to the expense-removal check.
    ''' </summary>
    Private _noDespesa As Integer
    Private _noMesReferencia As Integer
    ''' <summary>
    ''' Loaded from No_CheckSum. For an object in the Alterado state, _validar compares it with the
    ''' value currently stored. If the stored row changed after this object was loaded, the update
    ''' is rejected.
    ''' </summary>
    Private _noCheckSum As Integer

    ''' <summary>
    ''' Selects the branch in _salvar and, when Alterado, turns on the checksum comparison in
    ''' _validar. Limpar does not reset it.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so neither the checksum check nor the required-field
    ''' checks run.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Shared connection holder. It is handed to every DAL call and to every child object this
    ''' class builds, so they all work on the connection the Public wrappers open.
    ''' </summary>
    Private _BDados As Comum.BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False. The tracked setters raise this flag, and
    ''' _consultar lowers it after loading.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    ''' <summary>
    ''' Only stores the connection holder; nothing is opened here.
    ''' </summary>
    Friend Sub New(ByRef BDados As Comum.BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdFolhaDePagamento As Integer
        Get
            Return _cdFolhaDePagamento
        End Get
        Set(value As Integer)
            ' The tracked setters raise the change flag only when the value really differs. For
            ' example, assigning 5 over 5 leaves FoiAtualizado as it was.
            If _cdFolhaDePagamento <> value Then
                _cdFolhaDePagamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsFolhaDePagamento As String
        Get
            Return _dsFolhaDePagamento
        End Get
        Set(value As String)
            ' In Visual Basic, <> treats Nothing and an empty string as equal, so switching
            ' between the two does not flag a change.
            If _dsFolhaDePagamento <> value Then
                _dsFolhaDePagamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcConcluido As Boolean
        Get
            Return _icConcluido
        End Get
        Set(value As Boolean)
            If _icConcluido <> value Then
                _icConcluido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado As Boolean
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
    Public Property NoAnoReferencia As Integer
        Get
            Return _noAnoReferencia
        End Get
        Set(value As Integer)
            If _noAnoReferencia <> value Then
                _noAnoReferencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoDespesa As Integer
        Get
            Return _noDespesa
        End Get
        Set(value As Integer)
            If _noDespesa <> value Then
                _noDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoMesReferencia As Integer
        Get
            Return _noMesReferencia
        End Get
        Set(value As Integer)
            If _noMesReferencia <> value Then
                _noMesReferencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' This setter and the two that follow assign without raising the change flag.
            ' _clonarObjeto and _objetoEIgual also ignore these three values.
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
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
    ''' <summary>
    ''' Read-only here; DefinirBDados is the way to replace the connection holder.
    ''' </summary>
    Public ReadOnly Property BDados As Comum.BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary> 
    ''' Realiza a limpeza dos dados desta classe.
    ''' </summary>
    Public Sub Limpar()
        ' Resets only the persisted fields. The change flag, NoEdicaoObjeto, IcSincronizando and
        ' BDados stay as they were.
        _cdFolhaDePagamento = 0
        _cdPessoaUsuaria = 0
        _dsFolhaDePagamento = String.Empty
        _icConcluido = False
        _icSincronizado = False
        _noAnoReferencia = 0
        _noDespesa = 0
        _noMesReferencia = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True once any tracked setter changed a value since construction or since the last _consultar
    ''' finished.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Lets objects built elsewhere, such as entries returned by the list queries, be pointed at
    ''' this connection before they are saved or deleted.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As Comum.BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' Both key codes are required; a 0 in either throws before the DAL is reached.
        If Me.CdFolhaDePagamento = 0 OrElse Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da FolhaDePagamento, não foi informado o código para pesquisa")
        End If

        Dim dal As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()
        Dim read As Common.DbDataReader = Nothing

        Try

            ' Passes the two key codes and zeros for the remaining five filter arguments.
            read = dal._consultar(
                BDados,
                    Me.CdFolhaDePagamento,
                    Me.CdPessoaUsuaria,
                    0, 0, 0, 0, 0)

            ' Only the first row is read. If no row matches, the fields keep their current values,
            ' but the change flag is still cleared afterwards.
            If read.Read Then

                ' Each column falls back to 0, False or an empty string on DBNull. Assigning
                ' through the properties raises the change flag, which the reset after this block
                ' clears again.
                If read.Item("Cd_FolhaDePagamento") IsNot DBNull.Value Then Me.CdFolhaDePagamento = read.Item("Cd_FolhaDePagamento") Else Me.CdFolhaDePagamento = 0
                If read.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then Me.CdPessoaUsuaria = read.Item("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = 0
                If read.Item("Ds_FolhaDePagamento") IsNot DBNull.Value Then Me.DsFolhaDePagamento = read.Item("Ds_FolhaDePagamento") Else Me.DsFolhaDePagamento = String.Empty
                If read.Item("Ic_Concluido") IsNot DBNull.Value Then Me.IcConcluido = read.Item("Ic_Concluido") Else Me.IcConcluido = False
                If read.Item("Ic_Sincronizado") IsNot DBNull.Value Then Me.IcSincronizado = read.Item("Ic_Sincronizado") Else Me.IcSincronizado = False
                If read.Item("No_AnoReferencia") IsNot DBNull.Value Then Me.NoAnoReferencia = read.Item("No_AnoReferencia") Else Me.NoAnoReferencia = 0
                If read.Item("No_Despesa") IsNot DBNull.Value Then Me.NoDespesa = read.Item("No_Despesa") Else Me.NoDespesa = 0
                If read.Item("No_MesReferencia") IsNot DBNull.Value Then Me.NoMesReferencia = read.Item("No_MesReferencia") Else Me.NoMesReferencia = 0
                If read.Item("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = read.Item("No_CheckSum") Else Me.NoCheckSum = 0

            End If

            ' Cleared after loading, so a freshly read object reports FoiAtualizado as False.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeded or threw.
            If read IsNot Nothing Then read.Close()
        End Try

    End Sub

    Friend Sub _salvar()

        Try

            ' An explicit edit state decides the path directly, with no round trip to check
            ' whether the row exists.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluido Then
                _incluir()

            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterado Then
                _alterar()

            Else
                ' For any other edit state, the database decides: an existing key pair is updated,
                ' a missing one is inserted.
                Dim dal As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()
                If dal._existe(BDados, Me.CdFolhaDePagamento, Me.CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Function _incluir() As Integer
        Try

            Dim dal As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()

            ' A sheet code of 0 gets a new code from the DAL's _consultarIdentificador. This
            ' happens before the expense step, which puts the code into the expense description.
            If Me.CdFolhaDePagamento = 0 Then
                Me.CdFolhaDePagamento = _consultarIdentificadorFolhaDePagamento(dal)
            End If

            ' For an Integer, = Nothing is the same as = 0. The expense is created before _validar
            ' runs, and the number DespesaBO._incluir returns becomes this sheet's NoDespesa.
            If Me.NoDespesa = Nothing Then
                Me.NoDespesa = _incluirDespesa(Me.CdPessoaUsuaria, Me.CdFolhaDePagamento)
            End If

            ' A validation failure throws ErroValidacaoException, and no insert is sent for the
            ' sheet.
            _validar()

            dal._incluir(
                    BDados,
                    Me)

        Catch ex As Exception
            Throw ex
        End Try
        ' Returns the sheet code, whether it was given or generated above.
        Return Me.CdFolhaDePagamento
    End Function

    Friend Function _alterar() As Integer
        Try

            ' Runs before the comparison, so for an Alterado object a stale checksum rejects the
            ' update even if no field differs.
            _validar()

            Dim dal As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()
            ' When the stored row matches every compared field, Exit Function leaves early. The
            ' function then returns the Integer default 0 instead of the sheet code.
            If _registroFoiAlterado() Then
                dal._alterar(
                    BDados,
                    Me)
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.CdFolhaDePagamento
    End Function

    Friend Sub _excluir()

        Try
            Dim dal As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()

            Dim dalDesp As IDescargaDAL
            dalDesp = FabricaDeDados.FabricarDescargaDAL()

            Dim validacao As String
            ' An empty string from the expense-removal check means deletion may go ahead. Any
            ' other text is thrown as the error message, before anything is removed.
            validacao = dalDesp._validarExclusaoDaDespesa(BDados, Me.CdPessoaUsuaria, Me.NoDespesa)

            If validacao <> String.Empty Then
                Throw New Exception(validacao)
            End If

            ' The sheet row is deleted first, then the linked expense. _excluirDespesa loads the
            ' expense by user and expense number before deleting it.
            dal._excluir(
                BDados,
                       Me.CdFolhaDePagamento,
                       Me.CdPessoaUsuaria)

            _excluirDespesa(Me.CdPessoaUsuaria, Me.NoDespesa)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone starts with this object's values, then _consultar overwrites them with the
        ' stored row. If no row matches, the clone keeps the copied values, compares equal, and no
        ' update is sent.
        Dim FolhaDePagamentoBOArquivo = _clonarObjeto()
        FolhaDePagamentoBOArquivo._consultar()
        Return Not _objetoEIgual(FolhaDePagamentoBOArquivo)
    End Function

    Friend Function _clonarObjeto() As FolhaDePagamentoBO
        ' The clone shares this BDados. It copies the eight compared fields but not NoCheckSum,
        ' NoEdicaoObjeto or IcSincronizando.
        Dim FolhaDePagamentoBOClone As New FolhaDePagamentoBO(BDados)
        With FolhaDePagamentoBOClone
            .CdFolhaDePagamento = CdFolhaDePagamento
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DsFolhaDePagamento = DsFolhaDePagamento
            .IcConcluido = IcConcluido
            .IcSincronizado = IcSincronizado
            .NoAnoReferencia = NoAnoReferencia
            .NoDespesa = NoDespesa
            .NoMesReferencia = NoMesReferencia
        End With
        Return FolhaDePagamentoBOClone
    End Function

    Friend Function _objetoEIgual(FolhaDePagamentoBO As FolhaDePagamentoBO) As Boolean
        ' Checks the same eight fields that _clonarObjeto copies and returns False at the first
        ' difference. NoCheckSum is not compared.
        With FolhaDePagamentoBO
            If .CdFolhaDePagamento <> CdFolhaDePagamento Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .DsFolhaDePagamento <> DsFolhaDePagamento Then Return False
            If .IcConcluido <> IcConcluido Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NoAnoReferencia <> NoAnoReferencia Then Return False
            If .NoDespesa <> NoDespesa Then Return False
            If .NoMesReferencia <> NoMesReferencia Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorFolhaDePagamento(ByRef dal As IFolhaDePagamentoDAL) As Integer
        ' The DAL's _consultarIdentificador supplies the code given to new sheets.
        Return dal._consultarIdentificador(BDados)
    End Function

    Public Sub SalvarFolhaDePagamentoFuncionario()
        Dim retorno As New List(Of FolhaDePagamentoFuncionarioBO)
        Try
            ' Every Public wrapper follows one pattern: open the shared connection, run the Friend
            ' method that expects it open, and close it in Finally, even when that call throws.
            BDados.AbrirConexao()
            _salvarFolhaDePagamentoFuncionario()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Builds one employee entry from the arguments and saves it with the entry's own _salvar. The
    ''' saved object is returned.
    ''' </summary>
    Public Function SalvarFolhaDePagamentoFuncionario(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer, CdFuncionario As Integer, VlSalario As Decimal, VlContaRecebida As Decimal, VlDescontos As Decimal, VlSaldo As Decimal, NoContasAPagar As Integer, CdVale As Integer, CdTipoDocumentoDespesa As Integer) As FolhaDePagamentoFuncionarioBO
        Dim retorno As FolhaDePagamentoFuncionarioBO
        Try
            BDados.AbrirConexao()
            retorno = _salvarFolhaDePagamentoFuncionario(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, VlSalario, VlContaRecebida, VlDescontos, VlSaldo, NoContasAPagar, CdVale, CdTipoDocumentoDespesa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return retorno
    End Function

    ''' <summary>
    ''' Deletes one employee entry, identified by the three codes passed in rather than by this
    ''' sheet's fields.
    ''' </summary>
    Public Sub ExcluirFolhaDePagamentoFuncionario(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer, CdFuncionario As Integer)
        Try
            BDados.AbrirConexao()
            _excluirFolhaDePagamentoFuncionario(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every employee entry that the list query returns for this sheet's codes.
    ''' </summary>
    Public Sub ExcluirFolhaDePagamentoFuncionario()
        Try
            BDados.AbrirConexao()
            _excluirFolhaDePagamentoFuncionario()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a single entry, or an empty entry when nothing matches.
    ''' </summary>
    Public Function ObterFolhaDePagamentoFuncionario(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer, CdFuncionario As Integer) As FolhaDePagamentoFuncionarioBO
        Dim Retorno As FolhaDePagamentoFuncionarioBO
        Try
            BDados.AbrirConexao()
            Retorno = _obterFolhaDePagamentoFuncionario(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return Retorno
    End Function
    Public Function ConsultarFolhaDePagamentoFuncionario() As List(Of FolhaDePagamentoFuncionarioBO)
        Dim Retorno As List(Of FolhaDePagamentoFuncionarioBO)
        Try
            BDados.AbrirConexao()
            Retorno = _consultarFolhaDePagamentoFuncionario()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return Retorno
    End Function

    Friend Sub _salvarFolhaDePagamentoFuncionario()
        ' Reads every entry of this sheet, rebinds each one to this connection and saves it again
        ' with the values just read.
        Dim ListFolhaDePagamentoFuncionarioBO As List(Of FolhaDePagamentoFuncionarioBO) = _consultarFolhaDePagamentoFuncionario()
        For Each itFolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO In ListFolhaDePagamentoFuncionarioBO
            With itFolhaDePagamentoFuncionarioBO
                .DefinirBDados(BDados)
                ._salvar()
            End With
        Next
    End Sub
    Friend Function _salvarFolhaDePagamentoFuncionario(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer, CdFuncionario As Integer, VlSalario As Decimal, VlContaRecebida As Decimal, VlDescontos As Decimal, VlSaldo As Decimal, NoContasAPagar As Integer, CdVale As Integer, CdTipoDocumentoDespesa As Integer) As FolhaDePagamentoFuncionarioBO
        ' The entry is bound to this connection before its fields are set and before it is saved.
        Dim Retorno As New FolhaDePagamentoFuncionarioBO(BDados)
        With Retorno
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdFolhaDePagamento = CdFolhaDePagamento
            .CdFuncionario = CdFuncionario
            .VlSalario = VlSalario
            .VlContaRecebida = VlContaRecebida
            .VlDescontos = VlDescontos
            .VlSaldo = VlSaldo
            .NoContasAPagar = NoContasAPagar
            .CdVale = CdVale
            .CdTipoDocumentoDespesa = CdTipoDocumentoDespesa

            ._salvar()
        End With
        Return Retorno
    End Function
    Friend Sub _excluirFolhaDePagamentoFuncionario(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer, CdFuncionario As Integer)
        ' Only the three key codes are set. _consultar then loads the rest, so _excluir works on
        ' the full stored record.
        Dim FolhaDePagamentoFuncionario As New FolhaDePagamentoFuncionarioBO(BDados)
        With FolhaDePagamentoFuncionario
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdFolhaDePagamento = CdFolhaDePagamento
            .CdFuncionario = CdFuncionario
            ._consultar()
            ._excluir()
        End With
    End Sub
    Friend Sub _excluirFolhaDePagamentoFuncionario()
        ' Each listed entry is rebinded, reloaded and deleted in turn. A failure partway through
        ' leaves the earlier deletions in place.
        Dim ListFolhaDePagamentoFuncionarioBO As List(Of FolhaDePagamentoFuncionarioBO) = _consultarFolhaDePagamentoFuncionario()
        For Each itFolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO In ListFolhaDePagamentoFuncionarioBO
            With itFolhaDePagamentoFuncionarioBO
                .DefinirBDados(BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub
    Friend Function _obterFolhaDePagamentoFuncionario(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer, CdFuncionario As Integer) As FolhaDePagamentoFuncionarioBO
        Dim dal As IFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarFolhaDePagamentoFuncionarioDAL()
        Dim read As Common.DbDataReader
        ' Returned even when no row matches; in that case it holds only the connection and default
        ' values.
        Dim retorno As New FolhaDePagamentoFuncionarioBO(BDados)

        ' Sheet code and user code are required, but an employee code of 0 is not checked here.
        If CdFolhaDePagamento = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da FolhaDePagamentoFuncionario, não foi informado o código para pesquisa")
        End If

        Try
            ' Filters by sheet, employee and user, with zeros and an empty string for the other
            ' filters. Only the first row is read.
            read = dal._consultar(
                BDados,
                    CdFolhaDePagamento,
                    CdFuncionario,
                    CdPessoaUsuaria,
                    0, 0, "")

            If read.Read Then
                With retorno
                    ' Unlike the list query, this mapping does not read Cd_TipoDocumentoDespesa or
                    ' Nm_TipoDocumentoDespesa, so those keep their defaults.
                    If read.Item("Cd_FolhaDePagamento") IsNot DBNull.Value Then .CdFolhaDePagamento = read.Item("Cd_FolhaDePagamento") Else .CdFolhaDePagamento = 0
                    If read.Item("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = read.Item("Cd_Funcionario") Else .CdFuncionario = 0
                    If read.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = read.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If read.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = read.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If read.Item("No_ContasAPagar") IsNot DBNull.Value Then .NoContasAPagar = read.Item("No_ContasAPagar") Else .NoContasAPagar = 0
                    If read.Item("Cd_Vale") IsNot DBNull.Value Then .CdVale = read.Item("Cd_Vale") Else .CdVale = 0
                    If read.Item("Vl_ContaRecebida") IsNot DBNull.Value Then .VlContaRecebida = read.Item("Vl_ContaRecebida") Else .VlContaRecebida = 0
                    If read.Item("Vl_Descontos") IsNot DBNull.Value Then .VlDescontos = read.Item("Vl_Descontos") Else .VlDescontos = 0
                    If read.Item("Vl_Salario") IsNot DBNull.Value Then .VlSalario = read.Item("Vl_Salario") Else .VlSalario = 0
                    If read.Item("Vl_Saldo") IsNot DBNull.Value Then .VlSaldo = read.Item("Vl_Saldo") Else .VlSaldo = 0
                    If read.Item("Ds_FolhaDePagamento") IsNot DBNull.Value Then .DsFolhaDePagamento = read.Item("Ds_FolhaDePagamento") Else .DsFolhaDePagamento = String.Empty
                    If read.Item("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = read.Item("Nm_Pessoa") Else .NmPessoa = String.Empty
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If read IsNot Nothing Then read.Close()
        End Try

        Return retorno
    End Function
    Friend Function _consultarFolhaDePagamentoFuncionario() As List(Of FolhaDePagamentoFuncionarioBO)
        Dim dal As IFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarFolhaDePagamentoFuncionarioDAL()
        Dim read As Common.DbDataReader
        Dim retorno As New List(Of FolhaDePagamentoFuncionarioBO)

        ' Or evaluates both sides, but both are Integer comparisons, so the result is the same as
        ' OrElse.
        If CdFolhaDePagamento = 0 Or CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da FolhaDePagamentoFuncionario, não foi informado o código para pesquisa")
        End If

        Try

            ' Passes 0 in the employee position and takes every row returned, each as a new entry
            ' bound to this connection.
            read = dal._consultar(
                BDados,
                    CdFolhaDePagamento,
                    0, CdPessoaUsuaria,
                    0, 0, "")

            Do While read.Read

                Dim retorno_aux As New FolhaDePagamentoFuncionarioBO(BDados)
                With retorno_aux
                    If read.Item("Cd_FolhaDePagamento") IsNot DBNull.Value Then .CdFolhaDePagamento = read.Item("Cd_FolhaDePagamento") Else .CdFolhaDePagamento = 0
                    If read.Item("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = read.Item("Cd_Funcionario") Else .CdFuncionario = 0
                    If read.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = read.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If read.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = read.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If read.Item("No_ContasAPagar") IsNot DBNull.Value Then .NoContasAPagar = read.Item("No_ContasAPagar") Else .NoContasAPagar = 0
                    If read.Item("Cd_Vale") IsNot DBNull.Value Then .CdVale = read.Item("Cd_Vale") Else .CdVale = 0
                    If read.Item("Vl_ContaRecebida") IsNot DBNull.Value Then .VlContaRecebida = read.Item("Vl_ContaRecebida") Else .VlContaRecebida = 0
                    If read.Item("Vl_Descontos") IsNot DBNull.Value Then .VlDescontos = read.Item("Vl_Descontos") Else .VlDescontos = 0
                    If read.Item("Vl_Salario") IsNot DBNull.Value Then .VlSalario = read.Item("Vl_Salario") Else .VlSalario = 0
                    If read.Item("Vl_Saldo") IsNot DBNull.Value Then .VlSaldo = read.Item("Vl_Saldo") Else .VlSaldo = 0
                    If read.Item("Ds_FolhaDePagamento") IsNot DBNull.Value Then .DsFolhaDePagamento = read.Item("Ds_FolhaDePagamento") Else .DsFolhaDePagamento = String.Empty
                    If read.Item("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = read.Item("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If read.Item("Cd_TipoDocumentoDespesa") IsNot DBNull.Value Then .CdTipoDocumentoDespesa = read.Item("Cd_TipoDocumentoDespesa") Else .CdTipoDocumentoDespesa = 0
                    If read.Item("Nm_TipoDocumentoDespesa") IsNot DBNull.Value Then .NmTipoDocumentoDespesa = read.Item("Nm_TipoDocumentoDespesa") Else .NmTipoDocumentoDespesa = String.Empty
                End With

                ' Entries are added in the order the reader returns them. The list is empty when
                ' no row matches.
                retorno.Add(retorno_aux)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If read IsNot Nothing Then read.Close()
        End Try

        Return retorno
    End Function

    Public Sub SalvarEventoFolhaDePagamentoFuncionario()
        Try
            BDados.AbrirConexao()
            ' Same reload-and-save loop as for employee entries, applied to this sheet's event
            ' entries.
            _salvarEventoFolhaDePagamentoFuncionario()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    Public Function SalvarEventoFolhaDePagamentoFuncionario(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer, CdFuncionario As Integer, CdEventoFolhaDePagamento As Integer, VlEvento As Decimal, CdContaAReceber As Integer, CdContaGerencial As Decimal) As EventoFolhaDePagamentoFuncionarioBO
        Dim retorno As EventoFolhaDePagamentoFuncionarioBO
        Try
            BDados.AbrirConexao()
            ' Builds one event entry from the arguments, saves it with the entry's own _salvar and
            ' returns it.
            retorno = _salvarEventoFolhaDePagamentoFuncionario(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento, VlEvento, CdContaAReceber, CdContaGerencial)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return retorno
    End Function

    Public Sub ExcluirEventoFolhaDePagamentoFuncionario(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer, CdFuncionario As Integer, CdEventoFolhaDePagamento As Integer)
        Try
            BDados.AbrirConexao()
            ' Deletes one event entry, identified by the four codes passed in.
            _excluirEventoFolhaDePagamentoFuncionario(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    Public Sub ExcluirEventoFolhaDePagamentoFuncionario()
        Try
            BDados.AbrirConexao()
            _excluirEventoFolhaDePagamentoFuncionario()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Function ConsultarEventoFolhaDePagamentoFuncionario() As List(Of EventoFolhaDePagamentoFuncionarioBO)
        Dim Retorno As List(Of EventoFolhaDePagamentoFuncionarioBO)
        Try
            BDados.AbrirConexao()
            Retorno = _consultarEventoFolhaDePagamentoFuncionario()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return Retorno
    End Function

    Friend Sub _salvarEventoFolhaDePagamentoFuncionario()
        ' Reads every event entry of this sheet, rebinds each one to this connection and saves it
        ' again.
        Dim ListEventoFolhaDePagamentoFuncionarioBO As List(Of EventoFolhaDePagamentoFuncionarioBO) = _consultarEventoFolhaDePagamentoFuncionario()
        For Each itEventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO In ListEventoFolhaDePagamentoFuncionarioBO
            With itEventoFolhaDePagamentoFuncionarioBO
                .DefinirBDados(BDados)
                ._salvar()
            End With
        Next
    End Sub
    Friend Function _salvarEventoFolhaDePagamentoFuncionario(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer, CdFuncionario As Integer, CdEventoFolhaDePagamento As Integer, VlEvento As Decimal, CdContaAReceber As Integer, CdContaGerencial As Decimal) As EventoFolhaDePagamentoFuncionarioBO
        ' Only the seven given values are set before the entry's own _salvar runs.
        Dim retorno As New EventoFolhaDePagamentoFuncionarioBO(BDados)
        With retorno
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdFolhaDePagamento = CdFolhaDePagamento
            .CdFuncionario = CdFuncionario
            .CdEventoFolhaDePagamento = CdEventoFolhaDePagamento
            .VlEvento = VlEvento
            .CdContaAReceber = CdContaAReceber
            .CdContaGerencial = CdContaGerencial

            ._salvar()
        End With
        Return retorno
    End Function
    Friend Sub _excluirEventoFolhaDePagamentoFuncionario(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer, CdFuncionario As Integer, CdEventoFolhaDePagamento As Integer)
        ' Only the four key codes are set. _consultar then loads the rest of the record before
        ' _excluir runs.
        Dim EventoFolhaDePagamentoFuncionario As New EventoFolhaDePagamentoFuncionarioBO(BDados)
        With EventoFolhaDePagamentoFuncionario
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdFolhaDePagamento = CdFolhaDePagamento
            .CdFuncionario = CdFuncionario
            .CdEventoFolhaDePagamento = CdEventoFolhaDePagamento
            ._consultar()
            ._excluir()
        End With
    End Sub
    ''' <summary>
    ''' Private, unlike its employee counterpart, so the Public
    ''' ExcluirEventoFolhaDePagamentoFuncionario is the only way in.
    ''' </summary>
    Private Sub _excluirEventoFolhaDePagamentoFuncionario()
        Dim ListEventoFolhaDePagamentoFuncionarioBO As List(Of EventoFolhaDePagamentoFuncionarioBO) = _consultarEventoFolhaDePagamentoFuncionario()
        For Each itEventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO In ListEventoFolhaDePagamentoFuncionarioBO
            With itEventoFolhaDePagamentoFuncionarioBO
                .DefinirBDados(BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub
    Friend Function _consultarEventoFolhaDePagamentoFuncionario() As List(Of EventoFolhaDePagamentoFuncionarioBO)
        Dim dal As IEventoFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoFuncionarioDAL()
        Dim read As Common.DbDataReader
        Dim retorno As New List(Of EventoFolhaDePagamentoFuncionarioBO)

        ' Sheet code and user code are required before the event query runs.
        If CdFolhaDePagamento = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da FolhaDePagamentoFuncionario, não foi informado o código para pesquisa")
        End If

        Try

            ' The sheet code goes in the fourth filter position and the user code in the sixth;
            ' every other filter is 0. The argument order must match the DAL's _consultar
            ' signature.
            read = dal._consultar(
                BDados,
                    0,
                    0,
                    0,
                    CdFolhaDePagamento,
                    0,
                    CdPessoaUsuaria,
                    0, 0, 0)

            Do While read.Read

                ' Each row becomes a new event entry bound to this connection. DBNull columns fall
                ' back to 0, False or an empty string.
                Dim retorno_aux As New EventoFolhaDePagamentoFuncionarioBO(BDados)
                With retorno_aux
                    If read.Item("Cd_ContaAReceber") IsNot DBNull.Value Then .CdContaAReceber = read.Item("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If read.Item("Cd_ContaGerencial") IsNot DBNull.Value Then .CdContaGerencial = read.Item("Cd_ContaGerencial") Else .CdContaGerencial = 0
                    If read.Item("Cd_EventoFolhaDePagamento") IsNot DBNull.Value Then .CdEventoFolhaDePagamento = read.Item("Cd_EventoFolhaDePagamento") Else .CdEventoFolhaDePagamento = 0
                    If read.Item("Cd_FolhaDePagamento") IsNot DBNull.Value Then .CdFolhaDePagamento = read.Item("Cd_FolhaDePagamento") Else .CdFolhaDePagamento = 0
                    If read.Item("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = read.Item("Cd_Funcionario") Else .CdFuncionario = 0
                    If read.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = read.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If read.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = read.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If read.Item("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = read.Item("No_Recebimento") Else .NoRecebimento = 0
                    If read.Item("Vl_Evento") IsNot DBNull.Value Then .VlEvento = read.Item("Vl_Evento") Else .VlEvento = 0
                    If read.Item("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = read.Item("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If read.Item("Nm_ContaGerencial") IsNot DBNull.Value Then .NmContaGerencial = read.Item("Nm_ContaGerencial") Else .NmContaGerencial = String.Empty
                    If read.Item("Nm_EventoFolhaDePagamento") IsNot DBNull.Value Then .NmEventoFolhaDePagamento = read.Item("Nm_EventoFolhaDePagamento") Else .NmEventoFolhaDePagamento = String.Empty
                    If read.Item("No_TipoEventoFolhaDePagamento") IsNot DBNull.Value Then .NoTipoEventoFolhaDePagamento = read.Item("No_TipoEventoFolhaDePagamento") Else .NoTipoEventoFolhaDePagamento = String.Empty
                End With

                retorno.Add(retorno_aux)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If read IsNot Nothing Then read.Close()
        End Try

        ' Returns an empty list when the sheet has no events.
        Return retorno
    End Function

    Private Function InncluirDespesa(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer) As Integer
        Dim Retorno As Integer
        Try
            BDados.AbrirConexao()
            _incluirDespesa(CdPessoaUsuaria, CdFolhaDePagamento)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return Retorno
    End Function
    ''' <summary>
    ''' Removes an expense by user and number. Unlike _excluir, it does not run the expense-removal
    ''' check first.
    ''' </summary>
    Public Sub ExcluirDespesa(CdPessoaUsuaria As Integer, NoDespesa As Integer)
        Try
            BDados.AbrirConexao()
            _excluirDespesa(CdPessoaUsuaria, NoDespesa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    Private Function _incluirDespesa(CdPessoaUsuaria As Integer, CdFolhaDePagamento As Integer) As Integer
        ' Builds an automatic expense for this sheet. For sheet code 15, the description becomes
        ' "FOLHA DE PAGAMENTO CÓD: 15". Its type is TipoDespesaEnum.FolhaDePagamento, and both of
        ' its dates come from UltimoDataDoMes for this sheet's reference year and month.
        Dim DespesaBO As New DespesaBO(BDados)
        With DespesaBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoDespesa = Me.NoDespesa
            .DsDespesa = "FOLHA DE PAGAMENTO CÓD: " & CdFolhaDePagamento.ToString()
            .NoTipoDespesa = TipoDespesaEnum.FolhaDePagamento
            .DtInclusao = PrimeiroUltimoDiaDoMes.ObterPrimeiroDiaDoMes.UltimoDataDoMes(NoAnoReferencia, NoMesReferencia)
            .DtLancamento = PrimeiroUltimoDiaDoMes.ObterPrimeiroDiaDoMes.UltimoDataDoMes(NoAnoReferencia, NoMesReferencia)
            .IcLancamentoFeitoPeloSistema = True
            ' The number DespesaBO._incluir returns is passed back to the caller; _incluir stores
            ' it in NoDespesa.
            Return ._incluir
        End With
    End Function

    Friend Sub _excluirDespesa(CdPessoaUsuaria As Integer, NoDespesa As Integer)
        ' Loads the expense by user and number first, so _excluir receives the stored record.
        Dim DespesaBO As New DespesaBO(BDados)
        With DespesaBO
            .DefinirBDados(BDados)
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoDespesa = NoDespesa
            ._consultar()
            ._excluir()
        End With
    End Sub
    Private Sub _validar()
        ' Every failed rule is collected into one list, and a single ErroValidacaoException
        ' carrying that list is thrown at the end.
        Dim dal As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()
        Dim ListExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False
        ' Objects marked as synchronizing skip every check below.
        If Me.IcSincronizando Then : Exit Sub : End If

        ' Only objects in the Alterado state compare their checksum with the value currently
        ' stored. A mismatch means the row changed after this object read it.
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterado AndAlso dal._obterNoCheckSum(BDados, CdFolhaDePagamento, CdPessoaUsuaria) <> NoCheckSum Then
            ListExceptionValidacaoVO.Add(New ExceptionValidacaoVO(NameOf(CdFolhaDePagamento), "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            icErro = True
        End If
        ' On an Integer, = Nothing tests for 0. Each missing field adds its own entry, so a sheet
        ' with year 0 and month 0 yields two entries in one exception.
        If CdPessoaUsuaria = Nothing Then : ListExceptionValidacaoVO.Add(New ExceptionValidacaoVO(NameOf(CdPessoaUsuaria), "Obrigatório")) : icErro = True : End If
        If CdFolhaDePagamento = Nothing Then : ListExceptionValidacaoVO.Add(New ExceptionValidacaoVO(NameOf(CdFolhaDePagamento), "Obrigatório")) : icErro = True : End If
        If NoAnoReferencia = Nothing Then : ListExceptionValidacaoVO.Add(New ExceptionValidacaoVO(NameOf(NoAnoReferencia), "Obrigatório")) : icErro = True : End If
        If NoMesReferencia = Nothing Then : ListExceptionValidacaoVO.Add(New ExceptionValidacaoVO(NameOf(NoMesReferencia), "Obrigatório")) : icErro = True : End If

        If icErro Then
            ' The message includes the sheet code, so a sheet missing its code reports "Erro na
            ' validação da 0".
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdFolhaDePagamento.ToString()), Nothing, ListExceptionValidacaoVO)
        End If
    End Sub
    ''' <summary>
    ''' Unlike _excluir, this deletes the employee entries before the sheet row, and it does not
    ''' delete the linked expense.
    ''' </summary>
    Friend Sub Excluir()

        Try

            Dim dal As IFolhaDePagamentoDAL = FabricaDeDados.FabricarFolhaDePagamentoDAL()

            Dim dalDesp As IDescargaDAL
            dalDesp = FabricaDeDados.FabricarDescargaDAL()

            Dim validacao As String
            validacao = dalDesp._validarExclusaoDaDespesa(BDados, Me.CdPessoaUsuaria, Me.NoDespesa)

            If validacao <> String.Empty Then
                Throw New Exception(validacao)
            End If

            ' This goes through the Public wrapper, which opens and closes the BDados connection
            ' itself before the sheet row is deleted.
            ExcluirFolhaDePagamentoFuncionario()

            ' The same key pair as in _consultar identifies the sheet row to delete.
            dal._excluir(
                BDados,
                       Me.CdFolhaDePagamento,
                       Me.CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
