''' <summary>
''' Holds one record keyed by the Byte CdTipoContaAReceber, with a group code and name, a set of
''' Boolean flags, text fields and a NoCheckSum, and loads, inserts, updates and deletes it through
''' the ITipoContaAReceberDAL from FabricaDeDados using the shared BancoDeDados. Every data setter
''' raises _icFoiAtualizado only when the value actually changes, and _consultar clears that flag
''' after copying a row in. _salvar routes on NoEdicaoObjeto, falling back to the DAL's existence
''' check for the key, and both insert and update go through _validar, which requires a nonzero
''' CdGrupoContaAReceber and, when editing, a NoCheckSum that still matches the stored one. An
''' update writes only when a clone reloaded from the database differs from this object in the
''' fields _objetoEIgual compares.
''' </summary>
Public Class TipoContaAReceberBO

    ''' <summary>
    ''' Group code; _validar rejects 0, which is also what a DBNull column or Limpar leaves here.
    ''' </summary>
    Dim _cdGrupoContaAReceber As Int32
    ''' <summary>
    ''' Lookup key for _consultar, _existe, _obterNoCheckSum and _excluir; as a Byte it holds only 0
    ''' to 255, and 0 counts as not informed in _consultar.
    ''' </summary>
    Dim _cdTipoContaAReceber As Byte
    Dim _flBloquear As Boolean
    Dim _flCobrar As Boolean
    Dim _flDigAgencia As Boolean
    Dim _flDigBanco As Boolean
    Dim _flDigCmc7 As Boolean
    Dim _flDigConta As Boolean
    Dim _flDigNumero As Boolean
    Dim _flNegativar As Boolean
    Dim _flReapresentar As Boolean
    Dim _icGeraDebitoContaBanco As Boolean
    Dim _icSincronizado As Boolean
    Dim _nmContaReceber As String
    Dim _nmDescricao As String
    Dim _nmMensagem As String
    Dim _nmMotivoReapresentar As String
    ''' <summary>
    ''' Loaded by _consultar but neither copied by _clonarObjeto nor compared by _objetoEIgual, so a
    ''' difference only in this field does not make _alterar write.
    ''' </summary>
    Dim _nmGrupoContaAReceber As String
    ''' <summary>
    ''' Value read by _consultar and compared with the stored one in _validar while editing; its
    ''' setter does not touch _icFoiAtualizado.
    ''' </summary>
    Dim _noCheckSum As Int32
    ''' <summary>
    ''' Chooses the branch in _salvar and, when Editando, turns on the checksum comparison in
    ''' _validar.
    ''' </summary>
    Dim _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any check, so insert and update go straight to the DAL.
    ''' </summary>
    Dim _icSincronizando As Boolean

    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Starts False; raised by each data setter on a real change, cleared at the end of _consultar,
    ''' and left untouched by Limpar.
    ''' </summary>
    Dim _icFoiAtualizado As New Boolean
    Dim _idConexaoCarregada As Int32

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdGrupoContaAReceber() As Int32
        Set(ByVal pCdGrupoContaAReceber As Int32)
            ' Comparing before assigning keeps the flag down when a caller writes back the same
            ' value, e.g. group 5 over group 5.
            If _cdGrupoContaAReceber <> pCdGrupoContaAReceber Then
                _cdGrupoContaAReceber = pCdGrupoContaAReceber
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdGrupoContaAReceber
        End Get
    End Property

    Public Property CdTipoContaAReceber() As Byte
        Set(ByVal pCdTipoContaAReceber As Byte)
            ' The key follows the same guard, so reassigning the key that _consultar just loaded
            ' leaves FoiAtualizado False.
            If _cdTipoContaAReceber <> pCdTipoContaAReceber Then
                _cdTipoContaAReceber = pCdTipoContaAReceber
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdTipoContaAReceber
        End Get
    End Property

    Public Property FlBloquear() As Boolean
        Set(ByVal pFlBloquear As Boolean)
            ' Every Boolean flag below uses this pattern, so FoiAtualizado turns True once any
            ' flag is set to a new value after the last _consultar.
            If _flBloquear <> pFlBloquear Then
                _flBloquear = pFlBloquear
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _flBloquear
        End Get
    End Property

    Public Property FlCobrar() As Boolean
        Set(ByVal pFlCobrar As Boolean)
            If _flCobrar <> pFlCobrar Then
                _flCobrar = pFlCobrar
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _flCobrar
        End Get
    End Property

    Public Property FlDigAgencia() As Boolean
        Set(ByVal pFlDigAgencia As Boolean)
            If _flDigAgencia <> pFlDigAgencia Then
                _flDigAgencia = pFlDigAgencia
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _flDigAgencia
        End Get
    End Property

    Public Property FlDigBanco() As Boolean
        Set(ByVal pFlDigBanco As Boolean)
            If _flDigBanco <> pFlDigBanco Then
                _flDigBanco = pFlDigBanco
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _flDigBanco
        End Get
    End Property

    Public Property FlDigCmc7() As Boolean
        Set(ByVal pFlDigCmc7 As Boolean)
            If _flDigCmc7 <> pFlDigCmc7 Then
                _flDigCmc7 = pFlDigCmc7
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _flDigCmc7
        End Get
    End Property

    Public Property FlDigConta() As Boolean
        Set(ByVal pFlDigConta As Boolean)
            If _flDigConta <> pFlDigConta Then
                _flDigConta = pFlDigConta
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _flDigConta
        End Get
    End Property

    Public Property FlDigNumero() As Boolean
        Set(ByVal pFlDigNumero As Boolean)
            If _flDigNumero <> pFlDigNumero Then
                _flDigNumero = pFlDigNumero
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _flDigNumero
        End Get
    End Property

    Public Property FlNegativar() As Boolean
        Set(ByVal pFlNegativar As Boolean)
            If _flNegativar <> pFlNegativar Then
                _flNegativar = pFlNegativar
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _flNegativar
        End Get
    End Property

    Public Property FlReapresentar() As Boolean
        Set(ByVal pFlReapresentar As Boolean)
            If _flReapresentar <> pFlReapresentar Then
                _flReapresentar = pFlReapresentar
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _flReapresentar
        End Get
    End Property

    Public Property IcGeraDebitoContaBanco() As Boolean
        Set(ByVal pIcGeraDebitoContaBanco As Boolean)
            If _icGeraDebitoContaBanco <> pIcGeraDebitoContaBanco Then
                _icGeraDebitoContaBanco = pIcGeraDebitoContaBanco
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _icGeraDebitoContaBanco
        End Get
    End Property

    Public Property IcSincronizado() As Boolean
        Set(ByVal pIcSincronizado As Boolean)
            If _icSincronizado <> pIcSincronizado Then
                _icSincronizado = pIcSincronizado
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _icSincronizado
        End Get
    End Property

    Public Property NmContaReceber() As String
        Set(ByVal pNmContaReceber As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so swapping one for
            ' the other is not counted as a change here or in _objetoEIgual.
            If _nmContaReceber <> pNmContaReceber Then
                _nmContaReceber = pNmContaReceber
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _nmContaReceber
        End Get
    End Property

    Public Property NmDescricao() As String
        Set(ByVal pNmDescricao As String)
            If _nmDescricao <> pNmDescricao Then
                _nmDescricao = pNmDescricao
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _nmDescricao
        End Get
    End Property

    Public Property NmMensagem() As String
        Set(ByVal pNmMensagem As String)
            If _nmMensagem <> pNmMensagem Then
                _nmMensagem = pNmMensagem
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _nmMensagem
        End Get
    End Property

    Public Property NmMotivoReapresentar() As String
        Set(ByVal pNmMotivoReapresentar As String)
            If _nmMotivoReapresentar <> pNmMotivoReapresentar Then
                _nmMotivoReapresentar = pNmMotivoReapresentar
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _nmMotivoReapresentar
        End Get
    End Property

    Public Property NmGrupoContaAReceber() As String
        Set(ByVal pNmGrupoContaAReceber As String)
            If _nmGrupoContaAReceber <> pNmGrupoContaAReceber Then
                _nmGrupoContaAReceber = pNmGrupoContaAReceber
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _nmGrupoContaAReceber
        End Get
    End Property

    Public Property NoCheckSum() As Int32
        Set(ByVal pNoCheckSum As Int32)
            ' Plain assignment: a new checksum is not treated as an edit.
            _noCheckSum = pNoCheckSum
        End Set
        Get
            Return _noCheckSum
        End Get
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Set(ByVal pNoEdicaoObjeto As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = pNoEdicaoObjeto
        End Set
        Get
            Return _noEdicaoObjeto
        End Get
    End Property

    Public Property IcSincronizando() As Boolean
        Set(ByVal pIcSincronizando As Boolean)
            _icSincronizando = pIcSincronizando
        End Set
        Get
            Return _icSincronizando
        End Get
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public Sub Limpar()
        ' Resets fields directly rather than through the setters, so FoiAtualizado,
        ' NoEdicaoObjeto, IcSincronizando and BDados keep their values; Nothing gives 0 for the
        ' codes and False for the flags.
        _cdGrupoContaAReceber = Nothing
        _cdTipoContaAReceber = Nothing
        _flBloquear = Nothing
        _flCobrar = Nothing
        _flDigAgencia = Nothing
        _flDigBanco = Nothing
        _flDigCmc7 = Nothing
        _flDigConta = Nothing
        _flDigNumero = Nothing
        _flNegativar = Nothing
        _flReapresentar = Nothing
        _icGeraDebitoContaBanco = Nothing
        _icSincronizado = Nothing
        _nmContaReceber = String.Empty
        _nmDescricao = String.Empty
        _nmMensagem = String.Empty
        _nmMotivoReapresentar = String.Empty
        _nmGrupoContaAReceber = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Byte Nothing is 0, so key 0 throws here before a DAL is built or a reader opened.
        If CdTipoContaAReceber = Nothing Then
            Throw New Exception("Erro na consulta da TipoContaAReceber, não foi informado o código para pesquisa")
        End If

        Dim dal As ITipoContaAReceberDAL = FabricaDeDados.FabricarTipoContaAReceberDAL()
        Dim reader As Data.Common.DbDataReader = Nothing

        Try
            reader = dal._consultar(BDados, CdTipoContaAReceber)
            ' Only the first row is read; when none comes back every property keeps its current
            ' value and the flag below is still cleared.
            If reader.Read() Then
                If reader("Cd_GrupoContaAReceber") IsNot DBNull.Value Then
                    ' Each column follows the same rule: a DBNull value becomes 0, False or
                    ' String.Empty through the setter, and any other value is converted to the
                    ' property's type.
                    CdGrupoContaAReceber = CType(reader("Cd_GrupoContaAReceber"), Int32)
                Else
                    CdGrupoContaAReceber = Nothing
                End If
                If reader("Cd_TipoContaAReceber") IsNot DBNull.Value Then
                    ' CType to Byte throws an OverflowException for a stored value above 255 or
                    ' below 0, and that exception reaches the caller through the Catch.
                    CdTipoContaAReceber = CType(reader("Cd_TipoContaAReceber"), Byte)
                Else
                    CdTipoContaAReceber = Nothing
                End If
                If reader("Fl_Bloquear") IsNot DBNull.Value Then
                    FlBloquear = CType(reader("Fl_Bloquear"), Boolean)
                Else
                    FlBloquear = Nothing
                End If
                If reader("Fl_Cobrar") IsNot DBNull.Value Then
                    FlCobrar = CType(reader("Fl_Cobrar"), Boolean)
                Else
                    FlCobrar = Nothing
                End If
                If reader("Fl_DigAgencia") IsNot DBNull.Value Then
                    FlDigAgencia = CType(reader("Fl_DigAgencia"), Boolean)
                Else
                    FlDigAgencia = Nothing
                End If
                If reader("Fl_DigBanco") IsNot DBNull.Value Then
                    FlDigBanco = CType(reader("Fl_DigBanco"), Boolean)
                Else
                    FlDigBanco = Nothing
                End If
                If reader("Fl_DigCmc7") IsNot DBNull.Value Then
                    FlDigCmc7 = CType(reader("Fl_DigCmc7"), Boolean)
                Else
                    FlDigCmc7 = Nothing
                End If
                If reader("Fl_DigConta") IsNot DBNull.Value Then
                    FlDigConta = CType(reader("Fl_DigConta"), Boolean)
                Else
                    FlDigConta = Nothing
                End If
                If reader("Fl_DigNumero") IsNot DBNull.Value Then
                    FlDigNumero = CType(reader("Fl_DigNumero"), Boolean)
                Else
                    FlDigNumero = Nothing
                End If
                If reader("Fl_Negativar") IsNot DBNull.Value Then
                    FlNegativar = CType(reader("Fl_Negativar"), Boolean)
                Else
                    FlNegativar = Nothing
                End If
                If reader("Fl_Reapresentar") IsNot DBNull.Value Then
                    FlReapresentar = CType(reader("Fl_Reapresentar"), Boolean)
                Else
                    FlReapresentar = Nothing
                End If
                If reader("Ic_GeraDebitoContaBanco") IsNot DBNull.Value Then
                    IcGeraDebitoContaBanco = CType(reader("Ic_GeraDebitoContaBanco"), Boolean)
                Else
                    IcGeraDebitoContaBanco = Nothing
                End If
                If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = CType(reader("Ic_Sincronizado"), Boolean)
                Else
                    IcSincronizado = Nothing
                End If
                ' Because text columns fall back to String.Empty, none of the five strings is
                ' Nothing after a row has been read.
                If reader("Nm_ContaReceber") IsNot DBNull.Value Then
                    NmContaReceber = CType(reader("Nm_ContaReceber"), String)
                Else
                    NmContaReceber = String.Empty
                End If
                If reader("Nm_Descricao") IsNot DBNull.Value Then
                    NmDescricao = CType(reader("Nm_Descricao"), String)
                Else
                    NmDescricao = String.Empty
                End If
                If reader("Nm_Mensagem") IsNot DBNull.Value Then
                    NmMensagem = CType(reader("Nm_Mensagem"), String)
                Else
                    NmMensagem = String.Empty
                End If
                If reader("Nm_MotivoReapresentar") IsNot DBNull.Value Then
                    NmMotivoReapresentar = CType(reader("Nm_MotivoReapresentar"), String)
                Else
                    NmMotivoReapresentar = String.Empty
                End If
                If reader("Nm_GrupoContaAReceber") IsNot DBNull.Value Then
                    NmGrupoContaAReceber = CType(reader("Nm_GrupoContaAReceber"), String)
                Else
                    NmGrupoContaAReceber = String.Empty
                End If
                ' The NoCheckSum kept from this read is what _validar later compares against the
                ' database when saving in Editando mode.
                If reader("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CType(reader("No_CheckSum"), Int32)
                Else
                    NoCheckSum = Nothing
                End If
            End If

            ' Cleared last because the setters above raise it whenever a loaded value differs from
            ' what the object held.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the reader whether the row copy succeeded or a
            ' conversion threw.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()
        Try
            ' Explicit modes win over the database: Incluindo always inserts and Editando always
            ' updates, without checking whether the key exists.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Editando Then
                _alterar()
            Else
                ' For any other mode the existence of CdTipoContaAReceber in the database decides,
                ' so a stored key is updated and an unknown one inserted.
                Dim dal = FabricaDeDados.FabricarTipoContaAReceberDAL()

                If dal._existe(BDados, CdTipoContaAReceber) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try
            Dim dal = FabricaDeDados.FabricarTipoContaAReceberDAL()

            ' Validation precedes the insert, so a failure raises ErroValidacaoException and
            ' nothing is sent to the DAL.
            _validar()

            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Runs before the comparison, so a stale NoCheckSum is reported even when no field
            ' differs from the stored row.
            _validar()

            Dim dal = FabricaDeDados.FabricarTipoContaAReceberDAL()

            ' A reload that matches this object in every compared field means the DAL write is
            ' skipped entirely.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal = FabricaDeDados.FabricarTipoContaAReceberDAL()

            ' Deletes by key without _validar, checksum or mode checks; a key of 0 is passed
            ' through as is.
            dal._excluir(BDados, CdTipoContaAReceber)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone starts with this object's values and _consultar then overwrites them with the
        ' stored row; if no row is found it keeps the copied values, compares equal, and _alterar
        ' does not write.
        Dim TipoContaAReceberConsulta As TipoContaAReceberBO = _clonarObjeto()

        TipoContaAReceberConsulta._consultar()

        Return Not _objetoEIgual(TipoContaAReceberConsulta)
    End Function

    Friend Function _clonarObjeto() As TipoContaAReceberBO
        ' The clone gets this object's BancoDeDados, so the reload reads through the same instance
        ' the save uses.
        Dim ObjetoClone As New TipoContaAReceberBO(BDados)

        With ObjetoClone
            ' Values go through the setters; NoCheckSum, NoEdicaoObjeto, IcSincronizando and
            ' NmGrupoContaAReceber are not copied, and _consultar needs only a nonzero key.
            .CdGrupoContaAReceber = CdGrupoContaAReceber
            .CdTipoContaAReceber = CdTipoContaAReceber
            .FlBloquear = FlBloquear
            .FlCobrar = FlCobrar
            .FlDigAgencia = FlDigAgencia
            .FlDigBanco = FlDigBanco
            .FlDigCmc7 = FlDigCmc7
            .FlDigConta = FlDigConta
            .FlDigNumero = FlDigNumero
            .FlNegativar = FlNegativar
            .FlReapresentar = FlReapresentar
            .IcGeraDebitoContaBanco = IcGeraDebitoContaBanco
            .IcSincronizado = IcSincronizado
            .NmContaReceber = NmContaReceber
            .NmDescricao = NmDescricao
            .NmMensagem = NmMensagem
            .NmMotivoReapresentar = NmMotivoReapresentar
        End With

        Return ObjetoClone
    End Function

    ''' <summary>
    ''' Returns False at the first differing field in the order below; NoCheckSum and
    ''' NmGrupoContaAReceber are outside the comparison. Example: objects identical except FlCobrar
    ''' True against False give False, so _alterar writes.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal TipoContaAReceberBO As TipoContaAReceberBO) As Boolean
        With TipoContaAReceberBO

            If .CdGrupoContaAReceber <> CdGrupoContaAReceber Then
                Return False
            End If
            If .CdTipoContaAReceber <> CdTipoContaAReceber Then
                Return False
            End If
            If .FlBloquear <> FlBloquear Then
                Return False
            End If
            If .FlCobrar <> FlCobrar Then
                Return False
            End If
            If .FlDigAgencia <> FlDigAgencia Then
                Return False
            End If
            If .FlDigBanco <> FlDigBanco Then
                Return False
            End If
            If .FlDigCmc7 <> FlDigCmc7 Then
                Return False
            End If
            If .FlDigConta <> FlDigConta Then
                Return False
            End If
            If .FlDigNumero <> FlDigNumero Then
                Return False
            End If
            If .FlNegativar <> FlNegativar Then
                Return False
            End If
            If .FlReapresentar <> FlReapresentar Then
                Return False
            End If
            If .IcGeraDebitoContaBanco <> IcGeraDebitoContaBanco Then
                Return False
            End If
            If .IcSincronizado <> IcSincronizado Then
                Return False
            End If
            If .NmContaReceber <> NmContaReceber Then
                Return False
            End If
            If .NmDescricao <> NmDescricao Then
                Return False
            End If
            If .NmMensagem <> NmMensagem Then
                Return False
            End If
            ' Last compared field; reaching the Return below means all seventeen compared fields
            ' match.
            If .NmMotivoReapresentar <> NmMotivoReapresentar Then
                Return False
            End If
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorTipoContaAReceber(ByRef dal As ITipoContaAReceberDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim dal = FabricaDeDados.FabricarTipoContaAReceberDAL()

        ' Errors are collected rather than thrown one by one, so a single exception can carry both
        ' the stale-checksum entry and the required-group entry.
        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' The sync path returns here, skipping both the checksum comparison and the required group
        ' code.
        If IcSincronizando Then Return

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Editando Then
            ' Checked by the key CdTipoContaAReceber: with 42 loaded by _consultar and 43 now
            ' stored, the save is refused until the object is reloaded.
            If dal._obterNoCheckSum(BDados, CdTipoContaAReceber) <> NoCheckSum Then
                ' The error is filed under the CdGrupoContaAReceber field name, the same one the
                ' required-field check below uses.
                erros.Add(New ExceptionValidacaoVO("CdGrupoContaAReceber", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If
        ' Only the group code is required here; Int32 Nothing is 0, so group 0 fails while the key
        ' itself is not checked.
        If CdGrupoContaAReceber = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdGrupoContaAReceber", "Obrigatório"))
            existeErro = True
        End If

        If existeErro Then
            ' The message carries the group code, e.g. group 0 yields 'Erro na validação da Tipo
            ' Conta a Receber 0', with the collected entries passed in the exception's list.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Conta a Receber {0}", CdGrupoContaAReceber.ToString()), Nothing, erros)
        End If
    End Sub
End Class
