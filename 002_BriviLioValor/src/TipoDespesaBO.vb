''' <summary>
''' Holds one row keyed by CdDespesa alone, with five flags, two texts and two Decimal rates, and
''' moves it to and from the database through the data-access object from
''' FabricaDeDados.FabricarTipoDespesaDAL over the BancoDeDados in BDados. _consultar loads the
''' first matching row into the properties and then clears the dirty flag those setters raised.
''' _salvar routes to _incluir or _alterar by NoEdicaoObjeto, or by whether CdDespesa already exists
''' when the mode is neither. Each write first runs _validar, which requires a nonzero CdDespesa
''' and, in Alterar mode, a NoCheckSum still equal to the database's. _alterar writes only when a
''' reloaded clone differs from this object in any of the eleven compared fields.
''' </summary>
Public Class TipoDespesaBO

    Private _cdDespesa As Integer
    Private _flDigFornecedor As Boolean
    Private _flDigNotaFiscal As Boolean
    Private _flHabContaPagar As Boolean
    Private _flHabLanBan As Boolean
    Private _flHabLanCCFuncionario As Boolean
    Private _icSincronizado As Boolean
    Private _nmDespesa As String
    Private _teHistoricoComplementar As String
    ''' <summary>
    ''' Both rate fields are Decimal, so the Nothing assigned to them in Limpar and _consultar means
    ''' 0.
    ''' </summary>
    Private _txProvisao13 As Decimal
    Private _txProvisaoFerias As Decimal
    Private _noCheckSum As Integer

    ''' <summary>
    ''' Picks the branch in _salvar and enables the checksum check in _validar; setting it never
    ''' raises the dirty flag.
    ''' </summary>
    Private _noEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any rule runs, so writes made during synchronisation are
    ''' not validated.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag returned by FoiAtualizado: Nothing for a Boolean is False, so a new object starts
    ''' unchanged; any setter that really changes a value makes it True, and _consultar resets it to
    ''' False.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer

    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Public Property CdDespesa As Integer
        Get
            Return Me._cdDespesa
        End Get
        Set(value As Integer)
            ' An equal value exits early, so assigning the same data again does not mark the
            ' object as updated.
            If Me._cdDespesa = value Then Exit Property
            Me._cdDespesa = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property FlDigFornecedor As Boolean
        Get
            Return Me._flDigFornecedor
        End Get
        Set(value As Boolean)
            If Me._flDigFornecedor = value Then Exit Property
            Me._flDigFornecedor = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property FlDigNotaFiscal As Boolean
        Get
            Return Me._flDigNotaFiscal
        End Get
        Set(value As Boolean)
            If Me._flDigNotaFiscal = value Then Exit Property
            Me._flDigNotaFiscal = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property FlHabContaPagar As Boolean
        Get
            Return Me._flHabContaPagar
        End Get
        Set(value As Boolean)
            If Me._flHabContaPagar = value Then Exit Property
            Me._flHabContaPagar = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property FlHabLanBan As Boolean
        Get
            Return Me._flHabLanBan
        End Get
        Set(value As Boolean)
            If Me._flHabLanBan = value Then Exit Property
            Me._flHabLanBan = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property FlHabLanCCFuncionario As Boolean
        Get
            Return Me._flHabLanCCFuncionario
        End Get
        Set(value As Boolean)
            If Me._flHabLanCCFuncionario = value Then Exit Property
            Me._flHabLanCCFuncionario = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(value As Boolean)
            If Me._icSincronizado = value Then Exit Property
            Me._icSincronizado = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property NmDespesa As String
        Get
            Return Me._nmDespesa
        End Get
        Set(value As String)
            ' VB's = on strings treats Nothing and String.Empty as equal, so replacing one with
            ' the other is not counted as a change.
            If Me._nmDespesa = value Then Exit Property
            Me._nmDespesa = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property TeHistoricoComplementar As String
        Get
            Return Me._teHistoricoComplementar
        End Get
        Set(value As String)
            If Me._teHistoricoComplementar = value Then Exit Property
            Me._teHistoricoComplementar = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property TxProvisao13 As Decimal
        Get
            Return Me._txProvisao13
        End Get
        Set(value As Decimal)
            ' Decimal equality compares value, not scale, so replacing 1.0 with 1.00 exits here
            ' and leaves the dirty flag as it was.
            If Me._txProvisao13 = value Then Exit Property
            Me._txProvisao13 = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property TxProvisaoFerias As Decimal
        Get
            Return Me._txProvisaoFerias
        End Get
        Set(value As Decimal)
            If Me._txProvisaoFerias = value Then Exit Property
            Me._txProvisaoFerias = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Filled by _consultar and checked against the database by _validar in Alterar mode; it does
    ''' not raise the dirty flag, and neither the clone nor the comparison includes it.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(value As Integer)
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As Valor.Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the fields directly, bypassing the setters, so the dirty flag, NoEdicaoObjeto,
    ''' IcSincronizando and BDados are kept.
    ''' </summary>
    Sub Limpar()
        Me._cdDespesa = 0
        Me._flDigFornecedor = False
        Me._flDigNotaFiscal = False
        Me._flHabContaPagar = False
        Me._flHabLanBan = False
        Me._flHabLanCCFuncionario = False
        Me._icSincronizado = False
        Me._nmDespesa = String.Empty
        Me._teHistoricoComplementar = String.Empty
        ' Nothing for a Decimal is 0, so both rates reset to zero.
        Me._txProvisao13 = Nothing
        Me._txProvisaoFerias = Nothing
        Me._noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Every later DAL call made by this object uses the BancoDeDados given here.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' CdDespesa is the whole key; zero stops the query before the DAL is created.
        If Me.CdDespesa = 0 Then
            Throw New System.Exception("Erro na consulta da TipoDespesa, não foi informado o código para pesquisa")
        End If

        Dim DAL As ITipoDespesaDAL = FabricaDeDados.FabricarTipoDespesaDAL()
        Dim _dr As System.Data.Common.DbDataReader = Nothing

        Try

            _dr = DAL._consultar(Me.BDados, Me.CdDespesa)
            ' Only the first row is read; when none is returned, all properties, CdDespesa
            ' included, keep their earlier values.
            If _dr.Read Then

                ' DBNull columns map to defaults: 0 for integers, False for flags, String.Empty
                ' for text and 0 for the Decimal rates.
                If _dr("Cd_Despesa") IsNot DBNull.Value Then
                    Me.CdDespesa = CType(_dr("Cd_Despesa"), Integer)
                Else
                    Me.CdDespesa = 0
                End If

                If _dr("Fl_DigFornecedor") IsNot DBNull.Value Then
                    Me.FlDigFornecedor = CType(_dr("Fl_DigFornecedor"), Boolean)
                Else
                    Me.FlDigFornecedor = False
                End If

                If _dr("Fl_DigNotaFiscal") IsNot DBNull.Value Then
                    Me.FlDigNotaFiscal = CType(_dr("Fl_DigNotaFiscal"), Boolean)
                Else
                    Me.FlDigNotaFiscal = False
                End If

                If _dr("Fl_HabContaPagar") IsNot DBNull.Value Then
                    Me.FlHabContaPagar = CType(_dr("Fl_HabContaPagar"), Boolean)
                Else
                    Me.FlHabContaPagar = False
                End If

                If _dr("Fl_HabLanBan") IsNot DBNull.Value Then
                    Me.FlHabLanBan = CType(_dr("Fl_HabLanBan"), Boolean)
                Else
                    Me.FlHabLanBan = False
                End If

                If _dr("Fl_HabLanCCFuncionario") IsNot DBNull.Value Then
                    Me.FlHabLanCCFuncionario = CType(_dr("Fl_HabLanCCFuncionario"), Boolean)
                Else
                    Me.FlHabLanCCFuncionario = False
                End If

                If _dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CType(_dr("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = False
                End If

                If _dr("Nm_Despesa") IsNot DBNull.Value Then
                    Me.NmDespesa = CType(_dr("Nm_Despesa"), String)
                Else
                    Me.NmDespesa = String.Empty
                End If

                If _dr("Te_HistoricoComplementar") IsNot DBNull.Value Then
                    Me.TeHistoricoComplementar = CType(_dr("Te_HistoricoComplementar"), String)
                Else
                    Me.TeHistoricoComplementar = String.Empty
                End If

                If _dr("Tx_Provisao13") IsNot DBNull.Value Then
                    Me.TxProvisao13 = CType(_dr("Tx_Provisao13"), Decimal)
                Else
                    ' A NULL rate becomes 0, so after loading, a NULL column and a stored 0 look
                    ' the same and compare equal in _objetoEIgual.
                    Me.TxProvisao13 = Nothing
                End If

                If _dr("Tx_ProvisaoFerias") IsNot DBNull.Value Then
                    Me.TxProvisaoFerias = CType(_dr("Tx_ProvisaoFerias"), Decimal)
                Else
                    Me.TxProvisaoFerias = Nothing
                End If

                If _dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CType(_dr("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' The setters above may have raised the dirty flag; clearing it makes data just read
            ' from the database count as unchanged.
            Me._icFoiAtualizado = Nothing

        Catch ex As System.Exception
            Throw ex
        Finally
            ' Runs whether loading succeeded or threw, so the reader is always closed once it was
            ' obtained.
            If _dr IsNot Nothing Then _dr.Close()
        End Try

    End Sub

    Friend Sub _salvar()

        Try
            ' An explicit Incluir or Alterar wins; any other mode checks whether CdDespesa exists.
            ' Example: mode unset and the row exists, so _alterar runs, and its _validar skips the
            ' checksum test because the mode is not Alterar.
            If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim _DAL As ITipoDespesaDAL = FabricaDeDados.FabricarTipoDespesaDAL()
                If _DAL._existe(Me.BDados, Me.CdDespesa) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If

        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

    Friend Function _incluir() As Integer

        Try

            Dim _dal As ITipoDespesaDAL = FabricaDeDados.FabricarTipoDespesaDAL()
            ' Validation precedes the insert, so a zero CdDespesa raises ErroValidacaoException
            ' before anything is written.
            Me._validar()
            _dal._incluir(Me.BDados, Me)

        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar()

        Try

            Me._validar()

            Dim _DAL As ITipoDespesaDAL = FabricaDeDados.FabricarTipoDespesaDAL()
            ' The update is sent only when the stored row differs from this object; otherwise
            ' nothing is written.
            If Me._registroFoiAlterado() Then
                _DAL._alterar(Me.BDados, Me)
            End If

        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try
            Dim _DAL As ITipoDespesaDAL = FabricaDeDados.FabricarTipoDespesaDAL()
            _DAL._excluir(Me.BDados, Me.CdDespesa)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean

        Dim objTestarAlteracao As TipoDespesaBO
        ' The clone carries this object's CdDespesa, so _consultar on it reads the stored row
        ' while this instance keeps its own values. If no row matches, the clone keeps the copied
        ' values, compares equal and the result is False.
        objTestarAlteracao = Me._clonarObjeto()

        objTestarAlteracao._consultar()

        Return Not Me._objetoEIgual(objTestarAlteracao)

    End Function

    Friend Function _clonarObjeto() As TipoDespesaBO

        '-esta linha não pode ser alterada
        Dim objClone As New TipoDespesaBO(Me.BDados)
        ' Copies the eleven key and data fields; NoCheckSum, NoEdicaoObjeto and IcSincronizando
        ' remain at their defaults in the clone.
        With objClone
            .CdDespesa = Me.CdDespesa
            .FlDigFornecedor = Me.FlDigFornecedor
            .FlDigNotaFiscal = Me.FlDigNotaFiscal
            .FlHabContaPagar = Me.FlHabContaPagar
            .FlHabLanBan = Me.FlHabLanBan
            .FlHabLanCCFuncionario = Me.FlHabLanCCFuncionario
            .IcSincronizado = Me.IcSincronizado
            .NmDespesa = Me.NmDespesa
            .TeHistoricoComplementar = Me.TeHistoricoComplementar
            .TxProvisao13 = Me.TxProvisao13
            .TxProvisaoFerias = Me.TxProvisaoFerias
        End With

        Return objClone

    End Function

    ''' <summary>
    ''' Checks the same eleven properties the clone copies, returning False at the first mismatch
    ''' and True only when all agree.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal TipoDespesaBO As TipoDespesaBO) As Boolean
        With TipoDespesaBO

            If Not .CdDespesa = Me.CdDespesa Then Return False
            If Not .FlDigFornecedor = Me.FlDigFornecedor Then Return False
            If Not .FlDigNotaFiscal = Me.FlDigNotaFiscal Then Return False
            If Not .FlHabContaPagar = Me.FlHabContaPagar Then Return False
            If Not .FlHabLanBan = Me.FlHabLanBan Then Return False
            If Not .FlHabLanCCFuncionario = Me.FlHabLanCCFuncionario Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NmDespesa = Me.NmDespesa Then Return False
            ' String checks use VB =, so Nothing on one side and String.Empty on the other count
            ' as equal.
            If Not .TeHistoricoComplementar = Me.TeHistoricoComplementar Then Return False
            If Not .TxProvisao13 = Me.TxProvisao13 Then Return False
            If Not .TxProvisaoFerias = Me.TxProvisaoFerias Then Return False
        End With

        Return True

    End Function

    ''' <summary>
    ''' Asks the DAL for an identifier from the database over BDados and returns it as received.
    ''' </summary>
    Private Function _consultarIdentificadorTipoDespesa(ByRef dal As ITipoDespesaDAL) As Integer

        Dim noIdentificador As Integer

        noIdentificador = dal._consultarIdentificador(Me.BDados)

        Return noIdentificador

    End Function

    Private Sub _validar()

        Dim dal As ITipoDespesaDAL = FabricaDeDados.FabricarTipoDespesaDAL()

        Dim erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)()
        Dim temErro As Boolean = False

        ' During synchronisation this returns before any rule, so neither the key nor the checksum
        ' is checked.
        If Me.IcSincronizando Then Exit Sub

        If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
            ' The checksum loaded by _consultar must still match the database's. Example: loaded
            ' 12, another save has since made it 15, so the update is refused with a validation
            ' error.
            Dim noCampoCalculado As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdDespesa)

            If Not noCampoCalculado = Me.NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("CdDespesa ", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temErro = True
            End If
        End If

        ' CdDespesa is the only required field; flags, texts and rates are not validated.
        If Me.CdDespesa = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdDespesa ", "Obrigatório"))
            temErro = True
        End If

        ' All collected ExceptionValidacaoVO entries travel together in one
        ' ErroValidacaoException.
        If temErro Then
            Throw New BriviLio.Valor.ErroValidacaoException(String.Format("Erro na validação da Tipo Despesar {0}", Me.CdDespesa.ToString()), Nothing, erros)
        End If

    End Sub

End Class
