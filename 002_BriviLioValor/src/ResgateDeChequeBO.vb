' Represents one cheque redemption: it holds its fields, records whether any tracked field
' changed, and reads and writes the row through the data-access object built by FabricaDeDados.
' _salvar picks insert or update from NoEdicaoObjeto, or from whether the row exists. Insertion
' assigns the key, builds a receivable from the CMC7 line when none is linked, validates, writes
' the row and flags the receipt as redeemed. Deletion removes the row and its receivable, then
' clears that flag. Change detection copies the key fields into a fresh object, reloads it from
' the database and compares.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class ResgateDeChequeBO
    ''' <summary>
    ''' The fields mirror the columns read in _consultar; a record is identified by the pair
    ''' CdPessoaUsuaria plus CdResgateDeCheque, which _consultar, _existe and _excluir all take
    ''' together.
    ''' </summary>
    Private _cdCliente As Integer
    Private _cdContaAReceber As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdResgateDeCheque As Integer
    Private _dtResgateCheque As Date
    Private _noRecebimento As Integer
    Private _vlRecebimento As Decimal
    Private _nmPessoa As String
    Private _cdCmc7Rec As String
    Private _dtRecebimento As Date
    Private _cdCgcCpf As String
    Private _cdCarCob As Integer
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Row version read from No_CheckSum; on alteration _validar compares it with the value stored
    ''' now, so an object loaded before another write is rejected.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When true, _validar returns before any check, so no rule at all applies to that save.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the tracked setters only when the new value differs, and cleared at the end of
    ''' _consultar, so right after a load FoiAtualizado reports False.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' Keeps the caller's BancoDeDados reference, which every data-access call below passes on;
    ''' DefinirBDados can swap it later.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdCliente() As Integer
        Get
            Return _cdCliente
        End Get
        Set(ByVal Value As Integer)
            ' Every tracked setter follows this pattern: assigning the current value leaves the
            ' change flag untouched, so it only reflects real differences.
            If _cdCliente <> Value Then
                _cdCliente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdContaAReceber() As Integer
        Get
            Return _cdContaAReceber
        End Get
        Set(ByVal Value As Integer)
            If _cdContaAReceber <> Value Then
                _cdContaAReceber = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdResgateDeCheque() As Integer
        Get
            Return _cdResgateDeCheque
        End Get
        Set(ByVal Value As Integer)
            If _cdResgateDeCheque <> Value Then
                _cdResgateDeCheque = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtResgateCheque() As Date
        Get
            Return _dtResgateCheque
        End Get
        Set(ByVal Value As Date)
            If _dtResgateCheque <> Value Then
                _dtResgateCheque = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoRecebimento() As Integer
        Get
            Return _noRecebimento
        End Get
        Set(ByVal Value As Integer)
            If _noRecebimento <> Value Then
                _noRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlRecebimento() As Decimal
        Get
            Return _vlRecebimento
        End Get
        Set(ByVal Value As Decimal)
            If _vlRecebimento <> Value Then
                _vlRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so setting "" on a
            ' Nothing name does not raise the change flag.
            If _nmPessoa <> Value Then
                _nmPessoa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCMC7Rec() As String
        Get
            Return _cdCmc7Rec
        End Get
        Set(ByVal Value As String)
            If _cdCmc7Rec <> Value Then
                _cdCmc7Rec = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtRecebimento() As Date
        Get
            Return _dtRecebimento
        End Get
        Set(ByVal Value As Date)
            If _dtRecebimento <> Value Then
                _dtRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCgcCpf() As String
        Get
            Return _cdCgcCpf
        End Get
        Set(ByVal Value As String)
            If _cdCgcCpf <> Value Then
                _cdCgcCpf = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCarCob() As Integer
        Get
            Return _cdCarCob
        End Get
        Set(ByVal Value As Integer)
            If CdCarCob <> Value Then
                _cdCarCob = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            ' This setter and the next two do not raise the change flag; they carry control data,
            ' not record content.
            _noCheckSum = Value
        End Set
    End Property


    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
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
    ''' Writes the backing fields directly, bypassing the setters, so the change flag keeps whatever
    ''' value it had.
    ''' </summary>
    Public Sub Limpar()
        _cdCliente = 0
        _cdContaAReceber = 0
        _cdPessoaUsuaria = 0
        _cdResgateDeCheque = 0
        _dtResgateCheque = Nothing
        _noRecebimento = 0
        _cdCmc7Rec = 0
        _dtRecebimento = Nothing
        _cdCgcCpf = 0
        _cdCarCob = 0
        _noCheckSum = 0
        _icSincronizado = False
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Acesso a Dados"
    ''' <summary>
    ''' Requires both key parts to be nonzero; the date, value and name are passed to the
    ''' data-access lookup as well, so they should hold the values of the wanted row.
    ''' </summary>
    Friend Sub _consultar()
        If CdPessoaUsuaria = 0 OrElse CdResgateDeCheque = 0 Then
            Throw New Exception("Erro na consulta da ResgateDeCheque, não foi informado o código para pesquisa")
        End If
        Dim DAL As IResgateDeChequeDAL = FabricaDeDados.FabricarResgateDeChequeDAL
        Dim reader As System.Data.Common.DbDataReader = Nothing
        Try
            ' The reader is opened here and closed in Finally, whether the mapping succeeds or
            ' throws.
            reader = DAL._consultar(BDados, CdPessoaUsuaria, CdResgateDeCheque, DtResgateCheque, VlRecebimento, NmPessoa)

            ' Only the first row is read; with no row every field keeps its previous value, yet
            ' the change flag is still cleared below.
            If reader.Read() Then
                ' Each column is mapped through its setter, and a DBNull becomes 0, Nothing,
                ' String.Empty or False.
                If reader("Cd_Cliente") IsNot DBNull.Value Then
                    CdCliente = CInt(reader("Cd_Cliente"))
                Else
                    CdCliente = 0
                End If
                If reader("Cd_ContaAReceber") IsNot DBNull.Value Then
                    CdContaAReceber = CInt(reader("Cd_ContaAReceber"))
                Else
                    CdContaAReceber = 0
                End If
                If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = CInt(reader("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = 0
                End If
                If reader("Cd_ResgateDeCheque") IsNot DBNull.Value Then
                    CdResgateDeCheque = CInt(reader("Cd_ResgateDeCheque"))
                Else
                    CdResgateDeCheque = 0
                End If
                If reader("Dt_ResgateCheque") IsNot DBNull.Value Then
                    DtResgateCheque = CDate(reader("Dt_ResgateCheque"))
                Else
                    DtResgateCheque = Nothing
                End If
                If reader("No_Recebimento") IsNot DBNull.Value Then
                    NoRecebimento = CInt(reader("No_Recebimento"))
                Else
                    NoRecebimento = 0
                End If

                If reader("Vl_Recebimento") IsNot DBNull.Value Then
                    VlRecebimento = CDec(reader("Vl_Recebimento"))
                Else
                    VlRecebimento = 0
                End If

                If reader("Nm_Pessoa") IsNot DBNull.Value Then
                    NmPessoa = CStr(reader("Nm_Pessoa"))
                Else
                    NmPessoa = String.Empty
                End If

                If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = CBool(reader("Ic_Sincronizado"))
                Else
                    IcSincronizado = False
                End If
                If reader("Cd_CMC7Rec") IsNot DBNull.Value Then
                    CdCMC7Rec = CStr(reader("Cd_CMC7Rec"))
                Else
                    CdCMC7Rec = String.Empty
                End If

                If reader("Dt_Recebimento") IsNot DBNull.Value Then
                    DtRecebimento = CDate(reader("Dt_Recebimento"))
                Else
                    DtRecebimento = Nothing
                End If

                If reader("Cd_CgcCpf") IsNot DBNull.Value Then
                    CdCgcCpf = CStr(reader("Cd_CgcCpf"))
                Else
                    CdCgcCpf = String.Empty
                End If

                If reader("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(reader("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If
            End If

            ' The setters above raised the flag while loading; clearing it here makes the loaded
            ' state the baseline.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Inclusao always inserts and Alteracao always updates; any other mode asks the database
    ''' whether the key exists and updates or inserts accordingly.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                Me._incluir()

            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                Me._alterar()
            Else
                ' On this path _alterar runs with a mode other than Alteracao, so _validar skips
                ' the checksum comparison.
                Dim dal As IResgateDeChequeDAL = FabricaDeDados.FabricarResgateDeChequeDAL
                If dal._existe(BDados, Me.CdPessoaUsuaria, Me.CdResgateDeCheque) Then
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
    ''' Order matters: the key is fetched first, the receivable is created next so CdContaAReceber
    ''' is filled, and only then does _validar run, since it rejects a zero key or zero receivable
    ''' code.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IResgateDeChequeDAL = FabricaDeDados.FabricarResgateDeChequeDAL

            If Me.CdResgateDeCheque = 0 Then
                Me.CdResgateDeCheque = Me._consultarIdentificadorResgateDeCheque(dal)
            End If

            If Me.CdContaAReceber = 0 Then
                Me._criaContaAReceber()
            End If

            Me._validar()

            ' After the row is written, the receipt NoRecebimento is marked redeemed (True);
            ' _excluir later sets it back to False.
            dal._incluir(Me.BDados, Me)

            dal._atualizarSituacaoRecebimento(Me.BDados, Me.CdPessoaUsuaria, Me.NoRecebimento, True)

        Catch ex As Exception
            Throw ex
        End Try

        Return Me.CdResgateDeCheque

    End Function
    ''' <summary>
    ''' Writes only when the stored row differs in a compared field; otherwise it leaves without
    ''' writing and returns Nothing instead of the key.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As IResgateDeChequeDAL = FabricaDeDados.FabricarResgateDeChequeDAL
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.CdResgateDeCheque
    End Function
    ''' <summary>
    ''' Uses CdContaAReceber and NoRecebimento as they are in memory, so the object must hold the
    ''' stored values, for example after _consultar, before calling this.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IResgateDeChequeDAL = FabricaDeDados.FabricarResgateDeChequeDAL
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdResgateDeCheque)

            Me._excluirContaAReceber()

            dal._atualizarSituacaoRecebimento(Me.BDados, Me.CdPessoaUsuaria, Me.NoRecebimento, False)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reloads a copy of the stored row and compares seven fields with this object; value, name,
    ''' CMC7, document and receipt dates are not compared. If no row is found the copy keeps these
    ''' values and the method reports no change.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim ResgateDeChequeBaseadoNaConsulta As ResgateDeChequeBO = Me._clonarObjeto
        With ResgateDeChequeBaseadoNaConsulta
            ._consultar()
        End With

        Return Not (Me._objetoEIgual(ResgateDeChequeBaseadoNaConsulta))
    End Function

    ''' <summary>
    ''' Copies only the key and compared fields; VlRecebimento and NmPessoa stay at 0 and Nothing,
    ''' and these are what the copy's _consultar passes to the lookup.
    ''' </summary>
    Friend Function _clonarObjeto() As ResgateDeChequeBO
        Dim objetoClonado As New ResgateDeChequeBO(Me.BDados)

        With objetoClonado
            .CdCliente = Me.CdCliente
            .CdContaAReceber = Me.CdContaAReceber
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdResgateDeCheque = Me.CdResgateDeCheque
            .DtResgateCheque = Me.DtResgateCheque
            .NoRecebimento = Me.NoRecebimento
            .IcSincronizado = Me.IcSincronizado
        End With
        Return objetoClonado
    End Function

    ''' <summary>
    ''' Field-by-field equality that stops at the first difference; the seven fields match those
    ''' copied in _clonarObjeto.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ResgateDeChequeBO As ResgateDeChequeBO) As Boolean
        With ResgateDeChequeBO
            If .CdCliente <> Me.CdCliente Then
                Return False
            ElseIf .CdContaAReceber <> Me.CdContaAReceber Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .CdResgateDeCheque <> Me.CdResgateDeCheque Then
                Return False
            ElseIf .DtResgateCheque <> Me.DtResgateCheque Then
                Return False
            ElseIf .NoRecebimento <> Me.NoRecebimento Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' The new key comes from the data-access object; _incluir calls this only when
    ''' CdResgateDeCheque is still 0.
    ''' </summary>
    Private Function _consultarIdentificadorResgateDeCheque(ByRef dal As IResgateDeChequeDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    ''' <summary>
    ''' True when this redemption is already stored with the same NoRecebimento, so the receipt's
    ''' redeemed flag was set by this very redemption.
    ''' </summary>
    Private Function _recebimentoJaVinculado() As Boolean
        ' A new object with no key cannot be stored yet, so it reports False without touching the
        ' database.
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdResgateDeCheque = 0 Then Return False
        Dim dal As IResgateDeChequeDAL = FabricaDeDados.FabricarResgateDeChequeDAL
        If Not dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdResgateDeCheque) Then Return False
        Dim armazenado As ResgateDeChequeBO = Me._clonarObjeto
        ' Looked up by key only, so a changed date does not hide the stored row.
        armazenado.DtResgateCheque = Nothing
        armazenado._consultar()
        ' Example: redemption 7 stored with receipt 40 and still on 40 gives True; if it now
        ' points to receipt 41, it gives False and 41 is checked normally.
        Return armazenado.NoRecebimento = Me.NoRecebimento
    End Function
    ''' <summary>
    ''' Gathers every failed rule in lstErros and throws once at the end, so the caller sees all
    ''' failing fields together rather than only the first.
    ''' </summary>
    Private Sub _validar()
        Dim DalResgateDeCheque As IResgateDeChequeDAL = FabricaDeDados.FabricarResgateDeChequeDAL

        Dim lstErros As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        If Me.IcSincronizando Then Exit Sub
        ' Optimistic concurrency: the current checksum in the database must equal the one loaded
        ' with this object.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            Dim numeroCheckSum As Integer = DalResgateDeCheque._obterNoCheckSum(BDados, Me.CdResgateDeCheque, Me.CdPessoaUsuaria)

            If numeroCheckSum <> Me.NoCheckSum Then
                lstErros.Add(New ExceptionValidacaoVO("CdResgateDeCheque", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        If Me.CdPessoaUsuaria = 0 Then
            lstErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            existeErro = True
        End If

        If Me.CdResgateDeCheque = 0 Then
            lstErros.Add(New ExceptionValidacaoVO("CdResgateDeCheque", "Obrigatório"))
            existeErro = True
        End If

        If Me.NoRecebimento = 0 Then
            lstErros.Add(New ExceptionValidacaoVO("NoRecebimento", "Obrigatório"))
            existeErro = True
        ElseIf Not Me._recebimentoJaVinculado() AndAlso DalResgateDeCheque._consutarSituacaoRecebimento(Me.BDados, Me.CdPessoaUsuaria, Me.NoRecebimento) Then
            lstErros.Add(New ExceptionValidacaoVO("NoRecebimento", "Resgate de cheque ja realizado"))
            existeErro = True
        End If

        If Me.CdContaAReceber = 0 Then
            lstErros.Add(New ExceptionValidacaoVO("CdContaAReceber", "Obrigatório"))
            existeErro = True
        End If

        If Me.CdCliente = 0 Then
            lstErros.Add(New ExceptionValidacaoVO("CdCliente", "Obrigatório"))
            existeErro = True
        End If

        ' An unset Date equals Nothing (Date.MinValue), so a date never assigned fails this rule.
        If Me.DtResgateCheque = Nothing Then
            lstErros.Add(New ExceptionValidacaoVO("DtResgateCheque", "Obrigatório"))
            existeErro = True
        End If

        ' The list carries one ExceptionValidacaoVO per failing field, named by property, for the
        ' caller to show.
        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da ResgateCheque {0}", Me.CdResgateDeCheque.ToString()), Nothing, lstErros)
        End If
    End Sub

    ''' <summary>
    ''' Builds a pending receivable for the cheque amount, dated by DtRecebimento and posted on
    ''' DtResgateCheque, and stores the code it returns in CdContaAReceber.
    ''' </summary>
    Private Sub _criaContaAReceber()
        Dim contaAReceber As New ContaAReceberBO(Me.BDados)
        With contaAReceber
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdContaAReceber = 0
            .CdTipoContaAReceber = 255
            .CdCmc7 = Me.CdCMC7Rec
            ' CdCMC7Rec must hold at least 31 characters and digits in its first seven, or CInt or
            ' Substring throws. Example: a line starting "0010456" gives bank CInt("001") = 1 and
            ' agency CInt("0456") = 456.
            .CdBanco = CInt(Me.CdCMC7Rec.Substring(0, 3))
            .CdAgencia = CInt(Me.CdCMC7Rec.Substring(3, 4))
            ' Account and document number are kept as text, so leading zeros survive, unlike bank
            ' and agency.
            .CdConta = Me.CdCMC7Rec.Substring(24, 7)
            .NmIdDocumento = Me.CdCMC7Rec.Substring(12, 6)
            .DtEmissao = Me.DtRecebimento
            .NoSituacaoPagamento = Enumerador.SituacaoPagamento.Pendente
            .DtVencimento = Me.DtRecebimento
            .QtDiasPro = 0
            .DtVencPro = Me.DtRecebimento
            .TxMora = 0
            .VlDebito = Me.VlRecebimento
            .VlDesPag = 0
            .VlAcrPag = 0
            .VlPagamentos = 0
            .VlSaldo = Me.VlRecebimento
            .DtLanc = Me.DtResgateCheque
            .CdOrigem = Enumerador.OrigemInformacao.ResgateCheque
            .CdFuncionario = Contexto.CdFuncionario
            .CdPessoa = Me.CdCliente
            .CdCarCob = Me.CdCarCob
            .IcLancamentoFeitoPeloSistema = True


            ' The receivable's _incluir result becomes the link; setting it through the property
            ' also raises this object's change flag.
            Me.CdContaAReceber = ._incluir()
        End With
    End Sub
    ''' <summary>
    ''' Only the key pair is set before deleting, so CdContaAReceber must already point to the
    ''' linked receivable.
    ''' </summary>
    Private Sub _excluirContaAReceber()
        Dim contaAReceber As New ContaAReceberBO(Me.BDados)
        With contaAReceber
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdContaAReceber = Me.CdContaAReceber
            ._excluir()
        End With
    End Sub
#End Region

End Class
