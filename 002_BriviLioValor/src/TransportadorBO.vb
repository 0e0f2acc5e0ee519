' Represents one carrier record linked to a person record, with its address, city and type
' descriptions, and tracks whether the caller changed it. Each property setter raises
' _icFoiAtualizado only when the new value differs, and _consultar fills the properties from a
' reader returned by a data-access object built by FabricaDeDados, then clears that flag. _salvar
' routes to _incluir or _alterar; both run _validar first, and _alterar writes only when a
' reloaded copy differs from the current values. Cidade and _obterCidade load the related city on
' demand and keep one CidadeBO per connection id from Contexto.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.ComponentModel
Imports BriviLio.Valor.Comum

Public Class TransportadorBO
#Region "Membros"
    Private _conexao As DbConnection
    Private _cdPessoa As Int32
    Private _icSincronizado As Boolean
    Private _noRNTRC As Int32
    Private _noTipoProprietario As Int32
    Private _dsTipoProprietario As String
    Private _nmPessoa As String
    Private _nmFantasia As String
    Private _cdCgcCpf As String
    Private _cdEp As String
    Private _cdIEstRg As String
    Private _cdTelefone As String
    Private _noTipoPessoa As String
    Private _dsTipoPessoa As String
    Private _dtFundNasc As String
    Private _nmFiliacao As String
    Private _noImovel As String
    Private _cdBairro As String
    Private _nmLogradouro As String
    Private _cdUF As String
    Private _cdCidade As String
    Private _dtInclusao As String
    Private _dsComplemento As String
    Private _cdTipoLogradouro As String
    Private _dsPontoDeReferencia As String
    Private _dsSiglaUF As String
    Private _nmCidade As String
    Private _NmBairro As String
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Chooses the path in _salvar (Incluir, Alterar or existence check) and whether _validar runs
    ''' the checksum comparison; it is never set by this class.
    ''' </summary>
    Private _noEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and _incluir skips writing the person record, leaving
    ''' only the carrier write.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As Valor.Comum.BancoDeDados
    ''' <summary>
    ''' Dirty flag raised by any setter that receives a different value; _consultar resets it to
    ''' False after loading, and Limpar leaves it as it is.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Connection id that _cidadeBO was built for; compared against Contexto.IdConexao so a new
    ''' connection forces a fresh CidadeBO.
    ''' </summary>
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' Cached city object returned by _obterCidade; set to Nothing when a city lookup fails so the
    ''' next call rebuilds it.
    ''' </summary>
    Friend _cidadeBO As BriviLio.Valor.CidadeBO
#End Region
#Region "Construtores"
    ''' <summary>
    ''' Stores the database handle that every data-access call in this class receives; being Friend,
    ''' instances are created only within this assembly.
    ''' </summary>
    Friend Sub New(ByRef BDados As Valor.Comum.BancoDeDados)
        _BDados = BDados
    End Sub
#End Region
#Region "Propriedades"
    Public Property CdPessoa() As Int32
        Get
            Return _cdPessoa
        End Get
        Set(ByVal value As Int32)
            ' Setters follow the same rule: assign and raise _icFoiAtualizado only when the value
            ' changes, so writing the same value back does not mark the record dirty.
            If _cdPessoa <> value Then
                _cdPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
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
    Public Property NoRNTRC() As Int32
        Get
            Return _noRNTRC
        End Get
        Set(ByVal value As Int32)
            If _noRNTRC <> value Then
                _noRNTRC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTipoProprietario() As Int32
        Get
            Return _noTipoProprietario
        End Get
        Set(ByVal value As Int32)
            If _noTipoProprietario <> value Then
                _noTipoProprietario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoProprietario() As String
        Get
            Return _dsTipoProprietario
        End Get
        Set(ByVal value As String)
            ' VB string inequality treats Nothing and an empty string as equal, so replacing
            ' Nothing with "" here does not raise _icFoiAtualizado.
            If _dsTipoProprietario <> value Then
                _dsTipoProprietario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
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
    Public Property CdCgcCpf() As String
        Get
            Return _cdCgcCpf
        End Get
        Set(ByVal value As String)
            If _cdCgcCpf <> value Then
                _cdCgcCpf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdEp() As String
        Get
            Return _cdEp
        End Get
        Set(ByVal value As String)
            If _cdEp <> value Then
                _cdEp = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdIEstRg() As String
        Get
            Return _cdIEstRg
        End Get
        Set(ByVal value As String)
            If _cdIEstRg <> value Then
                _cdIEstRg = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTelefone() As String
        Get
            Return _cdTelefone
        End Get
        Set(ByVal value As String)
            If _cdTelefone <> value Then
                _cdTelefone = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTipoPessoa() As String
        Get
            Return _noTipoPessoa
        End Get
        Set(ByVal value As String)
            If _noTipoPessoa <> value Then
                _noTipoPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoPessoa() As String
        Get
            Return _dsTipoPessoa
        End Get
        Set(ByVal value As String)
            If _dsTipoPessoa <> value Then
                _dsTipoPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtFundNasc() As String
        Get
            Return _dtFundNasc
        End Get
        Set(ByVal value As String)
            If _dtFundNasc <> value Then
                _dtFundNasc = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmFiliacao() As String
        Get
            Return _nmFiliacao
        End Get
        Set(ByVal value As String)
            If _nmFiliacao <> value Then
                _nmFiliacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoImovel() As String
        Get
            Return _noImovel
        End Get
        Set(ByVal value As String)
            If _noImovel <> value Then
                _noImovel = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdBairro() As String
        Get
            Return _cdBairro
        End Get
        Set(ByVal value As String)
            If _cdBairro <> value Then
                _cdBairro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmLogradouro() As String
        Get
            Return _nmLogradouro
        End Get
        Set(ByVal value As String)
            If _nmLogradouro <> value Then
                _nmLogradouro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdUF() As String
        Get
            Return _cdUF
        End Get
        Set(ByVal value As String)
            If _cdUF <> value Then
                _cdUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCidade() As String
        Get
            Return _cdCidade
        End Get
        Set(ByVal value As String)
            If _cdCidade <> value Then
                _cdCidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtInclusao() As String
        Get
            Return _dtInclusao
        End Get
        Set(ByVal value As String)
            If _dtInclusao <> value Then
                _dtInclusao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsComplemento() As String
        Get
            Return _dsComplemento
        End Get
        Set(ByVal value As String)
            If _dsComplemento <> value Then
                _dsComplemento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTipoLogradouro() As String
        Get
            Return _cdTipoLogradouro
        End Get
        Set(ByVal value As String)
            If _cdTipoLogradouro <> value Then
                _cdTipoLogradouro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsPontoDeReferencia() As String
        Get
            Return _dsPontoDeReferencia
        End Get
        Set(ByVal value As String)
            If _dsPontoDeReferencia <> value Then
                _dsPontoDeReferencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsSiglaUF() As String
        Get
            Return _dsSiglaUF
        End Get
        Set(ByVal value As String)
            If _dsSiglaUF <> value Then
                _dsSiglaUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmCidade() As String
        Get
            Return _nmCidade
        End Get
        Set(ByVal value As String)
            If _nmCidade <> value Then
                _nmCidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmBairro() As String
        Get
            Return _NmBairro
        End Get
        Set(ByVal value As String)
            If _NmBairro <> value Then
                _NmBairro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the data properties, this setter does not raise _icFoiAtualizado, so loading the
    ''' checksum does not count as a user edit.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property
    ''' <summary>
    ''' Also leaves the dirty flag alone; setting the edit mode is not treated as a change to the
    ''' record.
    ''' </summary>
    Public Property NoEdicaoObjeto() As Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Valor.Comum.Enumerador.TipoEdicao)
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
    Public ReadOnly Property BDados() As BriviLio.Valor.Comum.BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region
#Region "Métodos Públicos"
    ''' <summary>
    ''' Writes backing fields directly instead of going through the setters, so the dirty flag, the
    ''' edit mode, the syncing flag, the database handle and the cached city are not reset. Numeric
    ''' literals assigned to String fields are converted by VB, so for example _cdEp becomes "0".
    ''' </summary>
    Public Sub Limpar()
        _cdPessoa = 0
        _icSincronizado = False
        _noRNTRC = 0
        _noTipoProprietario = 0
        _dsTipoProprietario = String.Empty
        _cdCgcCpf = String.Empty
        _cdEp = 0
        _cdIEstRg = String.Empty
        _cdTelefone = String.Empty
        _noTipoPessoa = 0
        _dtFundNasc = Nothing
        _nmPessoa = String.Empty
        _nmFiliacao = String.Empty
        _noImovel = 0
        _cdBairro = 0
        _cdTipoLogradouro = 0
        _cdUF = 0
        _cdCidade = 0
        _dtInclusao = Nothing
        _dsComplemento = String.Empty
        _nmLogradouro = String.Empty
        _dsPontoDeReferencia = String.Empty
        _dsTipoPessoa = String.Empty
        _dsSiglaUF = String.Empty
        _nmCidade = String.Empty
        _nmFantasia = String.Empty
        _NmBairro = String.Empty
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' True when any tracked setter changed a value since the last _consultar (or since creation,
    ''' if nothing was loaded).
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the handle used by later queries and saves; the cached _cidadeBO keeps whichever
    ''' handle it was built with until it is rebuilt.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As Valor.Comum.BancoDeDados)
        _BDados = BDados
    End Sub
#End Region
#Region "Métodos Friend"
    ''' <summary>
    ''' Loads the record whose key is CdPessoa; a key of 0 is rejected before any query runs.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdPessoa = 0 Then
            Throw New Exception("Erro na consulta da Transportador, não foi informado o código para pesquisa")
        End If
        Dim dal As ITransportadorDAL = FabricaDeDados.FabricarTransportadorDAL
        Dim DR As DbDataReader = Nothing
        Try
            ' The two empty strings are passed as the remaining lookup arguments, so the search
            ' relies on the person code alone.
            DR = dal._consultar(BDados, Me.CdPessoa, "", "")
            ' Only the first row is read; when no row matches, every property keeps its current
            ' value and the method still ends by clearing the dirty flag.
            If DR.Read Then
                ' Each column follows one pattern: a DBNull value becomes 0, False or an empty
                ' string, and any other value is converted implicitly by VB to the property type
                ' on assignment.
                If DR.Item("Cd_Pessoa") IsNot DBNull.Value Then
                    Me.CdPessoa = DR.Item("Cd_Pessoa")
                Else
                    Me.CdPessoa = 0
                End If
                If DR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = DR.Item("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If
                If DR.Item("No_RNTRC") IsNot DBNull.Value Then
                    Me.NoRNTRC = DR.Item("No_RNTRC")
                Else
                    Me.NoRNTRC = 0
                End If
                If DR.Item("No_TipoProprietario") IsNot DBNull.Value Then
                    Me.NoTipoProprietario = DR.Item("No_TipoProprietario")
                Else
                    Me.NoTipoProprietario = 0
                End If
                If DR.Item("Ds_TipoProprietario") IsNot DBNull.Value Then
                    Me.DsTipoProprietario = DR.Item("Ds_TipoProprietario")
                Else
                    Me.DsTipoProprietario = String.Empty
                End If
                If DR.Item("Nm_Pessoa") IsNot DBNull.Value Then
                    Me.NmPessoa = DR.Item("Nm_Pessoa")
                Else
                    Me.NmPessoa = String.Empty
                End If
                If DR.Item("Nm_Fantasia") IsNot DBNull.Value Then
                    Me.NmFantasia = DR.Item("Nm_Fantasia")
                Else
                    Me.NmFantasia = String.Empty
                End If
                If DR.Item("Cd_CgcCpf") IsNot DBNull.Value Then
                    Me.CdCgcCpf = DR.Item("Cd_CgcCpf")
                Else
                    Me.CdCgcCpf = String.Empty
                End If
                If DR.Item("Cd_Ep") IsNot DBNull.Value Then
                    Me.CdEp = DR.Item("Cd_Ep")
                Else
                    Me.CdEp = String.Empty
                End If
                If DR.Item("Cd_IEstRg") IsNot DBNull.Value Then
                    Me.CdIEstRg = DR.Item("Cd_IEstRg")
                Else
                    Me.CdIEstRg = String.Empty
                End If
                If DR.Item("Cd_Telefone") IsNot DBNull.Value Then
                    Me.CdTelefone = DR.Item("Cd_Telefone")
                Else
                    Me.CdTelefone = String.Empty
                End If
                If DR.Item("No_TipoPessoa") IsNot DBNull.Value Then
                    Me.NoTipoPessoa = DR.Item("No_TipoPessoa")
                Else
                    Me.NoTipoPessoa = 0
                End If
                If DR.Item("Dt_FundNasc") IsNot DBNull.Value Then
                    Me.DtFundNasc = DR.Item("Dt_FundNasc")
                Else
                    Me.DtFundNasc = String.Empty
                End If
                If DR.Item("Nm_Filiacao") IsNot DBNull.Value Then
                    Me.NmFiliacao = DR.Item("Nm_Filiacao")
                Else
                    Me.NmFiliacao = String.Empty
                End If
                If DR.Item("No_Imovel") IsNot DBNull.Value Then
                    Me.NoImovel = DR.Item("No_Imovel")
                Else
                    Me.NoImovel = 0
                End If
                If DR.Item("Cd_Bairro") IsNot DBNull.Value Then
                    Me.CdBairro = DR.Item("Cd_Bairro")
                Else
                    Me.CdBairro = 0
                End If
                If DR.Item("Cd_TipoLogradouro") IsNot DBNull.Value Then
                    Me.CdTipoLogradouro = DR.Item("Cd_TipoLogradouro")
                Else
                    Me.CdTipoLogradouro = 0
                End If
                If DR.Item("Cd_UF") IsNot DBNull.Value Then
                    Me.CdUF = DR.Item("Cd_UF")
                Else
                    Me.CdUF = 0
                End If
                If DR.Item("Cd_Cidade") IsNot DBNull.Value Then
                    Me.CdCidade = DR.Item("Cd_Cidade")
                Else
                    Me.CdCidade = 0
                End If
                If DR.Item("Dt_Inclusao") IsNot DBNull.Value Then
                    Me.DtInclusao = DR.Item("Dt_Inclusao")
                Else
                    Me.DtInclusao = String.Empty
                End If
                If DR.Item("Nm_Logradouro") IsNot DBNull.Value Then
                    Me.NmLogradouro = DR.Item("Nm_Logradouro")
                Else
                    Me.NmLogradouro = String.Empty
                End If
                If DR.Item("Ds_TipoPessoa") IsNot DBNull.Value Then
                    Me.DsTipoPessoa = DR.Item("Ds_TipoPessoa")
                Else
                    Me.DsTipoPessoa = String.Empty
                End If
                If DR.Item("Ds_SiglaUF") IsNot DBNull.Value Then
                    Me.DsSiglaUF = DR.Item("Ds_SiglaUF")
                Else
                    Me.DsSiglaUF = String.Empty
                End If
                If DR.Item("Nm_Cidade") IsNot DBNull.Value Then
                    Me.NmCidade = DR.Item("Nm_Cidade")
                Else
                    Me.NmCidade = String.Empty
                End If
                If DR.Item("Nm_Bairro") IsNot DBNull.Value Then
                    Me.NmBairro = DR.Item("Nm_Bairro")
                Else
                    Me.NmBairro = String.Empty
                End If
                If DR.Item("Ds_Complemento") IsNot DBNull.Value Then
                    Me.DsComplemento = DR.Item("Ds_Complemento")
                Else
                    Me.DsComplemento = String.Empty
                End If
                If DR.Item("Ds_PontoDeReferencia") IsNot DBNull.Value Then
                    Me.DsPontoDeReferencia = DR.Item("Ds_PontoDeReferencia")
                Else
                    Me.DsPontoDeReferencia = String.Empty
                End If
                If DR.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = DR.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Reset after the assignments because every setter above may have raised the flag; the
            ' object now counts as unchanged relative to the database.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on both success and failure so the connection is not left with an
            ' open reader.
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Uses NoEdicaoObjeto when it is Incluir or Alterar; for any other value it asks the data
    ''' layer whether CdPessoa already exists and updates or inserts accordingly.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As ITransportadorDAL = FabricaDeDados.FabricarTransportadorDAL
                ' On this path NoEdicaoObjeto is not Alterar, so the checksum comparison in
                ' _validar is skipped when _alterar runs.
                If dal._existe(BDados, Me.CdPessoa) Then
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
    ''' Inserts the carrier, first making sure a matching person record exists unless the object is
    ''' being synchronised.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As ITransportadorDAL = FabricaDeDados.FabricarTransportadorDAL
            ' Se o código não estão definidos em tempo de incução então
            ' Buscar o proximo código disponível
            If Me.CdPessoa = 0 Then
                ' Only a zero key is replaced; a key set by the caller is kept as given.
                Me.CdPessoa = _consultarIdentificadorTransportador(dal)
            End If
            ' Runs after the key is assigned so the error message in _validar shows the final
            ' code; the checksum comparison applies only in Alterar mode.
            _validar()
            ' Sincronizando
            If Not Me.IcSincronizando Then
                ' Reached with 0 only when the data layer returned 0 as the next identifier; in
                ' that case the person is always inserted without checking for an existing one.
                If Me.CdPessoa = 0 Then
                    dal._IncluirPessoa(BDados, Me)
                Else
                    ' Makes the person write idempotent: an existing person with this code is
                    ' updated rather than inserted a second time.
                    If dal._existePessoa(BDados, Me.CdPessoa) Then
                        dal._alterarPessoa(BDados, Me)
                    Else
                        dal._IncluirPessoa(BDados, Me)
                    End If
                End If
            End If
            ' Integração
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Validation comes first so a stale checksum throws before any write; the person and carrier
    ''' rows are then updated together, and only when something differs.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal As ITransportadorDAL = FabricaDeDados.FabricarTransportadorDAL
            ' Compares against a fresh copy from the database, so saving an object whose values
            ' match the stored row performs no update.
            If _registroFoiAlterado() Then
                dal._alterarPessoa(BDados, Me)
                ' Integração
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Deletes by CdPessoa only, with no validation and no checksum comparison.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As ITransportadorDAL = FabricaDeDados.FabricarTransportadorDAL
            dal._excluir(BDados, Me.CdPessoa)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Builds a copy holding the same key, reloads that copy from the database, and reports a
    ''' change when any of the compared fields differ. If the key finds no row, the copy keeps the
    ''' current values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim BO = _clonarObjeto()
        BO._consultar()
        Return Not _objetoEIgual(BO)
    End Function
    ''' <summary>
    ''' Copies the twenty fields that _objetoEIgual compares onto a new instance sharing the same
    ''' database handle; descriptions, names of city, state and neighbourhood, checksum, edit mode
    ''' and syncing flag are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As TransportadorBO
        Dim retorno As New TransportadorBO(BDados)
        With retorno
            .CdPessoa = CdPessoa
            .IcSincronizado = IcSincronizado
            .NoRNTRC = NoRNTRC
            .NoTipoProprietario = NoTipoProprietario
            .NmPessoa = NmPessoa
            .NmFantasia = NmFantasia
            .NoTipoPessoa = NoTipoPessoa
            .CdBairro = CdBairro
            .CdCidade = CdCidade
            .CdEp = CdEp
            .CdIEstRg = CdIEstRg
            .CdTelefone = CdTelefone
            .CdTipoLogradouro = CdTipoLogradouro
            .CdUF = CdUF
            .DsComplemento = DsComplemento
            .DtFundNasc = DtFundNasc
            .NmFiliacao = NmFiliacao
            .NmLogradouro = NmLogradouro
            .NoImovel = NoImovel
            .DsPontoDeReferencia = DsPontoDeReferencia
        End With
        Return retorno
    End Function
    ''' <summary>
    ''' Field-by-field comparison over the same twenty fields copied by _clonarObjeto, returning at
    ''' the first difference; string fields follow VB rules, so Nothing and "" compare equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal TransportadorBO As TransportadorBO) As Boolean
        With TransportadorBO
            If .CdPessoa <> CdPessoa Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NoRNTRC <> NoRNTRC Then Return False
            If .NoTipoProprietario <> NoTipoProprietario Then Return False
            If .NmPessoa <> NmPessoa Then Return False
            If .NmFantasia <> NmFantasia Then Return False
            If .NoTipoPessoa <> NoTipoPessoa Then Return False
            If .CdBairro <> CdBairro Then Return False
            If .CdCidade <> CdCidade Then Return False
            If .CdEp <> CdEp Then Return False
            If .CdIEstRg <> CdIEstRg Then Return False
            If .CdTelefone <> CdTelefone Then Return False
            If .CdTipoLogradouro <> CdTipoLogradouro Then Return False
            If .CdUF <> CdUF Then Return False
            If .DsComplemento <> DsComplemento Then Return False
            If .DtFundNasc <> DtFundNasc Then Return False
            If .NmFiliacao <> NmFiliacao Then Return False
            If .NmLogradouro <> NmLogradouro Then Return False
            If .NoImovel <> NoImovel Then Return False
            If .DsPontoDeReferencia <> DsPontoDeReferencia Then Return False
        End With
        Return True
    End Function
    ''' <summary>
    ''' Asks the data layer for the next available carrier code; _incluir calls it only when
    ''' CdPessoa is 0.
    ''' </summary>
    Private Function _consultarIdentificadorTransportador(ByRef dal As ITransportadorDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function
#End Region
#Region "Métodos Internos"
    ''' <summary>
    ''' Opens the connection around the lookup and closes it in Finally, so it is closed whether the
    ''' lookup returns or throws.
    ''' </summary>
    Friend Function Cidade(Optional ByVal IcRefresh As Boolean = False) As BriviLio.Valor.CidadeBO
        Try
            BDados.AbrirConexao()
            Return _obterCidade(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns the city for CdCidade, reusing the cached CidadeBO when possible; it expects the
    ''' caller to have opened the connection, which Cidade does.
    ''' </summary>
    Friend Function _obterCidade(Optional ByVal IcRefresh As Boolean = False) As BriviLio.Valor.CidadeBO
        ' Necessário para manter o cache/shared 
        ' de acordo com a conexão
        If ((_cidadeBO Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao)) Then
            _cidadeBO = New BriviLio.Valor.CidadeBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If
        ' A missing city code raises an error before any lookup, so the cache is not changed by an
        ' empty request.
        If Me.CdCidade = 0 Then
            Dim Esclarecimento As String = String.Empty
            Esclarecimento = "CdCidade"
            Throw New Exception(" 'Na TransportadorBO' quando foi pesquisar cidade não foi informado o código " & Esclarecimento)
        End If
        ' Without a refresh request, a cached city with the same code is returned without
        ' querying; passing IcRefresh = True always reloads.
        If Not IcRefresh Then
            If Me.CdCidade = _cidadeBO.CdCidade Then
                Return _cidadeBO
            End If
        End If
        Try
            With _cidadeBO
                ' Reuses the same CidadeBO instance, so any caller still holding the previous
                ' result sees it change to the new city.
                .CdCidade = _cdCidade
                ._consultar()
            End With
        Catch ex As Exception
            ' Drops the cache on failure so a half-loaded city is never returned by a later call.
            _cidadeBO = Nothing
            Throw ex
        End Try
        Return _cidadeBO
    End Function
#End Region
    ''' <summary>
    ''' Collects validation failures into a list and throws one ErroValidacaoException carrying
    ''' them; currently the only rule is the stale-record check.
    ''' </summary>
    Private Sub _validar()
        Dim dao As ITransportadorDAL = FabricaDeDados.FabricarTransportadorDAL()
        Dim listaEx As New List(Of Valor.ExceptionValidacaoVO)
        Dim IcErro As Boolean = False
        ' Synchronisation bypasses all validation, including the checksum comparison.
        If Me.IcSincronizando Then Exit Sub
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Compares the checksum stored for this key with the one loaded into the object; for
            ' example, loaded 7 and stored 8 means the row changed after the last query and the
            ' update is refused.
            Dim NoCheckSum = dao._obterNoCheckSum(BDados, Me.CdPessoa)
            If NoCheckSum <> Me.NoCheckSum Then
                listaEx.Add(New Valor.ExceptionValidacaoVO("CdTransportador", "Esta alteração não é permitido pois o registro esta desatualizado " & "'Obtenha uma nova pesquisa antes de alteralo'"))
                IcErro = True
            End If
        End If
        If IcErro Then
            ' The message includes CdPessoa, and the list holds one entry keyed "CdTransportador"
            ' for the checksum mismatch.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoa.ToString), Nothing, listaEx)
        End If
    End Sub
End Class
