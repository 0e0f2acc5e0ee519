' Holds one withdrawal record keyed by CdPessoaUsuaria and NoSaqueConBan and tracks whether any
' data property changed since the last load. Load, save and delete go through the ISaqueConBanDAL
' that FabricaDeDados builds, on the connection kept in _BDados. _consultar fills the properties
' from the first row the DAL returns and then clears the change flag. _salvar chooses insert or
' update from NoEdicaoObjeto; when neither mode is set, it asks the DAL whether the key exists.
' Both write paths call _validar first, and an update is skipped when a fresh reload of the same
' key matches the current values field for field.
Imports System.Xml.Serialization
Imports System.ServiceModel
Imports BriviLio.Valor.Comum


''' <summary>
''' Classe de controle da Entidade SaqueConBan.
''' </summary>
Public Class SaqueConBanBO

    ''' <summary>
    ''' Each setter for the data fields, from _cdAgencia down to _nmTipoLanCCBancaria, sets
    ''' _icFoiAtualizado only when the new value differs. Assigning the same value twice leaves the
    ''' flag as it was.
    ''' </summary>
    Dim _cdAgencia As Integer
    Dim _cdBanco As Integer
    Dim _cdConta As Integer
    ''' <summary>
    ''' Together with _noSaqueConBan this forms the key passed to the lookup, existence, checksum
    ''' and delete calls. A value of 0 in either part counts as not set.
    ''' </summary>
    Dim _cdPessoaUsuaria As Integer
    Dim _cdTipoLanCCBancaria As Byte
    Dim _dsHistorico As String
    Dim _dtSaque As Date
    Dim _icSincronizado As Boolean
    Dim _idLancamento As String
    Dim _noLancamentoCaixaGeral As Integer
    Dim _noLanCcBancaria As Integer
    Dim _noSaqueConBan As Integer
    Dim _vlSaque As Decimal
    Dim _nmTipoLanCCBancaria As String
    ''' <summary>
    ''' Holds the checksum read with the row. _validar compares it with the stored value to refuse
    ''' an update made from an out-of-date copy.
    ''' </summary>
    Dim _noCheckSum As Integer
    ''' <summary>
    ''' Steers _salvar toward insert, update or an existence check. It also enables the checksum
    ''' test in _validar, but only when set to Alterar.
    ''' </summary>
    Dim _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so neither the checksum nor the required fields are
    ''' checked.
    ''' </summary>
    Dim _icSincronizando As Boolean
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Starts False. The data setters turn it on, and only the end of _consultar turns it off
    ''' again.
    ''' </summary>
    Dim _icFoiAtualizado As New Boolean
    Dim _idConexaoCarregada As Integer

    ''' <summary>
    ''' Inicializa uma nova instância da classe <see cref="SaqueConBanBO" />.
    ''' </summary>
    ''' <param name="BDados">The bados.</param>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' Keeps the given connection. The clone built in _clonarObjeto receives the same one, so
        ' the reload in _registroFoiAlterado runs on it too.
        _BDados = BDados

    End Sub

#Region "Propriedades"

    ''' <summary>
    ''' Gets or sets the cd agencia.
    ''' </summary>
    ''' <value>
    ''' The cd agencia.
    ''' </value>
    Public Property CdAgencia() As Integer
        Get
            Return _cdAgencia
        End Get
        Set(ByVal value As Integer)
            ' Example: with _cdAgencia at 10, setting 10 changes nothing, while setting 12 stores
            ' 12 and marks the object as changed.
            If _cdAgencia <> value Then
                _cdAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the cd banco.
    ''' </summary>
    ''' <value>
    ''' The cd banco.
    ''' </value>
    Public Property CdBanco() As Integer
        Get
            Return _cdBanco
        End Get
        Set(ByVal value As Integer)
            If _cdBanco <> value Then
                _cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the cd conta.
    ''' </summary>
    ''' <value>
    ''' The cd conta.
    ''' </value>
    Public Property CdConta() As Integer
        Get
            Return _cdConta
        End Get
        Set(ByVal value As Integer)
            If _cdConta <> value Then
                _cdConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the cd pessoa usuaria.
    ''' </summary>
    ''' <value>
    ''' The cd pessoa usuaria.
    ''' </value>
    Public Property CdPessoaUsuaria() As Integer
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

    ''' <summary>
    ''' Gets or sets the cd tipo lan ccbancaria.
    ''' </summary>
    ''' <value>
    ''' The cd tipo lan ccbancaria.
    ''' </value>
    Public Property CdTipoLanCCBancaria() As Byte
        Get
            Return _cdTipoLanCCBancaria
        End Get
        Set(ByVal value As Byte)
            If _cdTipoLanCCBancaria <> value Then
                _cdTipoLanCCBancaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the ds historico.
    ''' </summary>
    ''' <value>
    ''' The ds historico.
    ''' </value>
    Public Property DsHistorico() As String
        Get
            Return _dsHistorico
        End Get
        Set(ByVal value As String)
            ' Visual Basic string comparison treats Nothing and an empty string as equal, so
            ' switching between them does not mark the object as changed.
            If _dsHistorico <> value Then
                _dsHistorico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the dt saque.
    ''' </summary>
    ''' <value>
    ''' The dt saque.
    ''' </value>
    Public Property DtSaque() As Date
        Get
            Return _dtSaque
        End Get
        Set(ByVal value As Date)
            If _dtSaque <> value Then
                _dtSaque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the ic sincronizado.
    ''' </summary>
    ''' <value>
    ''' The ic sincronizado.
    ''' </value>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the id lancamento.
    ''' </summary>
    ''' <value>
    ''' The id lancamento.
    ''' </value>
    Public Property IdLancamento() As String
        Get
            Return _idLancamento
        End Get
        Set(ByVal value As String)
            If _idLancamento <> value Then
                _idLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the no lancamento caixa geral.
    ''' </summary>
    ''' <value>
    ''' The no lancamento caixa geral.
    ''' </value>
    Public Property NoLancamentoCaixaGeral() As Integer
        Get
            Return _noLancamentoCaixaGeral
        End Get
        Set(ByVal value As Integer)
            If _noLancamentoCaixaGeral <> value Then
                _noLancamentoCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the no lan cc bancaria.
    ''' </summary>
    ''' <value>
    ''' The no lan cc bancaria.
    ''' </value>
    Public Property NoLanCcBancaria() As Integer
        Get
            Return _noLanCcBancaria
        End Get
        Set(ByVal value As Integer)
            If _noLanCcBancaria <> value Then
                _noLanCcBancaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the no saque con ban.
    ''' </summary>
    ''' <value>
    ''' The no saque con ban.
    ''' </value>
    Public Property NoSaqueConBan() As Integer
        Get
            Return _noSaqueConBan
        End Get
        Set(ByVal value As Integer)
            If _noSaqueConBan <> value Then
                _noSaqueConBan = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the vl saque.
    ''' </summary>
    ''' <value>
    ''' The vl saque.
    ''' </value>
    Public Property VlSaque() As Decimal
        Get
            Return _vlSaque
        End Get
        Set(ByVal value As Decimal)
            If _vlSaque <> value Then
                _vlSaque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the nm tipo lan ccbancaria.
    ''' </summary>
    ''' <value>
    ''' The nm tipo lan ccbancaria.
    ''' </value>
    Public Property NmTipoLanCCBancaria() As String
        Get
            Return _nmTipoLanCCBancaria
        End Get
        Set(ByVal value As String)
            If _nmTipoLanCCBancaria <> value Then
                _nmTipoLanCCBancaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the no check sum.
    ''' </summary>
    ''' <value>
    ''' The no check sum.
    ''' </value>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Assigned directly, unlike the data properties, so loading a checksum never counts as
            ' a change.
            _noCheckSum = value
        End Set
    End Property


    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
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

    ''' <summary>
    ''' Limpar valores do objeto
    ''' </summary>
    Public Sub Limpar()

        ' Writes the fields directly instead of through the setters, so the change flag, edit
        ' mode, sync flag and connection keep their current values. For the value types, Nothing
        ' here yields 0, False or the zero date.
        _cdAgencia = Nothing
        _cdBanco = Nothing
        _cdConta = Nothing
        _cdPessoaUsuaria = Nothing
        _cdTipoLanCCBancaria = Nothing
        _dsHistorico = String.Empty
        _dtSaque = Nothing
        _icSincronizado = Nothing
        _idLancamento = String.Empty
        _noLancamentoCaixaGeral = Nothing
        _noLanCcBancaria = Nothing
        _noSaqueConBan = Nothing
        _vlSaque = Nothing

        _nmTipoLanCCBancaria = String.Empty
        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' Foi atualizado.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean

        ' True when a data property received a different value since construction or since the
        ' last _consultar.
        Return _icFoiAtualizado

    End Function

    ''' <summary>
    ''' Defini a Conexão com o Banco de dados.
    ''' </summary>
    ''' <param name="BDados">The bados.</param>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados

    End Sub

    ''' <summary>
    ''' Consutar do SaqueConBan.
    ''' </summary>
    Friend Sub _consultar()

        ' An Integer compared with Nothing is compared with 0, so both key parts must be non-zero.
        ' Example: a key of (7, 0) throws here before any query runs.
        If CdPessoaUsuaria = Nothing OrElse NoSaqueConBan = Nothing Then
            Throw New Exception("Erro na consulta da SaqueConBan, não foi informado o código para pesquisa")
        End If

        Dim cmd As ISaqueConBanDAL = FabricaDeDados.FabricarSaqueConBanDAL()

        Dim dr As Common.DbDataReader = Nothing

        Try

            ' The query is filtered by the user code and the withdrawal number; the positions in
            ' between receive Nothing.
            dr = cmd._consultar(BDados, CdPessoaUsuaria, Nothing, Nothing, Nothing, Nothing, Nothing, NoSaqueConBan)
            ' Only the first row is read. When no row comes back, every property keeps its earlier
            ' value, yet the change flag below is still cleared.
            If (dr.Read()) Then


             ' Each column is copied through its property setter. A DBNull becomes 0, False, the
             ' zero date or String.Empty, the same values Limpar uses.
             If Not dr("Cd_Agencia") Is System.DBNull.Value Then
                 CdAgencia = dr("Cd_Agencia")
             Else
                 CdAgencia = Nothing
             End If

             If Not dr("Cd_Banco") Is System.DBNull.Value Then
                 CdBanco = dr("Cd_Banco")
             Else
                 CdBanco = Nothing
             End If

             If Not dr("Cd_Conta") Is System.DBNull.Value Then
                 CdConta = dr("Cd_Conta")
             Else
                 CdConta = Nothing
             End If

             If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                 CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
             Else
                 CdPessoaUsuaria = Nothing
             End If

             If Not dr("Cd_TipoLanCCBancaria") Is System.DBNull.Value Then
                 CdTipoLanCCBancaria = dr("Cd_TipoLanCCBancaria")
             Else
                 CdTipoLanCCBancaria = Nothing
             End If

             If Not dr("Ds_Historico") Is System.DBNull.Value Then
                 DsHistorico = dr("Ds_Historico")
             Else
                 DsHistorico = String.Empty
             End If

             If Not dr("Dt_Saque") Is System.DBNull.Value Then
                 DtSaque = dr("Dt_Saque")
             Else
                 DtSaque = Nothing
             End If

             If Not dr("Ic_Sincronizado") Is System.DBNull.Value Then
                 IcSincronizado = dr("Ic_Sincronizado")
             Else
                 IcSincronizado = Nothing
             End If

             If Not dr("Id_Lancamento") Is System.DBNull.Value Then
                 IdLancamento = dr("Id_Lancamento")
             Else
                 IdLancamento = String.Empty
             End If

             If Not dr("No_LancamentoCaixaGeral") Is System.DBNull.Value Then
                 NoLancamentoCaixaGeral = dr("No_LancamentoCaixaGeral")
             Else
                 NoLancamentoCaixaGeral = Nothing
             End If

             If Not dr("No_LanCcBancaria") Is System.DBNull.Value Then
                 NoLanCcBancaria = dr("No_LanCcBancaria")
             Else
                 NoLanCcBancaria = Nothing
             End If

             If Not dr("No_SaqueConBan") Is System.DBNull.Value Then
                 NoSaqueConBan = dr("No_SaqueConBan")
             Else
                 NoSaqueConBan = Nothing
             End If

             If Not dr("Vl_Saque") Is System.DBNull.Value Then
                 VlSaque = dr("Vl_Saque")
             Else
                 VlSaque = Nothing
             End If


                If Not dr("Nm_TipoLanCCBancaria") Is System.DBNull.Value Then
                    NmTipoLanCCBancaria = dr("Nm_TipoLanCCBancaria")
                Else
                    NmTipoLanCCBancaria = String.Empty
                End If

                If Not dr("No_CheckSum") Is System.DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If

            End If

            ' Cleared after the setters above have run, so a freshly loaded object reports
            ' FoiAtualizado as False.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on success and on failure alike. If the DAL call itself threw, dr
            ' is still Nothing and there is nothing to close.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Preparar e chamar Incluir/Alterar
    ''' </summary>
    Friend Sub _salvar()

        Try

            ' Incluir and Alterar are taken as given. Any other mode asks the DAL whether the key
            ' already exists and then updates or inserts.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()

            ElseIf (NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar) Then
                _alterar()

            Else
                Dim cmd As ISaqueConBanDAL = FabricaDeDados.FabricarSaqueConBanDAL()

                ' In this branch the mode is neither Incluir nor Alterar, so the _validar run by
                ' either path skips the checksum test.
                If (cmd._existe(BDados, CdPessoaUsuaria, NoSaqueConBan)) Then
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
    ''' Incluir do SaqueConBan.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            Dim cmd As ISaqueConBanDAL = FabricaDeDados.FabricarSaqueConBanDAL()
            ' A zero number is replaced by one from the DAL before validation, so the
            ' required-number rule in _validar passes for new records.
            If NoSaqueConBan = Nothing Then
                NoSaqueConBan = _consultarIdentificadorSaqueConBan(cmd)
            End If

            _validar()

            cmd._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        ' Returns the number used for the insert, including one generated above.
        Return NoSaqueConBan

    End Function


    ''' <summary>
    ''' Alterar do SaqueConBan.
    ''' </summary>
    Friend Function _alterar()

        Try
            ' Validation runs before the comparison, so a stale checksum or a missing field throws
            ' even when nothing differs.
            _validar()

            Dim cmd As ISaqueConBanDAL = FabricaDeDados.FabricarSaqueConBanDAL()

            ' The update is sent only when the stored row differs from the current values.
            ' Otherwise the function leaves early; having no declared type, it then returns
            ' Nothing instead of the number.
            If (_registroFoiAlterado()) Then
                cmd._alterar(BDados, Me)
            Else
                Exit Function
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return NoSaqueConBan

    End Function

    ''' <summary>
    ''' Excluir do SaqueConBan.
    ''' </summary>
    Friend Sub _excluir()

        Try
            Dim cmd As ISaqueConBanDAL = FabricaDeDados.FabricarSaqueConBanDAL()
            ' Deletes by key only; no other property is sent.
            cmd._excluir(BDados, CdPessoaUsuaria, NoSaqueConBan)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Método responsável por verificar se o registro foi alterado
    ''' </summary>
    ''' <returns>booleano</returns>
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone starts with this object's values and key, then _consultar overwrites it with
        ' the stored row. If the key has no row, the clone keeps the copied values, compares equal
        ' and no update is sent. If either key part is 0, the reload throws.
        Dim OBJTemp As SaqueConBanBO = _clonarObjeto()
        OBJTemp._consultar()

        Return Not _objetoEIgual(OBJTemp)

    End Function

    ''' <summary>
    ''' Método responsável por clonar um objeto para verificação de alteração
    ''' </summary>
    ''' <returns>Objeto Clonado</returns>
    Friend Function _clonarObjeto() As SaqueConBanBO

        ' Copies the data properties only. NmTipoLanCCBancaria, NoCheckSum, the edit mode and the
        ' sync flag stay at their defaults in the clone.
        Dim OBJClone As New SaqueConBanBO(BDados)

        With OBJClone
           .CdAgencia = CdAgencia
           .CdBanco = CdBanco
           .CdConta = CdConta
           .CdPessoaUsuaria = CdPessoaUsuaria
           .CdTipoLanCCBancaria = CdTipoLanCCBancaria
           .DsHistorico = DsHistorico
           .DtSaque = DtSaque
           .IcSincronizado = IcSincronizado
           .IdLancamento = IdLancamento
           .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral
           .NoLanCcBancaria = NoLanCcBancaria
           .NoSaqueConBan = NoSaqueConBan
           .VlSaque = VlSaque
        End With

        Return OBJClone

    End Function

    ''' <summary>
    ''' Método responsável por verificar se o objeto enviado é igual a ele mesmo
    ''' </summary>
    ''' <returns>booleano</returns>
    Friend Function _objetoEIgual(ByVal SaqueConBanBO As SaqueConBanBO) As Boolean


        With SaqueConBanBO
            ' NmTipoLanCCBancaria and NoCheckSum are not compared, so a change to them alone never
            ' triggers an update. Example: with CdConta 300 stored and 301 in memory, the AndAlso
            ' chain is False and the method returns False.
            If Not ( _
               .CdAgencia = CdAgencia AndAlso _
               .CdBanco = CdBanco AndAlso _
               .CdConta = CdConta AndAlso _
               .CdPessoaUsuaria = CdPessoaUsuaria AndAlso _
               .CdTipoLanCCBancaria = CdTipoLanCCBancaria AndAlso _
               .DsHistorico = DsHistorico AndAlso _
               .DtSaque = DtSaque AndAlso _
               .IcSincronizado = IcSincronizado AndAlso _
               .IdLancamento = IdLancamento AndAlso _
               .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral AndAlso _
               .NoLanCcBancaria = NoLanCcBancaria AndAlso _
               .NoSaqueConBan = NoSaqueConBan AndAlso _
               .VlSaque = VlSaque) Then
                Return False
            End If
        End With

        Return True

    End Function

    ''' <summary>
    ''' Consultar Identificador do SaqueConBan.
    ''' </summary>
    Private Function _consultarIdentificadorSaqueConBan(ByRef dal As ISaqueConBanDAL) As Integer
        ' Asks the DAL for the number to give a new record. _incluir calls it when NoSaqueConBan
        ' is 0.
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Validar a SaqueConBan.
    ''' </summary>
    Private Sub _validar()

        Dim cmd As ISaqueConBanDAL = FabricaDeDados.FabricarSaqueConBanDAL()

        Dim exs As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        ' Returning here skips every rule below, so records being synchronized are written with no
        ' checksum or required-field test.
        If IcSincronizando Then Exit Sub


        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' The checksum stored for the key must equal the one loaded with this object. Example:
            ' loaded 5 and stored now 6, so the change is refused until the record is read again.
            If cmd._obterNoCheckSum(BDados, CdPessoaUsuaria, NoSaqueConBan) <> NoCheckSum Then
                exs.Add(New ExceptionValidacaoVO("NoSaqueConBan", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        ' Every rule is checked before anything is thrown, so one exception carries all failing
        ' fields in exs.
        If CdPessoaUsuaria = Nothing Then
            exs.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            erro = True
        End If

        If NoSaqueConBan = Nothing Then
            exs.Add(New ExceptionValidacaoVO("NoSaqueConBan", "Obrigatório"))
            erro = True
        End If

        ' A Byte compared with Nothing is compared with 0, so type code 0 counts as missing.
        If CdTipoLanCCBancaria = Nothing Then
            exs.Add(New ExceptionValidacaoVO("CdTipoLanCCBancaria", "Obrigatório"))
            erro = True
        End If

        If erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da SaqueConBan {0}", NoSaqueConBan.ToString()), Nothing, exs)
        End If

    End Sub

End Class
