' Holds one company-user parameter row in memory and moves it to and from the database through the
' DAL that FabricaDeDados returns, always passing the BancoDeDados held in _BDados. The
' data-property setters raise _icFoiAtualizado only when the value really changes, and _consultar
' clears it after loading. _salvar chooses insert or update from NoEdicaoObjeto, or from an
' existence check when the mode is neither. Both paths run _validar first. Updates use NoCheckSum,
' which _consultar reads, as an optimistic concurrency check, and they skip the write when a fresh
' read of the row already matches the object.
Imports BriviLio.Valor.Comum

Public Class ParametroEmpresaUsuariaBO
    
    Private _conexao As Common.DbConnection 
    Private _cdParametroEmpresaUsuaria As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdTipoParametroEmpresaUsuaria As Integer
    Private _dsValorParametroEmpresaUsuaria As String
    Private _dtFinalVigencia As Date
    Private _dtInicioVigencia As Date
    ''' <summary>
    ''' Version value read with the row. For an update, _validar compares it with the value stored
    ''' in the database.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode set by the caller. _salvar and _validar branch on INCLUSAO, ALTERACAO or any other
    ''' value.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so the checksum check is skipped.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Change flag. Nothing for a Boolean is False, so a new object starts unchanged. The data
    ''' setters set it, _consultar clears it, and Limpar leaves it as it is.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing 

    ''' <summary>
    ''' The constructor is Friend, so instances are created only inside this assembly. DefinirBDados
    ''' can later swap the database context.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Record key. _consultar, _existe, _excluir and the checksum lookup all locate the row by it.
    ''' Like the other data setters, this one marks the object changed only when the new value
    ''' differs.
    ''' </summary>
    Public Property CdParametroEmpresaUsuaria As Integer
        Get
            Return _cdParametroEmpresaUsuaria
        End Get

        Set(Value As Integer)
            If (Not _cdParametroEmpresaUsuaria = Value) Then
                _cdParametroEmpresaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
 
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get

        Set(Value As Integer)
            If (Not _cdPessoaUsuaria = Value) Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
 
    Public Property CdTipoParametroEmpresaUsuaria As Integer
        Get
            Return _cdTipoParametroEmpresaUsuaria
        End Get

        Set(Value As Integer)
            If (Not _cdTipoParametroEmpresaUsuaria = Value) Then
                _cdTipoParametroEmpresaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
 
    ''' <summary>
    ''' VB's string &lt;&gt; treats Nothing and String.Empty as equal, so switching between the two
    ''' does not mark the object changed.
    ''' </summary>
    Public Property DsValorParametroEmpresaUsuaria As String
        Get
            Return _dsValorParametroEmpresaUsuaria
        End Get

        Set(Value As String)
            If (_dsValorParametroEmpresaUsuaria <> Value) Then
                _dsValorParametroEmpresaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
 
    ''' <summary>
    ''' A DBNull column is loaded as Nothing, which for a Date is Date.MinValue, so that value
    ''' stands for "no date".
    ''' </summary>
    Public Property DtFinalVigencia As Date
        Get
            Return _dtFinalVigencia
        End Get

        Set(Value As Date)
            If (_dtFinalVigencia <> Value) Then
                _dtFinalVigencia = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
 
    Public Property DtInicioVigencia As Date
        Get
            Return _dtInicioVigencia
        End Get

        Set(Value As Date)
            If (_dtInicioVigencia <> Value) Then
                _dtInicioVigencia = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
 
    ''' <summary>
    ''' Unlike the data properties, this setter and the next two store the value without marking the
    ''' object changed.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get

        Set(Value As Integer)
            _noCheckSum = Value
        End Set
    End Property
 
    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get

        Set(Value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property
 
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get

        Set(Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property
 
    Public ReadOnly Property BDados As BancoDeDados
        Get 
            Return _BDados
        End Get 
    End Property

    ''' <summary>
    ''' Resets the data fields and the checksum to their defaults. The change flag, edit mode, sync
    ''' flag and database context keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdParametroEmpresaUsuaria = 0
        _cdPessoaUsuaria = 0
        _cdTipoParametroEmpresaUsuaria = 0
        _dsValorParametroEmpresaUsuaria = String.Empty
        _dtFinalVigencia = Nothing
        _dtInicioVigencia = Nothing
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


    ''' <summary>
    ''' Loads the row whose key is CdParametroEmpresaUsuaria and maps each DBNull column to 0, an
    ''' empty string or Date.MinValue.
    ''' </summary>
    Friend Sub _consultar()
        ' A zero key is rejected before any query runs.
        If (CdParametroEmpresaUsuaria = 0) Then
            Throw New Exception("Erro na consulta da ParametroEmpresaUsuaria, não foi informado o código para pesquisa")
        End If

        Dim parametroEmpresaUsuariaDAL As IParametroEmpresaUsuariaDAL
        parametroEmpresaUsuariaDAL = FabricaDeDados.FabricarParametroEmpresaUsuariaDAL()

        Dim dr As Common.DbDataReader = Nothing
        Try
            dr = parametroEmpresaUsuariaDAL._consultar(BDados, CdParametroEmpresaUsuaria, 0, 0, "", Date.MinValue, Date.MinValue, "", -1)

            ' Only the first row is read. If no row comes back, the fields keep their current
            ' values, yet the change flag below is still cleared.
            If (dr.Read()) Then
                If Not (dr("Cd_ParametroEmpresaUsuaria") Is DBNull.value) Then
                    CdParametroEmpresaUsuaria = dr("Cd_ParametroEmpresaUsuaria")
                Else
                    CdParametroEmpresaUsuaria = 0
                End If
                If Not (dr("Cd_PessoaUsuaria") Is DBNull.value) Then
                    CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If Not (dr("Cd_TipoParametroEmpresaUsuaria") Is DBNull.value) Then
                    CdTipoParametroEmpresaUsuaria = dr("Cd_TipoParametroEmpresaUsuaria")
                Else
                    CdTipoParametroEmpresaUsuaria = 0
                End If
                If Not (dr("Ds_ValorParametroEmpresaUsuaria") Is DBNull.value) Then
                    DsValorParametroEmpresaUsuaria = dr("Ds_ValorParametroEmpresaUsuaria")
                Else
                    DsValorParametroEmpresaUsuaria = String.Empty
                End If
                If Not (dr("Dt_FinalVigencia") Is DBNull.value) Then
                    DtFinalVigencia = dr("Dt_FinalVigencia")
                Else
                    DtFinalVigencia = Nothing
                End If
                If Not (dr("Dt_InicioVigencia") Is DBNull.value) Then
                    DtInicioVigencia = dr("Dt_InicioVigencia")
                Else
                    DtInicioVigencia = Nothing
                End If
                If Not (dr("No_CheckSum") Is DBNull.value) Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            ' The flag is cleared here because the setters above raise it for every field whose
            ' loaded value differs.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' INCLUSAO always inserts and ALTERACAO always updates. Any other mode asks the DAL whether
    ''' the key exists. In that last path _validar does no checksum check, because it only checks
    ''' for ALTERACAO.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.INCLUSAO Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.ALTERACAO Then
                _alterar()
            Else
                Dim parametroEmpresaUsuariaDAL As IParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarParametroEmpresaUsuariaDAL()
                If parametroEmpresaUsuariaDAL._existe(BDados, CdParametroEmpresaUsuaria) = True Then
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
    ''' Validates, then hands the whole object to the DAL insert.
    ''' </summary>
    Friend Function _incluir() As Integer 
        Try
            Dim parametroEmpresaUsuariaDAL As IParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarParametroEmpresaUsuariaDAL()
            _validar()
            parametroEmpresaUsuariaDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function 
 
    ''' <summary>
    ''' _validar runs before the comparison, so a stale NoCheckSum raises an error even when no
    ''' field differs from the database.
    ''' </summary>
    Friend Function _alterar() 
        Try
            _validar()
            Dim parametroEmpresaUsuariaDAL As IParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarParametroEmpresaUsuariaDAL()
            ' The write is skipped when the fresh read matches every compared field.
            If (_registroFoiAlterado()) Then
                parametroEmpresaUsuariaDAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function 
 
    ''' <summary>
    ''' Deletes by key alone. No validation or checksum check runs.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim parametroEmpresaUsuariaDAL As IParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarParametroEmpresaUsuariaDAL()
            parametroEmpresaUsuariaDAL._excluir(BDados, CdParametroEmpresaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
 
    ''' <summary>
    ''' Builds a copy with the same key, reloads it from the database and compares it with this
    ''' object. Example: DsValor is "A" here and "B" in the row, so after _consultar the copy holds
    ''' "B" and the result is True. If the row is missing, the copy keeps the copied values and the
    ''' result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim parametroEmpresaUsuariaBO As ParametroEmpresaUsuariaBO = _clonarObjeto()
        parametroEmpresaUsuariaBO._consultar()
        Return (Not (_objetoEIgual(parametroEmpresaUsuariaBO)))
    End Function 

    ''' <summary>
    ''' Copies the six data fields onto a new object that shares the same BDados. The checksum, edit
    ''' mode and sync flag are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ParametroEmpresaUsuariaBO
        Dim parametroEmpresaUsuariaBO As New ParametroEmpresaUsuariaBO(BDados)

        With parametroEmpresaUsuariaBO
            .CdParametroEmpresaUsuaria = Me.CdParametroEmpresaUsuaria
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTipoParametroEmpresaUsuaria = Me.CdTipoParametroEmpresaUsuaria
            .DsValorParametroEmpresaUsuaria = Me.DsValorParametroEmpresaUsuaria
            .DtFinalVigencia = Me.DtFinalVigencia
            .DtInicioVigencia = Me.DtInicioVigencia
        End With
        Return (parametroEmpresaUsuariaBO)
    End Function
 
    ''' <summary>
    ''' Compares the six data fields and returns False at the first difference. The checksum takes
    ''' no part.
    ''' </summary>
    Friend Function _objetoEIgual(ParametroEmpresaUsuariaBO As ParametroEmpresaUsuariaBO) As Boolean
        With parametroEmpresaUsuariaBO
            If (.CdParametroEmpresaUsuaria <> Me.CdParametroEmpresaUsuaria) Then
                Return False
            End If
            If (.CdPessoaUsuaria <> Me.CdPessoaUsuaria) Then
                Return False
            End If
            If (.CdTipoParametroEmpresaUsuaria <> Me.CdTipoParametroEmpresaUsuaria) Then
                Return False
            End If
            If (.DsValorParametroEmpresaUsuaria <> Me.DsValorParametroEmpresaUsuaria) Then
                Return False
            End If
            If (.DtFinalVigencia <> Me.DtFinalVigencia) Then
                Return False
            End If
            If (.DtInicioVigencia <> Me.DtInicioVigencia) Then
                Return False
            End If

        End With
        Return True
    End Function

    Private Function _consultarIdentificadorParametroEmpresaUsuaria(ByRef dal As IParametroEmpresaUsuariaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Optimistic concurrency check. For ALTERACAO, the checksum stored for the key must equal the
    ''' one loaded earlier. For example, 7 loaded against 8 stored fails and throws an
    ''' ErroValidacaoException carrying one ExceptionValidacaoVO.
    ''' </summary>
    Private Sub _validar()
        Dim parametroempresausuariaDAL As IParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarParametroEmpresaUsuariaDAL()
        Dim listaValidacao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)()
        Dim existeErro As Boolean = False
        ' Returns before the checksum query when syncing.
        If IcSincronizando Then Return

        If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.ALTERACAO) Then
            If (parametroempresausuariaDAL._obterNoCheckSum(BDados, CdParametroEmpresaUsuaria) <> NoCheckSum) Then
                listaValidacao.Add(New ExceptionValidacaoVO("CdParametroEmpresaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        If (existeErro) Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdParametroEmpresaUsuaria.ToString()), Nothing, listaValidacao)
        End If
    End Sub
    
    ''' <summary>
    ''' Uses only its arguments and BDados, not this object's fields. Inside this function the
    ''' parameter names shadow the properties of the same names.
    ''' </summary>
    Friend Function _obterValorEmParametroEmpresaUsuaria( _
    ByVal  CdPessoaUsuaria As String, _
    ByVal  CdTipoParametroEmpresaUsuaria As Integer, _
    ByVal  DtReferencia As Date)  As String
        Dim parDAL As IParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarParametroEmpresaUsuariaDAL()
        Return parDAL._obterValorEmParametroEmpresaUsuaria(BDados, CdPessoaUsuaria, CdTipoParametroEmpresaUsuaria, DtReferencia) 
    End Function 

End Class
