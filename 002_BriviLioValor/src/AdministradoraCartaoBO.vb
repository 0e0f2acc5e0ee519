' Holds one card administrator record in memory, together with its person and address data, and
' moves it to and from the database through the DAL interface that FabricaDeDados produces. Every
' DAL call receives the BancoDeDados object given to the constructor or to DefinirBDados. Most
' property setters raise a shared change flag only when the value really differs, and _consultar
' loads a row and then clears that flag. _salvar chooses _incluir or _alterar from NoEdicaoObjeto,
' and both run _validar before any write; _validar gathers every failure into one
' ErroValidacaoException and is skipped while IcSincronizando is true. _alterar reloads the stored
' row through a partial clone to decide whether anything needs writing.
Imports BriviLio.Valor.Comum.Enumerador

Imports System.Data.Common
Imports System.Transactions

Public Class AdministradoraCartaoBO

    ''' <summary>
    ''' Record key. _consultar requires it to be non-zero, _validar rejects zero, and _excluir and
    ''' _registroFoiAlterado locate the stored row by it.
    ''' </summary>
    Private _cdAdministradoraCartao As Integer
    Private _cdPessoa As String
    Private _cdAgencia As Integer
    Private _cdBanco As Integer
    Private _cdConta As Integer
    Private _icSincronizado As Boolean
    Private _nmObservacao As String
    Private _nmAdministradoraCartao As String
    Private _nmFantasia As String
    Private _cdCgcCpf As String
    Private _cdEp As String
    Private _cdIEstRg As String
    Private _cdTelefone As String
    Private _noTipoPessoa As String
    Private _dtFundNasc As String
    Private _noImovel As String
    Private _cdBairro As String
    Private _nmLogradouro As String
    Private _nmFiliacao As String
    Private _cdUF As String
    Private _cdCidade As String
    Private _dtInclusao As String
    Private _cdIMunicipal As String
    Private _dsComplemento As String
    Private _noChecksumPAF As String
    Private _dsAbreviadoTipoLogradouro As String
    Private _nmTipoLogradouro As String
    Private _cdTipoLogradouro As String
    Private _nmCidade As String
    Private _nmUF As String
    Private _dsSiglaUF As String
    Private _cdAdministradoraCartaoEDI As Integer
    Private _noAdquirenteNaConciliadoraCartao As Integer
    ''' <summary>
    ''' Value loaded by _consultar. In Alterar mode _validar compares it with the value the DAL
    ''' currently reports for the same key.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode read by _salvar and _validar. It is never set inside this class, so callers set it
    ''' before saving.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When true, _validar returns at once and _incluir skips the person record block.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados


    ''' <summary>
    ''' Change flag shared by the flagging setters, cleared at the end of _consultar and exposed
    ''' through FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer
#Region " Construtores "

    'Construtor
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' The given BancoDeDados is stored and reused by every DAL call until DefinirBDados
        ' replaces it.
        Me._BDados = BDados
    End Sub

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' Each flagging setter compares before assigning, so writing the value already held leaves
    ''' _icFoiAtualizado untouched. For example, setting CdBanco to 341 when it already holds 341
    ''' does not mark the object as changed.
    ''' </summary>
    Public Property CdAdministradoraCartao() As Integer
        Get
            Return Me._cdAdministradoraCartao
        End Get
        Set(ByVal Value As Integer)
            If (Me._cdAdministradoraCartao <> Value) Then
                Me._cdAdministradoraCartao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' VB string comparison treats Nothing and an empty string as equal, so replacing Nothing with
    ''' String.Empty does not raise the change flag.
    ''' </summary>
    Public Property CdPessoa() As String
        Get
            Return Me._cdPessoa
        End Get
        Set(ByVal Value As String)
            If (Me._cdPessoa <> Value) Then
                Me._cdPessoa = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdAgencia() As Integer
        Get
            Return Me._cdAgencia
        End Get
        Set(ByVal Value As Integer)
            If (Me._cdAgencia <> Value) Then
                Me._cdAgencia = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdBanco() As Integer
        Get
            Return Me._cdBanco
        End Get
        Set(ByVal Value As Integer)
            If (Me._cdBanco <> Value) Then
                Me._cdBanco = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdConta() As Integer
        Get
            Return Me._cdConta
        End Get
        Set(ByVal Value As Integer)
            If (Me._cdConta <> Value) Then
                Me._cdConta = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If (Me._icSincronizado <> Value) Then
                Me._icSincronizado = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmObservacao() As String
        Get
            Return Me._nmObservacao
        End Get
        Set(ByVal Value As String)
            If (Me._nmObservacao <> Value) Then
                Me._nmObservacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmAdministradoraCartao() As String
        Get
            Return Me._nmAdministradoraCartao
        End Get
        Set(ByVal Value As String)
            If (Me._nmAdministradoraCartao <> Value) Then
                Me._nmAdministradoraCartao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmFantasia() As String
        Get
            Return Me._nmFantasia
        End Get
        Set(ByVal Value As String)
            If (Me._nmFantasia <> Value) Then
                Me._nmFantasia = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCgcCpf() As String
        Get
            Return Me._cdCgcCpf
        End Get
        Set(ByVal Value As String)
            If (Me._cdCgcCpf <> Value) Then
                Me._cdCgcCpf = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdEp() As String
        Get
            Return Me._cdEp
        End Get
        Set(ByVal Value As String)
            If (Me._cdEp <> Value) Then
                Me._cdEp = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdIEstRg() As String
        Get
            Return Me._cdIEstRg
        End Get
        Set(ByVal Value As String)
            If (Me._cdIEstRg <> Value) Then
                Me._cdIEstRg = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTelefone() As String
        Get
            Return Me._cdTelefone
        End Get
        Set(ByVal Value As String)
            If (Me._cdTelefone <> Value) Then
                Me._cdTelefone = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTipoPessoa() As String
        Get
            Return Me._noTipoPessoa
        End Get
        Set(ByVal Value As String)
            If (Me._noTipoPessoa <> Value) Then
                Me._noTipoPessoa = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtFundNasc() As String
        Get
            Return Me._dtFundNasc
        End Get
        Set(ByVal Value As String)
            If (Me._dtFundNasc <> Value) Then
                Me._dtFundNasc = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoImovel() As String
        Get
            Return Me._noImovel
        End Get
        Set(ByVal Value As String)
            If (Me._noImovel <> Value) Then
                Me._noImovel = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdBairro() As String
        Get
            Return Me._cdBairro
        End Get
        Set(ByVal Value As String)
            If (Me._cdBairro <> Value) Then
                Me._cdBairro = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmLogradouro() As String
        Get
            Return Me._nmLogradouro
        End Get
        Set(ByVal Value As String)
            If (Me._nmLogradouro <> Value) Then
                Me._nmLogradouro = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmFiliacao() As String
        Get
            Return Me._nmFiliacao
        End Get
        Set(ByVal Value As String)
            If (Me._nmFiliacao <> Value) Then
                Me._nmFiliacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdUF() As String
        Get
            Return Me._cdUF
        End Get
        Set(ByVal Value As String)
            If (Me._cdUF <> Value) Then
                Me._cdUF = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCidade() As String
        Get
            Return Me._cdCidade
        End Get
        Set(ByVal Value As String)
            If (Me._cdCidade <> Value) Then
                Me._cdCidade = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtInclusao() As String
        Get
            Return Me._dtInclusao
        End Get
        Set(ByVal Value As String)
            If (Me._dtInclusao <> Value) Then
                Me._dtInclusao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdIMunicipal() As String
        Get
            Return Me._cdIMunicipal
        End Get
        Set(ByVal Value As String)
            If (Me._cdIMunicipal <> Value) Then
                Me._cdIMunicipal = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsComplemento() As String
        Get
            Return Me._dsComplemento
        End Get
        Set(ByVal Value As String)
            If (Me._dsComplemento <> Value) Then
                Me._dsComplemento = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoChecksumPAF() As String
        Get
            Return Me._noChecksumPAF
        End Get
        Set(ByVal Value As String)
            If (Me._noChecksumPAF <> Value) Then
                Me._noChecksumPAF = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsAbreviadoTipoLogradouro() As String
        Get
            Return Me._dsAbreviadoTipoLogradouro
        End Get
        Set(ByVal Value As String)
            If (Me._dsAbreviadoTipoLogradouro <> Value) Then
                Me._dsAbreviadoTipoLogradouro = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmTipoLogradouro() As String
        Get
            Return Me._nmTipoLogradouro
        End Get
        Set(ByVal Value As String)
            If (Me._nmTipoLogradouro <> Value) Then
                Me._nmTipoLogradouro = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTipoLogradouro() As String
        Get
            Return Me._cdTipoLogradouro
        End Get
        Set(ByVal Value As String)
            If (Me._cdTipoLogradouro <> Value) Then
                Me._cdTipoLogradouro = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmCidade() As String
        Get
            Return Me._nmCidade
        End Get
        Set(ByVal Value As String)
            If (Me._nmCidade <> Value) Then
                Me._nmCidade = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmUF() As String
        Get
            Return Me._nmUF
        End Get
        Set(ByVal Value As String)
            If (Me._nmUF <> Value) Then
                Me._nmUF = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsSiglaUF() As String
        Get
            Return Me._dsSiglaUF
        End Get
        Set(ByVal Value As String)
            If (Me._dsSiglaUF <> Value) Then
                Me._dsSiglaUF = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdAdministradoraCartaoEDI() As Integer
        Get
            Return Me._cdAdministradoraCartaoEDI
        End Get
        Set(ByVal Value As Integer)
            If (Me._cdAdministradoraCartaoEDI <> Value) Then
                Me._cdAdministradoraCartaoEDI = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoAdquirenteNaConciliadoraCartao() As Integer
        Get
            Return Me._noAdquirenteNaConciliadoraCartao
        End Get
        Set(ByVal Value As Integer)
            If (Me._noAdquirenteNaConciliadoraCartao <> Value) Then
                Me._noAdquirenteNaConciliadoraCartao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the data properties, this setter never raises the change flag, because the value is
    ''' concurrency data rather than record content.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal Value As Integer)
            Me._noCheckSum = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning the edit mode does not mark the object as changed.
    ''' </summary>
    Public Property NoEdicaoObjeto As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning this does not mark the object as changed.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here. DefinirBDados is the only way to swap the database object after
    ''' construction.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
#End Region

#Region " Métodos      "

    ''' <summary>
    ''' Resets the record fields in place. The edit mode, the sync flag, the database object and the
    ''' change flag keep their current values.
    ''' </summary>
    Public Sub Limpar()
        ' Nothing assigned to an Integer gives 0, and assigned to a Boolean (as for
        ' _icSincronizado) gives False.
        Me._cdAdministradoraCartao = Nothing
        ' Unlike the other string fields, the person code is reset to Nothing rather than
        ' String.Empty. _incluir converts this field with CInt.
        Me._cdPessoa = Nothing
        Me._nmFiliacao = String.Empty
        Me._cdAgencia = Nothing
        Me._cdBanco = Nothing
        Me._cdConta = 0
        Me._icSincronizado = Nothing
        Me._nmObservacao = String.Empty
        Me._nmAdministradoraCartao = String.Empty
        Me._nmFantasia = String.Empty
        Me._cdCgcCpf = String.Empty
        Me._cdEp = String.Empty
        Me._cdIEstRg = String.Empty
        Me._cdTelefone = String.Empty
        Me._noTipoPessoa = String.Empty
        Me._dtFundNasc = String.Empty
        Me._noImovel = String.Empty
        Me._cdBairro = String.Empty
        Me._nmLogradouro = String.Empty
        Me._cdUF = String.Empty
        Me._cdCidade = String.Empty
        Me._dtInclusao = String.Empty
        Me._cdIMunicipal = String.Empty
        Me._dsComplemento = String.Empty
        Me._noChecksumPAF = String.Empty
        Me._dsAbreviadoTipoLogradouro = String.Empty
        Me._nmTipoLogradouro = String.Empty
        Me._cdTipoLogradouro = String.Empty
        Me._nmCidade = String.Empty
        Me._nmUF = String.Empty
        Me._dsSiglaUF = String.Empty
        Me._cdAdministradoraCartaoEDI = Nothing
        Me._noAdquirenteNaConciliadoraCartao = Nothing
        Me._noCheckSum = Nothing
    End Sub
    ''' <summary>
    ''' True once any flagging setter has changed a value since construction or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later DAL calls made by this object use the new database object. Clones made afterwards by
    ''' _clonarObjeto also receive it.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region " Implementação da Integração com Banco "

    'Métodos de sincronização que são executado automaticamente
    Friend Sub _consultar()

        ' The lookup is by key only, so a zero key is rejected before any DAL object is created.
        If (Me.CdAdministradoraCartao = 0) Then
            Throw New Exception("Erro na consulta da AdministradoraCartao, não foi informado o código para pesquisa")
        End If

        Dim AdministradoraCartaoDAL As IAdministradoraCartaoDAL = FabricaDeDados.FabricarAdministradoraCartaoDAL()
        Dim DRAdministradoraCartao As DbDataReader = Nothing
        Try
            ' The three trailing empty strings are passed through unchanged. The search is driven
            ' by the key alone.
            DRAdministradoraCartao = AdministradoraCartaoDAL._consultar(Me.BDados, Me.CdAdministradoraCartao, "", "", "")
            ' Only the first row is read. If there is none, every field keeps its current value,
            ' but the change flag is still cleared below.
            If DRAdministradoraCartao.Read Then

                ' Each column goes through the property setter, mapping DBNull to 0, False or
                ' String.Empty, so a loaded row leaves no Nothing strings behind.
                If Not DRAdministradoraCartao.Item("Cd_AdministradoraCartao") Is DBNull.Value Then Me.CdAdministradoraCartao = DRAdministradoraCartao.Item("Cd_AdministradoraCartao") Else Me.CdAdministradoraCartao = 0
                If Not DRAdministradoraCartao.Item("Cd_Pessoa") Is DBNull.Value Then Me.CdPessoa = DRAdministradoraCartao.Item("Cd_Pessoa") Else Me.CdPessoa = String.Empty
                If Not DRAdministradoraCartao.Item("Cd_Agencia") Is DBNull.Value Then Me.CdAgencia = DRAdministradoraCartao.Item("Cd_Agencia") Else Me.CdAgencia = 0
                If Not DRAdministradoraCartao.Item("Cd_Banco") Is DBNull.Value Then Me.CdBanco = DRAdministradoraCartao.Item("Cd_Banco") Else Me.CdBanco = 0
                If Not DRAdministradoraCartao.Item("Cd_Conta") Is DBNull.Value Then Me.CdConta = DRAdministradoraCartao.Item("Cd_Conta") Else Me.CdConta = 0
                If Not DRAdministradoraCartao.Item("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = DRAdministradoraCartao.Item("Ic_Sincronizado") Else Me.IcSincronizado = False
                If Not DRAdministradoraCartao.Item("Nm_Observacao") Is DBNull.Value Then Me.NmObservacao = DRAdministradoraCartao.Item("Nm_Observacao") Else Me.NmObservacao = String.Empty
                If Not DRAdministradoraCartao.Item("Nm_AdministradoraCartao") Is DBNull.Value Then Me.NmAdministradoraCartao = DRAdministradoraCartao.Item("Nm_AdministradoraCartao") Else Me.NmAdministradoraCartao = String.Empty
                If Not DRAdministradoraCartao.Item("Nm_Fantasia") Is DBNull.Value Then Me.NmFantasia = DRAdministradoraCartao.Item("Nm_Fantasia") Else Me.NmFantasia = String.Empty
                If Not DRAdministradoraCartao.Item("Nm_Filiacao") Is DBNull.Value Then Me.NmFiliacao = DRAdministradoraCartao.Item("Nm_Filiacao") Else Me.NmFiliacao = String.Empty
                If Not DRAdministradoraCartao.Item("Cd_CgcCpf") Is DBNull.Value Then Me.CdCgcCpf = DRAdministradoraCartao.Item("Cd_CgcCpf") Else Me.CdCgcCpf = String.Empty
                If Not DRAdministradoraCartao.Item("Cd_Ep") Is DBNull.Value Then Me.CdEp = DRAdministradoraCartao.Item("Cd_Ep") Else Me.CdEp = String.Empty
                If Not DRAdministradoraCartao.Item("Cd_IEstRg") Is DBNull.Value Then Me.CdIEstRg = DRAdministradoraCartao.Item("Cd_IEstRg") Else Me.CdIEstRg = String.Empty
                If Not DRAdministradoraCartao.Item("Cd_Telefone") Is DBNull.Value Then Me.CdTelefone = DRAdministradoraCartao.Item("Cd_Telefone") Else Me.CdTelefone = String.Empty
                If Not DRAdministradoraCartao.Item("No_TipoPessoa") Is DBNull.Value Then Me.NoTipoPessoa = DRAdministradoraCartao.Item("No_TipoPessoa") Else Me.NoTipoPessoa = String.Empty
                If Not DRAdministradoraCartao.Item("Dt_FundNasc") Is DBNull.Value Then Me.DtFundNasc = DRAdministradoraCartao.Item("Dt_FundNasc") Else Me.DtFundNasc = String.Empty
                If Not DRAdministradoraCartao.Item("No_Imovel") Is DBNull.Value Then Me.NoImovel = DRAdministradoraCartao.Item("No_Imovel") Else Me.NoImovel = String.Empty
                If Not DRAdministradoraCartao.Item("Cd_Bairro") Is DBNull.Value Then Me.CdBairro = DRAdministradoraCartao.Item("Cd_Bairro") Else Me.CdBairro = String.Empty
                If Not DRAdministradoraCartao.Item("Nm_Logradouro") Is DBNull.Value Then Me.NmLogradouro = DRAdministradoraCartao.Item("Nm_Logradouro") Else Me.NmLogradouro = String.Empty
                If Not DRAdministradoraCartao.Item("Cd_UF") Is DBNull.Value Then Me.CdUF = DRAdministradoraCartao.Item("Cd_UF") Else Me.CdUF = String.Empty
                If Not DRAdministradoraCartao.Item("Cd_Cidade") Is DBNull.Value Then Me.CdCidade = DRAdministradoraCartao.Item("Cd_Cidade") Else Me.CdCidade = String.Empty
                If Not DRAdministradoraCartao.Item("Dt_Inclusao") Is DBNull.Value Then Me.DtInclusao = DRAdministradoraCartao.Item("Dt_Inclusao") Else Me.DtInclusao = String.Empty
                If Not DRAdministradoraCartao.Item("Cd_IMunicipal") Is DBNull.Value Then Me.CdIMunicipal = DRAdministradoraCartao.Item("Cd_IMunicipal") Else Me.CdIMunicipal = String.Empty
                If Not DRAdministradoraCartao.Item("Ds_Complemento") Is DBNull.Value Then Me.DsComplemento = DRAdministradoraCartao.Item("Ds_Complemento") Else Me.DsComplemento = String.Empty
                If Not DRAdministradoraCartao.Item("No_ChecksumPAF") Is DBNull.Value Then Me.NoChecksumPAF = DRAdministradoraCartao.Item("No_ChecksumPAF") Else Me.NoChecksumPAF = String.Empty
                If Not DRAdministradoraCartao.Item("Ds_AbreviadoTipoLogradouro") Is DBNull.Value Then Me.DsAbreviadoTipoLogradouro = DRAdministradoraCartao.Item("Ds_AbreviadoTipoLogradouro") Else Me.DsAbreviadoTipoLogradouro = String.Empty
                If Not DRAdministradoraCartao.Item("Nm_TipoLogradouro") Is DBNull.Value Then Me.NmTipoLogradouro = DRAdministradoraCartao.Item("Nm_TipoLogradouro") Else Me.NmTipoLogradouro = String.Empty
                If Not DRAdministradoraCartao.Item("Cd_TipoLogradouro") Is DBNull.Value Then Me.CdTipoLogradouro = DRAdministradoraCartao.Item("Cd_TipoLogradouro") Else Me.CdTipoLogradouro = String.Empty
                If Not DRAdministradoraCartao.Item("Nm_Cidade") Is DBNull.Value Then Me.NmCidade = DRAdministradoraCartao.Item("Nm_Cidade") Else Me.NmCidade = String.Empty
                If Not DRAdministradoraCartao.Item("Nm_UF") Is DBNull.Value Then Me.NmUF = DRAdministradoraCartao.Item("Nm_UF") Else Me.NmUF = String.Empty
                If Not DRAdministradoraCartao.Item("Ds_SiglaUF") Is DBNull.Value Then Me.DsSiglaUF = DRAdministradoraCartao.Item("Ds_SiglaUF") Else Me.DsSiglaUF = String.Empty
                If Not DRAdministradoraCartao.Item("Cd_AdministradoraCartaoEDI") Is DBNull.Value Then Me.CdAdministradoraCartaoEDI = DRAdministradoraCartao.Item("Cd_AdministradoraCartaoEDI") Else Me.CdAdministradoraCartaoEDI = 0
                If Not DRAdministradoraCartao.Item("No_AdquirenteNaConciliadoraCartao") Is DBNull.Value Then Me.NoAdquirenteNaConciliadoraCartao = DRAdministradoraCartao.Item("No_AdquirenteNaConciliadoraCartao") Else Me.NoAdquirenteNaConciliadoraCartao = 0
                If Not DRAdministradoraCartao.Item("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = DRAdministradoraCartao.Item("No_CheckSum") Else Me.NoCheckSum = 0
            End If
            ' The setters above raise the change flag for every value that differed. Clearing it
            ' here makes a freshly loaded object report FoiAtualizado as False.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on failure. If the DAL call itself throws, the
            ' variable is still Nothing and the close is skipped.
            If Not DRAdministradoraCartao Is Nothing Then DRAdministradoraCartao.Close()
        End Try

    End Sub
    Friend Sub _salvar()
        Try
            ' An explicit Incluir or Alterar is obeyed without checking the database.
            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
                Me._alterar()
            Else
                ' For any other edit mode, existence of the key in the database decides between
                ' update and insert.
                Dim AdministradoraCartaoDAL As IAdministradoraCartaoDAL = FabricaDeDados.FabricarAdministradoraCartaoDAL()
                If AdministradoraCartaoDAL._existe(Me.BDados, Me.CdAdministradoraCartao) Then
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
            Dim AdministradoraCartaoDAL As IAdministradoraCartaoDAL = FabricaDeDados.FabricarAdministradoraCartaoDAL()

            ' The key is derived from the person code. For example, CdPessoa "120" gives key 120,
            ' while "0" gives 0 and triggers the identifier lookup below.
            Me.CdAdministradoraCartao = CInt(Me.CdPessoa)
            ' A zero key is replaced by the identifier the DAL returns before validation, so
            ' _validar sees the final key.
            If Me.CdAdministradoraCartao = 0 Then
                Me.CdAdministradoraCartao = Me._consultarIdentificadorAdministradoraCartao(AdministradoraCartaoDAL)
            End If

            ' Validation runs before any write. On failure nothing is inserted, and the
            ' ErroValidacaoException carries every failed field at once.
            Me._validar()

            'PESSOA
            If Me.IcSincronizando = False Then
                ' This block runs only when not synchronizing. The person record is updated if one
                ' already exists under the key, otherwise inserted, and only then is the card
                ' administrator row itself inserted.
                If Me.CdAdministradoraCartao = 0 Then
                    AdministradoraCartaoDAL._incluirPessoa(Me.BDados, Me)
                Else
                    ' Existence is checked by the card administrator key, because that key was
                    ' taken from CdPessoa above.
                    If AdministradoraCartaoDAL._existePessoa(Me.BDados, Me.CdAdministradoraCartao) Then
                        AdministradoraCartaoDAL._alterarPessoa(Me.BDados, Me)
                    Else
                        AdministradoraCartaoDAL._incluirPessoa(Me.BDados, Me)
                    End If
                End If
            End If

            ' Runs in both modes, after the person record has been written when that applies.
            AdministradoraCartaoDAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Friend Function _alterar()
        Try
            ' Validation comes first, so a stale checksum or a missing required field stops the
            ' update before the database is read again for comparison.
            Me._validar()

            Dim AdministradoraCartaoDAL As IAdministradoraCartaoDAL = FabricaDeDados.FabricarAdministradoraCartaoDAL()
            ' This costs one extra database read. The writes below happen only if at least one of
            ' the eight compared fields differs from the stored row.
            If Me._registroFoiAlterado Then

                ' The person record is written before the card administrator row, matching the
                ' order used in _incluir.
                AdministradoraCartaoDAL._alterarPessoa(Me.BDados, Me)
                AdministradoraCartaoDAL._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Friend Sub _excluir()
        Try
            Dim AdministradoraCartaoDAL As IAdministradoraCartaoDAL = FabricaDeDados.FabricarAdministradoraCartaoDAL()
            ' Deletion uses only the key, so an object loaded with key 0 asks the DAL to delete
            ' key 0.
            AdministradoraCartaoDAL._excluir(Me.BDados, Me.CdAdministradoraCartao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key and the database object so that _consultar can reload the
        ' stored row into it.
        Dim AdministradoraCartaoOriginal As AdministradoraCartaoBO = Me._clonarObjeto
        ' This overwrites the clone's copied fields with the stored values. If no row is found,
        ' the clone keeps the copied values and the comparison reports no change.
        AdministradoraCartaoOriginal._consultar()
        ' Only the eight fields copied by _clonarObjeto and checked by _objetoEIgual take part. A
        ' change limited to another field, such as NmFantasia, makes this return False.
        Return Not (Me._objetoEIgual(AdministradoraCartaoOriginal))
    End Function

    Friend Function _clonarObjeto() As AdministradoraCartaoBO
        ' The clone shares this object's database object. It does not get the edit mode, the sync
        ' flag or the checksum.
        Dim AdministradoraCartaoBO As AdministradoraCartaoBO = New AdministradoraCartaoBO(Me.BDados)
        With AdministradoraCartaoBO
            ' Only the key, the bank data, the sync flag, the observation and the two integer
            ' codes below are copied; names and address fields stay unset.
            .CdAdministradoraCartao = Me.CdAdministradoraCartao
            .CdAgencia = Me.CdAgencia
            .CdBanco = Me.CdBanco
            .CdConta = Me.CdConta
            .IcSincronizado = Me.IcSincronizado
            .NmObservacao = Me.NmObservacao
            .CdAdministradoraCartaoEDI = Me.CdAdministradoraCartaoEDI
            .NoAdquirenteNaConciliadoraCartao = Me.NoAdquirenteNaConciliadoraCartao
        End With
        Return AdministradoraCartaoBO
    End Function

    Friend Function _objetoEIgual(ByVal AdministradoraCartaoBO As AdministradoraCartaoBO) As Boolean
        With AdministradoraCartaoBO
            ' Field-by-field comparison that returns False at the first difference. The eight
            ' fields checked are the same ones _clonarObjeto copies.
            If Not .CdAdministradoraCartao = Me.CdAdministradoraCartao Then Return False
            If Not .CdAgencia = Me.CdAgencia Then Return False
            If Not .CdBanco = Me.CdBanco Then Return False
            If Not .CdConta = Me.CdConta Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NmObservacao = Me.NmObservacao Then Return False
            If Not .CdAdministradoraCartaoEDI = Me.CdAdministradoraCartaoEDI Then Return False
            If Not .NoAdquirenteNaConciliadoraCartao = Me.NoAdquirenteNaConciliadoraCartao Then Return False
        End With
        Return True
    End Function

#End Region

    Private Function _consultarIdentificadorAdministradoraCartao(ByRef dal As IAdministradoraCartaoDAL) As Integer
        ' Delegates to the DAL passed in, so _incluir reuses its own DAL instance for the
        ' identifier lookup.
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()

        Dim IAdministradoraCartaoDAL As IAdministradoraCartaoDAL
        IAdministradoraCartaoDAL = FabricaDeDados.FabricarAdministradoraCartaoDAL()

        Dim lista As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)()
        Dim bErro As Boolean = False

        ' While synchronizing, no validation happens at all, including the checksum check and the
        ' required-field checks.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        ' The concurrency check applies only in explicit Alterar mode. An update chosen by _salvar
        ' through _existe skips it.
        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
            Dim checksum As Integer = IAdministradoraCartaoDAL._obterNoCheckSum(Me.BDados, Me.CdAdministradoraCartao)

            ' For example, if the stored checksum is now 6 while this object was loaded with 5,
            ' the stale-record entry is added and the update is refused.
            If Not (checksum = Me.NoCheckSum) Then
                lista.Add(New ExceptionValidacaoVO("CdAdministradoraCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                bErro = True
            End If
        End If

        ' Checks continue after a failure, so the thrown exception lists every missing field
        ' rather than only the first.
        If (Me.CdAdministradoraCartao = 0) Then
            lista.Add(New ExceptionValidacaoVO("CdAdministradoraCartao", "Obrigatório"))
            bErro = True
        End If

        ' A Nothing name also fails here, because VB string comparison treats Nothing as equal to
        ' String.Empty.
        If (Me.NmAdministradoraCartao = String.Empty) Then
            lista.Add(New ExceptionValidacaoVO("NmAdministradoraCartao", "Obrigatório"))
            bErro = True
        End If

        ' CdUF, CdCidade, CdTipoLogradouro, CdBairro and CdEp are strings read as numbers with
        ' Val, so empty text and "0" count as missing.
        If (Val(Me.CdUF) = 0) Then
            lista.Add(New ExceptionValidacaoVO("CdUf", "Obrigatório"))
            bErro = True
        End If

        If (Val(Me.CdCidade) = 0) Then
            lista.Add(New ExceptionValidacaoVO("CdCidade", "Obrigatório"))
            bErro = True
        End If

        ' The state registration text is checked only for emptiness, not for format.
        If (Me.CdIEstRg = String.Empty) Then
            lista.Add(New ExceptionValidacaoVO("CdIestRg", "Obrigatório"))
            bErro = True
        End If

        If (Val(Me.CdTipoLogradouro) = 0) Then
            lista.Add(New ExceptionValidacaoVO("CdTipoLogradouro", "Obrigatório"))
            bErro = True
        End If

        If (Me.NmLogradouro = String.Empty) Then
            lista.Add(New ExceptionValidacaoVO("NmLogradouro", "Obrigatório"))
            bErro = True
        End If

        If (Val(Me.CdBairro) = 0) Then
            lista.Add(New ExceptionValidacaoVO("CdBairro", "Obrigatório"))
            bErro = True
        End If

        If (Val(Me.CdEp) = 0) Then
            lista.Add(New ExceptionValidacaoVO("CdEp", "Obrigatório"))
            bErro = True
        End If

        ' One exception carries the whole list. Its message includes the key, which is 0 when the
        ' key itself was missing.
        If (bErro) Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Administradora Cartão {0}", Me.CdAdministradoraCartao.ToString()), Nothing, lista)
        End If

    End Sub

End Class
