' Represents one management-account record keyed by CdContaGerencial together with
' CdPessoaUsuaria. It reads, inserts, updates and deletes that record through an
' IContaGerencialDAL built by FabricaDeDados, using the BancoDeDados given at construction.
' Setters raise a change flag, and _consultar loads a row and then clears it. _salvar routes to
' insert or update from NoEdicaoObjeto, or from a DAL existence check. Both write paths run
' _validar, which requires the key, a name and, for non-leaf accounts, a parent code, and which
' limits NmConta to five dot-separated levels on insert. Updates are written only when a reloaded
' copy differs from this object in the fourteen fields that cloning and comparison share.
Imports BriviLio.Valor.Comum

Public Class ContaGerencialBO

#Region "Atributos"
    Private _cdContaDRE As Int32
    Private _cdContaGerencial As Int32
    Private _cdContaPosicaoLiquidez As Int32
    Private _cdDespesa As Int32
    Private _cdLancDespesa As Int32
    Private _cdNivel1 As [Byte]
    Private _cdNivel2 As [Byte]
    Private _cdNivel3 As [Byte]
    Private _cdNivel4 As [Byte]
    Private _cdNivel5 As [Byte]
    Private _cdPessoaUsuaria As Int32
    Private _icFolha As Boolean
    Private _icSincronizado As Boolean
    Private _nmContaGerencial As String
    Private _dtLancamento As String
    Private _dsContaDRE As String
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Integer
    Private _NmConta As String
    Private _CdContaMae As Integer
    Private _dsNivel As String
    Private _vlRecebido As Decimal
    Private _vlPago As Decimal
    Private _vllancamento As Decimal
    Private _nmHistorico As String
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Each tracked setter assigns and sets _icFoiAtualizado only when the value really differs, so
    ''' writing back an equal value does not count as a change.
    ''' </summary>
    Public Property [CdContaDRE]() As Int32
        Get
            Return _cdContaDRE
        End Get
        Set(ByVal value As Int32)
            If _cdContaDRE <> value Then
                _cdContaDRE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [CdContaGerencial]() As Int32
        Get
            Return _cdContaGerencial
        End Get
        Set(ByVal value As Int32)
            If _cdContaGerencial <> value Then
                _cdContaGerencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [CdContaPosicaoLiquidez]() As Int32
        Get
            Return _cdContaPosicaoLiquidez
        End Get
        Set(ByVal value As Int32)
            If _cdContaPosicaoLiquidez <> value Then
                _cdContaPosicaoLiquidez = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [CdDespesa]() As Int32
        Get
            Return _cdDespesa
        End Get
        Set(ByVal value As Int32)
            If _cdDespesa <> value Then
                _cdDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [CdLancDespesa]() As Int32
        Get
            Return _cdLancDespesa
        End Get
        Set(ByVal value As Int32)
            If _cdLancDespesa <> value Then
                _cdLancDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The five level codes are Byte and hold 0 to 255. A database value outside that range makes
    ''' the conversion in _consultar throw an overflow.
    ''' </summary>
    Public Property [CdNivel1]() As [Byte]
        Get
            Return _cdNivel1
        End Get
        Set(ByVal value As [Byte])
            If _cdNivel1 <> value Then
                _cdNivel1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [CdNivel2]() As [Byte]
        Get
            Return _cdNivel2
        End Get
        Set(ByVal value As [Byte])
            If _cdNivel2 <> value Then
                _cdNivel2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [CdNivel3]() As [Byte]
        Get
            Return _cdNivel3
        End Get
        Set(ByVal value As [Byte])
            If _cdNivel3 <> value Then
                _cdNivel3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [CdNivel4]() As [Byte]
        Get
            Return _cdNivel4
        End Get
        Set(ByVal value As [Byte])
            If _cdNivel4 <> value Then
                _cdNivel4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [CdNivel5]() As [Byte]
        Get
            Return _cdNivel5
        End Get
        Set(ByVal value As [Byte])
            If _cdNivel5 <> value Then
                _cdNivel5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [CdPessoaUsuaria]() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [IcFolha]() As Boolean
        Get
            Return _icFolha
        End Get
        Set(ByVal value As Boolean)
            If _icFolha <> value Then
                _icFolha = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [IcSincronizado]() As Boolean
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
    Public Property [NmContaGerencial]() As String
        Get
            Return _nmContaGerencial
        End Get
        Set(ByVal value As String)
            ' Compared with <>, which in VB treats Nothing and an empty string as equal, so
            ' swapping one for the other raises no change. The other string setters behave the
            ' same way.
            If _nmContaGerencial <> value Then
                _nmContaGerencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Kept as text; _consultar converts whatever the Dt_Lancamento column holds to a String.
    ''' </summary>
    Public Property [DtLancamento]() As String
        Get
            Return _dtLancamento
        End Get
        Set(ByVal value As String)
            If _dtLancamento <> value Then
                _dtLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [DsContaDRE]() As String
        Get
            Return _dsContaDRE
        End Get
        Set(ByVal value As String)
            If _dsContaDRE <> value Then
                _dsContaDRE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando assign without setting the change flag, so
    ''' they never affect FoiAtualizado.
    ''' </summary>
    Public Property [NoCheckSum]() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)

            _noCheckSum = value

        End Set
    End Property
    Public Property [NoEdicaoObjeto]() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property [IcSincronizando]() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    Public ReadOnly Property [BDados]() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos"
    ''' <summary>
    ''' Resets the stored record fields and CdContaMae. NmConta, DsNivel, the three amounts,
    ''' NmHistorico, the flags and the database reference keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdContaDRE = Nothing
        _cdContaGerencial = Nothing
        _cdContaPosicaoLiquidez = Nothing
        _cdDespesa = Nothing
        _cdLancDespesa = Nothing
        _cdNivel1 = Nothing
        _cdNivel2 = Nothing
        _cdNivel3 = Nothing
        _cdNivel4 = Nothing
        _cdNivel5 = Nothing
        _cdPessoaUsuaria = Nothing
        _icFolha = Nothing
        _icSincronizado = Nothing
        _nmContaGerencial = String.Empty
        _dtLancamento = String.Empty
        _dsContaDRE = String.Empty
        _CdContaMae = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True once any tracked property changed since construction or the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Friend constructor; the database reference given here is handed to every DAL call and to
    ''' clones.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Both parts of the key must be nonzero before loading, since either being 0 counts as not
    ''' informed and raises an exception.
    ''' </summary>
    Friend Sub _consultar()

        If Me.CdContaGerencial = 0 OrElse Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ContaGerencial, não foi informado o código para pesquisa")
        End If

        Dim dal As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()

        Dim drContaGerencial As Common.DbDataReader = Nothing
        Try
            drContaGerencial = dal._consultar(Me.BDados, CdContaGerencial, CdPessoaUsuaria, "", Nothing, -1)
            ' Only the first row is read. If none is returned, every field keeps its current value
            ' and the change flag is still cleared.
            If drContaGerencial.Read() Then

                ' Each column is checked for DBNull and falls back to 0, False or an empty string.
                ' Fields with no column read here, such as CdContaMae, CdContaPosicaoLiquidez and
                ' the amounts, keep their current values.
                If Not drContaGerencial("Cd_ContaGerencial") Is System.DBNull.Value Then
                    Me.CdContaGerencial = drContaGerencial("Cd_ContaGerencial")
                Else
                    Me.CdContaGerencial = Nothing
                End If

                If Not drContaGerencial("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    Me.CdPessoaUsuaria = drContaGerencial("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If Not drContaGerencial("Cd_ContaDRE") Is System.DBNull.Value Then
                    Me.CdContaDRE = drContaGerencial("Cd_ContaDRE")
                Else
                    Me.CdContaDRE = Nothing
                End If

                If Not drContaGerencial("Cd_Despesa") Is System.DBNull.Value Then
                    Me.CdDespesa = drContaGerencial("Cd_Despesa")
                Else
                    Me.CdDespesa = Nothing
                End If

                If Not drContaGerencial("Cd_LancDespesa") Is System.DBNull.Value Then
                    Me.CdLancDespesa = drContaGerencial("Cd_LancDespesa")
                Else
                    Me.CdLancDespesa = Nothing
                End If

                If Not drContaGerencial("Cd_Nivel1") Is System.DBNull.Value Then
                    Me.CdNivel1 = drContaGerencial("Cd_Nivel1")
                Else
                    Me.CdNivel1 = Nothing
                End If

                If Not drContaGerencial("Cd_Nivel2") Is System.DBNull.Value Then
                    Me.CdNivel2 = drContaGerencial("Cd_Nivel2")
                Else
                    Me.CdNivel2 = Nothing
                End If

                If Not drContaGerencial("Cd_Nivel3") Is System.DBNull.Value Then
                    Me.CdNivel3 = drContaGerencial("Cd_Nivel3")
                Else
                    Me.CdNivel3 = Nothing
                End If

                If Not drContaGerencial("Cd_Nivel4") Is System.DBNull.Value Then
                    Me.CdNivel4 = drContaGerencial("Cd_Nivel4")
                Else
                    Me.CdNivel4 = Nothing
                End If

                If Not drContaGerencial("Cd_Nivel5") Is System.DBNull.Value Then
                    Me.CdNivel5 = drContaGerencial("Cd_Nivel5")
                Else
                    Me.CdNivel5 = Nothing
                End If

                If Not drContaGerencial("Ic_Folha") Is System.DBNull.Value Then
                    Me.IcFolha = drContaGerencial("Ic_Folha")
                Else
                    Me.IcFolha = Nothing
                End If

                If Not drContaGerencial("Ic_Sincronizado") Is System.DBNull.Value Then
                    Me.IcSincronizado = drContaGerencial("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If

                If Not drContaGerencial("Nm_ContaGerencial") Is System.DBNull.Value Then
                    Me.NmContaGerencial = drContaGerencial("Nm_ContaGerencial")
                Else
                    Me.NmContaGerencial = String.Empty
                End If

                If Not drContaGerencial("Dt_Lancamento") Is System.DBNull.Value Then
                    Me.DtLancamento = drContaGerencial("Dt_Lancamento")
                Else
                    Me.DtLancamento = String.Empty
                End If

                If Not drContaGerencial("Ds_ContaDRE") Is System.DBNull.Value Then
                    Me.DsContaDRE = drContaGerencial("Ds_ContaDRE")
                Else
                    Me.DsContaDRE = String.Empty
                End If

                ' NmConta is loaded here, but _objetoEIgual does not compare it, so a change to it
                ' alone never causes an update.
                If Not drContaGerencial("NmConta") Is System.DBNull.Value Then
                    Me.NmConta = drContaGerencial("NmConta")
                Else
                    Me.NmConta = String.Empty
                End If

                ' The checksum is loaded, but this class's _validar never compares it against the
                ' database.
                If Not drContaGerencial("No_CheckSum") Is System.DBNull.Value Then
                    Me.NoCheckSum = drContaGerencial("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If
            ' Cleared after all the assignments above, which may have set it, so a loaded object
            ' reports no pending changes.
            _icFoiAtualizado = False
        Catch e As Exception
            Throw e
        Finally
            ' The reader is closed whether or not reading succeeded.
            If Not drContaGerencial Is Nothing Then
                drContaGerencial.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Explicit Incluir or Alterar modes are obeyed. Any other mode asks the DAL whether the pair
    ''' CdContaGerencial and CdPessoaUsuaria exists, and updates if it does or inserts if it does
    ''' not.
    ''' </summary>
    Friend Sub _salvar()

        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                '<summary>
                'quando o objeto é instanciado passando um valor no comstrutor e são  atribuido
                'varias vezes valor o objeto ele muda o estado da edicao como alteração, neste caso
                'foi criado esta tratativa
                '</summary>
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                If FabricaDeDados.FabricarContaGerencialDAL()._existe(Me.BDados, CdContaGerencial, CdPessoaUsuaria) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch e As Exception
            Throw e
        End Try

    End Sub

    ''' <summary>
    ''' A missing account code is filled from the DAL before validation, so the CdContaGerencial
    ''' check in _validar fails on insert only if the DAL hands back 0.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()

            If Me.CdContaGerencial = 0 Then
                Me.CdContaGerencial = _consultarIdentificadorContaGerencial(dal)
            End If

            _validar()

            dal._incluir(Me.BDados, Me)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Validates first, so validation errors are raised even when the stored row turns out to be
    ''' identical and nothing would be written.
    ''' </summary>
    Friend Function _alterar()
        Try

            _validar()

            Dim dal As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()

            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the composite key, so both parts must identify the intended row.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()

            dal._excluir(Me.BDados, Me.CdContaGerencial, Me.CdPessoaUsuaria)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' The clone carries both key parts, which satisfies _consultar's precondition; if either part
    ''' is 0, this throws instead of returning. The reloaded clone is then compared field by field
    ''' with this object.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim contaGerencialBOAuxiliar As ContaGerencialBO = Me._clonarObjeto
        contaGerencialBOAuxiliar._consultar()
        Return Not Me._objetoEIgual(contaGerencialBOAuxiliar)
    End Function

    ''' <summary>
    ''' Copies fourteen fields, the same ones _objetoEIgual checks. CdContaMae, NmConta,
    ''' DtLancamento, DsContaDRE, DsNivel, the amounts and NmHistorico are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ContaGerencialBO
        Dim contaGerencialBOClonado As New ContaGerencialBO(Me.BDados)
        With contaGerencialBOClonado
            .CdContaDRE = Me.CdContaDRE
            .CdContaGerencial = Me.CdContaGerencial
            .CdContaPosicaoLiquidez = Me.CdContaPosicaoLiquidez
            .CdDespesa = Me.CdDespesa
            .CdLancDespesa = Me.CdLancDespesa
            .CdNivel1 = Me.CdNivel1
            .CdNivel2 = Me.CdNivel2
            .CdNivel3 = Me.CdNivel3
            .CdNivel4 = Me.CdNivel4
            .CdNivel5 = Me.CdNivel5
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcFolha = Me.IcFolha
            .IcSincronizado = Me.IcSincronizado
            .NmContaGerencial = Me.NmContaGerencial

        End With
        Return contaGerencialBOClonado
    End Function

    ''' <summary>
    ''' Returns False at the first difference among the fourteen cloned fields. Edits made only to
    ''' DtLancamento, DsContaDRE, NmConta, CdContaMae, DsNivel, the amounts or NmHistorico are
    ''' therefore not written by _alterar.
    ''' </summary>
    Friend Function _objetoEIgual(ContaGerencialBO As ContaGerencialBO) As Boolean
        With ContaGerencialBO
            If Not .CdContaDRE = Me.CdContaDRE Then
                Return False
            ElseIf Not .CdContaGerencial = Me.CdContaGerencial Then
                Return False
            ElseIf Not .CdContaPosicaoLiquidez = Me.CdContaPosicaoLiquidez Then
                Return False
            ElseIf Not .CdDespesa = Me.CdDespesa Then
                Return False
            ElseIf Not .CdLancDespesa = Me.CdLancDespesa Then
                Return False
            ElseIf Not .CdNivel1 = Me.CdNivel1 Then
                Return False
            ElseIf Not .CdNivel2 = Me.CdNivel2 Then
                Return False
            ElseIf Not .CdNivel3 = Me.CdNivel3 Then
                Return False
            ElseIf Not .CdNivel4 = Me.CdNivel4 Then
                Return False
            ElseIf Not .CdNivel5 = Me.CdNivel5 Then
                Return False
            ElseIf Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            ElseIf Not .IcFolha = Me.IcFolha Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf Not .NmContaGerencial = Me.NmContaGerencial Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    Private Function _consultarIdentificadorContaGerencial(ByRef dal As IContaGerencialDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Unlike the other setters, this one sets the change flag on every assignment, even when the
    ''' value is the same.
    ''' </summary>
    Public Property NmConta() As String
        Get
            Return _NmConta
        End Get
        Set(ByVal Value As String)
            _NmConta = Value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Sets the change flag on every assignment as well. _consultar reads no column into it, so a
    ''' caller must set it before saving a non-leaf account.
    ''' </summary>
    Public Property CdContaMae() As Integer
        Get
            Return _CdContaMae
        End Get
        Set(ByVal Value As Integer)
            _CdContaMae = Value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' DsNivel, the three amounts and NmHistorico follow the tracked-setter pattern, but they are
    ''' not loaded, cloned or compared by this class.
    ''' </summary>
    Public Property DsNivel() As String
        Get
            Return _dsNivel
        End Get
        Set(ByVal Value As String)
            If _dsNivel <> Value Then
                _dsNivel = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlRecebido() As Decimal
        Get
            Return _vlRecebido
        End Get
        Set(ByVal Value As Decimal)
            If _vlRecebido <> Value Then
                _vlRecebido = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlPago() As Decimal
        Get
            Return _vlPago
        End Get
        Set(ByVal Value As Decimal)
            If _vlPago <> Value Then
                _vlPago = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property Vllancamento() As Decimal
        Get
            Return _vllancamento
        End Get
        Set(ByVal Value As Decimal)
            If _vllancamento <> Value Then
                _vllancamento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmHistorico() As String
        Get
            Return _nmHistorico
        End Get
        Set(ByVal Value As String)
            If _nmHistorico <> Value Then
                _nmHistorico = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Every rule is checked and failures accumulate, so the single exception thrown at the end
    ''' lists all problems at once. While IcSincronizando is True, no rule runs.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()

        Dim ListaDeErros As New List(Of ExceptionValidacaoVO)

        Dim Base_RaiseException As Boolean = False

        If Me.IcSincronizando Then Exit Sub

        If Me.CdPessoaUsuaria = 0 Then
            ListaDeErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            Base_RaiseException = True
        End If
        If Me.CdContaGerencial = 0 Then
            ListaDeErros.Add(New ExceptionValidacaoVO("CdContaGerencial", "Obrigatório"))
            Base_RaiseException = True
        End If
        ' The equality test is also true when the name is Nothing, because VB compares Nothing as
        ' an empty string.
        If Me.NmContaGerencial = String.Empty Then
            ListaDeErros.Add(New ExceptionValidacaoVO("NmContaGerencial", "Obrigatório"))
            Base_RaiseException = True
        End If
        ' A parent code is required only for non-leaf accounts. For example, with IcFolha False
        ' and CdContaMae 0 the check fails, while with IcFolha True and CdContaMae 0 it passes.
        If Me.CdContaMae = 0 Then
            If Me.IcFolha = False Then
                ListaDeErros.Add(New ExceptionValidacaoVO("CdContaMae", "Obrigatório"))
                Base_RaiseException = True
            End If
        End If


        If Me.NmConta <> String.Empty Then
            ' Splitting on the dot gives one entry per level. "1.2.3.4.5" yields 5 pieces and
            ' passes, while "1.2.3.4.5.6" yields 6 and fails.
            Dim CodigosLista() As String = Me.NmConta.Split(".")
            ' The level limit applies only in Incluir mode, so an existing account with more
            ' levels can still be updated.
            If CodigosLista.Length > 5 And Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                ListaDeErros.Add(New ExceptionValidacaoVO("NmConta", "Quantidade Maxima de Nivel é 5"))
                Base_RaiseException = True
            End If
        End If

        If Base_RaiseException Then
            ' The message embeds the account code, and the collected list travels inside the
            ' exception for the caller to show field by field.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdContaGerencial.ToString), Nothing, ListaDeErros)
        End If
    End Sub

#End Region

End Class
