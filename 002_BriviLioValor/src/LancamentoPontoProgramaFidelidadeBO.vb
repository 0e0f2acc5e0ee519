' Holds one loyalty-point posting row in memory and moves it to and from the database through the
' ILancamentoPontoProgramaFidelidadeDAL built by FabricaDeDados, passing the held BancoDeDados to
' every call. The data property setters raise a dirty flag only when a value really changes, and
' _consultar fills the fields by key and then clears that flag. _salvar picks insert or update
' from NoEdicaoObjeto, or from an existence check when the mode is neither. An insert first
' obtains a key and, when no account code is set, creates a ContaFidelidadeBO. An update
' validates, compares against a fresh database copy, and writes the account and the row only when
' something differs.
Imports BriviLio.Valor.Dao
Imports BriviLio.Valor.Comum

''' <summary>
''' Zero acts as "not set" for numeric fields. Assigning Nothing to an Int32, Byte or Decimal stores
''' 0, and comparing one with Nothing tests for 0, so _consultar, _incluir and _validar all treat a
''' zero key or code as missing.
''' </summary>
Public Class LancamentoPontoProgramaFidelidadeBO
    Private _conexao As Common.DbConnection
    Private _cdAbastecimento As Int32
    Private _CdFuncionario As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdTipoNF As [Byte]
    Private _cdContaFidelidade As Int32
    Private _dsLancamentoPontoProgramaFidelidade As String
    Private _dtEmissao As DateTime
    Private _hrLancamento As DateTime
    Private _icSincronizado As Boolean
    Private _noCupomFiscal As Int32
    Private _noImpressora As [Byte]
    Private _noLancamentoPontoProgramaFidelidade As Int32
    Private _noModoIdentificacao As Int32
    Private _noNota As Int32
    Private _noOperacao As Int32
    Private _noResgateProgramaFidelidade As Int32
    Private _qtPonto As Decimal
    Private _qtSaldo As Decimal
    Private _vlCompra As Decimal
    Private _dsModoIdentificacao As String
    Private _CdClienteFidelidade As Int32
    Private _nmFuncionario As String
    Private _cdVeiculo As String
    Private _nmClienteFidelidade As String
    Private _dsOperacao As String

    ''' <summary>
    ''' Checksum read by _consultar. In Atualizar mode, _validar compares it with the stored value
    ''' before an update, so a copy loaded before another change is refused.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Selects the path taken by _salvar, and turns on the checksum test in _validar when it is
    ''' Atualizar. The save methods never change it themselves.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any check. _incluirContaFidelidade also copies it onto
    ''' the new ContaFidelidadeBO.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Context handed to every DAL call, to clones and to ContaFidelidadeBO instances.
    ''' DefinirBDados can replace it.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Dirty flag. Nothing gives False for a Boolean, so a new instance starts clean; the data
    ''' setters raise it and _consultar clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' This setter, like every data property setter down to DsOperacao, writes the field and marks
    ''' the object dirty only when the new value differs. Assigning the same value twice therefore
    ''' leaves FoiAtualizado as it was.
    ''' </summary>
    Public Property CdAbastecimento() As Int32
        Get
            Return Me._cdAbastecimento
        End Get
        Set(ByVal value As Int32)
            If (Me._cdAbastecimento <> value) Then
                Me._cdAbastecimento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFuncionario() As Int32
        Get
            Return Me._CdFuncionario
        End Get
        Set(ByVal value As Int32)
            If (Me._CdFuncionario <> value) Then
                Me._CdFuncionario = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Int32
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            If (Me._cdPessoaUsuaria <> value) Then
                Me._cdPessoaUsuaria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoNF() As [Byte]
        Get
            Return Me._cdTipoNF
        End Get
        Set(ByVal value As [Byte])
            If (Me._cdTipoNF <> value) Then
                Me._cdTipoNF = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdContaFidelidade() As Int32
        Get
            Return Me._cdContaFidelidade
        End Get
        Set(ByVal value As Int32)
            If (Me._cdContaFidelidade <> value) Then
                Me._cdContaFidelidade = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String setters compare with VB's &lt;&gt;, which treats Nothing and an empty string as
    ''' equal. Replacing Nothing with String.Empty therefore does not mark the object dirty.
    ''' </summary>
    Public Property DsLancamentoPontoProgramaFidelidade() As String
        Get
            Return Me._dsLancamentoPontoProgramaFidelidade
        End Get
        Set(ByVal value As String)
            If (Me._dsLancamentoPontoProgramaFidelidade <> value) Then
                Me._dsLancamentoPontoProgramaFidelidade = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' A Nothing DateTime is DateTime.MinValue, which is what _consultar stores when Dt_Emissao is
    ''' null.
    ''' </summary>
    Public Property DtEmissao() As DateTime
        Get
            Return Me._dtEmissao
        End Get
        Set(ByVal value As DateTime)
            If (Me._dtEmissao <> value) Then
                Me._dtEmissao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrLancamento() As DateTime
        Get
            Return Me._hrLancamento
        End Get
        Set(ByVal value As DateTime)
            If (Me._hrLancamento <> value) Then
                Me._hrLancamento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If (Me._icSincronizado <> value) Then
                Me._icSincronizado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCupomFiscal() As Int32
        Get
            Return Me._noCupomFiscal
        End Get
        Set(ByVal value As Int32)
            If (Me._noCupomFiscal <> value) Then
                Me._noCupomFiscal = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoImpressora() As [Byte]
        Get
            Return Me._noImpressora
        End Get
        Set(ByVal value As [Byte])
            If (Me._noImpressora <> value) Then
                Me._noImpressora = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLancamentoPontoProgramaFidelidade() As Int32
        Get
            Return Me._noLancamentoPontoProgramaFidelidade
        End Get
        Set(ByVal value As Int32)
            If (Me._noLancamentoPontoProgramaFidelidade <> value) Then
                Me._noLancamentoPontoProgramaFidelidade = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoModoIdentificacao() As Int32
        Get
            Return Me._noModoIdentificacao
        End Get
        Set(ByVal value As Int32)
            If (Me._noModoIdentificacao <> value) Then
                Me._noModoIdentificacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNota() As Int32
        Get
            Return Me._noNota
        End Get
        Set(ByVal value As Int32)
            If (Me._noNota <> value) Then
                Me._noNota = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoOperacao() As Int32
        Get
            Return Me._noOperacao
        End Get
        Set(ByVal value As Int32)
            If (Me._noOperacao <> value) Then
                Me._noOperacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoResgateProgramaFidelidade() As Int32
        Get
            Return Me._noResgateProgramaFidelidade
        End Get
        Set(ByVal value As Int32)
            If (Me._noResgateProgramaFidelidade <> value) Then
                Me._noResgateProgramaFidelidade = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtPonto() As Decimal
        Get
            Return Me._qtPonto
        End Get
        Set(ByVal value As Decimal)
            If (Me._qtPonto <> value) Then
                Me._qtPonto = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtSaldo() As Decimal
        Get
            Return Me._qtSaldo
        End Get
        Set(ByVal value As Decimal)
            If (Me._qtSaldo <> value) Then
                Me._qtSaldo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCompra() As Decimal
        Get
            Return Me._vlCompra
        End Get
        Set(ByVal value As Decimal)
            If (Me._vlCompra <> value) Then
                Me._vlCompra = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsModoIdentificacao() As String
        Get
            Return Me._dsModoIdentificacao
        End Get
        Set(ByVal value As String)
            If Me._dsModoIdentificacao <> value Then
                Me._dsModoIdentificacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdClienteFidelidade() As Int32
        Get
            Return Me._CdClienteFidelidade
        End Get
        Set(ByVal value As Int32)
            If (Me._CdClienteFidelidade <> value) Then
                Me._CdClienteFidelidade = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFuncionario() As String
        Get
            Return Me._nmFuncionario
        End Get
        Set(ByVal value As String)
            If Me._nmFuncionario <> value Then
                Me._nmFuncionario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdVeiculo() As String
        Get
            Return Me._cdVeiculo
        End Get
        Set(ByVal value As String)
            If Me._cdVeiculo <> value Then
                Me._cdVeiculo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmClienteFidelidade() As String
        Get
            Return Me._nmClienteFidelidade
        End Get
        Set(ByVal value As String)
            If Me._nmClienteFidelidade <> value Then
                Me._nmClienteFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsOperacao() As String
        Get
            Return Me._dsOperacao
        End Get
        Set(ByVal value As String)
            If Me._dsOperacao <> value Then
                Me._dsOperacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter and the next two store the value without raising the dirty flag. Changing the
    ''' checksum, the edit mode or the sync state alone never counts as a data change.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Int32)
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


    ''' <summary>
    ''' Resets through the backing fields and bypasses the setters, so the dirty flag keeps whatever
    ''' value it had. Numeric fields become 0, dates become DateTime.MinValue, the Boolean becomes
    ''' False and the listed strings become empty.
    ''' </summary>
    Public Sub Limpar()
        _cdAbastecimento = Nothing
        _CdFuncionario = Nothing
        _cdPessoaUsuaria = Nothing
        _cdTipoNF = Nothing
        _cdContaFidelidade = Nothing
        _dsLancamentoPontoProgramaFidelidade = String.Empty
        _dtEmissao = Nothing
        _hrLancamento = Nothing
        _icSincronizado = Nothing
        _noCupomFiscal = Nothing
        _noImpressora = Nothing
        _noLancamentoPontoProgramaFidelidade = Nothing
        _noModoIdentificacao = Nothing
        _noNota = Nothing
        _noOperacao = Nothing
        _noResgateProgramaFidelidade = Nothing
        _qtPonto = Nothing
        _qtSaldo = Nothing
        _vlCompra = Nothing
        _CdClienteFidelidade = Nothing
        _nmClienteFidelidade = String.Empty
        _nmFuncionario = String.Empty
        _cdVeiculo = String.Empty
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True when any data setter changed a value since construction or since the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later DAL calls use the new context, and so do clones and account objects created
    ''' afterwards, since they take it from BDados.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    
    ''' <summary>
    ''' Reloads this object from the database, filtered only by NoLancamentoPontoProgramaFidelidade.
    ''' _registroFoiAlterado calls it on a clone.
    ''' </summary>
    Friend Sub _consultar()
        ' A key of 0 counts as missing and stops the query before the DAL is created.
        If Me.NoLancamentoPontoProgramaFidelidade = Nothing Then Throw New Exception("Erro na consulta da LancamentoPontoProgramaFidelidade, não foi informado o código para pesquisa")

        Dim _dao As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL()

        Dim reader As Common.DbDataReader = Nothing
        Try
            ' Every filter argument except the key is passed empty, so the posting number alone
            ' selects the row.
            reader = _dao._consultar(Me.BDados, Nothing, Nothing, Nothing, Nothing, Nothing, "", "",
                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Me.NoLancamentoPontoProgramaFidelidade,
                                     Nothing, Nothing, Nothing, Nothing)

            ' Only the first row is read. When no row comes back, the fields keep their current
            ' values, and the dirty flag is still cleared below.
            If reader.Read Then

                ' Each column goes through its setter. DBNull maps to 0, DateTime.MinValue, False
                ' or String.Empty, so loading raises the dirty flag as it goes.
                If Not reader("Cd_Abastecimento") Is DBNull.Value Then
                    Me.CdAbastecimento = reader("Cd_Abastecimento")
                Else
                    Me.CdAbastecimento = Nothing
                End If
                If Not reader("Cd_Funcionario") Is DBNull.Value Then
                    Me.CdFuncionario = reader("Cd_Funcionario")
                Else
                    Me.CdFuncionario = Nothing
                End If
                If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not reader("Cd_TipoNF") Is DBNull.Value Then
                    Me.CdTipoNF = reader("Cd_TipoNF")
                Else
                    Me.CdTipoNF = Nothing
                End If
                If Not reader("Cd_ContaFidelidade") Is DBNull.Value Then
                    Me.CdContaFidelidade = reader("Cd_ContaFidelidade")
                Else
                    Me.CdContaFidelidade = Nothing
                End If
                If Not reader("Ds_LancamentoPontoProgramaFidelidade") Is DBNull.Value Then
                    Me.DsLancamentoPontoProgramaFidelidade = reader("Ds_LancamentoPontoProgramaFidelidade")
                Else
                    Me.DsLancamentoPontoProgramaFidelidade = String.Empty
                End If
                If Not reader("Dt_Emissao") Is DBNull.Value Then
                    Me.DtEmissao = reader("Dt_Emissao")
                Else
                    Me.DtEmissao = Nothing
                End If
                If Not reader("Hr_Lancamento") Is DBNull.Value Then
                    Me.HrLancamento = reader("Hr_Lancamento")
                Else
                    Me.HrLancamento = Nothing
                End If
                If Not reader("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = reader("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not reader("No_CupomFiscal") Is DBNull.Value Then
                    Me.NoCupomFiscal = reader("No_CupomFiscal")
                Else
                    Me.NoCupomFiscal = Nothing
                End If
                If Not reader("No_Impressora") Is DBNull.Value Then
                    Me.NoImpressora = reader("No_Impressora")
                Else
                    Me.NoImpressora = Nothing
                End If
                If Not reader("No_LancamentoPontoProgramaFidelidade") Is DBNull.Value Then
                    Me.NoLancamentoPontoProgramaFidelidade = reader("No_LancamentoPontoProgramaFidelidade")
                Else
                    Me.NoLancamentoPontoProgramaFidelidade = Nothing
                End If
                If Not reader("No_ModoIdentificacao") Is DBNull.Value Then
                    Me.NoModoIdentificacao = reader("No_ModoIdentificacao")
                Else
                    Me.NoModoIdentificacao = Nothing
                End If
                If Not reader("No_Nota") Is DBNull.Value Then
                    Me.NoNota = reader("No_Nota")
                Else
                    Me.NoNota = Nothing
                End If
                If Not reader("No_Operacao") Is DBNull.Value Then
                    Me.NoOperacao = reader("No_Operacao")
                Else
                    Me.NoOperacao = Nothing
                End If
                If Not reader("No_ResgateProgramaFidelidade") Is DBNull.Value Then
                    Me.NoResgateProgramaFidelidade = reader("No_ResgateProgramaFidelidade")
                Else
                    Me.NoResgateProgramaFidelidade = Nothing
                End If
                If Not reader("Qt_Ponto") Is DBNull.Value Then
                    Me.QtPonto = reader("Qt_Ponto")
                Else
                    Me.QtPonto = Nothing
                End If
                If Not reader("Qt_Saldo") Is DBNull.Value Then
                    Me.QtSaldo = reader("Qt_Saldo")
                Else
                    Me.QtSaldo = Nothing
                End If
                If Not reader("Vl_Compra") Is DBNull.Value Then
                    Me.VlCompra = reader("Vl_Compra")
                Else
                    Me.VlCompra = Nothing
                End If
                If Not reader("Ds_ModoIdentificacao") Is DBNull.Value Then
                    Me.DsModoIdentificacao = reader("Ds_ModoIdentificacao")
                Else
                    Me.DsModoIdentificacao = String.Empty
                End If
                If Not reader("Ds_Operacao") Is DBNull.Value Then
                    Me.DsOperacao = reader("Ds_Operacao")
                Else
                    Me.DsOperacao = String.Empty
                End If
                If Not reader("Cd_ClienteFidelidade") Is DBNull.Value Then
                    Me.CdClienteFidelidade = reader("Cd_ClienteFidelidade")
                Else
                    Me.CdClienteFidelidade = Nothing
                End If
                If Not reader("Nm_ClienteFidelidade") Is DBNull.Value Then
                    Me.NmClienteFidelidade = reader("Nm_ClienteFidelidade")
                Else
                    Me.NmClienteFidelidade = String.Empty
                End If
                If Not reader("Nm_Funcionario") Is DBNull.Value Then
                    Me.NmFuncionario = reader("Nm_Funcionario")
                Else
                    Me.NmFuncionario = String.Empty
                End If
                If Not reader("Cd_Veiculo") Is DBNull.Value Then
                    Me.CdVeiculo = reader("Cd_Veiculo")
                Else
                    Me.CdVeiculo = String.Empty
                End If
                ' The checksum uses its plain setter; _validar later checks this loaded value
                ' against the database.
                If Not reader("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = reader("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If
            End If

            ' Cleared after loading, so values just read from the database do not count as changes
            ' made by the caller.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on every path, including when the DAL call or a column read
            ' throws.
            If (Not reader Is Nothing) Then
                reader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Incluir always inserts and Atualizar always updates. For any other mode, the DAL's _existe
    ''' check on the current key decides: update when it reports the row present, insert otherwise.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Atualizar Then
                Me._alterar()
            Else

                Dim _dao As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL()
                
                If (_dao._existe(Me.BDados, Me.NoLancamentoPontoProgramaFidelidade)) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    
    ''' <summary>
    ''' Inserts the row and returns its key. _validar rejects a zero key or a zero account code, so
    ''' both are filled before it runs.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim _dao As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL()
            
            ' A zero key is replaced by a new identifier from the DAL; a nonzero key set by the
            ' caller is kept as is.
            If Me.NoLancamentoPontoProgramaFidelidade = Nothing Then
                Me.NoLancamentoPontoProgramaFidelidade = _consultarIdentificadorLancamentoPontoProgramaFidelidade(_dao)
            End If

            'grava contafidelidade se tiver novo
            If Me.CdContaFidelidade = Nothing Then
                ' The new account is built from NoTipoContaFidelidade, CdVeiculo and
                ' CdClienteFidelidade, and its code is written back into CdContaFidelidade.
                _incluirContaFidelidade()
            End If

            ' The checksum test runs only in Atualizar mode, so an insert from Incluir mode checks
            ' just the required fields.
            _validar()

            ' The object itself is passed to the DAL after validation, so any field assigned above
            ' is included.
            _dao._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return Me.NoLancamentoPontoProgramaFidelidade
    End Function

    ''' <summary>
    ''' Updates the row and returns its key, or Nothing when the stored row already matches. It is
    ''' declared without a return type, so the result is an Object.
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Validation comes first, so a checksum mismatch or a missing required field stops the
            ' update before any extra read or account write.
            _validar()

            Dim _dao As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL()
            ' Costs one extra read: the row is reloaded into a clone and compared. When nothing
            ' differs, neither the account nor the row is written.
            If Not (_registroFoiAlterado()) Then Exit Function

            ' The account's vehicle and client are saved before the posting row itself.
            _alterarContaFidelidade()
            _dao._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

        Return Me.NoLancamentoPontoProgramaFidelidade
    End Function

    ''' <summary>
    ''' Deletes by key only; no other field is passed to the DAL.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim _dao As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL()
            _dao._excluir(Me.BDados, Me.NoLancamentoPontoProgramaFidelidade)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' True when the stored row differs from this object in any compared field. The clone carries
    ''' the key, its _consultar overwrites the copied values with the stored ones, and comparing the
    ''' two then exposes what this instance changed. When no row is found, the clone keeps the
    ''' copied values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objBD As LancamentoPontoProgramaFidelidadeBO = Me._clonarObjeto()
        objBD._consultar()

        Return Not Me._objetoEIgual(objBD)
    End Function

    ''' <summary>
    ''' Copies the key and the compared data fields through the setters into a new instance that
    ''' shares the same BancoDeDados. Names, DsModoIdentificacao, DsOperacao, the checksum, the mode
    ''' flags and NoTipoContaFidelidade stay at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As LancamentoPontoProgramaFidelidadeBO
        Dim objTabela As New LancamentoPontoProgramaFidelidadeBO(Me.BDados)

            With objTabela

                 .CdAbastecimento = Me.CdAbastecimento 
                 .CdFuncionario = Me.CdFuncionario 
                 .CdPessoaUsuaria = Me.CdPessoaUsuaria 
                 .CdTipoNF = Me.CdTipoNF 
                 .CdContaFidelidade = Me.CdContaFidelidade 
                 .DsLancamentoPontoProgramaFidelidade = Me.DsLancamentoPontoProgramaFidelidade 
                 .DtEmissao = Me.DtEmissao 
                 .HrLancamento = Me.HrLancamento 
                 .IcSincronizado = Me.IcSincronizado 
                 .NoCupomFiscal = Me.NoCupomFiscal 
                 .NoImpressora = Me.NoImpressora 
                 .NoLancamentoPontoProgramaFidelidade = Me.NoLancamentoPontoProgramaFidelidade 
                 .NoModoIdentificacao = Me.NoModoIdentificacao 
                 .NoNota = Me.NoNota 
                 .NoOperacao = Me.NoOperacao 
                 .NoResgateProgramaFidelidade = Me.NoResgateProgramaFidelidade 
                 .QtPonto = Me.QtPonto 
                 .QtSaldo = Me.QtSaldo 
                 .VlCompra = Me.VlCompra
                 .CdVeiculo = Me.CdVeiculo
                 .CdClienteFidelidade = Me.CdClienteFidelidade


            End With

        Return objTabela
    End Function

    ''' <summary>
    ''' Checks the same fields the clone copies, in order, and returns at the first difference.
    ''' Example: if every field matches except QtPonto, 10 here against 12 stored, the result is
    ''' False. String fields use VB =, so Nothing and an empty string compare equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LancamentoPontoProgramaFidelidadeBO As LancamentoPontoProgramaFidelidadeBO) As Boolean
        With LancamentoPontoProgramaFidelidadeBO

             If Not (.CdAbastecimento = Me.CdAbastecimento) Then 
                  Return False
             ElseIf Not (.CdFuncionario = Me.CdFuncionario) Then 
                  Return False
             ElseIf Not (.CdPessoaUsuaria = Me.CdPessoaUsuaria) Then 
                  Return False
             ElseIf Not (.CdTipoNF = Me.CdTipoNF) Then 
                  Return False
             ElseIf Not (.CdContaFidelidade = Me.CdContaFidelidade) Then 
                  Return False
             ElseIf Not (.DsLancamentoPontoProgramaFidelidade = Me.DsLancamentoPontoProgramaFidelidade) Then 
                  Return False
             ElseIf Not (.DtEmissao = Me.DtEmissao) Then 
                  Return False
             ElseIf Not (.HrLancamento = Me.HrLancamento) Then 
                  Return False
             ElseIf Not (.IcSincronizado = Me.IcSincronizado) Then 
                  Return False
             ElseIf Not (.NoCupomFiscal = Me.NoCupomFiscal) Then 
                  Return False
             ElseIf Not (.NoImpressora = Me.NoImpressora) Then 
                  Return False
             ElseIf Not (.NoLancamentoPontoProgramaFidelidade = Me.NoLancamentoPontoProgramaFidelidade) Then 
                  Return False
             ElseIf Not (.NoModoIdentificacao = Me.NoModoIdentificacao) Then 
                  Return False
             ElseIf Not (.NoNota = Me.NoNota) Then 
                  Return False
             ElseIf Not (.NoOperacao = Me.NoOperacao) Then 
                  Return False
             ElseIf Not (.NoResgateProgramaFidelidade = Me.NoResgateProgramaFidelidade) Then 
                  Return False
             ElseIf Not (.QtPonto = Me.QtPonto) Then 
                  Return False
             ElseIf Not (.QtSaldo = Me.QtSaldo) Then 
                  Return False
             ElseIf Not (.VlCompra = Me.VlCompra) Then 
                  Return False
             ElseIf Not (.CdVeiculo = Me.CdVeiculo) Then
                  Return False
             ElseIf Not (.CdClienteFidelidade = Me.CdClienteFidelidade) Then
                  Return False
             End If

        End With

        Return True
    End Function

    ''' <summary>
    ''' Asks the DAL for a new posting number. _incluir calls it only when the key is 0.
    ''' </summary>
    Private Function _consultarIdentificadorLancamentoPontoProgramaFidelidade(ByRef dal As ILancamentoPontoProgramaFidelidadeDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Account type for a newly created account. _consultar does not load it, Limpar does not reset
    ''' it, and only _incluirContaFidelidade reads it, so set it before an insert that must create
    ''' an account.
    ''' </summary>
    Public Property NoTipoContaFidelidade() As Int32
        Get
            Return Me._NoTipoContaFidelidade
        End Get
        Set(ByVal value As Int32)
            If (Me._NoTipoContaFidelidade <> value) Then
                Me._NoTipoContaFidelidade = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _NoTipoContaFidelidade As Int32

    ''' <summary>
    ''' Collects every failed rule into one list and throws a single ErroValidacaoException, so the
    ''' caller sees all problems at once. Example: CdFuncionario 0 and QtPonto 0 give two entries in
    ''' the list.
    ''' </summary>
    Private Sub _validar()
        Dim _dao As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL()
        Dim exceptionsVO As New List(Of ExceptionValidacaoVO)

        Dim exGerada As Boolean = False

        ' While synchronising, every check is skipped, including the checksum test.
        If Me.IcSincronizando = True Then Return

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Atualizar Then
            ' The checksum loaded with this object must equal the one the DAL reports for the
            ' stored row. If it differs, the update is refused and the caller has to reload before
            ' editing again.
            If Not _dao._obterNoCheckSum(Me.BDados, Me.NoLancamentoPontoProgramaFidelidade) = Me.NoCheckSum Then
                exceptionsVO.Add(New ExceptionValidacaoVO("NoLancamentoPontoProgramaFidelidade", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                exGerada = True
            End If
        End If

        If Me.NoLancamentoPontoProgramaFidelidade = Nothing Then
            exceptionsVO.Add(New ExceptionValidacaoVO("NoLancamentoPontoProgramaFidelidade", "Obrigatório"))
            exGerada = True
        End If

        If Me.CdFuncionario = Nothing Then
            exceptionsVO.Add(New ExceptionValidacaoVO("CdFuncionario", "Obrigatório"))
            exGerada = True
        End If

        ' QtPonto is a Decimal, so a value of 0 counts as missing and is rejected.
        If Me.QtPonto = Nothing Then
            exceptionsVO.Add(New ExceptionValidacaoVO("QtPonto", "Obrigatório"))
            exGerada = True
        End If

        If Me.CdContaFidelidade = Nothing Then
            exceptionsVO.Add(New ExceptionValidacaoVO("CdContaFidelidade", "Obrigatório"))
            exGerada = True
        End If

        If exGerada Then
            ' The message includes the key, which reads 0 when the key itself was the missing
            ' field.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.NoLancamentoPontoProgramaFidelidade.ToString), Nothing, exceptionsVO)
        End If

    End Sub

    ''' <summary>
    ''' Creates the account with a zero code so that its own insert can assign one. The code is then
    ''' copied back through the setter, which marks this object dirty.
    ''' </summary>
    Private Function _incluirContaFidelidade() As Int32
        
        Dim objBO As New ContaFidelidadeBO(Me.BDados)

        objBO.CdContaFidelidade = Nothing

        objBO.NoTipoContaFidelidade = Me.NoTipoContaFidelidade 
        objBO.CdVeiculo = Me.CdVeiculo 
        objBO.CdClienteFidelidade = Me.CdClienteFidelidade 

        ' The sync flag is passed on to the account object before its insert runs.
        objBO.IcSincronizando = Me.IcSincronizando

        objBO._incluir()

        ' A code that is still 0 after the insert is treated as a failure and raised as an
        ' exception.
        If objBO.CdContaFidelidade <> Nothing Then
            Me.CdContaFidelidade = objBO.CdContaFidelidade
        Else
            Throw New Exception("Erro ao incluir o Conta Fidelidade o valor Cd_ContaFidelidade é : " & objBO.CdContaFidelidade.ToString)
        End If

        Return objBO.CdContaFidelidade
    End Function

    ''' <summary>
    ''' Loads the existing account by code, overwrites only vehicle and client, and saves it, so
    ''' every other account field keeps its stored value.
    ''' </summary>
    Private Function _alterarContaFidelidade() As Int32
        Dim objBO As New ContaFidelidadeBO(Me.BDados)

        objBO.CdContaFidelidade = Me.CdContaFidelidade

        objBO._consultar()

        objBO.CdVeiculo = Me.CdVeiculo 
        objBO.CdClienteFidelidade = Me.CdClienteFidelidade 

        objBO._alterar()

        ' As with the insert, a code of 0 after saving is raised as an exception; otherwise the
        ' code is written back through the setter.
        If objBO.CdContaFidelidade <> Nothing Then
            Me.CdContaFidelidade = objBO.CdContaFidelidade
        Else
            Throw New Exception("Erro ao incluir o Conta Fidelidade o valor Cd_ContaFidelidade é : " & objBO.CdContaFidelidade.ToString)
        End If

        Return objBO.CdContaFidelidade
    End Function


End Class
