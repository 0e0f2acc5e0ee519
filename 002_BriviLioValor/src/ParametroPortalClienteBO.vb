''' <summary>
''' Loads and saves one parameter row keyed by CdPessoaUsuaria. Each operation gets an
''' IParametroPortalClienteDAL from FabricaDeDados and passes it this object's BancoDeDados.
''' _consultar fills the properties from a reader and then clears the change flag. _salvar picks
''' _incluir or _alterar from NoEdicaoObjeto, and when neither mode is set it asks the DAL whether
''' the key already exists. Both write paths call _validar first, which rejects an edit whose stored
''' NoCheckSum no longer matches the loaded one. _alterar writes only when a clone freshly reloaded
''' from the database differs in the compared fields.
''' </summary>
Public Class ParametroPortalClienteBO

    Private _conexao As Data.Common.DbConnection
    Private _cdPessoaUsuaria As Int32
    Private _idConexaoControlador As Int32
    Private _nmApelidoPortalCliente As String
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The three data setters set this to True, and only when the new value differs from the
    ''' current one. _consultar resets it to False at its end. The NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando setters and Limpar never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            ' Comparing before assigning keeps FoiAtualizado False when a caller sets the same
            ' value again, for example 10 when the field already holds 10.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IdConexaoControlador() As Int32
        Get
            Return _idConexaoControlador
        End Get
        Set(ByVal value As Int32)
            If _idConexaoControlador <> value Then
                _idConexaoControlador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmApelidoPortalCliente() As String
        Get
            Return _nmApelidoPortalCliente
        End Get
        Set(ByVal value As String)
            ' The Visual Basic string <> operator treats Nothing and String.Empty as equal, so a
            ' change from Nothing to "" does not raise the change flag.
            If _nmApelidoPortalCliente <> value Then
                _nmApelidoPortalCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The change flag does not track this property. It carries the value read in _consultar so
    ''' that _validar can compare it with the database value before an update.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property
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
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Assigns the fields directly rather than through the properties, so FoiAtualizado keeps its
    ''' current value. NoEdicaoObjeto, IcSincronizando and BDados are left as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _idConexaoControlador = 0
        _nmApelidoPortalCliente = String.Empty
        _noCheckSum = 0

    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the BancoDeDados that every later DAL call from this object uses. Clones made
    ''' afterwards by _clonarObjeto also receive the new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Busca"
    ''' <summary>
    ''' Throws before any database access unless CdPessoaUsuaria is nonzero. Columns that come back
    ''' as DBNull become 0 or String.Empty. If the reader has no row, the properties keep their
    ''' current values, but the change flag is still cleared.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ParametroPortalCliente, não foi informado o código para pesquisa")
        Dim dalParametroPortalCliente As IParametroPortalClienteDAL
        dalParametroPortalCliente = FabricaDeDados.FabricarParametroPortalClienteDAL
        Dim reader As Data.Common.DbDataReader = Nothing
        Try
            reader = dalParametroPortalCliente._consultar(Me.BDados, Me.CdPessoaUsuaria, 0, "")
            If reader.Read Then
                If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = reader.Item("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If reader.Item("Id_ConexaoControlador") IsNot DBNull.Value Then
                    Me.IdConexaoControlador = reader.Item("Id_ConexaoControlador")
                Else
                    Me.IdConexaoControlador = 0
                End If
                If reader.Item("Nm_ApelidoPortalCliente") IsNot DBNull.Value Then
                    Me.NmApelidoPortalCliente = reader.Item("Nm_ApelidoPortalCliente")
                Else
                    Me.NmApelidoPortalCliente = String.Empty
                End If
                If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = reader.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If

            ' This runs after the setters have raised the flag while loading, so a freshly loaded
            ' object reports FoiAtualizado as False.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing the reader in Finally releases it even when reading a column throws.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

    End Sub
#End Region

#Region "Persistência"

    ''' <summary>
    ''' Incluindo always inserts and Alterando always updates. Any other mode falls to the DAL
    ''' existence check on CdPessoaUsuaria, which chooses update for an existing key and insert
    ''' otherwise.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterando Then
                _alterar()
            Else
                ' On this path _validar skips its checksum comparison, because that comparison
                ' runs only when NoEdicaoObjeto is Alterando.
                Dim dal As IParametroPortalClienteDAL
                dal = FabricaDeDados.FabricarParametroPortalClienteDAL
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria) Then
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
    ''' Validation runs before the insert, so a validation exception leaves the database unchanged.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try

            Dim dal As IParametroPortalClienteDAL
            dal = FabricaDeDados.FabricarParametroPortalClienteDAL
            _validar()

            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' _validar runs before _registroFoiAlterado, so a stale checksum is reported even when no
    ''' field differs from the stored row.
    ''' </summary>
    Friend Function _alterar()
        Try

            _validar()

            Dim dal As IParametroPortalClienteDAL
            dal = FabricaDeDados.FabricarParametroPortalClienteDAL
            ' When the stored row already matches the compared fields, no update is sent. This
            ' costs an extra read but avoids a write.
            If _registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim dal As IParametroPortalClienteDAL
            dal = FabricaDeDados.FabricarParametroPortalClienteDAL

            dal._excluir(Me.BDados, Me.CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Copies the key and data fields into a clone, reloads the clone from the database by that
    ''' key, and returns True if any compared field differs. Example: here NmApelidoPortalCliente is
    ''' "A" and the stored row has "B". The clone starts with "A", _consultar overwrites it with
    ''' "B", and the comparison fails, so the result is True. If no row is found, the clone keeps
    ''' the copied values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim objConsulta As ParametroPortalClienteBO = _clonarObjeto()
        objConsulta._consultar()

        Return Not _objetoEIgual(objConsulta)

    End Function
    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied. The clone shares this
    ''' object's BancoDeDados.
    ''' </summary>
    Friend Function _clonarObjeto() As ParametroPortalClienteBO
        Dim objClone As New ParametroPortalClienteBO(Me.BDados)

        With objClone
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IdConexaoControlador = Me.IdConexaoControlador
            .NmApelidoPortalCliente = Me.NmApelidoPortalCliente

        End With
        Return objClone
    End Function
    ''' <summary>
    ''' Checks CdPessoaUsuaria, IdConexaoControlador and NmApelidoPortalCliente and returns False at
    ''' the first difference. NoCheckSum plays no part in the comparison.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ParametroPortalClienteBO As ParametroPortalClienteBO) As Boolean
        With ParametroPortalClienteBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .IdConexaoControlador <> Me.IdConexaoControlador Then Return False
            If .NmApelidoPortalCliente <> Me.NmApelidoPortalCliente Then Return False

        End With

        Return True
    End Function

    ''' <summary>
    ''' Retorna o proximo identificador para o objeto
    ''' </summary>
    ''' <param name="dal">Objeto de acesso ao banco para uso do contexto transacional se necessário</param>
    ''' <returns>O proximo numero de identificador para o objeto</returns>
    Private Function _consultarIdentificadorParametroPortalCliente(ByRef dal As IParametroPortalClienteDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region "Validação"
    ''' <summary>
    ''' Returns at once when IcSincronizando is True. In Alterando mode it reads the stored checksum
    ''' for CdPessoaUsuaria. For example, a loaded value of 5 against a stored 6 adds one error, and
    ''' the ErroValidacaoException stops the save before anything is written.
    ''' </summary>
    Private Sub _validar()

        Dim dalParametroPortalCliente As IParametroPortalClienteDAL
        dalParametroPortalCliente = FabricaDeDados.FabricarParametroPortalClienteDAL
        Dim listaDeErros As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False
        Dim noCheckSumBase As Int32

        If Me.IcSincronizando Then Exit Sub

        If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterando Then
            noCheckSumBase = dalParametroPortalCliente._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria)

            If noCheckSumBase <> Me.NoCheckSum Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdParametroPortalCliente", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        If erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, listaDeErros)
        End If

    End Sub
#End Region

End Class
