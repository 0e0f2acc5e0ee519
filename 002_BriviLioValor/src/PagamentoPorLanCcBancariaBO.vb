' Holds one row that links a payment to a bank-account entry, keyed by CdPagamento,
' CdPessoaUsuaria and NoLanCcBancaria, and moves it to and from the database through a data-access
' object that FabricaDeDados builds afresh for each call. Data setters raise a change flag, and
' every load clears it. _salvar picks _incluir or _alterar from NoEdicaoObjeto, or else from
' whether the key already exists. Both write paths run _validar first, which requires all three
' keys and, in edit mode, a matching checksum. Inserting can also rebuild the management-account
' entries and requires them to sum to zero.
Imports BriviLio.Valor.Comum

''' <summary>
''' Classe de negócio para a tabela de PagamentoPorLanCcBancaria
''' </summary>
Public Class PagamentoPorLanCcBancariaBO
    ''' <summary>
    ''' Together with _cdPessoaUsuaria and _noLanCcBancaria this forms the key passed to the data
    ''' layer by every lookup, existence check and delete; zero in any of the three counts as not
    ''' filled in.
    ''' </summary>
    Private _cdPagamento As Integer  'PrimaryKey
    Private _cdPessoaUsuaria As Integer  'PrimaryKey
    Private _icSincronizado As Boolean
    Private _noLanCcBancaria As Integer  'PrimaryKey
    Private _dtLanPrevisto As Date

    ''' <summary>
    ''' Checksum read with the row; in Alterando mode _validar compares it with the stored value and
    ''' rejects the write when they differ, so a copy read before someone else's change cannot
    ''' overwrite it.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Decides in _salvar whether to insert, update, or ask the database which applies; the
    ''' Alterando value also turns on the checksum test in _validar.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' While true, _validar returns at once, skipping both the checksum test and the required-key
    ''' checks.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the data setters only when a value really changes and cleared at the end of each
    ''' load, so FoiAtualizado reports edits made since the last read.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer 'identificador para indicar o último banco de dados selecionado na criação do objeto

    ''' <summary>
    ''' Friend, so instances are created only inside this assembly; the handle given here serves
    ''' every later data-access call until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    '''<Summary>Identificador do lançamento de pagamento / recebimento</Summary>
    Public Property CdPagamento() As Integer
        Get
            Return _cdPagamento
        End Get
        Set(ByVal Valor As Integer)
            ' Assigning an equal value leaves the change flag alone; the other key and data
            ' setters follow the same compare-then-flag pattern.
            If _cdPagamento <> Valor Then
                _cdPagamento = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<Summary>Identificador da Pessoa Usuaria da empresa usuario do sistema de Controle financeiro</Summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Valor As Integer)
            If _cdPessoaUsuaria <> Valor Then
                _cdPessoaUsuaria = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<Summary>Sincroniza deste dado com o banco de dados master ou não</Summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Valor As Boolean)
            If _icSincronizado <> Valor Then
                _icSincronizado = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<Summary>Identificador do Lançamento do Pagamento na conta bancária</Summary>
    Public Property NoLanCcBancaria() As Integer
        Get
            Return _noLanCcBancaria
        End Get
        Set(ByVal Valor As Integer)
            If _noLanCcBancaria <> Valor Then
                _noLanCcBancaria = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<Summary>Data do Lançamento previsto</Summary>
    Public Property DtLanPrevisto() As Date
        Get
            Return _dtLanPrevisto
        End Get
        Set(ByVal Valor As Date)
            If _dtLanPrevisto <> Valor Then
                _dtLanPrevisto = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<Summary>Informação para verificação de integridade do objeto na hora da alteração do registro</Summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the data setters, this one does not raise the change flag, so assigning a
            ' checksum alone never makes FoiAtualizado return True.
            _noCheckSum = value
        End Set
    End Property

    '''<Summary>Indica o tipo de edição do objeto na memória com o banco de dados</Summary>
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    '''<Summary>Indica que o objeto está em sincronização com o banco de dados master ou não</Summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    '''<Summary>Instância de acesso ao dados</Summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#Region " Métodos Públicos "

    '''<Summary> Limpa o objeto para o valor inicial</Summary>
    Public Sub Limpar()
        ' Writes the fields directly, bypassing the setters, so the change flag is not raised;
        ' edit mode, sync flag and database handle keep their current values.
        _cdPagamento = 0
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _noLanCcBancaria = 0
        _dtLanPrevisto = Date.MinValue
        _noCheckSum = 0
    End Sub


    '''<Summary> Método que verifica se o objeto foi atualizado no programa </Summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado

    End Function

    '''<Summary> Atualiza os dados do BD na BO </Summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Later data-access calls on this object use the new handle, and clones made afterwards by
        ' _clonarObjeto inherit it.
        _BDados = BDados

    End Sub

#End Region

#Region " Métodos Com interação com o Banco de Dados "

    '''<Summary>Método para consultar PagamentoPorLanCcBancaria de acordo com o Id</Summary>
    Friend Sub _consultar()
        ' All three key parts must be nonzero, otherwise it throws before touching the database.
        ' If no row comes back the fields keep their values, but the change flag is still cleared
        ' below.
        If Me.CdPagamento = 0 OrElse Me.CdPessoaUsuaria = 0 OrElse Me.NoLanCcBancaria = 0 Then
            Throw New Exception("Erro na consulta da PagamentoPorLanCcBancaria, não foi informado o código para pesquisa")
        End If

        Dim PagamentoPorLanCcBancariaDAL As IPagamentoPorLanCcBancariaDAL = FabricaDeDados.FabricarPagamentoPorLanCcBancariaDAL()
        Dim drPagamentoPorLanCcBancaria As Common.DbDataReader = Nothing

        Try
            drPagamentoPorLanCcBancaria = PagamentoPorLanCcBancariaDAL._consultar(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria, Me.NoLanCcBancaria)
            ' Only the first row is read; each column is copied to its property, with DBNull
            ' turned into 0 or False.
            If drPagamentoPorLanCcBancaria.Read Then

                If Not drPagamentoPorLanCcBancaria.Item("Cd_Pagamento") Is System.DBNull.Value Then
                    Me.CdPagamento = drPagamentoPorLanCcBancaria.Item("Cd_Pagamento")
                Else
                    Me.CdPagamento = 0
                End If
                If Not drPagamentoPorLanCcBancaria.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    Me.CdPessoaUsuaria = drPagamentoPorLanCcBancaria.Item("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If Not drPagamentoPorLanCcBancaria.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                    Me.IcSincronizado = drPagamentoPorLanCcBancaria.Item("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If
                If Not drPagamentoPorLanCcBancaria.Item("No_LanCcBancaria") Is System.DBNull.Value Then
                    Me.NoLanCcBancaria = drPagamentoPorLanCcBancaria.Item("No_LanCcBancaria")
                Else
                    Me.NoLanCcBancaria = 0
                End If
                If Not drPagamentoPorLanCcBancaria.Item("No_CheckSum") Is System.DBNull.Value Then
                    Me.NoCheckSum = drPagamentoPorLanCcBancaria.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Reached whether or not a row was found, so the object counts as unchanged right
            ' after any lookup.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on success and on failure; it is still Nothing if the DAL call
            ' itself threw.
            If Not drPagamentoPorLanCcBancaria Is Nothing Then
                drPagamentoPorLanCcBancaria.Close()
            End If
        End Try
    End Sub

    '''<Summary>Método para gravar PagamentoPorLanCcBancaria</Summary>
    Friend Sub _salvar()
        Try
            ' Incluindo goes straight to _incluir and Alterando to _alterar; any other mode asks
            ' _existe, updating an existing key or inserting a new one. On that fallback path the
            ' mode is not Alterando, so _validar skips the checksum test.
            If Me._noEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf Me._noEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else
                Dim PagamentoPorLanCcBancariaDAL As IPagamentoPorLanCcBancariaDAL = FabricaDeDados.FabricarPagamentoPorLanCcBancariaDAL()
                If PagamentoPorLanCcBancariaDAL._existe(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria, Me.NoLanCcBancaria) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '''<Summary>Método para incluir PagamentoPorLanCcBancaria</Summary>
    Friend Function _incluir() As Integer
        ' _validar runs before the insert, so a missing key aborts with ErroValidacaoException and
        ' nothing is written.
        Try
            Dim PagamentoPorLanCcBancariaDAL As IPagamentoPorLanCcBancariaDAL = FabricaDeDados.FabricarPagamentoPorLanCcBancariaDAL()
            'Valida os dados do objeto
            Me._validar()
            'Inclui a PagamentoPorLanCcBancaria no banco de dados
            PagamentoPorLanCcBancariaDAL._incluir(Me.BDados, Me)
            'Gera os lançamentos nas contas gerenciais quando o controle de ativo e passivo estiver ativo
            If Contexto.EmpresaUsuariaBO.IcControlarAtivoPassivoEmContaGerencial AndAlso Me.DtLanPrevisto >= Contexto.EmpresaUsuariaBO.DtInicioControleAtivoPassivoEmContaGerencial Then
                ' Runs only when the company enables asset/liability control and the planned date
                ' is on or after its start date; the management-account entries for this
                ' CdPagamento and CdPessoaUsuaria are deleted first, so they are rebuilt from
                ' scratch each time.
                PagamentoPorLanCcBancariaDAL._excluirLancamentoContaGerencial(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria)
                PagamentoPorLanCcBancariaDAL._incluirLancamentoContaGerencial(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria)
                ' The rebuilt entries and their counterparts must cancel out. Example: a sum of
                ' 1234.5 throws, with the difference shown with two decimals by the pattern, as
                ' 1,234.50 under US separators.
                Dim vlSomaLancamentos As Decimal = PagamentoPorLanCcBancariaDAL._consultarSomarLancamentoContaGerencial(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria)
                If vlSomaLancamentos <> 0 Then
                    Throw New Exception("Erro na soma dos lançamentos das contas gerenciais, soma dos lançamentos e contrapartida deve ser zero, diferença:" & Format(vlSomaLancamentos, "###,###,##0.00"))
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try

            ' Validation comes first, so a stale checksum or missing key stops the update before
            ' the extra reload in _registroFoiAlterado.
            Me._validar()

            Dim PagamentoPorLanCcBancariaDAL As IPagamentoPorLanCcBancariaDAL = FabricaDeDados.FabricarPagamentoPorLanCcBancariaDAL()
            ' Sends the update only when the stored row differs from memory in the fields
            ' _objetoEIgual compares.
            If Me._registroFoiAlterado = True Then
                PagamentoPorLanCcBancariaDAL._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim PagamentoPorLanCcBancariaDAL As IPagamentoPorLanCcBancariaDAL = FabricaDeDados.FabricarPagamentoPorLanCcBancariaDAL()
            ' Deletes by the three key parts alone; no validation runs first.
            PagamentoPorLanCcBancariaDAL._excluir(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria, Me.NoLanCcBancaria)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone copies the keys and IcSincronizado, then _consultar overwrites them with the
        ' stored row. Example: memory IcSincronizado True and stored False gives True, so the
        ' update proceeds. If no row is found, the clone keeps the copied values and the result is
        ' False. When IcSincronizando skipped validation, a zero key makes the clone's lookup
        ' throw here.
        Dim PagamentoPorLanCcBancariaBOAux As PagamentoPorLanCcBancariaBO = Me._clonarObjeto
        PagamentoPorLanCcBancariaBOAux._consultar()
        Return Not Me._objetoEIgual(PagamentoPorLanCcBancariaBOAux)
    End Function

    Friend Function _clonarObjeto() As PagamentoPorLanCcBancariaBO
        ' Shares this object's database handle; DtLanPrevisto, NoCheckSum and the edit mode are
        ' not copied.
        Dim PagamentoPorLanCcBancariaBOAux As New PagamentoPorLanCcBancariaBO(Me.BDados)

        With PagamentoPorLanCcBancariaBOAux
            .CdPagamento = Me.CdPagamento
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoLanCcBancaria = Me.NoLanCcBancaria

        End With

        Return PagamentoPorLanCcBancariaBOAux
    End Function

    ''' <summary>
    ''' Checks field by field and returns False at the first mismatch; DtLanPrevisto and NoCheckSum
    ''' play no part.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO) As Boolean
        With PagamentoPorLanCcBancariaBO

            If .CdPagamento <> Me.CdPagamento Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .NoLanCcBancaria <> Me.NoLanCcBancaria Then
                Return False

            End If
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorPagamentoPorLanCcBancaria(ByRef dal As IPagamentoPorLanCcBancariaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim PagamentoPorLanCcBancariaDAL As IPagamentoPorLanCcBancariaDAL = FabricaDeDados.FabricarPagamentoPorLanCcBancariaDAL()
        Dim exceptions As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False
        ' Synchronisation bypasses every check below, including the checksum test.
        If Me.IcSincronizando Then Exit Sub

        'Caso seja alteração
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
            ' In Alterando mode the stored checksum must equal the one loaded with the object; a
            ' difference means the record changed after it was read.
            Dim nCheckSumBDados = PagamentoPorLanCcBancariaDAL._obterNoCheckSum(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria, Me.NoLanCcBancaria)
            If (nCheckSumBDados <> Me.NoCheckSum) Then
                exceptions.Add(New ExceptionValidacaoVO("CdAbastecimento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        'verifica se a chave CdPessoaUsuaria esta preenchida
        If Me.CdPessoaUsuaria = 0 Then
            exceptions.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no PagamentoPorLanCcBancaria"))
            icErro = True
        End If
        'verifica se a chave CdPagamento esta preenchida
        If Me.CdPagamento = 0 Then
            exceptions.Add(New ExceptionValidacaoVO("CdPagamento", "Obrigatório CdPagamento no PagamentoPorLanCcBancaria"))
            icErro = True
        End If
        'verifica se a chave NoLanCcBancaria esta preenchida
        If Me.NoLanCcBancaria = 0 Then
            exceptions.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "Obrigatório NoLanCcBancaria no PagamentoPorLanCcBancaria"))
            icErro = True
        End If

        'Caso haja erros
        If icErro Then
            ' Errors are collected rather than thrown one by one, so a single exception lists
            ' every failed check; a new object with all keys zero reports three entries.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Pagamento Por LanCcBancaria {0}", Me.CdPagamento.ToString), Nothing, exceptions)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Looks up by CdPessoaUsuaria and NoLanCcBancaria, passing 0 for CdPagamento, and copies
    ''' CdPagamento and the other columns from the first returned row. It uses the same DBNull
    ''' mapping and flag reset as _consultar.
    ''' </summary>
    Friend Sub _consultarPagamentoPorLanCcBancaria()
        If Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da PagamentoPorLanCcBancaria, não foi informado o CdPessoaUsuaria para pesquisa")
        End If

        If Me.NoLanCcBancaria = 0 Then
            Throw New Exception("Erro na consulta da PagamentoPorLanCcBancaria, não foi informado o NoLanCcBancaria para pesquisa")
        End If

        Dim PagamentoPorLanCcBancariaDAL As IPagamentoPorLanCcBancariaDAL = FabricaDeDados.FabricarPagamentoPorLanCcBancariaDAL()
        Dim drPagamentoPorLanCcBancaria As Common.DbDataReader = Nothing

        Try
            drPagamentoPorLanCcBancaria = PagamentoPorLanCcBancariaDAL._consultar(Me.BDados, 0, Me.CdPessoaUsuaria, Me.NoLanCcBancaria)
            If drPagamentoPorLanCcBancaria.Read Then

                If Not drPagamentoPorLanCcBancaria.Item("Cd_Pagamento") Is System.DBNull.Value Then
                    Me.CdPagamento = drPagamentoPorLanCcBancaria.Item("Cd_Pagamento")
                Else
                    Me.CdPagamento = 0
                End If
                If Not drPagamentoPorLanCcBancaria.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    Me.CdPessoaUsuaria = drPagamentoPorLanCcBancaria.Item("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If Not drPagamentoPorLanCcBancaria.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                    Me.IcSincronizado = drPagamentoPorLanCcBancaria.Item("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If
                If Not drPagamentoPorLanCcBancaria.Item("No_LanCcBancaria") Is System.DBNull.Value Then
                    Me.NoLanCcBancaria = drPagamentoPorLanCcBancaria.Item("No_LanCcBancaria")
                Else
                    Me.NoLanCcBancaria = 0
                End If
                If Not drPagamentoPorLanCcBancaria.Item("No_CheckSum") Is System.DBNull.Value Then
                    Me.NoCheckSum = drPagamentoPorLanCcBancaria.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If Not drPagamentoPorLanCcBancaria Is Nothing Then
                drPagamentoPorLanCcBancaria.Close()
            End If
        End Try
    End Sub

End Class
