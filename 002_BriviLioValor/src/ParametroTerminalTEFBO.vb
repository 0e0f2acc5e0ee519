' Holds one row of terminal TEF parameters keyed by CdPessoaUsuaria and moves it between memory
' and the database through an IParametroTerminalTEFDAL obtained from FabricaDeDados. Property
' setters record real changes in a dirty flag, which _consultar clears after loading a row.
' _salvar picks _incluir or _alterar from NoEdicaoObjeto or, failing that, from whether the row
' already exists; both run _validar first. _alterar writes only when a fresh copy read back from
' the database differs from this object, and _validar rejects an edit whose NoCheckSum no longer
' matches the stored one. The BancoDeDados handle given at construction or through DefinirBDados
' is passed to every DAL call.
Imports BriviLio.Valor.Comum

''' <summary>
''' Business object for one parameter record; instances are created inside the assembly through the
''' Friend constructor, and the Friend methods below are the persistence entry points.
''' </summary>
Public Class ParametroTerminalTEFBO

#Region "Atributos"

    Private _conexao As Common.DbConnection
    Private _cdPessoaUsuaria As Integer
    Private _dsCaminhoArquivosTerminalTEF As String
    Private _dsMensgaemInicialTerminalTEF As String
    Private _noPortaServidorDeTerminalTEF As Integer
    Private _noTimeOutTerminalTEF As Integer
    Private _qtMaximoConexoesSimultaneas As Integer
    Private _icPermitidoPreAbastecimento As Boolean
    Private _noModoIdentificarFrentista As Integer
    Private _noModoIdentificarCaixa As Integer
    Private _dsModoIdentificarFrentista As String
    Private _dsModoIdentificarCaixa As String
    Private _dsServidorSitef As String
    Private _qtTempoMaximoMinutosMostrarAbastecimento As Integer
    Private _qtMaximaDeParcelas As Integer
    Private _noTipoParcelamento As Integer
    Private _noTipoRecebimentoAceito As Integer
    Private _dsLoja As String
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chosen edit mode; _salvar and _validar both branch on it, so it must be set before saving an
    ''' existing row if the checksum check is wanted.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, skipping every business check including the checksum
    ''' comparison.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: set by the data setters when a value really changes, reset only at the end of
    ''' _consultar; Limpar does not touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

#Region "Construtor"

    ''' <summary>
    ''' Only stores the database handle; every data field starts at its type default (0, False or
    ''' Nothing) until _consultar or the setters fill it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            ' The flag rises only on a real change, so assigning the same value again, e.g. port
            ' 5000 over 5000, leaves FoiAtualizado unchanged; every data property below follows
            ' this same pattern.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DsCaminhoArquivosTerminalTEF() As String
        Get
            Return _dsCaminhoArquivosTerminalTEF
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so replacing
            ' Nothing with String.Empty does not mark the object as changed.
            If _dsCaminhoArquivosTerminalTEF <> value Then
                _dsCaminhoArquivosTerminalTEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DsMensgaemInicialTerminalTEF() As String
        Get
            Return _dsMensgaemInicialTerminalTEF
        End Get
        Set(ByVal value As String)
            If _dsMensgaemInicialTerminalTEF <> value Then
                _dsMensgaemInicialTerminalTEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoPortaServidorDeTerminalTEF() As Integer
        Get
            Return _noPortaServidorDeTerminalTEF
        End Get
        Set(ByVal value As Integer)
            If _noPortaServidorDeTerminalTEF <> value Then
                _noPortaServidorDeTerminalTEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoTimeOutTerminalTEF() As Integer
        Get
            Return _noTimeOutTerminalTEF
        End Get
        Set(ByVal value As Integer)
            If _noTimeOutTerminalTEF <> value Then
                _noTimeOutTerminalTEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property QtMaximoConexoesSimultaneas() As Integer
        Get
            Return _qtMaximoConexoesSimultaneas
        End Get
        Set(ByVal value As Integer)
            If _qtMaximoConexoesSimultaneas <> value Then
                _qtMaximoConexoesSimultaneas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property IcPermitidoPreAbastecimento() As Boolean
        Get
            Return _icPermitidoPreAbastecimento
        End Get
        Set(ByVal value As Boolean)
            If _icPermitidoPreAbastecimento <> value Then
                _icPermitidoPreAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoModoIdentificarFrentista() As Integer
        Get
            Return _noModoIdentificarFrentista
        End Get
        Set(ByVal value As Integer)
            If _noModoIdentificarFrentista <> value Then
                _noModoIdentificarFrentista = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoModoIdentificarCaixa() As Integer
        Get
            Return _noModoIdentificarCaixa
        End Get
        Set(ByVal value As Integer)
            If _noModoIdentificarCaixa <> value Then
                _noModoIdentificarCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DsModoIdentificarFrentista() As String
        Get
            Return _dsModoIdentificarFrentista
        End Get
        Set(ByVal value As String)
            If _dsModoIdentificarFrentista <> value Then
                _dsModoIdentificarFrentista = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DsModoIdentificarCaixa() As String
        Get
            Return _dsModoIdentificarCaixa
        End Get
        Set(ByVal value As String)
            If _dsModoIdentificarCaixa <> value Then
                _dsModoIdentificarCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DsServidorSitef() As String
        Get
            Return _dsServidorSitef
        End Get
        Set(ByVal value As String)
            If _dsServidorSitef <> value Then
                _dsServidorSitef = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property QtTempoMaximoMinutosMostrarAbastecimento() As Integer
        Get
            Return _qtTempoMaximoMinutosMostrarAbastecimento
        End Get
        Set(ByVal value As Integer)
            If _qtTempoMaximoMinutosMostrarAbastecimento <> value Then
                _qtTempoMaximoMinutosMostrarAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property QtMaximaDeParcelas() As Integer
        Get
            Return _qtMaximaDeParcelas
        End Get
        Set(ByVal value As Integer)
            If _qtMaximaDeParcelas <> value Then
                _qtMaximaDeParcelas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoTipoParcelamento() As Integer
        Get
            Return _noTipoParcelamento
        End Get
        Set(ByVal value As Integer)
            If _noTipoParcelamento <> value Then
                _noTipoParcelamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoTipoRecebimentoAceito() As Integer
        Get
            Return _noTipoRecebimentoAceito
        End Get
        Set(ByVal value As Integer)
            If _noTipoRecebimentoAceito <> value Then
                _noTipoRecebimentoAceito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DsLoja() As String
        Get
            Return _dsLoja
        End Get
        Set(ByVal value As String)
            If _dsLoja <> value Then
                _dsLoja = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, this setter never raises the dirty flag; the value is compared
    ''' against the stored checksum in _validar when editing.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Plain setter with no dirty tracking; changing the mode alone never makes FoiAtualizado
    ''' return True.
    ''' </summary>
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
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

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes the backing fields directly, bypassing the setters, so the dirty flag, edit mode,
    ''' sync flag and database handle all keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        ' Strings are reset to String.Empty rather than Nothing, matching what _consultar stores
        ' for NULL text columns.
        _dsCaminhoArquivosTerminalTEF = String.Empty
        _dsMensgaemInicialTerminalTEF = String.Empty
        _noPortaServidorDeTerminalTEF = 0
        _noTimeOutTerminalTEF = 0
        _qtMaximoConexoesSimultaneas = 0
        _icPermitidoPreAbastecimento = False
        _noModoIdentificarFrentista = 0
        _noModoIdentificarCaixa = 0
        _dsModoIdentificarFrentista = String.Empty
        _dsModoIdentificarCaixa = String.Empty
        _dsServidorSitef = String.Empty
        _qtTempoMaximoMinutosMostrarAbastecimento = 0
        _qtMaximaDeParcelas = 0
        _noTipoParcelamento = 0
        _noTipoRecebimentoAceito = 0
        _dsLoja = String.Empty
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True after any data setter changed a value since construction or since the last completed
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle used by later DAL calls and by clones made from now on; a clone created
    ''' earlier keeps the handle it was given.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Friends"

    ''' <summary>
    ''' Loads the row for the current CdPessoaUsuaria into this object; when no row is found the
    ''' fields keep whatever they held before, yet the dirty flag is still cleared.
    ''' </summary>
    Friend Sub _consultar()

        ' Zero is treated as "no key given", so a record can never be looked up with code 0.
        If (Me.CdPessoaUsuaria = 0) Then
            Throw New Exception("Erro na consulta da ParametroTerminalTEF, não foi informado o código para pesquisa")
        End If

        Dim ParametroTerminalTEFDAL As IParametroTerminalTEFDAL = FabricaDeDados.FabricarParametroTerminalTEFDAL
        Dim _dbDataReader As Common.DbDataReader = Nothing

        Try
            _dbDataReader = ParametroTerminalTEFDAL._consultar(Me.BDados, Me.CdPessoaUsuaria)
            ' Only the first row is read; the key is expected to identify at most one record.
            If (_dbDataReader.Read) Then
                If _dbDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = _dbDataReader("Cd_PessoaUsuaria")
                Else
                    ' Assigning Nothing to an Integer property yields 0, so every NULL numeric
                    ' column loads as 0 and NULL booleans as False, NULL texts as String.Empty.
                    Me.CdPessoaUsuaria = Nothing
                End If
                If _dbDataReader("Ds_CaminhoArquivosTerminalTEF") IsNot DBNull.Value Then
                    Me.DsCaminhoArquivosTerminalTEF = _dbDataReader("Ds_CaminhoArquivosTerminalTEF")
                Else
                    Me.DsCaminhoArquivosTerminalTEF = String.Empty
                End If
                If _dbDataReader("Ds_MensgaemInicialTerminalTEF") IsNot DBNull.Value Then
                    Me.DsMensgaemInicialTerminalTEF = _dbDataReader("Ds_MensgaemInicialTerminalTEF")
                Else
                    Me.DsMensgaemInicialTerminalTEF = String.Empty
                End If
                If _dbDataReader("No_PortaServidorDeTerminalTEF") IsNot DBNull.Value Then
                    Me.NoPortaServidorDeTerminalTEF = _dbDataReader("No_PortaServidorDeTerminalTEF")
                Else
                    Me.NoPortaServidorDeTerminalTEF = Nothing
                End If
                If _dbDataReader("No_TimeOutTerminalTEF") IsNot DBNull.Value Then
                    Me.NoTimeOutTerminalTEF = _dbDataReader("No_TimeOutTerminalTEF")
                Else
                    Me.NoTimeOutTerminalTEF = Nothing
                End If
                If _dbDataReader("Qt_MaximoConexoesSimultaneas") IsNot DBNull.Value Then
                    Me.QtMaximoConexoesSimultaneas = _dbDataReader("Qt_MaximoConexoesSimultaneas")
                Else
                    Me.QtMaximoConexoesSimultaneas = Nothing
                End If
                If _dbDataReader("Ic_PermitidoPreAbastecimento") IsNot DBNull.Value Then
                    Me.IcPermitidoPreAbastecimento = _dbDataReader("Ic_PermitidoPreAbastecimento")
                Else
                    Me.IcPermitidoPreAbastecimento = False
                End If
                If _dbDataReader("No_ModoIdentificarFrentista") IsNot DBNull.Value Then
                    Me.NoModoIdentificarFrentista = _dbDataReader("No_ModoIdentificarFrentista")
                Else
                    Me.NoModoIdentificarFrentista = Nothing
                End If
                If _dbDataReader("No_ModoIdentificarCaixa") IsNot DBNull.Value Then
                    Me.NoModoIdentificarCaixa = _dbDataReader("No_ModoIdentificarCaixa")
                Else
                    Me.NoModoIdentificarCaixa = Nothing
                End If
                If _dbDataReader("Ds_ModoIdentificarFrentista") IsNot DBNull.Value Then
                    Me.DsModoIdentificarFrentista = _dbDataReader("Ds_ModoIdentificarFrentista")
                Else
                    Me.DsModoIdentificarFrentista = String.Empty
                End If
                If _dbDataReader("Ds_ModoIdentificarCaixa") IsNot DBNull.Value Then
                    Me.DsModoIdentificarCaixa = _dbDataReader("Ds_ModoIdentificarCaixa")
                Else
                    Me.DsModoIdentificarCaixa = String.Empty
                End If
                If _dbDataReader("Ds_ServidorSitef") IsNot DBNull.Value Then
                    Me.DsServidorSitef = _dbDataReader("Ds_ServidorSitef")
                Else
                    Me.DsServidorSitef = String.Empty
                End If
                If _dbDataReader("Qt_TempoMaximoMinutosMostrarAbastecimento") IsNot DBNull.Value Then
                    Me.QtTempoMaximoMinutosMostrarAbastecimento = _dbDataReader("Qt_TempoMaximoMinutosMostrarAbastecimento")
                Else
                    Me.QtTempoMaximoMinutosMostrarAbastecimento = Nothing
                End If
                If _dbDataReader("Qt_MaximaDeParcelas") IsNot DBNull.Value Then
                    Me.QtMaximaDeParcelas = _dbDataReader("Qt_MaximaDeParcelas")
                Else
                    Me.QtMaximaDeParcelas = Nothing
                End If
                If _dbDataReader("No_TipoParcelamento") IsNot DBNull.Value Then
                    Me.NoTipoParcelamento = _dbDataReader("No_TipoParcelamento")
                Else
                    Me.NoTipoParcelamento = Nothing
                End If
                If _dbDataReader("No_TipoRecebimentoAceito") IsNot DBNull.Value Then
                    Me.NoTipoRecebimentoAceito = _dbDataReader("No_TipoRecebimentoAceito")
                Else
                    Me.NoTipoRecebimentoAceito = Nothing
                End If
                If _dbDataReader("Ds_Loja") IsNot DBNull.Value Then
                    Me.DsLoja = _dbDataReader("Ds_Loja")
                Else
                    Me.DsLoja = String.Empty
                End If
                If _dbDataReader("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = _dbDataReader("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If

            End If
            ' Runs after the setters above, which may each have raised the flag, so a freshly
            ' loaded object reports FoiAtualizado = False.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure; it can still be Nothing if the DAL
            ' call itself threw.
            If (_dbDataReader IsNot Nothing) Then
                _dbDataReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Entry point for persisting: explicit Incluir or Alterar modes go straight to the matching
    ''' method, any other mode asks the DAL whether the key exists first.
    ''' </summary>
    Friend Sub _salvar()
        Try

            If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir) Then
                Me._incluir()
            ElseIf (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar) Then
                Me._alterar()
            Else
                ' Fallback path: because NoEdicaoObjeto is neither Incluir nor Alterar here, the
                ' _alterar call below runs _validar without the checksum comparison.
                Dim ParametroTerminalTEFDAL As IParametroTerminalTEFDAL = FabricaDeDados.FabricarParametroTerminalTEFDAL
                If ParametroTerminalTEFDAL._existe(Me.BDados, Me.CdPessoaUsuaria) Then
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
    ''' Validation runs before the insert, so a validation exception prevents any database write.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            '' -> Instância dos objetos de acesso à dados
            Dim ParametroTerminalTEFDAL As IParametroTerminalTEFDAL = FabricaDeDados.FabricarParametroTerminalTEFDAL

            '' -> Validações de negócio
            Me._validar()


            '' -> Método de inclusão
            ParametroTerminalTEFDAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates, then writes only if the stored row differs; saving an unchanged object makes one
    ''' extra read but no update.
    ''' </summary>
    Friend Function _alterar()
        Try
            '' -> Validações de negócio
            Me._validar()

            ' -> Instância dos objetos de acesso à dados
            Dim ParametroTerminalTEFDAL As IParametroTerminalTEFDAL = FabricaDeDados.FabricarParametroTerminalTEFDAL

            ' This re-reads the row through a clone, so it costs a database round trip even when
            ' nothing changed.
            If Me._registroFoiAlterado Then
                ParametroTerminalTEFDAL._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by CdPessoaUsuaria alone, with no validation and no checksum check.
    ''' </summary>
    Friend Sub _excluir()
        Try
            '' -> Instância dos objetos de acesso à dados
            Dim ParametroTerminalTEFDAL As IParametroTerminalTEFDAL = FabricaDeDados.FabricarParametroTerminalTEFDAL

            '' -> Realiza a exclusão do parametrotef
            ParametroTerminalTEFDAL._excluir(Me.BDados, Me.CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies this object, reloads the copy from the database under the same key, and returns True
    ''' when any compared field differs; if no row is found the copy keeps the copied values and the
    ''' result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim ParametroTerminalTEFBOAux As ParametroTerminalTEFBO = Me._clonarObjeto
        ParametroTerminalTEFBOAux._consultar()
        Return Not Me._objetoEIgual(ParametroTerminalTEFBOAux)
    End Function

    ''' <summary>
    ''' Builds a new object on the same database handle and copies the data values through the
    ''' setters, which raises the copy's dirty flag; edit mode and sync flag stay at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As ParametroTerminalTEFBO
        Dim ParametroTerminalTEFBOAux As New ParametroTerminalTEFBO(Me.BDados)
        With ParametroTerminalTEFBOAux
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsCaminhoArquivosTerminalTEF = Me.DsCaminhoArquivosTerminalTEF
            .DsMensgaemInicialTerminalTEF = Me.DsMensgaemInicialTerminalTEF
            .NoPortaServidorDeTerminalTEF = Me.NoPortaServidorDeTerminalTEF
            .NoTimeOutTerminalTEF = Me.NoTimeOutTerminalTEF
            .QtMaximoConexoesSimultaneas = Me.QtMaximoConexoesSimultaneas
            .IcPermitidoPreAbastecimento = Me.IcPermitidoPreAbastecimento
            .NoModoIdentificarFrentista = Me.NoModoIdentificarFrentista
            .NoModoIdentificarCaixa = Me.NoModoIdentificarCaixa
            .DsServidorSitef = Me.DsServidorSitef
            .QtTempoMaximoMinutosMostrarAbastecimento = Me.QtTempoMaximoMinutosMostrarAbastecimento
            .QtMaximaDeParcelas = Me.QtMaximaDeParcelas
            .NoTipoParcelamento = Me.NoTipoParcelamento
            .NoTipoRecebimentoAceito = Me.NoTipoRecebimentoAceito
            .DsLoja = Me.DsLoja
        End With

        Return ParametroTerminalTEFBOAux
    End Function

    ''' <summary>
    ''' Compares fields one at a time and stops at the first mismatch, e.g. a port of 5000 here and
    ''' 5001 in the other object returns False on the fourth test.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ParametroTerminalTEFBO As ParametroTerminalTEFBO) As Boolean
        With ParametroTerminalTEFBO
            If Not (.CdPessoaUsuaria = Me.CdPessoaUsuaria) Then Return False
            If Not (.DsCaminhoArquivosTerminalTEF = Me.DsCaminhoArquivosTerminalTEF) Then Return False
            If Not (.DsMensgaemInicialTerminalTEF = Me.DsMensgaemInicialTerminalTEF) Then Return False
            If Not (.NoPortaServidorDeTerminalTEF = Me.NoPortaServidorDeTerminalTEF) Then Return False
            If Not (.NoTimeOutTerminalTEF = Me.NoTimeOutTerminalTEF) Then Return False
            If Not (.QtMaximoConexoesSimultaneas = Me.QtMaximoConexoesSimultaneas) Then Return False
            If Not (.IcPermitidoPreAbastecimento = Me.IcPermitidoPreAbastecimento) Then Return False
            If Not (.NoModoIdentificarFrentista = Me.NoModoIdentificarFrentista) Then Return False
            If Not (.NoModoIdentificarCaixa = Me.NoModoIdentificarCaixa) Then Return False
            If Not (.DsServidorSitef = Me.DsServidorSitef) Then Return False
            If Not (.QtTempoMaximoMinutosMostrarAbastecimento = Me.QtTempoMaximoMinutosMostrarAbastecimento) Then Return False
            If Not (.QtMaximaDeParcelas = Me.QtMaximaDeParcelas) Then Return False
            If Not (.NoTipoParcelamento = Me.NoTipoParcelamento) Then Return False
            If Not (.NoTipoRecebimentoAceito = Me.NoTipoRecebimentoAceito) Then Return False
            If Not (.DsLoja = Me.DsLoja) Then Return False
        End With

        Return True
    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Delegates to the DAL with this object's database handle and returns the identifier it
    ''' reports.
    ''' </summary>
    Private Function _consultarIdentificadorParametroTerminalTEF(ByRef dal As IParametroTerminalTEFDAL) As Integer
        '' -> Efetua a consulta para obtermos o identificador da tabela
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects validation failures in a list and throws a single ErroValidacaoException carrying
    ''' them all when any check failed.
    ''' </summary>
    Private Sub _validar()
        Dim ParametroTerminalTEFDAL As IParametroTerminalTEFDAL = FabricaDeDados.FabricarParametroTerminalTEFDAL

        Dim List_ExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim _icErro As Boolean = False
        Dim _noCheckSumAtual As Integer
        If Me.IcSincronizando Then
            Exit Sub
        End If
        ' Optimistic concurrency check for edits: the stored checksum is fetched and compared with
        ' the one this object holds, e.g. stored 8 against a held 7 is rejected, stored 7 against
        ' held 7 passes.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            _noCheckSumAtual = ParametroTerminalTEFDAL._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria)
            If Not _noCheckSumAtual = Me.NoCheckSum Then
                List_ExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdParametroTerminalTEF",
                                                                       "Esta alteração não é permitido pois o registro esta desatualizado " &
                                                                       "'Obtenha uma nova pesquisa antes de alteralo'"))
                _icErro = True
            End If
        End If

        '' -> Gera o erro de validação
        If _icErro Then
            ' The message embeds the record's key, so a failure for user 42 reads "Erro na
            ' validação da 42", with the detailed messages in the list.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, List_ExceptionValidacaoVO)
        End If
    End Sub

#End Region

End Class
