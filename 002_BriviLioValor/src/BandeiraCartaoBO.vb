' Holds one BandeiraCartao record and moves it between memory and the database through the
' IBandeiraCartaoDAL from FabricaDeDados. Existence, delete, checksum and the follow-up update all
' address the row by CdBandeiraCartao together with CdPessoaUsuaria. The data setters raise a
' change flag, and _consultar clears it after loading a row. _salvar routes either to _incluir,
' which takes a new identifier from the DAL when the code is 0, or to _alterar, which validates,
' reloads a clone and writes only when a compared field differs. Validation collects every failed
' rule and throws them together, and it is skipped entirely while IcSincronizando is True.
#Region "Imports"

Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

#End Region

Public Class BandeiraCartaoBO


#Region "Propriedades"

    Private _conexao As DbConnection

    Private _cdAdministradoraCartao As Integer

    ''' <summary>
    ''' Like every data setter in this class, this raises the change flag only on a real change, so
    ''' writing back an identical value keeps FoiAtualizado as it was.
    ''' </summary>
    Public Property CdAdministradoraCartao() As Integer
        Get
            Return _cdAdministradoraCartao
        End Get
        Set(ByVal value As Integer)
            If _cdAdministradoraCartao <> value Then
                _cdAdministradoraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdBandeiraCartao As Integer

    Public Property CdBandeiraCartao() As Integer
        Get
            Return _cdBandeiraCartao
        End Get
        Set(ByVal value As Integer)
            If _cdBandeiraCartao <> value Then
                _cdBandeiraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdConPag As Integer

    Public Property CdConPag() As Integer
        Get
            Return _cdConPag
        End Get
        Set(ByVal value As Integer)
            If _cdConPag <> value Then
                _cdConPag = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdContaGerencialAFaturar As Integer

    Public Property CdContaGerencialAFaturar() As Integer
        Get
            Return _cdContaGerencialAFaturar
        End Get
        Set(ByVal value As Integer)
            If _cdContaGerencialAFaturar <> value Then
                _cdContaGerencialAFaturar = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdPessoaUsuaria As Integer

    ''' <summary>
    ''' This is the second half of the key that _salvar, _excluir, _validar and _alterar pass to the
    ''' DAL next to CdBandeiraCartao, and validation requires it to be nonzero.
    ''' </summary>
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

    Private _icSincronizado As Boolean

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

    Private _nmBandeiraCartao As String

    Public Property NmBandeiraCartao() As String
        Get
            Return _nmBandeiraCartao
        End Get
        Set(ByVal value As String)
            If _nmBandeiraCartao <> value Then
                _nmBandeiraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noTipoBandeiraCartao As Integer

    Public Property NoTipoBandeiraCartao() As Integer
        Get
            Return _noTipoBandeiraCartao
        End Get
        Set(ByVal value As Integer)
            If _noTipoBandeiraCartao <> value Then
                _noTipoBandeiraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtParcelas As Integer

    Public Property QtParcelas() As Integer
        Get
            Return _qtParcelas
        End Get
        Set(ByVal value As Integer)
            If _qtParcelas <> value Then
                _qtParcelas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtPrazoRecebimento As Integer

    ''' <summary>
    ''' This is compared when deciding whether to update, but validation does not require it, so 0
    ''' is accepted.
    ''' </summary>
    Public Property QtPrazoRecebimento() As Integer
        Get
            Return _qtPrazoRecebimento
        End Get
        Set(ByVal value As Integer)
            If _qtPrazoRecebimento <> value Then
                _qtPrazoRecebimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _txAdministracao As Decimal

    ''' <summary>
    ''' Held as Decimal, so equality checks compare numeric value: 2.5 and 2.50 count as the same.
    ''' Validation rejects values above 999.
    ''' </summary>
    Public Property TxAdministracao() As Decimal
        Get
            Return _txAdministracao
        End Get
        Set(ByVal value As Decimal)
            If _txAdministracao <> value Then
                _txAdministracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _dsTipoBandeiraCartao As String

    ''' <summary>
    ''' This field, NmPessoa and NmFantasia are loaded by _consultar but are neither cloned nor
    ''' compared. Changing only these never makes _alterar write.
    ''' </summary>
    Public Property DsTipoBandeiraCartao() As String
        Get
            Return _dsTipoBandeiraCartao
        End Get
        Set(ByVal value As String)
            If _dsTipoBandeiraCartao <> value Then
                _dsTipoBandeiraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _nmPessoa As String

    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal value As String)
            If _nmPessoa <> value Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _nmFantasia As String

    Public Property NmFantasia() As String
        Get
            Return _nmFantasia
        End Get
        Set(ByVal value As String)
            If _nmFantasia <> value Then
                _nmFantasia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noTipoBandeiraNfe As Integer

    Public Property NoTipoBandeiraNfe() As Integer
        Get
            Return _noTipoBandeiraNfe
        End Get
        Set(ByVal value As Integer)
            If _noTipoBandeiraNfe <> value Then
                _noTipoBandeiraNfe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noBandeiraNaConciliadoraCartao As Integer

    Public Property NoBandeiraNaConciliadoraCartao() As Integer
        Get
            Return _noBandeiraNaConciliadoraCartao
        End Get
        Set(ByVal value As Integer)
            If _noBandeiraNaConciliadoraCartao <> value Then
                _noBandeiraNaConciliadoraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noCheckSum As Integer

    ''' <summary>
    ''' No change flag here: the value comes from _consultar and _validar checks it against the
    ''' stored checksum. It is not part of the compared data.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Private _noEdicaoObjeto As Enumerador.TipoEdicao

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Private _icSincronizando As Boolean

    ''' <summary>
    ''' When True, _validar returns before any check, so required fields, the rate limit and the
    ''' checksum all go unchecked.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property


#Region "Conta Conexao"

    Private _BDados As BancoDeDados

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region 'Conta Conexao

#End Region 'Propriedades

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region 'Construtores


#Region "Métodos Públicos"

    ''' <summary>
    ''' Assigns the fields directly rather than through the setters, so the change flag keeps
    ''' whatever value it had before clearing.
    ''' </summary>
    Public Sub Limpar()
        _cdAdministradoraCartao = 0
        _cdBandeiraCartao = 0
        _cdConPag = 0
        _cdContaGerencialAFaturar = 0
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _nmBandeiraCartao = String.Empty
        _noTipoBandeiraCartao = 0
        _qtParcelas = 0
        _qtPrazoRecebimento = 0
        ' Nothing assigned to a Decimal gives 0D.
        _txAdministracao = Nothing
        _dsTipoBandeiraCartao = String.Empty
        _nmPessoa = String.Empty
        _nmFantasia = String.Empty
        _noTipoBandeiraNfe = 0
        _noBandeiraNaConciliadoraCartao = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Raised by the data setters and cleared only at the end of _consultar; FoiAtualizado exposes
    ''' it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region 'Métodos Públicos

#Region "Métodos Friend"

#Region "CRUD"

    Private _idConexaoCarregada As Integer

    Friend Sub _consultar()
        ' Needs a nonzero CdBandeiraCartao, otherwise this throws before any database access.
        If Me.CdBandeiraCartao = 0 Then Throw New Exception("Erro na consulta da BandeiraCartao, não foi informado o código para pesquisa")

        Dim dal As IBandeiraCartaoDAL = FabricaDeDados.FabricarBandeiraCartaoDAL()
        Dim rd As DbDataReader = Nothing
        Try
            ' Only the code is given as a filter, with 0 or an empty string for the DAL's other
            ' arguments, and only the first row returned is read.
            rd = dal._consultar(Me.BDados, Me.CdBandeiraCartao, 0, "", 0, 0)

            If rd.Read() Then
                'objeto BandeiraCartao
                If rd.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    ' CdPessoaUsuaria is taken from the row, so after loading it reflects the
                    ' stored record rather than the value set beforehand.
                    Me.CdPessoaUsuaria = CType(rd.Item("Cd_PessoaUsuaria"), Integer)
                Else
                    ' Nothing for an Integer property yields 0, so NULL integer columns read as 0
                    ' here and below, NULL flags as False, and NULL text as an empty string.
                    Me.CdPessoaUsuaria = Nothing
                End If
                If rd.Item("Cd_AdministradoraCartao") IsNot DBNull.Value Then
                    Me.CdAdministradoraCartao = CType(rd.Item("Cd_AdministradoraCartao"), Integer)
                Else
                    Me.CdAdministradoraCartao = Nothing
                End If
                If rd.Item("Cd_BandeiraCartao") IsNot DBNull.Value Then
                    Me.CdBandeiraCartao = CType(rd.Item("Cd_BandeiraCartao"), Integer)
                Else
                    Me.CdBandeiraCartao = Nothing
                End If
                If rd.Item("Cd_ConPag") IsNot DBNull.Value Then
                    Me.CdConPag = CType(rd.Item("Cd_ConPag"), Integer)
                Else
                    Me.CdConPag = Nothing
                End If
                If rd.Item("Cd_ContaGerencialAFaturar") IsNot DBNull.Value Then
                    Me.CdContaGerencialAFaturar = CType(rd.Item("Cd_ContaGerencialAFaturar"), Integer)
                Else
                    Me.CdContaGerencialAFaturar = Nothing
                End If
                If rd.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CType(rd.Item("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = Nothing
                End If
                If rd.Item("Nm_BandeiraCartao") IsNot DBNull.Value Then
                    Me.NmBandeiraCartao = CType(rd.Item("Nm_BandeiraCartao"), String)
                Else
                    Me.NmBandeiraCartao = String.Empty
                End If
                If rd.Item("No_TipoBandeiraCartao") IsNot DBNull.Value Then
                    Me.NoTipoBandeiraCartao = CType(rd.Item("No_TipoBandeiraCartao"), Integer)
                Else
                    Me.NoTipoBandeiraCartao = Nothing
                End If
                If rd.Item("Qt_Parcelas") IsNot DBNull.Value Then
                    Me.QtParcelas = CType(rd.Item("Qt_Parcelas"), Integer)
                Else
                    Me.QtParcelas = Nothing
                End If
                If rd.Item("Qt_PrazoRecebimento") IsNot DBNull.Value Then
                    Me.QtPrazoRecebimento = CType(rd.Item("Qt_PrazoRecebimento"), Integer)
                Else
                    Me.QtPrazoRecebimento = Nothing
                End If
                If rd.Item("Tx_Administracao") IsNot DBNull.Value Then
                    Me.TxAdministracao = CType(rd.Item("Tx_Administracao"), Decimal)
                Else
                    ' A NULL rate becomes 0D.
                    Me.TxAdministracao = Nothing
                End If
                If rd.Item("Ds_TipoBandeiraCartao") IsNot DBNull.Value Then
                    Me.DsTipoBandeiraCartao = CType(rd.Item("Ds_TipoBandeiraCartao"), String)
                Else
                    Me.DsTipoBandeiraCartao = String.Empty
                End If
                If rd.Item("Nm_Pessoa") IsNot DBNull.Value Then
                    Me.NmPessoa = CType(rd.Item("Nm_Pessoa"), String)
                Else
                    Me.NmPessoa = String.Empty
                End If
                If rd.Item("Nm_Fantasia") IsNot DBNull.Value Then
                    Me.NmFantasia = CType(rd.Item("Nm_Fantasia"), String)
                Else
                    Me.NmFantasia = String.Empty
                End If
                If rd.Item("No_TipoBandeiraNfe") IsNot DBNull.Value Then
                    Me.NoTipoBandeiraNfe = CType(rd.Item("No_TipoBandeiraNfe"), Integer)
                Else
                    Me.NoTipoBandeiraNfe = Nothing
                End If
                If rd.Item("No_BandeiraNaConciliadoraCartao") IsNot DBNull.Value Then
                    Me.NoBandeiraNaConciliadoraCartao = CType(rd.Item("No_BandeiraNaConciliadoraCartao"), Integer)
                Else
                    Me.NoBandeiraNaConciliadoraCartao = Nothing
                End If
                If rd.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CType(rd.Item("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            'reseta as alterações
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If rd IsNot Nothing Then
                ' Closed in Finally so the reader is released on success and on failure.
                rd.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
                Me._alterar()
            Else
                ' With no explicit edit mode, existence of the key pair decides. NoEdicaoObjeto is
                ' left as it is, so the checksum check in _validar does not run on this path.
                Dim dal As IBandeiraCartaoDAL = FabricaDeDados.FabricarBandeiraCartaoDAL()

                If dal._existe(Me.BDados, Me.CdBandeiraCartao, Me.CdPessoaUsuaria) Then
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
            Dim dal As IBandeiraCartaoDAL = FabricaDeDados.FabricarBandeiraCartaoDAL()

            ' Example: a new record with code 0 receives the identifier from the DAL before
            ' validation, so the nonzero-code rule passes. The assignment goes through the setter
            ' and raises the change flag.
            If Me.CdBandeiraCartao = 0 Then
                Me.CdBandeiraCartao = Me._consultarIdentificadorBandeiraCartao(dal)
            End If
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        ' Returns the code either as supplied or as just generated.
        Return CdBandeiraCartao
    End Function

    Friend Function _alterar()
        Try
            ' Validation comes before the comparison, so an outdated checksum throws before the
            ' database is read again.
            Me._validar()
            Dim dal As IBandeiraCartaoDAL = FabricaDeDados.FabricarBandeiraCartaoDAL()

            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
                ' A second DAL call with the same key pair follows the main update, and it runs
                ' only when a compared field differed.
                dal._alterarLancamentoBandeiraCartao(Me.BDados, Me.CdBandeiraCartao, Me.CdPessoaUsuaria)
                ' The code is returned only when a write took place.
                Return Me.CdBandeiraCartao
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IBandeiraCartaoDAL = FabricaDeDados.FabricarBandeiraCartaoDAL()

            ' Deletes by the key pair without any validation or checksum check.
            dal._excluir(Me.BDados, Me.CdBandeiraCartao, Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region 'CRUD

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key pair and the compared fields, and then _consultar replaces
        ' them with the stored row. If no row matches, the copied values remain, so the comparison
        ' finds no difference and nothing is written.
        Dim BandeiraCartaoBOtmp As BandeiraCartaoBO = Me._clonarObjeto()

        BandeiraCartaoBOtmp._consultar()

        Return Not Me._objetoEIgual(BandeiraCartaoBOtmp)
    End Function

    Friend Function _clonarObjeto() As BandeiraCartaoBO
        ' The clone shares the same BDados and copies the thirteen fields that _objetoEIgual
        ' compares; the descriptive texts and NoCheckSum are not copied.
        Dim BandeiraCartaoBOtmp As New BandeiraCartaoBO(BDados)

        With BandeiraCartaoBOtmp
            .CdAdministradoraCartao = Me.CdAdministradoraCartao
            .CdBandeiraCartao = Me.CdBandeiraCartao
            .CdConPag = Me.CdConPag
            .CdContaGerencialAFaturar = Me.CdContaGerencialAFaturar
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NmBandeiraCartao = Me.NmBandeiraCartao
            .NoTipoBandeiraCartao = Me.NoTipoBandeiraCartao
            .QtParcelas = Me.QtParcelas
            .QtPrazoRecebimento = Me.QtPrazoRecebimento
            .TxAdministracao = Me.TxAdministracao
            .NoTipoBandeiraNfe = Me.NoTipoBandeiraNfe
            .NoBandeiraNaConciliadoraCartao = Me.NoBandeiraNaConciliadoraCartao
        End With

        Return BandeiraCartaoBOtmp
    End Function

    ''' <summary>
    ''' Compares the same thirteen fields the clone receives, and any single difference returns
    ''' False. The VB string &lt;&gt; counts Nothing and an empty string as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal BandeiraCartaoBO As BandeiraCartaoBO) As Boolean
        With BandeiraCartaoBO
            If .CdAdministradoraCartao <> Me.CdAdministradoraCartao Then
                Return False
            End If
            If .CdBandeiraCartao <> Me.CdBandeiraCartao Then
                Return False
            End If
            If .CdConPag <> Me.CdConPag Then
                Return False
            End If
            If .CdContaGerencialAFaturar <> Me.CdContaGerencialAFaturar Then
                Return False
            End If
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            End If
            If .IcSincronizado <> Me.IcSincronizado Then
                Return False
            End If
            If .NmBandeiraCartao <> Me.NmBandeiraCartao Then
                Return False
            End If
            If .NoTipoBandeiraCartao <> Me.NoTipoBandeiraCartao Then
                Return False
            End If
            If .QtParcelas <> Me.QtParcelas Then
                Return False
            End If
            If .QtPrazoRecebimento <> Me.QtPrazoRecebimento Then
                Return False
            End If
            ' Decimal comparison is by numeric value, so a trailing-zero difference does not count
            ' as a change.
            If .TxAdministracao <> Me.TxAdministracao Then
                Return False
            End If
            If .NoTipoBandeiraNfe <> Me.NoTipoBandeiraNfe Then
                Return False
            End If
            If .NoBandeiraNaConciliadoraCartao <> Me.NoBandeiraNaConciliadoraCartao Then
                Return False
            End If
        End With

        Return True
    End Function

#End Region

#Region "Métodos Privados"

    Private Function _consultarIdentificadorBandeiraCartao(ByRef dal As IBandeiraCartaoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function


    Private Sub _validar()
        Dim dal As IBandeiraCartaoDAL = FabricaDeDados.FabricarBandeiraCartaoDAL()
        Dim excecoes As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim icExisteExcecao As Boolean = False

        If IcSincronizando Then
            Return
        End If

        ' The checksum is checked only when the edit mode is explicitly Alterar.
        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
            ' validação da alteração de csum
            Dim noCheckSumAux As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdBandeiraCartao, Me.CdPessoaUsuaria)
            If noCheckSumAux <> Me.NoCheckSum Then
                excecoes.Add(New ExceptionValidacaoVO("CdBandeiraCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icExisteExcecao = True
            End If
        End If

        ' Each required field that is still 0 or empty adds its own error, so a caller sees every
        ' missing field in one exception instead of the first one only.
        If Me.CdPessoaUsuaria = 0 Then
            excecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            icExisteExcecao = True
        End If
        If Me.CdBandeiraCartao = 0 Then
            excecoes.Add(New ExceptionValidacaoVO("CdBandeiraCartao", "Obrigatório"))
            icExisteExcecao = True
        End If
        ' This also catches Nothing, since VB string equality treats it as empty.
        If Me.NmBandeiraCartao = String.Empty Then
            excecoes.Add(New ExceptionValidacaoVO("NmBandeiraCartao", "Obrigatório"))
            icExisteExcecao = True
        End If
        If Me.NoTipoBandeiraCartao = 0 Then
            excecoes.Add(New ExceptionValidacaoVO("NoTipoBandeiraCartao", "Obrigatório"))
            icExisteExcecao = True
        End If
        If Me.CdAdministradoraCartao = 0 Then
            excecoes.Add(New ExceptionValidacaoVO("CdAdministradoraCartao", "Obrigatório"))
            icExisteExcecao = True
        End If
        If Me.CdConPag = 0 Then
            excecoes.Add(New ExceptionValidacaoVO("CdConPag", "Obrigatório"))
            icExisteExcecao = True
        End If
        ' Example: 999 passes and 999.01 fails. There is no lower bound, so negative rates are not
        ' rejected here.
        If Me.TxAdministracao > 999 Then
            excecoes.Add(New ExceptionValidacaoVO("TxAdministracao", "Valor da taxa incorreta"))
            icExisteExcecao = True
        End If
        ' CdContaGerencialAFaturar and QtPrazoRecebimento have no rule, so 0 is allowed for them,
        ' but QtParcelas must be nonzero.
        If Me.QtParcelas = 0 Then
            excecoes.Add(New ExceptionValidacaoVO("QtParcelas", "Obrigatório"))
            icExisteExcecao = True
        End If

        ' A single ErroValidacaoException carries the full list of failed rules, with the code in
        ' its message.
        If icExisteExcecao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Bandeira Cartão {0}", Me.CdBandeiraCartao.ToString()), Nothing, excecoes)
        End If
    End Sub

#End Region 'Métodos Privados

End Class
