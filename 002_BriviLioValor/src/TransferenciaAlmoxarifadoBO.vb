''' <summary>
''' Holds one transfer record in memory, keyed by CdPessoaUsuaria plus CdTransferenciaAlmoxarifado.
''' It moves the record to and from storage through the data-access object that FabricaDeDados
''' supplies, using the BancoDeDados it was given. _consultar fills the fields from a single reader
''' row, and _salvar picks between _incluir and _alterar; both write paths run _validar before the
''' data-access call. The data setters raise a shared changed flag that a load clears. _alterar
''' reloads a copy of the stored row and skips writes that would change nothing. The stored
''' NoCheckSum is checked only when NoEdicaoObjeto is Alterar and IcSincronizando is False, so a
''' caller should load before changing and set the edit mode before saving.
''' </summary>
Public Class TransferenciaAlmoxarifadoBO

    Private _conexao As Common.DbConnection
    ''' <summary>
    ''' Keeps the passed BancoDeDados as the context for every data-access call of this object; the
    ''' copy built in _clonarObjeto is given this same BDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Private _cdAlmoxarifadoEntrada As Integer
    Property CdAlmoxarifadoEntrada() As Integer
        Get
            Return _cdAlmoxarifadoEntrada
        End Get
        Set(ByVal value As Integer)
            ' Assigns and raises _icFoiAtualizado only when the value really differs, so setting
            ' the same code again leaves the changed flag as it was; the other data setters follow
            ' the same pattern.
            If _cdAlmoxarifadoEntrada <> value Then
                _cdAlmoxarifadoEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdAlmoxarifadoSaida As Integer
    Property CdAlmoxarifadoSaida() As Integer
        Get
            Return _cdAlmoxarifadoSaida
        End Get
        Set(ByVal value As Integer)
            If _cdAlmoxarifadoSaida <> value Then
                _cdAlmoxarifadoSaida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdFuncionario As Integer
    Property CdFuncionario() As Integer
        Get
            Return _cdFuncionario
        End Get
        Set(ByVal value As Integer)
            If _cdFuncionario <> value Then
                _cdFuncionario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdPessoaUsuaria As Integer
    Property CdPessoaUsuaria() As Integer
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
    Private _cdTransferenciaAlmoxarifado As Integer
    Property CdTransferenciaAlmoxarifado() As Integer
        Get
            Return _cdTransferenciaAlmoxarifado
        End Get
        Set(ByVal value As Integer)
            If _cdTransferenciaAlmoxarifado <> value Then
                _cdTransferenciaAlmoxarifado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _dtTransferenciaAlmoxarifado As DateTime
    Property DtTransferenciaAlmoxarifado() As DateTime
        Get
            Return _dtTransferenciaAlmoxarifado
        End Get
        Set(ByVal value As DateTime)
            If _dtTransferenciaAlmoxarifado <> value Then
                _dtTransferenciaAlmoxarifado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _icSincronizado As Integer
    Property IcSincronizado() As Integer
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Integer)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _nmPessoa As String
    Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so replacing one
            ' with the other does not count as a change.
            If _nmPessoa <> value Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _nmAlmoxarifadoSaida As String
    Property NmAlmoxarifadoSaida() As String
        Get
            Return _nmAlmoxarifadoSaida
        End Get
        Set(ByVal value As String)
            If _nmAlmoxarifadoSaida <> value Then
                _nmAlmoxarifadoSaida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _nmAlmoxarifadoEntrada As String
    Property NmAlmoxarifadoEntrada() As String
        Get
            Return _nmAlmoxarifadoEntrada
        End Get
        Set(ByVal value As String)
            If _nmAlmoxarifadoEntrada <> value Then
                _nmAlmoxarifadoEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Unlike the data setters, this one never raises the changed flag; it holds the checksum that
    ''' _validar compares with the stored one when NoEdicaoObjeto is Alterar.
    ''' </summary>
    Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' Selects the path taken in _salvar and decides whether _validar runs the checksum check;
    ''' neither Limpar nor a load resets it.
    ''' </summary>
    Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Private _icSincronizando As Boolean
    ''' <summary>
    ''' When True, _validar returns at once, so neither the checksum nor the required fields are
    ''' checked before a write.
    ''' </summary>
    Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    Private _BDados As BancoDeDados
    ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the data fields through their backing fields, so the changed flag, edit mode,
    ''' IcSincronizando and BDados keep their values; the date becomes DateTime's default, which
    ''' _validar reports as missing.
    ''' </summary>
    Public Sub Limpar()
        _cdAlmoxarifadoEntrada = 0
        _cdAlmoxarifadoSaida = 0
        _cdFuncionario = 0
        _cdPessoaUsuaria = 0
        _cdTransferenciaAlmoxarifado = 0
        _dtTransferenciaAlmoxarifado = Nothing
        _icSincronizado = 0
        _nmPessoa = String.Empty
        _nmAlmoxarifadoSaida = String.Empty
        _nmAlmoxarifadoEntrada = String.Empty
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' Raised by the data setters and cleared at the end of _consultar; FoiAtualizado exposes it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the context used by every later data-access call of this object; a copy made
    ''' earlier by _clonarObjeto keeps the old one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Friend Sub _consultar()
        ' Both parts of the key must be nonzero; a zero in either throws before the database is
        ' touched.
        If (Me.CdPessoaUsuaria = 0 OrElse Me.CdTransferenciaAlmoxarifado = 0) Then
            Throw New Exception("Erro na consulta da TransferenciaAlmoxarifado, não foi informado o código para pesquisa")
        End If
        Dim dal As ITransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarTransferenciaAlmoxarifadoDAL
        Dim dr As Data.Common.DbDataReader = Nothing
        Try
            ' Filters only by the two key values, passing zero, Nothing or an empty string for
            ' every other argument of the query.
            dr = dal._consultar(BDados, 0, 0, 0, Me.CdPessoaUsuaria, Me.CdTransferenciaAlmoxarifado, Nothing, Nothing, String.Empty, 0)
            ' Only the first row is read; if none comes back the fields keep their current values,
            ' yet the changed flag is still cleared below.
            If dr.Read Then
                ' A DBNull column maps to the type's empty value: 0 for codes, an empty string for
                ' names and DateTime's default for the date. These assignments go through the
                ' setters, which is why the flag must be reset afterwards.
                If dr.Item("Cd_AlmoxarifadoEntrada") IsNot DBNull.Value Then
                    CdAlmoxarifadoEntrada = CInt(dr.Item("Cd_AlmoxarifadoEntrada"))
                Else
                    CdAlmoxarifadoEntrada = 0
                End If
                If dr.Item("Cd_AlmoxarifadoSaida") IsNot DBNull.Value Then
                    CdAlmoxarifadoSaida = CInt(dr.Item("Cd_AlmoxarifadoSaida"))
                Else
                    CdAlmoxarifadoSaida = 0
                End If
                If dr.Item("Cd_Funcionario") IsNot DBNull.Value Then
                    CdFuncionario = CInt(dr.Item("Cd_Funcionario"))
                Else
                    CdFuncionario = 0
                End If
                If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = 0
                End If
                If dr.Item("Cd_TransferenciaAlmoxarifado") IsNot DBNull.Value Then
                    CdTransferenciaAlmoxarifado = CInt(dr.Item("Cd_TransferenciaAlmoxarifado"))
                Else
                    CdTransferenciaAlmoxarifado = 0
                End If
                If dr.Item("Dt_TransferenciaAlmoxarifado") IsNot DBNull.Value Then
                    DtTransferenciaAlmoxarifado = CDate(dr.Item("Dt_TransferenciaAlmoxarifado"))
                Else
                    DtTransferenciaAlmoxarifado = Nothing
                End If
                If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = CInt(dr.Item("Ic_Sincronizado"))
                Else
                    IcSincronizado = 0
                End If
                If dr.Item("Nm_Pessoa") IsNot DBNull.Value Then
                    NmPessoa = CStr(dr.Item("Nm_Pessoa"))
                Else
                    NmPessoa = String.Empty
                End If
                If dr.Item("Nm_AlmoxarifadoSaida") IsNot DBNull.Value Then
                    NmAlmoxarifadoSaida = CStr(dr.Item("Nm_AlmoxarifadoSaida"))
                Else
                    NmAlmoxarifadoSaida = String.Empty
                End If
                If dr.Item("Nm_AlmoxarifadoEntrada") IsNot DBNull.Value Then
                    NmAlmoxarifadoEntrada = CStr(dr.Item("Nm_AlmoxarifadoEntrada"))
                Else
                    NmAlmoxarifadoEntrada = String.Empty
                End If
                If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(dr.Item("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Clears the flag that the setters above may have raised, so a freshly loaded object
            ' reports no pending changes.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on success and on failure; dr is still Nothing if the query itself
            ' threw.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' Example: with an edit mode that is neither Incluir nor Alterar, an already
                ' stored key 7/42 routes to _alterar and an unknown key routes to _incluir.
                ' Because the mode is not Alterar on this path, _validar does not compare the
                ' checksum.
                Dim dal = FabricaDeDados.FabricarTransferenciaAlmoxarifadoDAL
                If dal._existe(BDados, CdPessoaUsuaria, CdTransferenciaAlmoxarifado) Then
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
    ''' Returns the key that was written, which may be one just obtained from the data layer.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            Dim dal = FabricaDeDados.FabricarTransferenciaAlmoxarifadoDAL
            ' A zero code is replaced by a new identifier from the data layer before validation; a
            ' nonzero code from the caller is kept as is.
            If Me.CdTransferenciaAlmoxarifado = 0 Then
                Me.CdTransferenciaAlmoxarifado = _consultarIdentificadorTransferenciaAlmoxarifado(dal)
            End If
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.CdTransferenciaAlmoxarifado
    End Function
    ''' <summary>
    ''' Validates before comparing, so a stale checksum or a missing field throws even when nothing
    ''' has changed.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal = FabricaDeDados.FabricarTransferenciaAlmoxarifadoDAL
            ' The write is skipped when the stored row matches this object on the compared fields.
            If (_registroFoiAlterado()) Then
                dal._alterar(Me.BDados, Me)
            Else
                ' Leaving here returns Nothing, because this function has no declared type and no
                ' value was set; a completed update returns the code.
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.CdTransferenciaAlmoxarifado
    End Function
    ''' <summary>
    ''' Deletes by the two key values alone; no validation or checksum check runs first.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal = FabricaDeDados.FabricarTransferenciaAlmoxarifadoDAL
            dal._excluir(BDados, Me.CdPessoaUsuaria, Me.CdTransferenciaAlmoxarifado)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Builds a copy carrying this object's key, reloads it from storage, and reports True when any
    ''' of the seven compared fields differs.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim TransferenciaAlmoxarifadoBOAntigo = _clonarObjeto()
        ' If no stored row matches, the copy keeps the values copied from this object and compares
        ' equal, so the result is False and _alterar skips the write. This load also throws when
        ' either key part is 0.
        TransferenciaAlmoxarifadoBOAntigo._consultar()
        Return (Not Me._objetoEIgual(TransferenciaAlmoxarifadoBOAntigo))
    End Function
    ''' <summary>
    ''' Copies the key and the five other compared fields into a new instance on the same BDados;
    ''' names, checksum, edit mode and IcSincronizando stay at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As TransferenciaAlmoxarifadoBO
        Dim TransferenciaAlmoxarifadoBOClone = New TransferenciaAlmoxarifadoBO(BDados)
        With TransferenciaAlmoxarifadoBOClone
            .CdAlmoxarifadoEntrada = Me.CdAlmoxarifadoEntrada
            .CdAlmoxarifadoSaida = Me.CdAlmoxarifadoSaida
            .CdFuncionario = Me.CdFuncionario
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTransferenciaAlmoxarifado = Me.CdTransferenciaAlmoxarifado
            .DtTransferenciaAlmoxarifado = Me.DtTransferenciaAlmoxarifado
            .IcSincronizado = Me.IcSincronizado
        End With
        Return TransferenciaAlmoxarifadoBOClone
    End Function
    ''' <summary>
    ''' Compares only the seven fields that _clonarObjeto copies; a difference only in the names or
    ''' the checksum does not make two objects unequal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal TransferenciaAlmoxarifadoBO As TransferenciaAlmoxarifadoBO) As Boolean
        With TransferenciaAlmoxarifadoBO
            If .CdAlmoxarifadoEntrada <> Me.CdAlmoxarifadoEntrada Then
                Return False
            End If
            If .CdAlmoxarifadoSaida <> Me.CdAlmoxarifadoSaida Then
                Return False
            End If
            If .CdFuncionario <> Me.CdFuncionario Then
                Return False
            End If
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            End If
            If .CdTransferenciaAlmoxarifado <> Me.CdTransferenciaAlmoxarifado Then
                Return False
            End If
            If .DtTransferenciaAlmoxarifado <> Me.DtTransferenciaAlmoxarifado Then
                Return False
            End If
            If .IcSincronizado <> Me.IcSincronizado Then
                Return False
            End If
        End With
        Return True
    End Function


    ''' <summary>
    ''' Delegates to the data layer for the next identifier; _incluir stores the result as the new
    ''' code.
    ''' </summary>
    Private Function _consultarIdentificadorTransferenciaAlmoxarifado(ByRef dal As ITransferenciaAlmoxarifadoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function
    ''' <summary>
    ''' Collects every failed rule in valErro before throwing, so the caller sees all problems at
    ''' once instead of only the first.
    ''' </summary>
    Private Sub _validar()
        Dim dal = FabricaDeDados.FabricarTransferenciaAlmoxarifadoDAL
        Dim valErro As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        If Me.IcSincronizando Then
            Exit Sub
        End If
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Example: if the object was loaded with NoCheckSum 5 and the stored row now reports
            ' 6, the mismatch is reported against CdTransferenciaAlmoxarifado. The local variable
            ' hides the field of the same name.
            Dim _noCheckSum As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdTransferenciaAlmoxarifado)
            If _noCheckSum <> Me.NoCheckSum Then
                valErro.Add(New ExceptionValidacaoVO("CdTransferenciaAlmoxarifado", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If
        If Me.CdPessoaUsuaria = 0 Then
            valErro.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icErro = True
        End If
        If Me.CdTransferenciaAlmoxarifado = 0 Then
            valErro.Add(New ExceptionValidacaoVO("CdTransferenciaAlmoxarifado", "Obrigatório"))
            icErro = True
        End If
        ' Nothing here is DateTime's default value, so a date that was never set, or that was
        ' loaded from DBNull, fails this rule.
        If Me.DtTransferenciaAlmoxarifado = Nothing Then
            valErro.Add(New ExceptionValidacaoVO("DtTransferenciaAlmoxarifado", "Obrigatório"))
            icErro = True
        End If
        If Me.CdFuncionario = 0 Then
            valErro.Add(New ExceptionValidacaoVO("CdFuncionario", "Obrigatório"))
            icErro = True
        End If
        If Me.CdAlmoxarifadoEntrada = 0 Then
            valErro.Add(New ExceptionValidacaoVO("CdAlmoxarifadoEntrada", "Obrigatório"))
            icErro = True
        End If
        If Me.CdAlmoxarifadoSaida = 0 Then
            valErro.Add(New ExceptionValidacaoVO("CdAlmoxarifadoSaida", "Obrigatório"))
            icErro = True
        End If

        ' One exception carries the whole list; its message includes the code, which reads 0 when
        ' the code itself was missing.
        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdTransferenciaAlmoxarifado.ToString), Nothing, valErro)
        End If

    End Sub

End Class
