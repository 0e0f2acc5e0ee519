' Holds one driver's person and address data in memory and moves it to and from the database
' through the IMotoristaDAL that FabricaDeDados builds. Every public property setter raises a
' shared dirty flag when the value really changes; _consultar fills the fields from the first row
' the DAL returns and then clears that flag. _salvar picks between _incluir and _alterar from
' NoEdicaoObjeto, or by asking the DAL whether CdPessoa exists. Both paths call _validar, which
' compares the loaded NoCheckSum with the one now stored so that a stale copy is not updated.
' Related city data is loaded lazily and cached per connection id from Contexto.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' Most data fields are Strings, even the codes, so a numeric code read from the database is kept
''' in its text form.
''' </summary>
Public Class MotoristaBO
    Private _conexao As DbConnection
    Private _cdPessoa As Integer
    Private _nmPessoa As String
    Private _cdCgcCpf As String
    Private _cdEp As String
    Private _cdIEstRg As String
    Private _cdTelefone As String
    Private _noTipoPessoa As String
    Private _dtFundNasc As String
    Private _nmFiliacao As String
    Private _noImovel As String
    Private _cdBairro As String
    Private _nmLogradouro As String
    Private _cdUF As String
    Private _cdCidade As String
    Private _dtInclusao As String
    Private _cdIMunicipal As String
    Private _dsComplemento As String
    Private _cdTipoLogradouro As String
    Private _dsPontoDeReferencia As String
    Private _dsSiglaUF As String
    Private _nmCidade As String
    Private _NmBairro As String
    Private _dsTipoPessoa As String

    ''' <summary>
    ''' Set by _consultar from Ic_Sincronizado; it is both compared by _objetoEIgual and copied by
    ''' _clonarObjeto.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _noChecksumPAF As String
    ''' <summary>
    ''' Checksum read with the row; _validar compares it with the value now in the database to
    ''' detect concurrent edits.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the save path in _salvar and turns on the checksum check in _validar when it is
    ''' Alteração.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar is skipped and _incluir does not write the person record.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Dirty flag shared by all data setters; only _consultar clears it, and Limpar leaves it
    ''' untouched.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Contexto.IdConexao at the time _cidadeBO was created, used by _obterCidade to throw away a
    ''' cache built on an earlier connection.
    ''' </summary>
    Private _idConexaoCarregada As Integer


    ''' <summary>
    ''' Cached CidadeBO returned by _obterCidade; it is set to Nothing when loading the city fails.
    ''' </summary>
    Friend _cidadeBO As CidadeBO

    ''' <summary>
    ''' Stores the given BancoDeDados; every DAL call made by this object passes it along.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)


        Me._BDados = BDados

    End Sub
    ''' <summary>
    ''' Every data setter follows this pattern: the field is written and _icFoiAtualizado raised
    ''' only when the new value differs, so assigning the same value leaves the object clean.
    ''' </summary>
    Public Property CdPessoa As Integer

        Set(ByVal pCdPessoa As Integer)
            If Not _cdPessoa = pCdPessoa Then

                Me._cdPessoa = pCdPessoa
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._cdPessoa
        End Get
    End Property
    Public Property NmPessoa As String

        Set(ByVal pNmPessoa As String)
            If Not _nmPessoa = pNmPessoa Then
                Me._nmPessoa = pNmPessoa
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._nmPessoa
        End Get
    End Property
    Public Property CdCgcCpf As String

        Set(ByVal pCdCgcCpf As String)
            If Not _cdCgcCpf = pCdCgcCpf Then
                Me._cdCgcCpf = pCdCgcCpf
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._cdCgcCpf
        End Get
    End Property
    Public Property CdEp As String

        Set(ByVal pCdEp As String)
            If Not _cdEp = pCdEp Then
                Me._cdEp = pCdEp
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._cdEp
        End Get
    End Property
    Public Property CdIEstRg As String

        Set(ByVal pCdIEstRg As String)
            If Not _cdIEstRg = pCdIEstRg Then
                Me._cdIEstRg = pCdIEstRg
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._cdIEstRg
        End Get
    End Property
    Public Property CdTelefone As String

        Set(ByVal pCdTelefone As String)
            If Not _cdTelefone = pCdTelefone Then
                Me._cdTelefone = pCdTelefone
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._cdTelefone
        End Get
    End Property
    Public Property NoTipoPessoa As String

        Set(ByVal pNoTipoPessoa As String)
            If Not _noTipoPessoa = pNoTipoPessoa Then
                Me._noTipoPessoa = pNoTipoPessoa
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._noTipoPessoa
        End Get
    End Property
    Public Property DtFundNasc As String

        Set(ByVal pDtFundNasc As String)
            If Not _dtFundNasc = pDtFundNasc Then
                Me._dtFundNasc = pDtFundNasc
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._dtFundNasc
        End Get
    End Property
    Public Property NmFiliacao As String

        Set(ByVal pNmFiliacao As String)
            If Not _nmFiliacao = pNmFiliacao Then
                Me._nmFiliacao = pNmFiliacao
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._nmFiliacao
        End Get
    End Property
    Public Property NoImovel As String

        Set(ByVal pNoImovel As String)
            If Not _noImovel = pNoImovel Then
                Me._noImovel = pNoImovel
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._noImovel
        End Get
    End Property
    Public Property CdBairro As String

        Set(ByVal pCdBairro As String)
            If Not _cdBairro = pCdBairro Then
                Me._cdBairro = pCdBairro
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._cdBairro
        End Get
    End Property
    Public Property NmLogradouro As String

        Set(ByVal pNmLogradouro As String)
            If Not _nmLogradouro = pNmLogradouro Then
                Me._nmLogradouro = pNmLogradouro
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._nmLogradouro
        End Get
    End Property
    Public Property CdUF As String

        Set(ByVal pCdUF As String)
            If Not Me._cdUF = pCdUF Then
                Me._cdUF = pCdUF
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._cdUF
        End Get
    End Property
    Public Property CdCidade As String

        Set(ByVal pCdCidade As String)
            If Not _cdCidade = pCdCidade Then
                Me._cdCidade = pCdCidade
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._cdCidade
        End Get
    End Property
    Public Property DtInclusao As String

        Set(ByVal pDtInclusao As String)
            If Not _dtInclusao = pDtInclusao Then
                Me._dtInclusao = pDtInclusao
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._dtInclusao
        End Get
    End Property
    Public Property CdIMunicipal As String

        Set(ByVal pCdIMunicipal As String)
            If Not Me._cdIMunicipal = pCdIMunicipal Then
                Me._cdIMunicipal = pCdIMunicipal
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._cdIMunicipal
        End Get
    End Property
    Public Property DsComplemento As String

        Set(ByVal pDsComplemento As String)
            If Not Me._dsComplemento = pDsComplemento Then
                Me._dsComplemento = pDsComplemento
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._dsComplemento
        End Get
    End Property
    Public Property CdTipoLogradouro As String

        Set(ByVal pCdTipoLogradouro As String)
            If Not Me._cdTipoLogradouro = pCdTipoLogradouro Then
                Me._cdTipoLogradouro = pCdTipoLogradouro
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._cdTipoLogradouro
        End Get
    End Property
    Public Property DsPontoDeReferencia As String

        Set(ByVal pDsPontoDeReferencia As String)
            If Not Me._dsPontoDeReferencia = pDsPontoDeReferencia Then
                Me._dsPontoDeReferencia = pDsPontoDeReferencia
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._dsPontoDeReferencia
        End Get
    End Property
    Public Property DsSiglaUF As String

        Set(ByVal pDsSiglaUF As String)
            If Not Me._dsSiglaUF = pDsSiglaUF Then
                Me._dsSiglaUF = pDsSiglaUF
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._dsSiglaUF
        End Get
    End Property
    Public Property NmCidade As String

        Set(ByVal pNmCidade As String)
            If Not Me._nmCidade = pNmCidade Then
                Me._nmCidade = pNmCidade
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._nmCidade
        End Get
    End Property
    Public Property NmBairro As String

        Set(ByVal pNmBairro As String)
            If Not Me._NmBairro = pNmBairro Then
                Me._NmBairro = pNmBairro
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._NmBairro
        End Get
    End Property
    Public Property DsTipoPessoa As String

        Set(ByVal pDsTipoPessoa As String)
            If Not Me._dsTipoPessoa = pDsTipoPessoa Then
                Me._dsTipoPessoa = pDsTipoPessoa
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._dsTipoPessoa
        End Get
    End Property

    Public Property IcSincronizado As Boolean

        Set(ByVal pSincronizado As Boolean)
            If Not _icSincronizado = pSincronizado Then
                Me._icSincronizado = pSincronizado
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._icSincronizado
        End Get
    End Property
    Public Property NoChecksumPAF As String

        Set(ByVal pnoChecksumPAF As String)
            If Not _noChecksumPAF = pnoChecksumPAF Then
                Me._noChecksumPAF = pnoChecksumPAF
                _icFoiAtualizado = True
            End If

        End Set
        Get
            Return Me._noChecksumPAF
        End Get
    End Property
    ''' <summary>
    ''' Unlike the data properties, this setter and the next two never raise _icFoiAtualizado, so
    ''' bookkeeping values do not mark the record as changed.
    ''' </summary>
    Public Property NoCheckSum As Integer

        Set(ByVal pnoCheckSum As Integer)

            Me._noCheckSum = pnoCheckSum

        End Set
        Get
            Return Me._noCheckSum
        End Get
    End Property
    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao

        Set(ByVal pnoEdicaoObjeto As Enumerador.TipoEdicao)

            Me._noEdicaoObjeto = pnoEdicaoObjeto

        End Set
        Get
            Return Me._noEdicaoObjeto
        End Get
    End Property
    Public Property IcSincronizando As Boolean

        Set(ByVal picSincronizando As Boolean)

            Me._icSincronizando = picSincronizando

        End Set
        Get
            Return Me._icSincronizando
        End Get
    End Property
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Writes the fields directly instead of going through the setters, so the dirty flag,
    ''' NoEdicaoObjeto, IcSincronizando and the cached city all keep their values. The numeric zeros
    ''' assigned to String fields are converted implicitly, so those fields hold "0" rather than an
    ''' empty string.
    ''' </summary>
    Public Sub Limpar()
        Me._cdPessoa = 0
        Me._icSincronizado = False
        Me._cdCgcCpf = String.Empty
        Me._cdEp = 0
        Me._cdIEstRg = String.Empty
        Me._cdTelefone = String.Empty
        Me._noTipoPessoa = 0
        Me._dtFundNasc = Nothing
        Me._nmPessoa = String.Empty
        Me._nmFiliacao = String.Empty
        Me._noImovel = 0
        Me._cdBairro = 0
        Me._cdTipoLogradouro = 0
        Me._cdUF = 0
        Me._cdCidade = 0
        Me._dtInclusao = Nothing
        Me._cdIMunicipal = 0
        Me._dsComplemento = String.Empty
        Me._noChecksumPAF = 0
        Me._nmLogradouro = String.Empty
        Me._dsPontoDeReferencia = String.Empty
        Me._dsTipoPessoa = String.Empty
        Me._dsSiglaUF = String.Empty
        Me._nmCidade = String.Empty
        Me._nmLogradouro = String.Empty
        Me._NmBairro = String.Empty
        Me._noCheckSum = 0
    End Sub


    ''' <summary>
    ''' Reports whether any data setter changed a value since the last successful _consultar; it is
    ''' True from the first change onward, even if a later change restores the old value.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean

        Return _icFoiAtualizado

    End Function

    ''' <summary>
    ''' Swaps the database object used by later DAL calls; a _cidadeBO that is already cached is not
    ''' rebuilt by this call.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)

        _BDados = BDados

    End Sub
    ''' <summary>
    ''' Needs a nonzero CdPessoa. Values are assigned through the setters, which may raise the dirty
    ''' flag, and the flag is cleared to False once the reads finish. If no row comes back the
    ''' fields keep their old values, but the flag is still cleared.
    ''' </summary>
    Friend Sub _consultar()
        If (Me.CdPessoa = 0) Then
            Throw New Exception("Erro na consulta da Motorista, não foi informado o código para pesquisa")
        End If

        Dim DAL As IMotoristaDAL = FabricaDeDados.FabricarMotoristaDAL

        Dim o_DataReader As DbDataReader = Nothing

        Try

            ' The two empty strings are the remaining lookup arguments, so the search relies on
            ' CdPessoa alone.
            o_DataReader = DAL._consultar(Me.BDados, Me.CdPessoa, "", "")
            ' Only the first row is read; any further rows are ignored.
            If (o_DataReader.Read()) Then

                ' For each column, DBNull maps to a default: Nothing (that is 0 or False) for the
                ' Integer and Boolean fields, String.Empty for text, and 0 for some code fields,
                ' which becomes "0" when stored as a String.
                If (Not (o_DataReader("Cd_Pessoa") Is DBNull.Value)) Then
                    CdPessoa = CType(o_DataReader("Cd_Pessoa"), Int32)
                Else
                    Me.CdPessoa = Nothing
                End If
                If (Not (o_DataReader("Ic_Sincronizado") Is DBNull.Value)) Then
                    Me.IcSincronizado = CType(o_DataReader("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = Nothing
                End If
                If (Not (o_DataReader("Nm_Pessoa") Is DBNull.Value)) Then
                    Me.NmPessoa = CType(o_DataReader("Nm_Pessoa"), String)
                Else
                    Me.NmPessoa = String.Empty
                End If
                If (Not (o_DataReader("Cd_CgcCpf") Is DBNull.Value)) Then
                    Me.CdCgcCpf = CType(o_DataReader("Cd_CgcCpf"), String)
                Else
                    Me.CdCgcCpf = String.Empty
                End If
                If (Not (o_DataReader("Cd_Ep") Is DBNull.Value)) Then
                    Me.CdEp = CType(o_DataReader("Cd_Ep"), String)
                Else
                    Me.CdEp = String.Empty
                End If
                If (Not (o_DataReader("Cd_IEstRg") Is DBNull.Value)) Then
                    Me.CdIEstRg = CType(o_DataReader("Cd_IEstRg"), String)
                Else
                    Me.CdIEstRg = String.Empty
                End If
                If (Not (o_DataReader("Cd_Telefone") Is DBNull.Value)) Then
                    Me.CdTelefone = CType(o_DataReader("Cd_Telefone"), String)
                Else
                    Me.CdTelefone = String.Empty
                End If
                If (Not (o_DataReader("No_TipoPessoa") Is DBNull.Value)) Then
                    Me.NoTipoPessoa = CType(o_DataReader("No_TipoPessoa"), String)
                Else
                    Me.NoTipoPessoa = 0
                End If
                If (Not (o_DataReader("Dt_FundNasc") Is DBNull.Value)) Then
                    Me.DtFundNasc = CType(o_DataReader("Dt_FundNasc"), String)
                Else
                    Me.DtFundNasc = String.Empty
                End If
                If (Not (o_DataReader("Nm_Filiacao") Is DBNull.Value)) Then
                    Me.NmFiliacao = CType(o_DataReader("Nm_Filiacao"), String)
                Else
                    Me.NmFiliacao = String.Empty
                End If
                If (Not (o_DataReader("No_Imovel") Is DBNull.Value)) Then
                    Me.NoImovel = CType(o_DataReader("No_Imovel"), String)
                Else
                    Me.NoImovel = 0
                End If
                If (Not (o_DataReader("Cd_Bairro") Is DBNull.Value)) Then
                    Me.CdBairro = CType(o_DataReader("Cd_Bairro"), String)
                Else
                    Me.CdBairro = 0
                End If
                If (Not (o_DataReader("Cd_TipoLogradouro") Is DBNull.Value)) Then
                    Me.CdTipoLogradouro = CType(o_DataReader("Cd_TipoLogradouro"), String)
                Else
                    Me.CdTipoLogradouro = 0
                End If
                If (Not (o_DataReader("Cd_UF") Is DBNull.Value)) Then
                    Me.CdUF = CType(o_DataReader("Cd_UF"), String)
                Else
                    Me.CdUF = 0
                End If
                If (Not (o_DataReader("Cd_Cidade") Is DBNull.Value)) Then
                    Me.CdCidade = CType(o_DataReader("Cd_Cidade"), String)
                Else
                    Me.CdCidade = 0
                End If

                If (Not (o_DataReader("Dt_Inclusao") Is DBNull.Value)) Then
                    Me.DtInclusao = CType(o_DataReader("Dt_Inclusao"), String)
                Else
                    Me.DtInclusao = String.Empty
                End If

                If (Not (o_DataReader("Ds_Complemento") Is DBNull.Value)) Then
                    Me.DsComplemento = CType(o_DataReader("Ds_Complemento"), String)
                Else
                    Me.DsComplemento = String.Empty
                End If

                If (Not (o_DataReader("Nm_Logradouro") Is DBNull.Value)) Then
                    Me.NmLogradouro = CType(o_DataReader("Nm_Logradouro"), String)
                Else
                    Me.NmLogradouro = String.Empty
                End If
                If (Not (o_DataReader("Ds_PontoDeReferencia") Is DBNull.Value)) Then
                    Me.DsPontoDeReferencia = CType(o_DataReader("Ds_PontoDeReferencia"), String)
                Else
                    Me.DsPontoDeReferencia = String.Empty
                End If
                ' The checksum is loaded here so that a later _alterar can show, through _validar,
                ' whether the row changed after this read.
                If (Not (o_DataReader("No_CheckSum") Is DBNull.Value)) Then
                    Me.NoCheckSum = CType(o_DataReader("No_CheckSum"), Integer)


                Else
                    Me.NoCheckSum = 0
                End If

            End If
            'no final do metodo em casos de sucesso
            ' seto a variavel para controle se teve atualização ou não, casos de sucesso e ela é falsa
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeded or threw, so the connection is not
            ' left with an open reader.
            If (Not o_DataReader Is Nothing) Then
                o_DataReader.Close()
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Inclusão and Alteração force a path. With any other value, existence of CdPessoa in the DAL
    ''' decides, so a record with an unknown state is updated if present and inserted otherwise.
    ''' </summary>
    Friend Sub _salvar()


        Try



            If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusão) Then

                Me._incluir()

            ElseIf (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteração) Then

                Me._alterar()

            Else
                ' In this fallback path NoEdicaoObjeto is neither Inclusão nor Alteração, so the
                ' checksum check in _validar does not run for the update.
                Dim DAL As IMotoristaDAL = FabricaDeDados.FabricarMotoristaDAL
                If DAL._existe(Me.BDados, Me.CdPessoa) Then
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
    ''' Writes the person record first and then the driver record that refers to it; DAL._incluir
    ''' runs even while synchronizing, when the person step is skipped.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

            Dim DAL As IMotoristaDAL = FabricaDeDados.FabricarMotoristaDAL()


            ' A zero key is replaced by the next identifier from the DAL before validation, so
            ' later steps usually see a nonzero CdPessoa.
            If Me.CdPessoa = 0 Then
                Me.CdPessoa = _consultarIdentificadorMotorista(DAL)
            End If

            Me._validar()

            ' While synchronizing, the person record is expected to arrive by another path, so
            ' only the driver row is inserted.
            If Not IcSincronizando Then
                ' This branch runs only when the DAL handed out 0 as the new identifier; the
                ' person is then inserted as new.
                If Me.CdPessoa = 0 Then
                    DAL._incluirPessoa(Me.BDados, Me)
                Else
                    ' A person with this key may already exist, for example one registered in
                    ' another role, so it is updated instead of inserted twice.
                    If DAL._existePessoa(Me.BDados, Me.CdPessoa) Then
                        DAL._alterarPessoa(Me.BDados, Me)
                    Else
                        DAL._incluirPessoa(Me.BDados, Me)
                    End If
                End If
            End If

            Call DAL._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex

        End Try
    End Function


    ''' <summary>
    ''' Validation runs first, so a stale checksum throws before anything is compared or written.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()


            Dim DAL As IMotoristaDAL = FabricaDeDados.FabricarMotoristaDAL



            ' The current values are compared with a fresh copy from the database; when nothing
            ' differs, both updates are skipped. Example: a setter changes NmPessoa from "Ana" to
            ' "Ana" (no real change), the reload matches, and no write happens.
            If (Me._registroFoiAlterado()) Then
                DAL._alterarPessoa(Me.BDados, Me)
                DAL._alterar(Me.BDados, Me)
            End If


        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Deletes by CdPessoa alone; fields in memory are not cleared afterward.
    ''' </summary>
    Friend Sub _excluir()
        Try

            Dim DAL As IMotoristaDAL = FabricaDeDados.FabricarMotoristaDAL


            DAL._excluir(Me.BDados, Me.CdPessoa)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a clone, reloads the clone from the database by the same CdPessoa, and compares that
    ''' copy with this object. If the row is missing the clone keeps the copied values, so only
    ''' fields not copied can differ.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim MotoristaBO As MotoristaBO = Me._clonarObjeto
        MotoristaBO._consultar()
        Return Not (Me._objetoEIgual(MotoristaBO))
    End Function

    ''' <summary>
    ''' Copies CdPessoa and most address and person fields but not CdCgcCpf, NoTipoPessoa, the
    ''' checksum or the edit mode; the clone gets a fresh dirty flag of its own.
    ''' </summary>
    Friend Function _clonarObjeto() As MotoristaBO
        Dim CloneDomainObject As New MotoristaBO(Me.BDados)
        With CloneDomainObject
            .CdPessoa = Me.CdPessoa
            .IcSincronizado = Me.IcSincronizado
            .NmPessoa = Me.NmPessoa
            .CdBairro = Me.CdBairro
            .CdCidade = Me.CdCidade
            .CdEp = Me.CdEp
            .CdIEstRg = Me.CdIEstRg
            .CdTelefone = Me.CdTelefone
            .CdTipoLogradouro = Me.CdTipoLogradouro
            .CdUF = Me.CdUF
            .DsComplemento = Me.DsComplemento
            .DtFundNasc = Me.DtFundNasc
            .NmFiliacao = Me.NmFiliacao
            .NmLogradouro = Me.NmLogradouro
            .NoImovel = Me.NoImovel
            .DsPontoDeReferencia = Me.DsPontoDeReferencia
        End With
        Return CloneDomainObject
    End Function

    ''' <summary>
    ''' Field by field comparison that stops at the first difference. VB string comparison treats
    ''' Nothing and String.Empty as equal, so a missing value and an empty one do not count as a
    ''' change. DtInclusao, NoCheckSum and the description fields are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal MotoristaBO As MotoristaBO) As Boolean
        With MotoristaBO
            If (.CdPessoa <> CdPessoa) Then
                Return False
            ElseIf (.IcSincronizado <> IcSincronizado) Then
                Return False
            ElseIf (.NmPessoa <> NmPessoa) Then
                Return False
            ElseIf (.CdCgcCpf <> CdCgcCpf) Then
                Return False
            ElseIf (.NoTipoPessoa <> NoTipoPessoa) Then
                Return False
            ElseIf (.CdBairro <> CdBairro) Then
                Return False
            ElseIf (.CdCidade <> Me.CdCidade) Then
                Return False
            ElseIf (.CdEp <> CdEp) Then
                Return False
            ElseIf (.CdIEstRg <> CdIEstRg) Then
                Return False
            ElseIf (.CdTelefone <> CdTelefone) Then
                Return False
            ElseIf (.CdTipoLogradouro <> Me.CdTipoLogradouro) Then
                Return False
            ElseIf (.CdUF <> Me.CdUF) Then
                Return False
            ElseIf (.DsComplemento <> Me.DsComplemento) Then
                Return False

            ElseIf (.DtFundNasc <> DtFundNasc) Then
                Return False
            ElseIf (.NmFiliacao <> NmFiliacao) Then

                Return False
            ElseIf (.NmLogradouro <> NmLogradouro) Then

                Return False

            ElseIf (.NoImovel <> NoImovel) Then
                Return False
            ElseIf (.DsPontoDeReferencia <> DsPontoDeReferencia) Then
                Return False
            Else
                Return True
            End If
        End With
    End Function


    'Este método existe para buscar o novo identificador por meio do DAL, para manter o princípio de caixa preta, programando para interface


    Private Function _consultarIdentificadorMotorista(ByRef dal As IMotoristaDAL) As Integer
        ' New identifiers come only from the DAL; this class never computes one itself.
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    ''' <summary>
    ''' Opens the connection around the lookup and always closes it in Finally, even when
    ''' _obterCidade throws.
    ''' </summary>
    Friend Function Cidade(Optional IcRefresh As Boolean = False) As CidadeBO

        Try
            Me.BDados.AbrirConexao()
            Return Me._obterCidade(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try

    End Function


    ''' <summary>
    ''' Returns the cached city when it was loaded on the current connection and has the same
    ''' CdCidade, unless IcRefresh asks for a reload.
    ''' </summary>
    Friend Function _obterCidade(Optional IcRefresh As Boolean = False) As CidadeBO

        ' A different Contexto.IdConexao means the cache was built on an earlier connection, so a
        ' new empty CidadeBO replaces it.
        If ((Me._cidadeBO Is Nothing) Or Not (Me._idConexaoCarregada = Contexto.IdConexao)) Then
            Me._cidadeBO = New CidadeBO(Me.BDados)
            Me._idConexaoCarregada = Contexto.IdConexao
        End If


        ' A zero city code cannot be looked up, so the call fails before the database is queried.
        If (Me.CdCidade = 0) Then
            Dim LogNaoPossuiCidade As String = String.Empty
            LogNaoPossuiCidade = "CdCidade"
            Throw New Exception(" 'Na MotoristaBO' quando foi pesquisar cidade não foi informado o código " & LogNaoPossuiCidade)
        End If
        ' Example: CdCidade "10" with a cached city whose CdCidade is also 10 returns the cache
        ' with no query; with IcRefresh True it is queried again.
        If IcRefresh = False Then
            If (Me.CdCidade = Me._cidadeBO.CdCidade) Then
                Return Me._cidadeBO
            End If
        End If

        ' The cached object is reused: its key is overwritten and it reloads itself.
        Try
            With Me._cidadeBO
                .CdCidade = Me._cdCidade
                ._consultar()
            End With

        Catch ex As Exception
            ' A failed load leaves no half-filled cache, so the next call builds a new CidadeBO.
            Me._cidadeBO = Nothing
            Throw ex
        End Try

        Return Me._cidadeBO
    End Function
    ''' <summary>
    ''' Collects errors in a list and throws them together as one ErroValidacaoException instead of
    ''' stopping at the first error.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IMotoristaDAL = FabricaDeDados.FabricarMotoristaDAL()
        Dim VO As New List(Of ExceptionValidacaoVO)
        Dim ErroValidacao As Boolean = False

        ' Synchronization writes skip every check, including the checksum comparison.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        ' The checksum is checked only in explicit Alteração mode; inserts and updates reached
        ' through the fallback in _salvar are not checked.
        If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteração) Then

            Dim NoCheckSumPesquisado = dal._obterNoCheckSum(Me.BDados, Me.CdPessoa)

            ' Example: the record was loaded with NoCheckSum 5 and someone has since saved it, so
            ' the database returns 6; the values differ and the update is refused until the record
            ' is read again.
            If NoCheckSumPesquisado <> Me.NoCheckSum Then

                VO.Add(New ExceptionValidacaoVO("CdMotorista", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ErroValidacao = True

            End If
        End If
        'Se encontrou algum erro, lança a exception com a lista de erro

        If (ErroValidacao) Then

            ' The message names the CdPessoa, and the list of ExceptionValidacaoVO items carries
            ' the details.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoa.ToString), Nothing, VO)

        End If

    End Sub
End Class
