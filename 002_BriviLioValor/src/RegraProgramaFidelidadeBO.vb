' Holds one loyalty-program rule row and moves it between memory and the database through the
' data-access layer built by FabricaDeDados. _consultar fills the fields by user and rule code.
' _salvar chooses insert or update and passes through _validar before writing. The class also
' manages the rule's child product rows (RegraProgramaFidelidadeProdutoBO), and shares its
' BancoDeDados holder with them. The public methods open the connection, call a Friend
' counterpart, and close it in Finally, so the Friend methods expect an open connection. A dirty
' flag set by the setters tracks edits, and a stored checksum guards updates against stale data.
Imports BriviLio.Valor.Dados
Imports BriviLio.Valor.Comum


''' <summary>
''' Instances can only be built inside this assembly, through the Friend constructor that takes the
''' BancoDeDados holder.
''' </summary>
Public Class RegraProgramaFidelidadeBO

#Region " Propriedades "

    Private _conexao As Common.DbConnection

    ''' <summary>
    ''' Integer code fields hold 0 when unset, and assigning Nothing to them also yields 0. The
    ''' validation checks against Nothing are therefore zero checks.
    ''' </summary>
    Private _cdCliente As Integer
    Private _cdClienteFidelidade As Integer
    Private _cdGrupoCliente As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdRegraProgramaFidelidade As Integer
    Private _cdTipoVenda As Integer
    Private _icAtivo As Integer
    Private _dsAtivo As String
    ''' <summary>
    ''' Boolean sync marker copied to and from Ic_Sincronizado. Nothing assigned to it becomes
    ''' False.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _noPublicoAlvo As Integer
    Private _nmPessoa As String
    Private _dsTipoVenda As String
    Private _nmGrupoCliente As String
    Private _dsPublicoalvo As String
    Private _qtCasaDecimaisParaPontosFidelidade As Integer
    ''' <summary>
    ''' Row version read from No_CheckSum. On an Alterar save, _validar compares it with the value
    ''' now stored for the same key and rejects the save if they differ.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the path in _salvar: Incluir inserts, Alterar updates, and any other value lets the
    ''' DAL's existence check decide.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so saves skip every check, the checksum included.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Passed to every DAL call and handed to child product objects, so they all work on the
    ''' connection the public methods opened.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag. The setters raise it when a value really changes, _consultar clears it at its
    ''' end, and FoiAtualizado reads it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Each flagged setter compares before assigning. Writing the same value again leaves the dirty
    ''' flag as it was.
    ''' </summary>
    Public Property CdCliente() As Integer
        Get
            Return _cdCliente
        End Get
        Set(ByVal Value As Integer)
            If _cdCliente <> Value Then
                _icFoiAtualizado = True
                _cdCliente = Value
            End If
        End Set
    End Property
    Public Property CdClienteFidelidade() As Integer
        Get
            Return _cdClienteFidelidade
        End Get
        Set(ByVal Value As Integer)
            If _cdClienteFidelidade <> Value Then
                _icFoiAtualizado = True
                _cdClienteFidelidade = Value
            End If
        End Set
    End Property
    Public Property CdGrupoCliente() As Integer
        Get
            Return _cdGrupoCliente
        End Get
        Set(ByVal Value As Integer)
            If _cdGrupoCliente <> Value Then
                _icFoiAtualizado = True
                _cdGrupoCliente = Value
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If _cdPessoaUsuaria <> Value Then
                _icFoiAtualizado = True
                _cdPessoaUsuaria = Value
            End If
        End Set
    End Property
    Public Property CdRegraProgramaFidelidade() As Integer
        Get
            Return _cdRegraProgramaFidelidade
        End Get
        Set(ByVal Value As Integer)
            If _cdRegraProgramaFidelidade <> Value Then
                _icFoiAtualizado = True
                _cdRegraProgramaFidelidade = Value
            End If
        End Set
    End Property
    Public Property CdTipoVenda() As Integer
        Get
            Return _cdTipoVenda
        End Get
        Set(ByVal Value As Integer)
            If _cdTipoVenda <> Value Then
                _icFoiAtualizado = True
                _cdTipoVenda = Value
            End If
        End Set
    End Property
    Public Property IcAtivo() As Integer
        Get
            Return _icAtivo
        End Get
        Set(ByVal Value As Integer)
            If _icAtivo <> Value Then
                _icFoiAtualizado = True
                _icAtivo = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' VB string comparison treats Nothing and an empty string as equal. Switching between the two
    ''' therefore does not raise the dirty flag.
    ''' </summary>
    Public Property DsAtivo() As String
        Get
            Return _dsAtivo
        End Get
        Set(ByVal Value As String)
            If _dsAtivo <> Value Then
                _icFoiAtualizado = True
                _dsAtivo = Value
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado <> Value Then
                _icFoiAtualizado = True
                _icSincronizado = Value
            End If
        End Set
    End Property
    Public Property NoPublicoAlvo() As Integer
        Get
            Return _noPublicoAlvo
        End Get
        Set(ByVal Value As Integer)
            If _noPublicoAlvo <> Value Then
                _icFoiAtualizado = True
                _noPublicoAlvo = Value
            End If
        End Set
    End Property
    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal Value As String)
            If _nmPessoa <> Value Then
                _icFoiAtualizado = True
                _nmPessoa = Value
            End If
        End Set
    End Property
    Public Property DsTipoVenda() As String
        Get
            Return _dsTipoVenda
        End Get
        Set(ByVal Value As String)
            If _dsTipoVenda <> Value Then
                _icFoiAtualizado = True
                _dsTipoVenda = Value
            End If
        End Set
    End Property
    Public Property NmGrupoCliente() As String
        Get
            Return _nmGrupoCliente
        End Get
        Set(ByVal Value As String)
            If _nmGrupoCliente <> Value Then
                _icFoiAtualizado = True
                _nmGrupoCliente = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' This setter stores the value without comparing it and never raises the dirty flag.
    ''' </summary>
    Public Property DsPublicoalvo() As String
        Get
            Return _dsPublicoalvo
        End Get
        Set(ByVal Value As String)
            _dsPublicoalvo = Value
        End Set
    End Property
    Public Property QtCasaDecimaisParaPontosFidelidade() As Integer
        Get
            Return _qtCasaDecimaisParaPontosFidelidade
        End Get
        Set(ByVal Value As Integer)
            If _qtCasaDecimaisParaPontosFidelidade <> Value Then
                _icFoiAtualizado = True
                _qtCasaDecimaisParaPontosFidelidade = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Checksum, edit mode and sync mode are bookkeeping values: their setters assign directly and
    ''' never mark the object as edited.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            _noCheckSum = Value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property


    ''' <summary>
    ''' Read-only here. It is set by the constructor or replaced through DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the data fields through the backing fields, so the dirty flag is not raised. DsAtivo,
    ''' edit mode, sync mode, BDados and the dirty flag itself keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _cdCliente = 0
        _cdClienteFidelidade = 0
        _cdGrupoCliente = 0
        _cdPessoaUsuaria = 0
        _cdRegraProgramaFidelidade = 0
        _cdTipoVenda = 0
        _icAtivo = 0
        _icSincronizado = Nothing
        _noPublicoAlvo = 0
        _nmPessoa = String.Empty
        _dsTipoVenda = String.Empty
        _nmGrupoCliente = String.Empty
        _dsPublicoalvo = String.Empty
        _qtCasaDecimaisParaPontosFidelidade = 0
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True once any flagged setter has changed a value since the object was built or last loaded
    ''' by _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
#End Region

    ''' <summary>
    ''' Lets an object built elsewhere, such as a product row from a list, be pointed at this
    ''' holder. Only the reference is stored.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads this rule by CdPessoaUsuaria and CdRegraProgramaFidelidade, which must be set first.
    ''' If no row comes back, the fields keep whatever they held before.
    ''' </summary>
    Friend Sub _consultar()
        ' Both key parts are required. A zero in either throws before any DAL object is created.
        If Me.CdPessoaUsuaria = 0 Or Me.CdRegraProgramaFidelidade = 0 Then
            Throw New Exception("Erro na consulta da RegraProgramaFidelidade, não foi informado o código para pesquisa")
        End If
        Dim myDAL As IRegraProgramaFidelidadeDAL
        Dim dr As Common.DbDataReader = Nothing
        myDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeDAL()
        Try
            With myDAL
                ' Only the user and rule codes go to the DAL; every other positional argument is
                ' zero.
                dr = ._consultar(Me.BDados, 0, 0, 0, Me.CdPessoaUsuaria, Me.CdRegraProgramaFidelidade, 0, 0, 0)
            End With
            ' Only the first row returned is read.
            If dr.Read Then
                ' Each column is mapped with a DBNull check: Integer columns fall back to 0,
                ' Boolean to False, strings to empty and the checksum to 0. For example, a NULL
                ' Cd_GrupoCliente leaves CdGrupoCliente at 0, which _validar later rejects when
                ' NoPublicoAlvo is 2.
                If Not dr("Cd_Cliente") Is DBNull.Value Then
                    Me.CdCliente = CType(dr("Cd_Cliente"), Integer)
                Else
                    Me.CdCliente = Nothing
                End If
                If Not dr("Cd_ClienteFidelidade") Is DBNull.Value Then
                    Me.CdClienteFidelidade = CType(dr("Cd_ClienteFidelidade"), Integer)
                Else
                    Me.CdClienteFidelidade = Nothing
                End If
                If Not dr("Cd_GrupoCliente") Is DBNull.Value Then
                    Me.CdGrupoCliente = CType(dr("Cd_GrupoCliente"), Integer)
                Else
                    Me.CdGrupoCliente = Nothing
                End If
                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not dr("Cd_RegraProgramaFidelidade") Is DBNull.Value Then
                    Me.CdRegraProgramaFidelidade = CType(dr("Cd_RegraProgramaFidelidade"), Integer)
                Else
                    Me.CdRegraProgramaFidelidade = Nothing
                End If
                If Not dr("Cd_TipoVenda") Is DBNull.Value Then
                    Me.CdTipoVenda = CType(dr("Cd_TipoVenda"), Integer)
                Else
                    Me.CdTipoVenda = Nothing
                End If
                If Not dr("Ic_Ativo") Is DBNull.Value Then
                    Me.IcAtivo = CType(dr("Ic_Ativo"), Integer)
                Else
                    Me.IcAtivo = Nothing
                End If
                If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not dr("No_PublicoAlvo") Is DBNull.Value Then
                    Me.NoPublicoAlvo = CType(dr("No_PublicoAlvo"), Integer)
                Else
                    Me.NoPublicoAlvo = Nothing
                End If
                If Not dr("Nm_Pessoa") Is DBNull.Value Then
                    Me.NmPessoa = CType(dr("Nm_Pessoa"), String)
                Else
                    Me.NmPessoa = String.Empty
                End If
                If Not dr("Ds_TipoVenda") Is DBNull.Value Then
                    Me.DsTipoVenda = CType(dr("Ds_TipoVenda"), String)
                Else
                    Me.DsTipoVenda = String.Empty
                End If
                If Not dr("Nm_GrupoCliente") Is DBNull.Value Then
                    Me.NmGrupoCliente = CType(dr("Nm_GrupoCliente"), String)
                Else
                    Me.NmGrupoCliente = String.Empty
                End If
                If Not dr("Ds_Publicoalvo") Is DBNull.Value Then
                    Me.DsPublicoalvo = CType(dr("Ds_Publicoalvo"), String)
                Else
                    Me.DsPublicoalvo = String.Empty
                End If
                If Not dr("Ds_Ativo") Is DBNull.Value Then
                    Me.DsAtivo = CType(dr("Ds_Ativo"), String)
                Else
                    Me.DsAtivo = String.Empty
                End If
                If Not dr("Qt_CasaDecimaisParaPontosFidelidade") Is DBNull.Value Then
                    Me.QtCasaDecimaisParaPontosFidelidade = CType(dr("Qt_CasaDecimaisParaPontosFidelidade"), Integer)
                Else
                    Me.QtCasaDecimaisParaPontosFidelidade = Nothing
                End If
                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(dr("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Filling through the setters raises the dirty flag, so clearing it here makes a
            ' freshly loaded object report no edits. It is cleared even when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeded or threw.
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Insert or update, chosen by NoEdicaoObjeto. For any mode other than Incluir or Alterar, the
    ''' DAL is asked whether the (user, rule) key already exists.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim existe As Boolean
                Dim dal As IRegraProgramaFidelidadeDAL
                dal = FabricaDeDados.FabricarRegraProgramaFidelidadeDAL()
                ' On this path NoEdicaoObjeto is not Alterar, so _validar skips the checksum
                ' comparison even when the row is then updated.
                existe = dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdRegraProgramaFidelidade)
                If existe Then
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
    ''' Inserts the row and returns its rule code, which may have been assigned here.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IRegraProgramaFidelidadeDAL
            dal = FabricaDeDados.FabricarRegraProgramaFidelidadeDAL()
            ' A zero rule code is replaced by an identifier from the DAL before validation.
            ' Without this, _validar would reject the missing code. For example, code 0 becomes
            ' whatever _consultarIdentificador returns, and that value is what this method
            ' returns.
            If Me.CdRegraProgramaFidelidade = Nothing Then
                Me.CdRegraProgramaFidelidade = _consultarIdentificadorRegraProgramaFidelidade(dal)
            End If
            _validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.CdRegraProgramaFidelidade
    End Function

    ''' <summary>
    ''' Validation runs first, so a stale checksum throws even when nothing differs from the
    ''' database.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal As IRegraProgramaFidelidadeDAL
            dal = FabricaDeDados.FabricarRegraProgramaFidelidadeDAL()
            ' The DB write happens only when the stored row differs from this object. Otherwise
            ' the method returns Nothing instead of the rule code, which lets callers tell "no
            ' write" from "written".
            If _registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.CdRegraProgramaFidelidade
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IRegraProgramaFidelidadeDAL
            dal = FabricaDeDados.FabricarRegraProgramaFidelidadeDAL()
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdRegraProgramaFidelidade)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a copy with the same key, reloads the copy from the database, and reports True when
    ''' any compared field differs from this object. Example: this object has IcAtivo 1 and the
    ''' stored row has 0, so the reloaded copy holds 0 and the result is True. If no row exists, the
    ''' copy keeps the copied values, compares equal, and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objMyBD = _clonarObjeto()
        objMyBD._consultar()
        Return (Not _objetoEIgual(objMyBD))
    End Function

    ''' <summary>
    ''' Copies only the ten fields that _objetoEIgual compares, plus the BDados holder. The key
    ''' fields are what allow the copy to run _consultar.
    ''' </summary>
    Friend Function _clonarObjeto() As RegraProgramaFidelidadeBO
        Dim objClone As New RegraProgramaFidelidadeBO(Me.BDados)
        With objClone
            .CdCliente = Me.CdCliente
            .CdClienteFidelidade = Me.CdClienteFidelidade
            .CdGrupoCliente = Me.CdGrupoCliente
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdRegraProgramaFidelidade = Me.CdRegraProgramaFidelidade
            .CdTipoVenda = Me.CdTipoVenda
            .IcAtivo = Me.IcAtivo
            .IcSincronizado = Me.IcSincronizado
            .NoPublicoAlvo = Me.NoPublicoAlvo
            .QtCasaDecimaisParaPontosFidelidade = Me.QtCasaDecimaisParaPontosFidelidade
        End With
        Return objClone
    End Function

    ''' <summary>
    ''' Compares the ten code and flag fields in order and returns False at the first mismatch.
    ''' Names, descriptions, DsAtivo and the checksum are not compared, so edits to those alone
    ''' count as equal.
    ''' </summary>
    Friend Function _objetoEIgual(RegraProgramaFidelidadeBO As RegraProgramaFidelidadeBO) As Boolean
        With RegraProgramaFidelidadeBO
            If .CdCliente <> Me.CdCliente Then
                Return False
            ElseIf .CdClienteFidelidade <> Me.CdClienteFidelidade Then
                Return False
            ElseIf .CdGrupoCliente <> Me.CdGrupoCliente Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .CdRegraProgramaFidelidade <> Me.CdRegraProgramaFidelidade Then
                Return False
            ElseIf .CdTipoVenda <> Me.CdTipoVenda Then
                Return False
            ElseIf .IcAtivo <> Me.IcAtivo Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .NoPublicoAlvo <> Me.NoPublicoAlvo Then
                Return False
            ElseIf .QtCasaDecimaisParaPontosFidelidade <> Me.QtCasaDecimaisParaPontosFidelidade Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Asks the given DAL for a new rule identifier using this object's database holder.
    ''' </summary>
    Private Function _consultarIdentificadorRegraProgramaFidelidade(ByRef dal As IRegraProgramaFidelidadeDAL) As Integer
        With dal
            Return ._consultarIdentificador(Me.BDados)
        End With
    End Function

#Region "Bloco de Ações do Forms"
    ''' <summary>
    ''' Public entry points for forms. Each one opens the connection, delegates to the matching
    ''' Friend method, and closes the connection in Finally, even when the call throws.
    ''' </summary>
    Public Sub SalvarRegraProgramaFidelidadeProduto()
        Try
            Me.BDados.AbrirConexao()
            _salvarRegraProgramaFidelidadeProduto()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Builds and saves one product row under the given keys and returns that product object.
    ''' </summary>
    Public Function SalvarRegraProgramaFidelidadeProduto(CdPessoaUsuaria As Integer, CdRegraProgramaFidelidade As Integer, NoRegra As Integer, NoEscopo As Integer, CdProduto As Integer, CdGrupoProduto As Integer, NoTipoReferenciaPontuacao As Integer, QtPontos As Decimal) As RegraProgramaFidelidadeProdutoBO
        Try
            Me.BDados.AbrirConexao()
            Return _salvarRegraProgramaFidelidadeProduto(CdPessoaUsuaria, CdRegraProgramaFidelidade, NoRegra, NoEscopo, CdProduto, CdGrupoProduto, NoTipoReferenciaPontuacao, QtPontos)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Deletes one product row, identified by user, rule and NoRegra.
    ''' </summary>
    Public Sub ExcluirRegraProgramaFidelidadeProduto(CdPessoaUsuaria As Integer, CdRegraProgramaFidelidade As Integer, NoRegra As Integer)
        Try
            Me.BDados.AbrirConexao()
            _excluirRegraProgramaFidelidadeProduto(CdPessoaUsuaria, CdRegraProgramaFidelidade, NoRegra)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every product row of this rule.
    ''' </summary>
    Public Sub ExcluirRegraProgramaFidelidadeProduto()
        Try
            Me.BDados.AbrirConexao()
            _excluirRegraProgramaFidelidadeProduto()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns one product row. If none matches, it returns an empty object rather than Nothing.
    ''' </summary>
    Public Function ObterRegraProgramaFidelidadeProduto(CdPessoaUsuaria As Integer, CdRegraProgramaFidelidade As Integer, NoRegra As Integer) As RegraProgramaFidelidadeProdutoBO
        Try
            Me.BDados.AbrirConexao()
            Return _obterRegraProgramaFidelidadeProduto(CdPessoaUsuaria, CdRegraProgramaFidelidade, NoRegra)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Lists the product rows of this rule. Both of this object's key codes must be set.
    ''' </summary>
    Public Function ConsultarRegraProgramaFidelidadeProduto() As List(Of RegraProgramaFidelidadeProdutoBO)
        Try
            Me.BDados.AbrirConexao()
            Return _consultarRegraProgramaFidelidadeProduto()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the product identifier the DAL yields for the given user and rule codes.
    ''' </summary>
    Public Function ConsultarIdentificadorRegraProgramaFidelidadeProduto(CdPessoaUsuaria As Integer, CdRegraProgramaFidelidade As Integer) As Integer
        Try
            Me.BDados.AbrirConexao()
            Return _consultarIdentificadorRegraProgramaFidelidadeProduto(CdPessoaUsuaria, CdRegraProgramaFidelidade)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Re-saves each product row of this rule exactly as it was read from the database. It needs
    ''' both key codes, because the list query throws when either is zero.
    ''' </summary>
    Friend Sub _salvarRegraProgramaFidelidadeProduto()
        Dim RegraProgramaFidelidadeProduto = _consultarRegraProgramaFidelidadeProduto()
        For Each item As RegraProgramaFidelidadeProdutoBO In RegraProgramaFidelidadeProduto
            With item
                ' Points each child at this object's holder so its save uses the connection the
                ' caller opened.
                .DefinirBDados(Me.BDados)
                ._salvar()
            End With
        Next
    End Sub
    ''' <summary>
    ''' Fills a new product object from the arguments and has it save itself. The product object
    ''' decides between insert and update.
    ''' </summary>
    Friend Function _salvarRegraProgramaFidelidadeProduto(CdPessoaUsuaria As Integer, CdRegraProgramaFidelidade As Integer, NoRegra As Integer, NoEscopo As Integer, CdProduto As Integer, CdGrupoProduto As Integer, NoTipoReferenciaPontuacao As Integer, QtPontos As Decimal) As RegraProgramaFidelidadeProdutoBO
        Dim RegraProgramaFidelidade As New RegraProgramaFidelidadeProdutoBO(Me.BDados)
        With RegraProgramaFidelidade
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdRegraProgramaFidelidade = CdRegraProgramaFidelidade
            .NoRegra = NoRegra
            .NoEscopo = NoEscopo
            .CdProduto = CdProduto
            .CdGrupoProduto = CdGrupoProduto
            .NoTipoReferenciaPontuacao = NoTipoReferenciaPontuacao
            .QtPontos = QtPontos
            ._salvarRegraProgramaFidelidadeProduto()
        End With
        Return RegraProgramaFidelidade
    End Function
    ''' <summary>
    ''' Deletes one product row. The row is loaded first, so the product object holds its stored
    ''' state before _excluir runs.
    ''' </summary>
    Friend Sub _excluirRegraProgramaFidelidadeProduto(CdPessoaUsuaria As Integer, CdRegraProgramaFidelidade As Integer, NoRegra As Integer)
        Dim RegraProgramaFidelidade As New RegraProgramaFidelidadeProdutoBO(Me.BDados)
        With RegraProgramaFidelidade
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdRegraProgramaFidelidade = CdRegraProgramaFidelidade
            .NoRegra = NoRegra
            ._consultar()
            ._excluir()
        End With
    End Sub
    ''' <summary>
    ''' Loads every product row of this rule, then reloads and deletes each one in turn on the
    ''' shared connection.
    ''' </summary>
    Friend Sub _excluirRegraProgramaFidelidadeProduto()
        Dim RegraProgramaFidelidadeProduto = _consultarRegraProgramaFidelidadeProduto()
        For Each item As RegraProgramaFidelidadeProdutoBO In RegraProgramaFidelidadeProduto
            With item
                .DefinirBDados(Me.BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub
    ''' <summary>
    ''' Reads one product row by user, rule and NoRegra. The returned object is created before the
    ''' query, so a missing row yields an object with default values.
    ''' </summary>
    Friend Function _obterRegraProgramaFidelidadeProduto(CdPessoaUsuaria As Integer, CdRegraProgramaFidelidade As Integer, NoRegra As Integer) As RegraProgramaFidelidadeProdutoBO
        Dim myDAL As IRegraProgramaFidelidadeProdutoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim objMyBO As RegraProgramaFidelidadeProdutoBO
        myDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
        objMyBO = New RegraProgramaFidelidadeProdutoBO(Me.BDados)
        ' All three key parts are required. A zero in any of them throws before the query runs.
        If (CdPessoaUsuaria = 0 Or CdRegraProgramaFidelidade = 0) Or NoRegra = 0 Then
            Throw New Exception("Erro na consulta da RegraProgramaFidelidadeProduto, não foi informado o código para pesquisa")
        End If
        Try
            With myDAL
                ' The positional arguments carry the user code, rule code and NoRegra; every other
                ' position is zero.
                dr = ._consultar(Me.BDados, 0, CdPessoaUsuaria, 0, CdRegraProgramaFidelidade, 0, NoRegra, 0)
            End With
            If dr.Read Then
                With objMyBO
                    ' NULL handling matches the rule mapping: Integer columns become 0, Boolean
                    ' False, Qt_Pontos Decimal.Zero, strings empty and the checksum 0.
                    If Not dr("Cd_GrupoProduto") Is DBNull.Value Then
                        .CdGrupoProduto = CType(dr("Cd_GrupoProduto"), Integer)
                    Else
                        .CdGrupoProduto = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CType(dr("Cd_Produto"), Integer)
                    Else
                        .CdProduto = Nothing
                    End If
                    If Not dr("Cd_RegraProgramaFidelidade") Is DBNull.Value Then
                        .CdRegraProgramaFidelidade = CType(dr("Cd_RegraProgramaFidelidade"), Integer)
                    Else
                        .CdRegraProgramaFidelidade = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not dr("No_Escopo") Is DBNull.Value Then
                        .NoEscopo = CType(dr("No_Escopo"), Integer)
                    Else
                        .NoEscopo = Nothing
                    End If
                    If Not dr("No_Regra") Is DBNull.Value Then
                        .NoRegra = CType(dr("No_Regra"), Integer)
                    Else
                        .NoRegra = Nothing
                    End If
                    If Not dr("No_TipoReferenciaPontuacao") Is DBNull.Value Then
                        .NoTipoReferenciaPontuacao = CType(dr("No_TipoReferenciaPontuacao"), Integer)
                    Else
                        .NoTipoReferenciaPontuacao = Nothing
                    End If
                    If Not dr("Qt_Pontos") Is DBNull.Value Then
                        .QtPontos = CType(dr("Qt_Pontos"), Decimal)
                    Else
                        .QtPontos = Decimal.Zero
                    End If
                    If Not dr("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = CType(dr("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If
                    If Not dr("Nm_GrupoProduto") Is DBNull.Value Then
                        .NmGrupoProduto = CType(dr("Nm_GrupoProduto"), String)
                    Else
                        .NmGrupoProduto = String.Empty
                    End If
                    If Not dr("Ds_Escopo") Is DBNull.Value Then
                        .DsEscopo = CType(dr("Ds_Escopo"), String)
                    Else
                        .DsEscopo = String.Empty
                    End If
                    If Not dr("Ds_TipoReferenciaPontuacao") Is DBNull.Value Then
                        .DsTipoReferenciaPontuacao = CType(dr("Ds_TipoReferenciaPontuacao"), String)
                    Else
                        .DsTipoReferenciaPontuacao = String.Empty
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return objMyBO
    End Function
    ''' <summary>
    ''' Returns every product row stored for this rule's user and rule codes. The list is empty when
    ''' none match.
    ''' </summary>
    Friend Function _consultarRegraProgramaFidelidadeProduto() As List(Of RegraProgramaFidelidadeProdutoBO)
        Dim myDAL As IRegraProgramaFidelidadeProdutoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim lista As New List(Of RegraProgramaFidelidadeProdutoBO)
        myDAL = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
        ' Uses this object's own key codes, so _consultar or the setters must have filled them
        ' first.
        If Me.CdRegraProgramaFidelidade = 0 Or Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da RegraProgramaFidelidadeProduto, não foi informado o código para pesquisa")
        End If
        Try
            With myDAL
                ' Only the user and rule codes narrow the query here; NoRegra is zero, unlike the
                ' single-row lookup.
                dr = ._consultar(Me.BDados, 0, Me.CdPessoaUsuaria, 0, Me.CdRegraProgramaFidelidade, 0, 0, 0)
            End With
            ' Each row gets its own product object bound to this holder, so the list can be saved
            ' or deleted later without rebinding.
            Do While dr.Read
                Dim objMyBO As New RegraProgramaFidelidadeProdutoBO(Me.BDados)
                With objMyBO
                    If Not dr("Cd_GrupoProduto") Is DBNull.Value Then
                        .CdGrupoProduto = CType(dr("Cd_GrupoProduto"), Integer)
                    Else
                        .CdGrupoProduto = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CType(dr("Cd_Produto"), Integer)
                    Else
                        .CdProduto = Nothing
                    End If
                    If Not dr("Cd_RegraProgramaFidelidade") Is DBNull.Value Then
                        .CdRegraProgramaFidelidade = CType(dr("Cd_RegraProgramaFidelidade"), Integer)
                    Else
                        .CdRegraProgramaFidelidade = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not dr("No_Escopo") Is DBNull.Value Then
                        .NoEscopo = CType(dr("No_Escopo"), Integer)
                    Else
                        .NoEscopo = Nothing
                    End If
                    If Not dr("No_Regra") Is DBNull.Value Then
                        .NoRegra = CType(dr("No_Regra"), Integer)
                    Else
                        .NoRegra = Nothing
                    End If
                    If Not dr("No_TipoReferenciaPontuacao") Is DBNull.Value Then
                        .NoTipoReferenciaPontuacao = CType(dr("No_TipoReferenciaPontuacao"), Integer)
                    Else
                        .NoTipoReferenciaPontuacao = Nothing
                    End If
                    If Not dr("Qt_Pontos") Is DBNull.Value Then
                        .QtPontos = CType(dr("Qt_Pontos"), Decimal)
                    Else
                        .QtPontos = Decimal.Zero
                    End If
                    If Not dr("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = CType(dr("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If
                    If Not dr("Nm_GrupoProduto") Is DBNull.Value Then
                        .NmGrupoProduto = CType(dr("Nm_GrupoProduto"), String)
                    Else
                        .NmGrupoProduto = String.Empty
                    End If
                    If Not dr("Ds_Escopo") Is DBNull.Value Then
                        .DsEscopo = CType(dr("Ds_Escopo"), String)
                    Else
                        .DsEscopo = String.Empty
                    End If
                    If Not dr("Ds_TipoReferenciaPontuacao") Is DBNull.Value Then
                        .DsTipoReferenciaPontuacao = CType(dr("Ds_TipoReferenciaPontuacao"), String)
                    Else
                        .DsTipoReferenciaPontuacao = String.Empty
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                lista.Add(objMyBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed even if mapping a row throws, in which case no list is
            ' returned.
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return lista
    End Function

    ''' <summary>
    ''' Asks the product DAL for an identifier under the given user and rule codes. The caller must
    ''' have the connection open.
    ''' </summary>
    Friend Function _consultarIdentificadorRegraProgramaFidelidadeProduto(CdPessoaUsuaria As Integer, CdRegraProgramaFidelidade As Integer) As Integer
        Dim dal As IRegraProgramaFidelidadeProdutoDAL
        dal = FabricaDeDados.FabricarRegraProgramaFidelidadeProdutoDAL()
        With dal
            Return ._consultarIdentificador(Me.BDados, CdPessoaUsuaria, CdRegraProgramaFidelidade)
        End With
    End Function

    ''' <summary>
    ''' Collects every rule violation into one list and throws a single ErroValidacaoException
    ''' carrying them all, so a caller sees all failing fields at once.
    ''' </summary>
    Private Sub _validar()
        Dim dao As IRegraProgramaFidelidadeDAL
        dao = FabricaDeDados.FabricarRegraProgramaFidelidadeDAL()
        Dim listaException As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False
        ' Sync mode bypasses all checks below.
        If Me.IcSincronizando Then
            Return
        End If
        ' Optimistic concurrency check for updates. Example: this object was loaded with checksum
        ' 5 and the stored row now has 6, so the save is rejected until the row is read again.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            Dim noCheckSumBanco = dao._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdRegraProgramaFidelidade)
            If noCheckSumBanco <> Me.NoCheckSum Then
                listaException.Add(New ExceptionValidacaoVO("CdRegraProgramaFidelidade", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If
        ' Both key codes must be non-zero.
        If Me.CdPessoaUsuaria = Nothing Then
            listaException.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            existeErro = True
        End If
        If Me.CdRegraProgramaFidelidade = Nothing Then
            listaException.Add(New ExceptionValidacaoVO("CdRegraProgramaFidelidade", "Obrigatório"))
            existeErro = True
        End If
        ' An IcAtivo of -1 counts as not chosen, while 0 and 1 both pass. The string literal is
        ' converted for the numeric comparison.
        If Me.IcAtivo = "-1" Then
            listaException.Add(New ExceptionValidacaoVO("IcAtivo", "Obrigatório"))
            existeErro = True
        End If
        ' A zero NoPublicoAlvo is itself an error. Values 1 to 5 each require certain codes to be
        ' non-zero, and any other non-zero value adds no requirement. Example: NoPublicoAlvo 4
        ' with CdTipoVenda 3 and CdGrupoCliente 0 adds one error, for CdGrupoCliente.
        If Not Me.NoPublicoAlvo = Nothing Then
            Select Case Me.NoPublicoAlvo
                Case 1
                    If Me.CdTipoVenda = Nothing Then
                        listaException.Add(New ExceptionValidacaoVO("CdTipoVenda", "Obrigatório"))
                        existeErro = True
                    End If
                Case 2
                    If Me.CdGrupoCliente = Nothing Then
                        listaException.Add(New ExceptionValidacaoVO("CdGrupoCliente", "Obrigatório"))
                        existeErro = True
                    End If
                Case 3
                    If Me.CdClienteFidelidade = Nothing Then
                        listaException.Add(New ExceptionValidacaoVO("CdClienteFidelidade", "Obrigatório"))
                        existeErro = True
                    End If
                Case 4
                    If Me.CdTipoVenda = Nothing Then
                        listaException.Add(New ExceptionValidacaoVO("CdTipoVenda", "Obrigatório"))
                        existeErro = True
                    End If
                    If Me.CdGrupoCliente = Nothing Then
                        listaException.Add(New ExceptionValidacaoVO("CdGrupoCliente", "Obrigatório"))
                        existeErro = True
                    End If
                Case 5
                    If Me.CdClienteFidelidade = Nothing Then
                        listaException.Add(New ExceptionValidacaoVO("CdClienteFidelidade", "Obrigatório"))
                        existeErro = True
                    End If
                    If Me.CdTipoVenda = Nothing Then
                        listaException.Add(New ExceptionValidacaoVO("CdTipoVenda", "Obrigatório"))
                        existeErro = True
                    End If
            End Select
        Else
            listaException.Add(New ExceptionValidacaoVO("NoPublicoAlvo", "Obrigatório"))
            existeErro = True
        End If
        If existeErro Then
            ' The message carries the rule code, and the list holds the field names and texts
            ' gathered above.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdRegraProgramaFidelidade.ToString), Nothing, listaException)
        End If
    End Sub
End Class
