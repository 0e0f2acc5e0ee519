''' <summary>
''' Business object for one person current-account entry (lançamento): it holds the column values
''' and persists them through an ILanCCPessoaDAL made by FabricaDeDados over the BancoDeDados it was
''' given. Each setter except those of NoCheckSum, NoEdicaoObjeto and IcSincronizando raises a
''' shared dirty flag, but only when the value really changes, and _consultar clears that flag after
''' loading. _salvar picks insert or update from NoEdicaoObjeto, or else checks whether the key pair
''' CdPessoaUsuaria and NoLancamentoCcPessoa already exists. Both paths run _validar first. An
''' update is written only when a clone reloaded from the database differs from this instance.
''' </summary>
Public Class LanCCPessoaBO

#Region "Campos"
    Private _cdPessoa As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dsHistorico As String
    Private _dtLancamento As System.DateTime
    Private _flDigitado As Boolean
    Private _noReceita As Integer
    Private _cdCliente As Integer
    Private _noNota As Integer
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Entry number. Together with CdPessoaUsuaria it is the key used by _consultar, _excluir and
    ''' the existence check in _salvar; zero means unassigned, and _incluir then asks the DAL for a
    ''' new identifier.
    ''' </summary>
    Private _noLancamentoCcPessoa As Integer
    Private _tpLancamento As Byte
    Private _vlLancamento As Decimal
    Private _vlSaldo As Decimal
    Private _noRecebimento As Integer
    ''' <summary>
    ''' Filled by _consultar from the stored row. During an ALTERACAO, _validar compares it with the
    ''' value the DAL reports now, so an instance loaded before the row last changed is rejected.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Selects the save path in _salvar and turns on the checksum rule in _validar; Limpar leaves
    ''' it unchanged.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any rule is checked, so both the required-field and
    ''' checksum rules are skipped.
    ''' </summary>
    Private _icSincronizando As Boolean
#End Region

#Region "Contrutores"
    ''' <summary>
    ''' Friend, so instances are built only inside this assembly; this BancoDeDados is handed to
    ''' every DAL call and to clones from _clonarObjeto.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades Públicas"
    Public Property CdPessoa As Integer
        Get
            Return _cdPessoa
        End Get
        Set(value As Integer)
            ' Pattern for the data setters: the dirty flag rises only on a real change, so
            ' assigning the current value again leaves FoiAtualizado untouched.
            If _cdPessoa <> value Then
                _cdPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsHistorico As String
        Get
            Return _dsHistorico
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so switching between
            ' them does not mark the object as changed.
            If _dsHistorico <> value Then
                _dsHistorico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtLancamento As System.DateTime
        Get
            Return _dtLancamento
        End Get
        Set(value As System.DateTime)
            ' A DateTime assigned Nothing becomes DateTime.MinValue, which is also what _validar
            ' treats as a missing DtLancamento.
            If _dtLancamento <> value Then
                _dtLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlDigitado As Boolean
        Get
            Return _flDigitado
        End Get
        Set(value As Boolean)
            If _flDigitado <> value Then
                _flDigitado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoReceita As Integer
        Get
            Return _noReceita
        End Get
        Set(value As Integer)
            If _noReceita <> value Then
                _noReceita = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCliente As Integer
        Get
            Return _cdCliente
        End Get
        Set(value As Integer)
            If _cdCliente <> value Then
                _cdCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoNota As Integer
        Get
            Return _noNota
        End Get
        Set(value As Integer)
            If _noNota <> value Then
                _noNota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoLancamentoCcPessoa As Integer
        Get
            Return _noLancamentoCcPessoa
        End Get
        Set(value As Integer)
            If _noLancamentoCcPessoa <> value Then
                _noLancamentoCcPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TpLancamento As Byte
        Get
            Return _tpLancamento
        End Get
        Set(value As Byte)
            If _tpLancamento <> value Then
                _tpLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlLancamento As Decimal
        Get
            Return _vlLancamento
        End Get
        Set(value As Decimal)
            If _vlLancamento <> value Then
                _vlLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlSaldo As Decimal
        Get
            Return _vlSaldo
        End Get
        Set(value As Decimal)
            If _vlSaldo <> value Then
                _vlSaldo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoRecebimento As Integer
        Get
            Return _noRecebimento
        End Get
        Set(value As Integer)
            If _noRecebimento <> value Then
                _noRecebimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set
            ' This setter, like those of NoEdicaoObjeto and IcSincronizando, never raises the
            ' dirty flag, so changing it does not count toward FoiAtualizado.
            _noCheckSum = Value
        End Set
    End Property
    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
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

#End Region

#Region "Propriedades Sombra"
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    ''' <summary>
    ''' Indica se as propriedades deste item foram atualizadas
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer
#End Region

#Region "Métodos públicos"
    ''' <summary>
    ''' Limpa as propriedades do BO
    ''' </summary>
    Public Sub Limpar()
        ' Fields are written directly instead of through the setters, so the dirty flag,
        ' NoEdicaoObjeto, IcSincronizando and BDados keep their values; for Integer, Decimal, Date
        ' and Boolean fields Nothing means zero, MinValue or False.
        _cdPessoa = Nothing
        _cdPessoaUsuaria = Nothing
        _dsHistorico = String.Empty
        _dtLancamento = Nothing
        _flDigitado = Nothing
        _icSincronizado = Nothing
        _noLancamentoCcPessoa = Nothing
        _tpLancamento = Nothing
        _vlLancamento = Nothing
        _vlSaldo = Nothing
        _noRecebimento = Nothing
        _noReceita = Nothing
        _cdCliente = Nothing
        _noNota = Nothing
        _noCheckSum = Nothing
    End Sub
    ''' <summary>
    ''' Indica se as propriedades deste item foram atualizadas
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        ' True once a setter has stored a new value, False at creation and after _consultar.
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Permite alterar o conector a fonte de dados utilizada para acessar as informações
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Replaces the connector for every later DAL call and for clones made afterwards.
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Friend"
    Friend Sub _consultar()
        ' For Integer properties "= Nothing" tests for zero, so a key of 0 in either field stops
        ' the query before any database access.
        If (Me.CdPessoaUsuaria = Nothing) OrElse (Me.NoLancamentoCcPessoa = Nothing) Then Throw New Exception("Erro na consulta da LanCCPessoa, não foi informado o código para pesquisa")

        Dim dal As ILanCCPessoaDAL = FabricaDeDados.FabricarLanCCPessoaDAL()

        Dim dr As System.Data.Common.DbDataReader = Nothing
        Try

            ' Only CdPessoaUsuaria and NoLancamentoCcPessoa identify the row; the remaining
            ' arguments are passed as 0 or Nothing.
            dr = dal._consultar(Me.BDados, 0, Me.CdPessoaUsuaria, Nothing, Nothing, Me.NoLancamentoCcPessoa)

            ' Only the first row is read. If none comes back, every property keeps its previous
            ' value and no error is raised.
            If (dr.Read()) Then

                ' Each column goes through its public property, so loading raises the dirty flag
                ' when a value differs, and DBNull becomes the type default (String.Empty for
                ' text). NoReceita, CdCliente, NoNota and NoRecebimento are not loaded.
                If Not dr("Cd_Pessoa") Is DBNull.Value Then
                    Me.CdPessoa = dr("Cd_Pessoa")
                Else
                    Me.CdPessoa = Nothing
                End If

                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If Not dr("Ds_Historico") Is DBNull.Value Then
                    Me.DsHistorico = dr("Ds_Historico")
                Else
                    Me.DsHistorico = String.Empty
                End If

                If Not dr("Dt_Lancamento") Is DBNull.Value Then
                    Me.DtLancamento = dr("Dt_Lancamento")
                Else
                    Me.DtLancamento = Nothing
                End If

                If Not dr("Fl_Digitado") Is DBNull.Value Then
                    Me.FlDigitado = dr("Fl_Digitado")
                Else
                    Me.FlDigitado = Nothing
                End If

                If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If

                If Not dr("No_LancamentoCcPessoa") Is DBNull.Value Then
                    Me.NoLancamentoCcPessoa = dr("No_LancamentoCcPessoa")
                Else
                    Me.NoLancamentoCcPessoa = Nothing
                End If

                If Not dr("Tp_Lancamento") Is DBNull.Value Then
                    Me.TpLancamento = dr("Tp_Lancamento")
                Else
                    Me.TpLancamento = Nothing
                End If

                If Not dr("Vl_Lancamento") Is DBNull.Value Then
                    Me.VlLancamento = dr("Vl_Lancamento")
                Else
                    Me.VlLancamento = Nothing
                End If

                If Not dr("Vl_Saldo") Is DBNull.Value Then
                    Me.VlSaldo = dr("Vl_Saldo")
                Else
                    Me.VlSaldo = Nothing
                End If

                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If

            ' Cleared after all assignments, so a freshly loaded object reports FoiAtualizado as
            ' False, even when no row was found.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on failure; dr stays Nothing if the DAL call
            ' itself throws.
            If (Not (dr Is Nothing)) Then
                dr.Close()
            End If
        End Try
    End Sub
    Friend Sub _salvar()
        Try
            ' With INCLUSAO the insert runs even if the row already exists. For any value other
            ' than INCLUSAO or ALTERACAO, the DAL decides by checking whether the key pair is
            ' stored.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.INCLUSAO Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERACAO Then
                Me._alterar()
            Else
                Dim dal As ILanCCPessoaDAL = FabricaDeDados.FabricarLanCCPessoaDAL()
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoLancamentoCcPessoa) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Friend Function _incluir() As Integer
        Try
            Dim dal As ILanCCPessoaDAL = FabricaDeDados.FabricarLanCCPessoaDAL()
            ' The identifier is fetched before _validar so the required NoLancamentoCcPessoa rule
            ' passes for new entries; a nonzero key set by the caller is kept and returned.
            If (Me.NoLancamentoCcPessoa = Nothing) Then Me.NoLancamentoCcPessoa = Me._consultarIdentificadorLanCCPessoa(dal)
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As System.Exception
            Throw ex
        End Try
        Return Me.NoLancamentoCcPessoa
    End Function
    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As ILanCCPessoaDAL = FabricaDeDados.FabricarLanCCPessoaDAL()
            ' _registroFoiAlterado reloads the stored row, so an update that differs in none of
            ' the ten compared fields issues no write; _validar has already run and may still
            ' throw.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim dal As ILanCCPessoaDAL = FabricaDeDados.FabricarLanCCPessoaDAL()
            ' Deletes by the key pair without running _validar or the checksum rule.
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoLancamentoCcPessoa)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key pair, and _consultar then overwrites its fields with the
        ' stored values. If no row exists, the clone keeps this object's values, compares equal,
        ' and _alterar writes nothing.
        Dim boAuxiliar As LanCCPessoaBO = Me._clonarObjeto()
        boAuxiliar._consultar()
        Return Not Me._objetoEIgual(boAuxiliar)
    End Function
    Friend Function _clonarObjeto() As LanCCPessoaBO
        ' Copies ten fields only; NoReceita, CdCliente, NoNota, NoRecebimento, NoCheckSum,
        ' NoEdicaoObjeto and IcSincronizando stay at their defaults in the clone.
        Dim bo As New LanCCPessoaBO(Me.BDados)
        With bo
            .CdPessoa = Me.CdPessoa
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsHistorico = Me.DsHistorico
            .DtLancamento = Me.DtLancamento
            .FlDigitado = Me.FlDigitado
            .IcSincronizado = Me.IcSincronizado
            .NoLancamentoCcPessoa = Me.NoLancamentoCcPessoa
            .TpLancamento = Me.TpLancamento
            .VlLancamento = Me.VlLancamento
            .VlSaldo = Me.VlSaldo
        End With
        Return bo
    End Function
    ''' <summary>
    ''' Compares exactly the ten fields copied by _clonarObjeto and returns False at the first
    ''' difference; the parameter shares the class name but is an instance.
    ''' </summary>
    Friend Function _objetoEIgual(LanCCPessoaBO As LanCCPessoaBO) As Boolean
        With LanCCPessoaBO
            If .CdPessoa <> Me.CdPessoa Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .DsHistorico <> Me.DsHistorico Then Return False
            If .DtLancamento <> Me.DtLancamento Then Return False
            If .FlDigitado <> Me.FlDigitado Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoLancamentoCcPessoa <> Me.NoLancamentoCcPessoa Then Return False
            If .TpLancamento <> Me.TpLancamento Then Return False
            If .VlLancamento <> Me.VlLancamento Then Return False
            If .VlSaldo <> Me.VlSaldo Then Return False
        End With
        Return True
    End Function
#End Region

#Region "Métodos Privados"
    Private Function _consultarIdentificadorLanCCPessoa(ByRef dal As ILanCCPessoaDAL) As Integer
        ' Whatever identifier the DAL returns is assigned by _incluir with no further check.
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    ''' <summary>
    ''' Faz as críticas do seu objeto
    ''' </summary>
    Private Sub _validar()
        ' Created before the IcSincronizando exit, but used only for the checksum read.
        Dim dal As ILanCCPessoaDAL = FabricaDeDados.FabricarLanCCPessoaDAL()

        Dim vListValidacao As New List(Of ExceptionValidacaoVO)
        Dim listValidacao = vListValidacao
        Dim viResultado = False
        If Me.IcSincronizando Then Exit Sub
        ' The checksum is read by CdPessoa with NoLancamentoCcPessoa. Example: loaded NoCheckSum
        ' 10 and stored value now 11 gives a validation entry and, at the end, the exception.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERACAO Then
            Dim lNoCheckSum As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdPessoa, Me.NoLancamentoCcPessoa)
            If lNoCheckSum <> Me.NoCheckSum Then
                listValidacao.Add(New ExceptionValidacaoVO("NoLancamentoCcPessoa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                viResultado = True
            End If
        End If
        ' Each failed rule adds one entry and sets viResultado, so all problems are gathered
        ' first; for example, CdPessoa 0 and DtLancamento MinValue give two entries in a single
        ' exception.
        If Me.CdPessoa = Nothing Then
            listValidacao.Add(New ExceptionValidacaoVO("CdPessoa", "Obrigatório CdPessoa"))
            viResultado = True
        End If
        If Me.DtLancamento = Nothing Then
            listValidacao.Add(New ExceptionValidacaoVO("DtLancamento", "Obrigatório DtLancamento"))
            viResultado = True
        End If
        If Me.NoLancamentoCcPessoa = Nothing Then
            listValidacao.Add(New ExceptionValidacaoVO("NoLancamentoCcPessoa", "Obrigatório NoLancamentoCcPessoa"))
            viResultado = True
        End If
        ' ErroValidacaoException carries the whole list; the message includes the entry number,
        ' which is 0 when the NoLancamentoCcPessoa rule failed.
        If viResultado Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da LanCcPessoa {0}", Me.NoLancamentoCcPessoa.ToString()), Nothing, listValidacao)
        End If
    End Sub
#End Region

End Class
