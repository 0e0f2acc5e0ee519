' Holds one tax line of an expense and moves it to and from storage through an ITributosDespesaDAL
' obtained from FabricaDeDados on each call. The line is identified by five values together:
' CdCfop, CdPessoaUsuaria, NoDespesa, NoSitTributaria and TxIcms. _consultar fills the object from
' the first matching row, _salvar picks _incluir or _alterar from NoEdicaoObjeto or from whether
' the key exists, and _excluir deletes by the same five values. Both write paths run _validar,
' which gathers missing key values and a stale checksum into one ErroValidacaoException. _alterar
' updates only when a reloaded copy differs in any of the eight data fields, and setters raise a
' dirty flag only on real changes.
Imports BriviLio.Valor.Comum


Public Class TributosDespesaBO

#Region "Atributos"


    ''' <summary>
    ''' First of the five fields that together identify a row. The others are _cdPessoaUsuaria,
    ''' _noDespesa, _noSitTributaria and _txIcms.
    ''' </summary>
    Private _cdCfop As Integer
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _noDespesa As Integer
    Private _noSitTributaria As String
    Private _txIcms As Decimal
    Private _vlIcms As Decimal
    Private _vlTotalItem As Decimal
    ''' <summary>
    ''' Version stamp loaded by _consultar and compared in _validar before updates. Its setter does
    ''' not raise the dirty flag.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by any data setter whose value differs and cleared at the end of _consultar. Limpar
    ''' leaves it unchanged.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#End Region

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Publico"
    ''' <summary>
    ''' Data setters assign only when the value differs. For example, writing 12 over 12 changes
    ''' nothing and leaves the dirty flag as it was.
    ''' </summary>
    Public Property CdCfop As Integer
        Get
            Return _cdCfop
        End Get
        Set(value As Integer)
            If Not _cdCfop = value Then
                _cdCfop = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoDespesa As Integer
        Get
            Return _noDespesa
        End Get
        Set(value As Integer)
            If Not _noDespesa = value Then
                _noDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String comparison with = treats Nothing and String.Empty as equal, so switching between them
    ''' does not raise the dirty flag.
    ''' </summary>
    Public Property NoSitTributaria As String
        Get
            Return _noSitTributaria
        End Get
        Set(value As String)
            If Not _noSitTributaria = value Then
                _noSitTributaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Part of the record's key as well as a value. Changing it makes later lookups, existence
    ''' checks and deletes address a different row.
    ''' </summary>
    Public Property TxIcms As Decimal
        Get
            Return _txIcms
        End Get
        Set(value As Decimal)
            If _txIcms <> value Then
                _txIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlIcms As Decimal
        Get
            Return _vlIcms
        End Get
        Set(value As Decimal)
            If _vlIcms <> value Then
                _vlIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalItem As Decimal
        Get
            Return _vlTotalItem
        End Get
        Set(value As Decimal)
            If _vlTotalItem <> value Then
                _vlTotalItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter and the two after it never raise the dirty flag.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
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

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the data fields directly, bypassing the setters, so the dirty flag, edit mode, sync
    ''' state and context stay as they were. The tax situation becomes String.Empty.
    ''' </summary>
    Public Sub Limpar()
        _cdCfop = Nothing
        _cdPessoaUsuaria = Nothing
        _icSincronizado = Nothing
        _noDespesa = Nothing
        _noSitTributaria = String.Empty
        _txIcms = Nothing
        _vlIcms = Nothing
        _vlTotalItem = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the row matching all five key values and overwrites the data properties from its first
    ''' row.
    ''' </summary>
    Friend Sub _consultar()
        ' Each key part must be non-default. A CdCfop, person, expense number or rate of 0, or a
        ' situation that is Nothing or empty, throws before the DAL is called, so a line with a
        ' rate of 0.00 can never be looked up.
        If (Me.CdCfop = Nothing OrElse Me.CdPessoaUsuaria = Nothing OrElse Me.NoDespesa = Nothing OrElse Me.NoSitTributaria = String.Empty OrElse Me.TxIcms = Nothing) Then
            Throw New Exception("Erro na consulta da TributosDespesa, não foi informado o código para pesquisa")
        Else
            Dim dalTributosDespesa As ITributosDespesaDAL = FabricaDeDados.FabricarTributosDespesaDAL()
            Dim dr As Data.Common.DbDataReader = Nothing
            Try
                dr = dalTributosDespesa._consultar(BDados, CdCfop, CdPessoaUsuaria, NoDespesa, NoSitTributaria, TxIcms)
                ' When no row matches, the properties keep their values and the dirty flag is
                ' still cleared below.
                If (dr.Read()) Then

                    ' Through the setters, DBNull maps to 0, False or String.Empty. _validar
                    ' treats these values as missing for the key fields.
                    If (Not dr("Cd_Cfop") Is DBNull.Value) Then
                        CdCfop = CInt(dr("Cd_Cfop"))
                    Else
                        CdCfop = Nothing
                    End If

                    If (Not dr("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        CdPessoaUsuaria = Nothing
                    End If

                    If (Not dr("Ic_Sincronizado") Is DBNull.Value) Then
                        IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        IcSincronizado = Nothing
                    End If

                    If (Not dr("No_Despesa") Is DBNull.Value) Then
                        NoDespesa = CInt(dr("No_Despesa"))
                    Else
                        NoDespesa = Nothing
                    End If

                    If (Not dr("No_SitTributaria") Is DBNull.Value) Then
                        NoSitTributaria = CStr(dr("No_SitTributaria"))
                    Else
                        NoSitTributaria = String.Empty
                    End If

                    If (Not dr("Tx_Icms") Is DBNull.Value) Then
                        TxIcms = CDec(dr("Tx_Icms"))
                    Else
                        TxIcms = Nothing
                    End If

                    If (Not dr("Vl_Icms") Is DBNull.Value) Then
                        VlIcms = CDec(dr("Vl_Icms"))
                    Else
                        VlIcms = Nothing
                    End If

                    If (Not dr("Vl_TotalItem") Is DBNull.Value) Then
                        VlTotalItem = CDec(dr("Vl_TotalItem"))
                    Else
                        VlTotalItem = Nothing
                    End If


                    If (Not dr("No_CheckSum") Is DBNull.Value) Then
                        Me.NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        Me.NoCheckSum = Nothing
                    End If

                End If

                ' Cleared after the setters run, so a freshly loaded object reports no pending
                ' change.
                _icFoiAtualizado = False

            Catch ex_TributosDespesa As Exception
                Throw ex_TributosDespesa
            Finally
                ' Runs on success and on failure. dr is still Nothing if the DAL call threw.
                If Not dr Is Nothing Then dr.Close()
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Dispatches by edit mode. For any other mode, _existe on the five key values decides between
    ''' update and insert.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If (NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo) Then
                Me._incluir()
            ElseIf (NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando) Then
                Me._alterar()
            Else
                Dim dalTributosDespesa As ITributosDespesaDAL = FabricaDeDados.FabricarTributosDespesaDAL()
                If (dalTributosDespesa._existe(Me.BDados, Me.CdCfop, Me.CdPessoaUsuaria, Me.NoDespesa, Me.NoSitTributaria, Me.TxIcms)) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex_TributosDespesa As Exception
            Throw ex_TributosDespesa
        End Try
    End Sub

    ''' <summary>
    ''' No identifier is generated here, so all key values must already be set for _validar to pass.
    ''' </summary>
    Friend Function _incluir() As Integer ' TributosDespesa
        Try
            Dim dalTributosDespesa As ITributosDespesaDAL = FabricaDeDados.FabricarTributosDespesaDAL()
            _validar()
            dalTributosDespesa._incluir(BDados, Me)
        Catch ex_TributosDespesa As Exception
            Throw ex_TributosDespesa
        End Try
    End Function
    ''' <summary>
    ''' Validates first, then reloads a copy and updates only when a compared field differs.
    ''' </summary>
    Friend Function _alterar() 'TributosDespesa
        Try
            _validar()
            Dim dalTributosDespesa As ITributosDespesaDAL = FabricaDeDados.FabricarTributosDespesaDAL()

            If _registroFoiAlterado() Then
                dalTributosDespesa._alterar(BDados, Me)
            End If
        Catch ex_TributosDespesa As Exception
            Throw ex_TributosDespesa
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the five key values with no validation step.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dalTributosDespesa As ITributosDespesaDAL = FabricaDeDados.FabricarTributosDespesaDAL()
            dalTributosDespesa._excluir(BDados, Me.CdCfop, Me.CdPessoaUsuaria, Me.NoDespesa, Me.NoSitTributaria, Me.TxIcms)
        Catch ex_TributosDespesa As Exception
            Throw ex_TributosDespesa
        End Try
    End Sub

    ''' <summary>
    ''' Clones this object, reloads the clone by key and returns True when any of the eight data
    ''' fields differ. A missing row leaves the clone equal to this object, so the result is False
    ''' and no update is sent.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim TributosDespesaBDO As TributosDespesaBO = Me._clonarObjeto()
        TributosDespesaBDO._consultar()
        Return Not Me._objetoEIgual(TributosDespesaBDO)
    End Function

    ''' <summary>
    ''' Copies all eight data fields but not the checksum, the edit mode or the sync flag.
    ''' </summary>
    Friend Function _clonarObjeto() As TributosDespesaBO
        Dim TributosDespesaBDO As New TributosDespesaBO(BDados)
        With TributosDespesaBDO
            .CdCfop = Me.CdCfop
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoDespesa = Me.NoDespesa
            .NoSitTributaria = Me.NoSitTributaria
            .TxIcms = Me.TxIcms
            .VlIcms = Me.VlIcms
            .VlTotalItem = Me.VlTotalItem
        End With
        Return TributosDespesaBDO
    End Function

    ''' <summary>
    ''' Compares the eight data fields in order and stops at the first difference. A situation that
    ''' is Nothing compares equal to an empty one.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal TributosDespesaBO As TributosDespesaBO) As Boolean

        With TributosDespesaBO
            If (Not .CdCfop = Me.CdCfop) Then
                Return False
            ElseIf (Not .CdPessoaUsuaria = Me.CdPessoaUsuaria) Then
                Return False
            ElseIf (Not .IcSincronizado = Me.IcSincronizado) Then
                Return False
            ElseIf (Not .NoDespesa = Me.NoDespesa) Then
                Return False
            ElseIf (Not .NoSitTributaria = Me.NoSitTributaria) Then
                Return False
            ElseIf (Not .TxIcms = Me.TxIcms) Then
                Return False
            ElseIf (Not .VlIcms = Me.VlIcms) Then
                Return False
            ElseIf (Not .VlTotalItem = Me.VlTotalItem) Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    Private Function _consultarIdentificadorTributosDespesa(ByRef dal As ITributosDespesaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Gathers every failed rule and throws one ErroValidacaoException with the full list. The
    ''' whole check is skipped while IcSincronizando is True.
    ''' </summary>
    Private Sub _validar()
        Dim dalTributosDespesa As ITributosDespesaDAL = FabricaDeDados.FabricarTributosDespesaDAL()
        Dim listaErrosValidacao As New System.Collections.Generic.List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        If (Me.IcSincronizando = True) Then Exit Sub

        ' For an update, the checksum held since _consultar must match the stored one, found by
        ' the current key. If the object holds 3 and the DAL reports 4, the update is refused. The
        ' error is filed under CdPessoaUsuaria.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
            Dim noCheckSumAtual As Integer = dalTributosDespesa._obterNoCheckSum(BDados, CdCfop, CdPessoaUsuaria, NoDespesa, NoSitTributaria, TxIcms)
            If Me.NoCheckSum <> noCheckSumAtual Then
                listaErrosValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If
        If Me.CdPessoaUsuaria = Nothing Then
            listaErrosValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            existeErro = True
        End If
        If Me.CdCfop = Nothing Then
            listaErrosValidacao.Add(New ExceptionValidacaoVO("CdCfop", "Obrigatório"))
            existeErro = True
        End If
        If Me.NoDespesa = Nothing Then
            listaErrosValidacao.Add(New ExceptionValidacaoVO("NoDespesa", "Obrigatório"))
            existeErro = True
        End If
        ' Comparing a String with Nothing this way is true for both Nothing and an empty string.
        If Me.NoSitTributaria = Nothing Then
            listaErrosValidacao.Add(New ExceptionValidacaoVO("NoSitTributaria", "Obrigatório"))
            existeErro = True
        End If
        ' A zero rate counts as missing, the same rule _consultar applies.
        If Me.TxIcms = Nothing Then
            listaErrosValidacao.Add(New ExceptionValidacaoVO("TxIcms", "Obrigatório"))
            existeErro = True
        End If
        If existeErro = True Then
            ' The message carries the person code, which reads 0 when that code was missing.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tributos Despesar {0}", Me.CdPessoaUsuaria.ToString()), Nothing, listaErrosValidacao)
        End If
    End Sub

#End Region

End Class
