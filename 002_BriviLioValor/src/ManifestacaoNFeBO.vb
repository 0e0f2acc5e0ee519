' Keeps one NF-e manifestation record per user and NSU in memory, loads and saves it through the
' data-access object from FabricaDeDados, and fills it from the national NF-e service. Property
' setters raise a dirty flag, _consultar reloads a row by user, NSU or access key, _salvar picks
' insert or update, and _alterar writes only after comparing against a fresh copy read from the
' database. _dFeSefaz and _baixarXmlDoSefaz page through distributed documents, unzip each one and
' route it by schema to this record, to a shared event record or to the hosted invoice store,
' raising AndamentoDoDownload as they go. _manifestarSefaz sends a manifestation event and stores
' the service's answer on this record through _alterar.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Xml
Imports BriviLio.DAL
Imports BriviLio.ValorNFe
Imports BriviLio.ValorNFe.PDF
Imports BriviLio.ValorNFe.XML

''' <summary>
''' One instance works like a cursor: the download methods overwrite its properties for each
''' document and call _salvar, so after a loop it holds the last document handled rather than one
''' stable row.
''' </summary>
Public Class ManifestacaoNFeBO
    Public Event ProcessandoManifestacaoNfe(ByVal DsAndamento As String)

    ''' <summary>
    ''' Backing fields for the stored columns; each has a property whose setter raises
    ''' _icFoiAtualizado only when the new value differs from the current one.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _dsChaveNfe As String
    Private _dsCnpjOuCpf As String
    Private _dsDigestValue As String
    Private _dsInscricaoEstadual As String
    Private _dsJustificativa As String
    Private _dsMotivoRejeicao As String
    Private _dsProtocolo As String
    Private _hrAutorizacao As Date
    Private _hrEmissao As Date
    Private _icFoiBaixadoXml As Boolean
    Private _icSincronizado As Boolean
    Private _nmPessoaEmitente As String
    Private _noNota As Integer
    Private _noNsu As Integer
    Private _noSituacaoNfe As Integer
    Private _noTipoEvento As Integer
    Private _noTipoOperacao As Integer
    Private _noVersaoLeiaute As Decimal
    Private _vlTotal As Decimal
    ''' <summary>
    ''' Loaded by _consultar, but its setter never raises the dirty flag, _clonarObjeto does not
    ''' copy it and _objetoEIgual does not compare it, so it never decides whether _alterar writes.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the path in _salvar: INCLUSAO always inserts, ALTERACAO always updates, and any
    ''' other value makes _salvar look the row up first.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once; Limpar leaves this switch untouched.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Database handle passed to every data-access call; set by the constructor or DefinirBDados
    ''' and handed on to clones and to the cached event record.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: set by any tracked setter that changes a value, cleared at the end of
    ''' _consultar, read through FoiAtualizado. Limpar writes the fields directly, so it neither
    ''' sets nor clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#Region "Construtores"
    ''' <summary>
    ''' Only code in the same assembly can create the object. The handle is stored as given and
    ''' every other field starts at its type default, so strings are Nothing until Limpar or a
    ''' setter runs.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Setters compare before assigning, so writing back the current value leaves the dirty flag
    ''' alone; setting 5 when the value is already 5 changes nothing.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' VB string comparison treats Nothing and an empty string as equal, so moving a key from
    ''' Nothing to String.Empty does not count as a change.
    ''' </summary>
    Public Property DsChaveNfe() As String
        Get
            Return _dsChaveNfe
        End Get
        Set(ByVal value As String)
            If _dsChaveNfe <> value Then
                _dsChaveNfe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsCnpjOuCpf() As String
        Get
            Return _dsCnpjOuCpf
        End Get
        Set(ByVal value As String)
            If _dsCnpjOuCpf <> value Then
                _dsCnpjOuCpf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsDigestValue() As String
        Get
            Return _dsDigestValue
        End Get
        Set(ByVal value As String)
            If _dsDigestValue <> value Then
                _dsDigestValue = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsInscricaoEstadual() As String
        Get
            Return _dsInscricaoEstadual
        End Get
        Set(ByVal value As String)
            If _dsInscricaoEstadual <> value Then
                _dsInscricaoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsJustificativa() As String
        Get
            Return _dsJustificativa
        End Get
        Set(ByVal value As String)
            If _dsJustificativa <> value Then
                _dsJustificativa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsMotivoRejeicao() As String
        Get
            Return _dsMotivoRejeicao
        End Get
        Set(ByVal value As String)
            If _dsMotivoRejeicao <> value Then
                _dsMotivoRejeicao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsProtocolo() As String
        Get
            Return _dsProtocolo
        End Get
        Set(ByVal value As String)
            If _dsProtocolo <> value Then
                _dsProtocolo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Date comparison is exact to the tick, so a value that differs by any fraction of a second
    ''' counts as a change here and in _objetoEIgual.
    ''' </summary>
    Public Property HrAutorizacao() As Date
        Get
            Return _hrAutorizacao
        End Get
        Set(ByVal value As Date)
            If _hrAutorizacao <> value Then
                _hrAutorizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrEmissao() As Date
        Get
            Return _hrEmissao
        End Get
        Set(ByVal value As Date)
            If _hrEmissao <> value Then
                _hrEmissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcFoiBaixadoXml() As Boolean
        Get
            Return _icFoiBaixadoXml
        End Get
        Set(ByVal value As Boolean)
            If Not _icFoiBaixadoXml = value Then
                _icFoiBaixadoXml = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmPessoaEmitente() As String
        Get
            Return _nmPessoaEmitente
        End Get
        Set(ByVal value As String)
            If _nmPessoaEmitente <> value Then
                _nmPessoaEmitente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNota() As Integer
        Get
            Return _noNota
        End Get
        Set(ByVal value As Integer)
            If Not _noNota = value Then
                _noNota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNsu() As Integer
        Get
            Return _noNsu
        End Get
        Set(ByVal value As Integer)
            If Not _noNsu = value Then
                _noNsu = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSituacaoNfe() As Integer
        Get
            Return _noSituacaoNfe
        End Get
        Set(ByVal value As Integer)
            If Not _noSituacaoNfe = value Then
                _noSituacaoNfe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoEvento() As Integer
        Get
            Return _noTipoEvento
        End Get
        Set(ByVal value As Integer)
            If Not _noTipoEvento = value Then
                _noTipoEvento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoOperacao() As Integer
        Get
            Return _noTipoOperacao
        End Get
        Set(ByVal value As Integer)
            If Not _noTipoOperacao = value Then
                _noTipoOperacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal comparison is by numeric value, so 4.00 and 4 count as equal here and in
    ''' _objetoEIgual.
    ''' </summary>
    Public Property NoVersaoLeiaute() As Decimal
        Get
            Return _noVersaoLeiaute
        End Get
        Set(ByVal value As Decimal)
            If _noVersaoLeiaute <> value Then
                _noVersaoLeiaute = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotal() As Decimal
        Get
            Return _vlTotal
        End Get
        Set(ByVal value As Decimal)
            If _vlTotal <> value Then
                _vlTotal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the stored-column properties above, this and the next two setters assign without
    ''' comparing and never touch the dirty flag.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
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

    ''' <summary>
    ''' Read-only; DefinirBDados is the only way to replace the handle after construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Resets the stored-column fields to 0, empty strings, False and Date.MinValue. The edit mode,
    ''' the IcSincronizando switch, the handle and the dirty flag keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _dsChaveNfe = String.Empty
        _dsCnpjOuCpf = String.Empty
        _dsDigestValue = String.Empty
        _dsInscricaoEstadual = String.Empty
        _dsJustificativa = String.Empty
        _dsMotivoRejeicao = String.Empty
        _dsProtocolo = String.Empty
        _hrAutorizacao = Date.MinValue
        _hrEmissao = Date.MinValue
        _icFoiBaixadoXml = False
        _icSincronizado = False
        _nmPessoaEmitente = String.Empty
        _noNota = 0
        _noNsu = 0
        _noSituacaoNfe = 0
        _noTipoEvento = 0
        _noTipoOperacao = 0
        _noVersaoLeiaute = 0
        _vlTotal = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True once any tracked setter has changed a value since the last _consultar, or since
    ''' creation when no load has happened yet.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle used by later data-access calls. The cached event record from _eventoNfe
    ''' keeps the handle it was built with until Contexto.IdConexao changes.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Needs at least one of user code, NSU or access key; with 0, 0 and an empty key it throws
    ''' before touching the database. The other DAL filters get neutral values (empty strings,
    ''' Date.MinValue, -1 and 0). Only the first returned row is read; when none comes back every
    ''' field keeps its current value.
    ''' </summary>
    Friend Sub _consultar()
        If CdPessoaUsuaria = 0 AndAlso NoNsu = 0 AndAlso DsChaveNfe = String.Empty Then Throw New Exception("Erro na consulta da ManifestacaoNFe, não foi informado o código para pesquisa")

        Dim ManifestacaoNFeDAl As IManifestacaoNFeDAL = FabricaDeDados.FabricarManifestacaoNfeDAL
        Dim Leitor As DbDataReader = Nothing

        Try
            Leitor = ManifestacaoNFeDAl._consultar(BDados, CdPessoaUsuaria, NoNsu, DsChaveNfe, "", Date.MinValue, Date.MinValue, -1, "", 0, 0, -1, 0)

            ' Each column goes through its property, with DBNull turned into 0, an empty string,
            ' False or Date.MinValue. The setters raise the dirty flag, and it is cleared right
            ' after.
            If Leitor.Read Then
                If Not Leitor("Cd_PessoaUsuaria") Is DBNull.Value Then CdPessoaUsuaria = CInt(Leitor("Cd_PessoaUsuaria")) Else CdPessoaUsuaria = 0
                If Not Leitor("Ds_ChaveNfe") Is DBNull.Value Then DsChaveNfe = CStr(Leitor("Ds_ChaveNfe")) Else DsChaveNfe = String.Empty
                If Not Leitor("Ds_CnpjOuCpf") Is DBNull.Value Then DsCnpjOuCpf = CStr(Leitor("Ds_CnpjOuCpf")) Else DsCnpjOuCpf = String.Empty
                If Not Leitor("Ds_DigestValue") Is DBNull.Value Then DsDigestValue = CStr(Leitor("Ds_DigestValue")) Else DsDigestValue = String.Empty
                If Not Leitor("Ds_InscricaoEstadual") Is DBNull.Value Then DsInscricaoEstadual = CStr(Leitor("Ds_InscricaoEstadual")) Else DsInscricaoEstadual = String.Empty
                If Not Leitor("Ds_Justificativa") Is DBNull.Value Then DsJustificativa = CStr(Leitor("Ds_Justificativa")) Else DsJustificativa = String.Empty
                If Not Leitor("Ds_MotivoRejeicao") Is DBNull.Value Then DsMotivoRejeicao = CStr(Leitor("Ds_MotivoRejeicao")) Else DsMotivoRejeicao = String.Empty
                If Not Leitor("Ds_Protocolo") Is DBNull.Value Then DsProtocolo = CStr(Leitor("Ds_Protocolo")) Else DsProtocolo = String.Empty
                If Not Leitor("Hr_Autorizacao") Is DBNull.Value Then HrAutorizacao = CDate(Leitor("Hr_Autorizacao")) Else HrAutorizacao = Date.MinValue
                If Not Leitor("Hr_Emissao") Is DBNull.Value Then HrEmissao = CDate(Leitor("Hr_Emissao")) Else HrEmissao = Date.MinValue
                If Not Leitor("Ic_FoiBaixadoXml") Is DBNull.Value Then IcFoiBaixadoXml = CBool(Leitor("Ic_FoiBaixadoXml")) Else IcFoiBaixadoXml = False
                If Not Leitor("Ic_Sincronizado") Is DBNull.Value Then IcSincronizado = CBool(Leitor("Ic_Sincronizado")) Else IcSincronizado = False
                If Not Leitor("Nm_PessoaEmitente") Is DBNull.Value Then NmPessoaEmitente = CStr(Leitor("Nm_PessoaEmitente")) Else NmPessoaEmitente = String.Empty
                If Not Leitor("No_Nota") Is DBNull.Value Then NoNota = CInt(Leitor("No_Nota")) Else NoNota = 0
                If Not Leitor("No_Nsu") Is DBNull.Value Then NoNsu = CInt(Leitor("No_Nsu")) Else NoNsu = 0
                If Not Leitor("No_SituacaoNfe") Is DBNull.Value Then NoSituacaoNfe = CInt(Leitor("No_SituacaoNfe")) Else NoSituacaoNfe = 0
                If Not Leitor("No_TipoEvento") Is DBNull.Value Then NoTipoEvento = CInt(Leitor("No_TipoEvento")) Else NoTipoEvento = 0
                If Not Leitor("No_TipoOperacao") Is DBNull.Value Then NoTipoOperacao = CInt(Leitor("No_TipoOperacao")) Else NoTipoOperacao = 0
                If Not Leitor("No_VersaoLeiaute") Is DBNull.Value Then NoVersaoLeiaute = CDec(Leitor("No_VersaoLeiaute")) Else NoVersaoLeiaute = 0
                If Not Leitor("Vl_Total") Is DBNull.Value Then VlTotal = CDec(Leitor("Vl_Total")) Else VlTotal = 0
                If Not Leitor("No_CheckSum") Is DBNull.Value Then NoCheckSum = CInt(Leitor("No_CheckSum")) Else NoCheckSum = 0
            End If

            ' The object now mirrors the stored row, so it is marked clean even though the setters
            ' above flagged it.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Leitor stays Nothing when the DAL call itself throws, hence the check; otherwise the
            ' reader is closed on both success and failure.
            If Leitor IsNot Nothing Then Leitor.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Chooses insert or update. With no explicit edit mode, a negative NSU marks a record imported
    ''' from a file (see _salvarXmlNfe) and is looked up by user and access key; any other NSU is
    ''' looked up by user and NSU. Example: NoNsu -4 with an existing row for that key goes to
    ''' _alterar; NoNsu 120 with no row for that user goes to _incluir.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.INCLUSAO Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERACAO Then
                _alterar()
            Else
                Dim ManifestacaoNFeDAl As IManifestacaoNFeDAL = FabricaDeDados.FabricarManifestacaoNfeDAL
                If NoNsu < 0 Then
                    If ManifestacaoNFeDAl._existePelaChave(BDados, CdPessoaUsuaria, DsChaveNfe) Then
                        _alterar()
                    Else
                        _incluir()
                    End If
                Else
                    If ManifestacaoNFeDAl._existe(BDados, CdPessoaUsuaria, NoNsu) Then
                        _alterar()
                    Else
                        _incluir()
                    End If
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs _validar first, so a validation error stops the insert before the DAL receives the
    ''' object.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim ManifestacaoNFeDAl As IManifestacaoNFeDAL = FabricaDeDados.FabricarManifestacaoNfeDAL
            _validar()
            ManifestacaoNFeDAl._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes only when the stored row differs from this object. _validar runs before the
    ''' comparison, so a validation error throws even when nothing changed.
    ''' </summary>
    Friend Function _alterar() As Object
        Try
            _validar()
            Dim ManifestacaoNFeDAl As IManifestacaoNFeDAL = FabricaDeDados.FabricarManifestacaoNfeDAL
            ' Reads the current row into a copy and leaves early when every compared field
            ' matches, so unchanged data is never written again.
            If Not _registroFoiAlterado() Then Exit Function
            ManifestacaoNFeDAl._alterar(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by user and NSU only; the access key plays no part, so a row known only by its key
    ''' needs its NSU set first.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim ManifestacaoNFeDAl As IManifestacaoNFeDAL = FabricaDeDados.FabricarManifestacaoNfeDAL
            ManifestacaoNFeDAl._excluir(BDados, CdPessoaUsuaria, NoNsu)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone carries this object's user, NSU and key, so its _consultar finds the same row.
    ''' When no row is found the clone keeps the copied values, compares equal, and _alterar skips
    ''' the write.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim ObjetoDoBanco As ManifestacaoNFeBO = _clonarObjeto()
        ObjetoDoBanco._consultar()
        Return Not _objetoEIgual(ObjetoDoBanco)
    End Function

    ''' <summary>
    ''' Copies every compared property onto a new object sharing the same handle; NoCheckSum, the
    ''' edit mode and IcSincronizando are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ManifestacaoNFeBO
        Dim Clone As ManifestacaoNFeBO
        Clone = New ManifestacaoNFeBO(BDados)
        With Clone
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DsChaveNfe = DsChaveNfe
            .DsCnpjOuCpf = DsCnpjOuCpf
            .DsDigestValue = DsDigestValue
            .DsInscricaoEstadual = DsInscricaoEstadual
            .DsJustificativa = DsJustificativa
            .DsMotivoRejeicao = DsMotivoRejeicao
            .DsProtocolo = DsProtocolo
            .HrAutorizacao = HrAutorizacao
            .HrEmissao = HrEmissao
            .IcFoiBaixadoXml = IcFoiBaixadoXml
            .IcSincronizado = IcSincronizado
            .NmPessoaEmitente = NmPessoaEmitente
            .NoNota = NoNota
            .NoNsu = NoNsu
            .NoSituacaoNfe = NoSituacaoNfe
            .NoTipoEvento = NoTipoEvento
            .NoTipoOperacao = NoTipoOperacao
            .NoVersaoLeiaute = NoVersaoLeiaute
            .VlTotal = VlTotal
        End With
        Return Clone
    End Function

    ''' <summary>
    ''' Compares field by field and stops at the first difference. NoCheckSum is left out, so a
    ''' checksum-only change never counts as a modification.
    ''' </summary>
    Friend Function _objetoEIgual(ManifestacaoNFeBO As ManifestacaoNFeBO) As Boolean
        With ManifestacaoNFeBO
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                Return False
            ElseIf .DsChaveNfe <> DsChaveNfe Then
                Return False
            ElseIf .DsCnpjOuCpf <> DsCnpjOuCpf Then
                Return False
            ElseIf .DsDigestValue <> DsDigestValue Then
                Return False
            ElseIf .DsInscricaoEstadual <> DsInscricaoEstadual Then
                Return False
            ElseIf .DsJustificativa <> DsJustificativa Then
                Return False
            ElseIf .DsMotivoRejeicao <> DsMotivoRejeicao Then
                Return False
            ElseIf .DsProtocolo <> DsProtocolo Then
                Return False
            ElseIf .HrAutorizacao <> HrAutorizacao Then
                Return False
            ElseIf .HrEmissao <> HrEmissao Then
                Return False
            ElseIf Not .IcFoiBaixadoXml = IcFoiBaixadoXml Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            ElseIf .NmPessoaEmitente <> NmPessoaEmitente Then
                Return False
            ElseIf Not .NoNota = NoNota Then
                Return False
            ElseIf Not .NoNsu = NoNsu Then
                Return False
            ElseIf Not .NoSituacaoNfe = NoSituacaoNfe Then
                Return False
            ElseIf Not .NoTipoEvento = NoTipoEvento Then
                Return False
            ElseIf Not .NoTipoOperacao = NoTipoOperacao Then
                Return False
            ElseIf .NoVersaoLeiaute <> NoVersaoLeiaute Then
                Return False
            ElseIf .VlTotal <> VlTotal Then
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Asks the DAL for an identifier using only the handle; dal is passed by reference but not
    ''' reassigned here.
    ''' </summary>
    Private Function _consultarIdentificadorManifestacaoNFe(ByRef dal As IManifestacaoNFeDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Raised by _dFeSefaz and _baixarXmlDoSefaz with plain progress text as documents are handled.
    ''' </summary>
    Public Event AndamentoDoDownload(ByVal DsAndamento As String)

    ''' <summary>
    ''' Connection id for which _eventoNfeBO was built; compared with Contexto.IdConexao on every
    ''' call to _eventoNfe.
    ''' </summary>
    Private _idConexaoCarregada As Integer
    Private _eventoNfeBO As EventoNFeBO
    ''' <summary>
    ''' Builds one EventoNFeBO on first use and reuses it for every event in a download, rebuilding
    ''' it when it is missing or Contexto.IdConexao has changed. Because it is reused, any field a
    ''' new event does not set keeps the previous event's value.
    ''' </summary>
    Private Function _eventoNfe() As EventoNFeBO
        If _eventoNfeBO Is Nothing Or Not _idConexaoCarregada = Contexto.IdConexao Then
            _eventoNfeBO = New EventoNFeBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If
        Return _eventoNfeBO
    End Function
#End Region

    ''' <summary>
    ''' Called by _incluir and _alterar before any write. Failures are thrown together as one
    ''' ErroValidacaoException that carries ListaExceptionValidacaoVO and names the access key in
    ''' its message.
    ''' </summary>
    Private Sub _validar()
#Region "Instanciando objetos"
        Dim ManifestacaoNFeBO As IManifestacaoNFeDAL = FabricaDeDados.FabricarManifestacaoNfeDAL
#End Region

#Region "Declarando variaveis"
        Dim ListaExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim ExisteErro As Boolean = False
#End Region

#Region "Validando"
        'Validando se o VO que enviou esta sincronizando a info do banco ou se esta alterando um registro no programa
        If IcSincronizando Then Exit Sub
#End Region

#Region "Disparando erro de validação"

        If ExisteErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", DsChaveNfe.ToString), Nothing, ListaExceptionValidacaoVO)
        End If
#End Region
    End Sub

    ''' <summary>
    ''' Downloads the documents addressed to the company from the national distribution service,
    ''' page by page. Summaries and events are stored here, and full invoices go through
    ''' SalvarBancoHospedadoBriviLio. Raises AndamentoDoDownload as it goes.
    ''' </summary>
    Friend Function _dFeSefaz(ByVal NoNSU As Integer) As Boolean

        ' Raised before any lookup, so listeners see it even when the company checks below throw.
        RaiseEvent AndamentoDoDownload("Eniciando o Download da Nota Fiscal...")

        ' The machine name picks the environment passed on when full invoices are saved; the
        ' distribution request itself is always built for production. Names shorter than eight
        ' characters are settled before the Substring(0, 8) test, so that call never sees a short
        ' name. Example: a five-character name selects Producao, while a nine-character name
        ' starting with the listed eight-character prefix selects Homologacao.
        Dim tipoAmbiente As TipoAmbiente
        If My.Computer.Name = "DEVPC01" Then
            tipoAmbiente = TipoAmbiente.Homologacao
        ElseIf My.Computer.Name.Length < 8 Then
            tipoAmbiente = TipoAmbiente.Producao
        ElseIf My.Computer.Name = "DEVPC-002" OrElse
            My.Computer.Name = "DEVPC-003" OrElse
            My.Computer.Name.Substring(0, 8) = "DEVPC-04" OrElse
            My.Computer.Name = "DEVPC-005" OrElse
                My.Computer.Name = "QAPC-0006" Then

            tipoAmbiente = TipoAmbiente.Homologacao

        Else
            tipoAmbiente = TipoAmbiente.Producao

        End If

        ' The company's person, city and UF are fetched in turn and each missing link throws, so
        ' the UF code used for the request comes from a complete chain.
        Dim EmitenteNota As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        If (EmitenteNota Is Nothing) Then
            Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
        End If
        'Obtendo Cidade
        Dim CidadeNota As CidadeBO = EmitenteNota._obterCidade(False)
        If (CidadeNota Is Nothing) Then
            Throw New Exception("Não possivel obter a Cidade na Nota de Saida")
        End If
        'Obtendo UF
        Dim UF As UFBO = CidadeNota._obterUF(False)
        If (UF Is Nothing) Then
            Throw New Exception("Não possivel obter a UF na Nota de Saida")
        End If

        ' NoNSU 0 means continue from the last NSU stored for the current Contexto user with the
        ' flag False; any other value starts there with the flag True. Every later page is
        ' requested with False.
        Dim nsu As Integer
        Dim ReadingPastTension As Boolean
        If NoNSU = 0 Then
            nsu = _obterUltimoNsu()
            ReadingPastTension = False
        Else
            nsu = NoNSU
            ReadingPastTension = True
        End If

        ' VB treats an empty string as equal to Nothing, so an empty certificate stops the
        ' download as well, before any request is sent.
        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        ' The CNPJ or CPF is sent with dots, slashes and hyphens removed; for example
        ' 11.111.111/1111-11 becomes 11111111111111.
        Dim distDFeInt As New distDFeInt(
            TipoAmbiente.Producao,
            EmitenteNota.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""),
            EmitenteNota._obterCidade(False)._obterUF(False).CdUfIBGE,
            nsu,
            ReadingPastTension
            )

        Dim retDistDFeInt As retDistDFeInt

        ' Each pass requests one page. Only status 138 is processed; with any other status the
        ' page is skipped, but the next request still starts from the returned ultNSU.
        Do
            retDistDFeInt = distDFeInt.Consultar(
                EmitenteNota._obterCidade(False)._obterUF(False).CdUfIBGE, Contexto.CertificadoBO.DsCertificado)

            If retDistDFeInt.cStat = "138" Then

                ' Each docZip holds one gzip-compressed XML document together with its schema name
                ' and NSU.
                For Each retDistDFeIntLoteDistDFeIntDocZip As retDistDFeIntLoteDistDFeIntDocZip In retDistDFeInt.loteDistDFeInt.docZip

                    Dim Origem As Stream
                    Dim Compactado As GZipStream
                    Dim XmlNfe As String

                    ' The StreamReader detects the encoding, defaulting to UTF-8, and disposing it
                    ' also closes the gzip and memory streams beneath it.
                    Origem = New MemoryStream(retDistDFeIntLoteDistDFeIntDocZip.Value)
                    Compactado = New GZipStream(Origem, CompressionMode.Decompress)

                    Try

                        Using Descompactado As New StreamReader(Compactado)
                            XmlNfe = Descompactado.ReadToEnd()
                        End Using

                        ' The schema name decides where the document is stored. Names are matched
                        ' exactly, so an unlisted version string falls to Case Else.
                        Select Case retDistDFeIntLoteDistDFeIntDocZip.schema

                            ' An invoice summary: its fields fill this object and _salvar inserts
                            ' or updates the row for this user and NSU.
                            Case "resNFe_v1.00.xsd"
                                Dim NotaEmitente As resNFe = Util.Deserializar(Of resNFe)(XmlNfe)

                                With Me
                                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                                    .NoTipoEvento = 0
                                    .NoSituacaoNfe = NotaEmitente.cSitNFe
                                    .DsProtocolo = NotaEmitente.nProt
                                    .HrAutorizacao = NotaEmitente.dhRecbto
                                    ' The digest bytes are stored as Base64 text.
                                    .DsDigestValue = Convert.ToBase64String(NotaEmitente.digVal)
                                    ' vNF arrives with a dot as decimal separator. It is changed
                                    ' to a comma and converted to Decimal implicitly with the
                                    ' current culture, so it reads correctly where the comma is
                                    ' the decimal separator; "150.75" becomes "150,75", which is
                                    ' 150.75 under such a culture.
                                    .VlTotal = NotaEmitente.vNF.Replace(".", ",")
                                    .NoTipoOperacao = NotaEmitente.tpNF
                                    .HrEmissao = NotaEmitente.dhEmi
                                    .DsInscricaoEstadual = NotaEmitente.IE
                                    .DsCnpjOuCpf = NotaEmitente.Item
                                    .DsChaveNfe = NotaEmitente.chNFe
                                    .NoVersaoLeiaute = NotaEmitente.versao
                                    .NoNsu = retDistDFeIntLoteDistDFeIntDocZip.NSU
                                    .NmPessoaEmitente = NotaEmitente.xNome.Trim.ToUpper
                                    ' The invoice number is the nine characters starting at index
                                    ' 25 of the access key, converted implicitly to Integer.
                                    .NoNota = NotaEmitente.chNFe.Substring(25, 9)
                                    ._salvar()
                                End With
                                RaiseEvent AndamentoDoDownload("Concluido o Download da Nota Fiscal com o Nsu :" & retDistDFeIntLoteDistDFeIntDocZip.NSU.ToString)

                            ' Full invoice, older layout: saved to the hosted store as a
                            ' third-party invoice; any failure here is ignored and the loop moves
                            ' on.
                            Case "procNFe_v1.00.xsd"
                                Dim NotaDownload As TNfeProc
                                Try
                                    NotaDownload = Util.Deserializar(Of TNfeProc)(XmlNfe)
                                    NotaDownload.SalvarBancoHospedadoBriviLio(tipoAmbiente,
                                                                            Comum.Enumerador.TipoNF.NFeEmissaoTerceiro)
                                Catch ex As Exception
                                    'Ja deve ter sido baixado a nota no ambiente de producao bem como ja deve estar no banco hospedado
                                End Try

                            ' Full invoice, newer layout: the same save, but a failure reaches the
                            ' outer handler and, unless it is the one XML message handled there,
                            ' ends the whole download.
                            Case "procNFe_v3.10.xsd"
                                Dim NotaDownload As TNfeProc = Util.Deserializar(Of TNfeProc)(XmlNfe)
                                NotaDownload.SalvarBancoHospedadoBriviLio(tipoAmbiente,
                                                                        Comum.Enumerador.TipoNF.NFeEmissaoTerceiro)

                            ' Event summaries fill the shared record from _eventoNfe and save it;
                            ' the two schema names are handled the same way.
                            Case "resEvento_1.00.xsd"
                                Dim evento As resEvento = Util.Deserializar(Of resEvento)(XmlNfe)

                                With _eventoNfe()
                                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                                    .NoTipoEvento = evento.tpEvento
                                    .HrEvento = evento.dhEvento
                                    .DsProtocolo = evento.nProt
                                    .HrAutorizacao = evento.dhRecbto
                                    .DsCnpjOuCpf = evento.Item
                                    .DsChaveNfe = evento.chNFe
                                    .NoVersaoLeiaute = evento.versao
                                    .NoNsu = retDistDFeIntLoteDistDFeIntDocZip.NSU
                                    .NoNota = evento.chNFe.Substring(25, 9)
                                    .NoSequenciaEvento = evento.nSeqEvento
                                    .DsEvento = evento.xEvento

                                    ._salvar()
                                End With
                                RaiseEvent AndamentoDoDownload("Concluido o Download da Nota Fiscal com o Nsu :" & retDistDFeIntLoteDistDFeIntDocZip.NSU.ToString)

                            Case "resEvento_v1.00.xsd"
                                Dim eventoV100 As resEvento = Util.Deserializar(Of resEvento)(XmlNfe)

                                With _eventoNfe()
                                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                                    .NoTipoEvento = eventoV100.tpEvento
                                    .HrEvento = eventoV100.dhEvento
                                    .DsProtocolo = eventoV100.nProt
                                    .HrAutorizacao = eventoV100.dhRecbto
                                    .DsCnpjOuCpf = eventoV100.Item
                                    .DsChaveNfe = eventoV100.chNFe
                                    .NoVersaoLeiaute = eventoV100.versao
                                    .NoNsu = retDistDFeIntLoteDistDFeIntDocZip.NSU
                                    .NoNota = eventoV100.chNFe.Substring(25, 9)
                                    .NoSequenciaEvento = eventoV100.nSeqEvento
                                    .DsEvento = eventoV100.xEvento

                                    ._salvar()
                                End With
                                RaiseEvent AndamentoDoDownload("Concluido o Download da Nota Fiscal com o Nsu :" & retDistDFeIntLoteDistDFeIntDocZip.NSU.ToString)

                            ' Full event: protocol, registration time and description come from
                            ' the service's reply part, the rest from the event part. After the
                            ' event record is saved, the event also stores itself through
                            ' SalvarNoBanco.
                            Case "procEventoNFe_v1.00.xsd"
                                Dim eventoDownload As TProcEvento = Util.Deserializar(Of TProcEvento)(XmlNfe)
                                With _eventoNfe()
                                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                                    .NoTipoEvento = eventoDownload.evento.infEvento.tpEvento
                                    .HrEvento = eventoDownload.evento.infEvento.dhEvento
                                    .DsProtocolo = eventoDownload.retEvento.infEvento.nProt
                                    .HrAutorizacao = eventoDownload.retEvento.infEvento.dhRegEvento
                                    .DsCnpjOuCpf = eventoDownload.evento.infEvento.Item
                                    .DsChaveNfe = eventoDownload.evento.infEvento.chNFe
                                    .NoVersaoLeiaute = eventoDownload.versao
                                    .NoNsu = retDistDFeIntLoteDistDFeIntDocZip.NSU
                                    .NoNota = eventoDownload.evento.infEvento.chNFe.Substring(25, 9)
                                    .NoSequenciaEvento = eventoDownload.evento.infEvento.nSeqEvento
                                    .DsEvento = eventoDownload.retEvento.infEvento.xEvento
                                    ._salvar()
                                End With
                                eventoDownload.SalvarNoBanco()
                                RaiseEvent AndamentoDoDownload("Concluido o Download da Nota Fiscal com o Nsu :" & retDistDFeIntLoteDistDFeIntDocZip.NSU.ToString)

                            ' An unknown schema only shows a message box; the document is skipped
                            ' and the loop continues.
                            Case Else
                                MsgBox("Schema desconhecido (manifestação): " + retDistDFeIntLoteDistDFeIntDocZip.schema)

                        End Select

                    Catch ex As Exception
                        ' This one deserialization message is shown and the document skipped; any
                        ' other error is rethrown and stops the whole download.
                        If ex.Message = "Erro no documento XML (1, 274)." Then
                            MsgBox("Erro :" & ex.Message)
                        Else
                            Throw ex

                        End If
                    End Try

                Next

            End If

            ' The next page starts from ultNSU of the last answer with the flag off. The loop ends
            ' once ultNSU equals maxNSU or the status is 137; with ultNSU 50 and maxNSU 80 another
            ' page is fetched starting at 50.
            distDFeInt = New distDFeInt(
                TipoAmbiente.Producao,
                EmitenteNota.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""),
                EmitenteNota._obterCidade(False)._obterUF(False).CdUfIBGE,
                Convert.ToInt32(retDistDFeInt.ultNSU),
                False
            )

        Loop While retDistDFeInt.maxNSU <> retDistDFeInt.ultNSU And
            retDistDFeInt.cStat <> "137"

        ' Only reached when every page was handled; failures surface as exceptions instead of
        ' False.
        Return True
    End Function

    ''' <summary>
    ''' Sends one manifestation event for this record's access key, always to production, with
    ''' DsJustificativa as its text. The answer is written back onto this object and saved with
    ''' _alterar in every outcome, and only the first entry of retEvento is examined.
    ''' </summary>
    Friend Function _manifestarSefaz(Evento As TEventoInfEventoDetEventoDescEvento) As Boolean
        Dim tipoAmbiente = BriviLio.ValorNFe.TipoAmbiente.Producao

        Dim EmitenteNota As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        If (EmitenteNota Is Nothing) Then
            Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
        End If
        'Obtendo Cidade
        Dim CidadeNota As CidadeBO = EmitenteNota._obterCidade(False)
        If (CidadeNota Is Nothing) Then
            Throw New Exception("Não possivel obter a Cidade na Nota de Saida")
        End If
        'Obtendo UF
        Dim UF As UFBO = CidadeNota._obterUF(False)
        If (UF Is Nothing) Then
            Throw New Exception("Não possivel obter a UF na Nota de Saida")
        End If

        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        ' The event is built from the company's unformatted CNPJ or CPF and uses the stored
        ' certificate.
        Dim eventoManifestacaoNfe As New TEnvEvento(
            EmitenteNota.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""),
            tipoAmbiente,
            DsChaveNfe,
            DsJustificativa,
            Evento,
            Contexto.CertificadoBO.DsCertificado
        )

        Dim retEvento As TRetEnvEvento = eventoManifestacaoNfe.Enviar(EmitenteNota._obterCidade(False)._obterUF(False).CdUfIBGE,
                                                                      tipoAmbiente,
                                                                      False,
                                                                      Contexto.CertificadoBO.DsCertificado,
                                                                      Contexto.CertificadoBO.NoVersaoTLS,
                                                                      False)

        ' The batch was processed, so the first event's status decides. Status 135 counts as
        ' success and clears any earlier rejection text.
        If retEvento.cStat = "128" Then 'Lote de Evento Processado
            If retEvento.retEvento(0).infEvento.cStat = 135 Then
                NoTipoEvento = retEvento.retEvento(0).infEvento.tpEvento
                NoSituacaoNfe = retEvento.retEvento(0).infEvento.cStat
                DsMotivoRejeicao = String.Empty
                _alterar()
                Return True
            ElseIf retEvento.retEvento(0).infEvento.cStat = 573 And retEvento.retEvento(0).infEvento.xMotivo = "Rejeicao: Duplicidade de evento" Then
                NoTipoEvento = retEvento.retEvento(0).infEvento.tpEvento
                NoSituacaoNfe = retEvento.retEvento(0).infEvento.cStat
                DsMotivoRejeicao = retEvento.retEvento(0).infEvento.xMotivo & " - Status " & retEvento.retEvento(0).infEvento.cStat
                IcFoiBaixadoXml = False
                _alterar()
                Return True
            Else
                ' Any other event status records the reason and status and returns False.
                DsMotivoRejeicao = retEvento.retEvento(0).infEvento.xMotivo & " - Status " & retEvento.retEvento(0).infEvento.cStat
                NoSituacaoNfe = retEvento.retEvento(0).infEvento.cStat
                _alterar()
                Return False
            End If

        Else
            ' The batch was not processed: the batch-level reason is recorded, plus the event
            ' status when the answer carries event entries.
            DsMotivoRejeicao = retEvento.xMotivo & " - Status " & retEvento.cStat
            If Not retEvento.retEvento Is Nothing Then NoSituacaoNfe = retEvento.retEvento(0).infEvento.cStat
            _alterar()
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same flow as the other overload, except that the key sent comes from DsChave while _alterar
    ''' still saves the row identified by this object's user, NSU and key. A duplicate event sets
    ''' IcFoiBaixadoXml to True, and the author-mismatch rejection throws before anything is
    ''' recorded.
    ''' </summary>
    Friend Function _manifestarSefaz(Evento As TEventoInfEventoDetEventoDescEvento, DsChave As String) As Boolean
        Dim tipoAmbiente = BriviLio.ValorNFe.TipoAmbiente.Producao

        Dim EmitenteNota As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        If (EmitenteNota Is Nothing) Then
            Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
        End If
        'Obtendo Cidade
        Dim CidadeNota As CidadeBO = EmitenteNota._obterCidade(False)
        If (CidadeNota Is Nothing) Then
            Throw New Exception("Não possivel obter a Cidade na Nota de Saida")
        End If
        'Obtendo UF
        Dim UF As UFBO = CidadeNota._obterUF(False)
        If (UF Is Nothing) Then
            Throw New Exception("Não possivel obter a UF na Nota de Saida")
        End If

        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        Dim eventoManifestacaoNfe As New TEnvEvento(
            EmitenteNota.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""),
            tipoAmbiente,
            DsChave,
            DsJustificativa,
            Evento,
            Contexto.CertificadoBO.DsCertificado
        )

        Dim retEvento As TRetEnvEvento = eventoManifestacaoNfe.Enviar(EmitenteNota._obterCidade(False)._obterUF(False).CdUfIBGE,
                                                                      tipoAmbiente,
                                                                      False,
                                                                      Contexto.CertificadoBO.DsCertificado,
                                                                      Contexto.CertificadoBO.NoVersaoTLS,
                                                                      False)

        If retEvento.cStat = "128" Then 'Lote de Evento Processado
            If retEvento.retEvento(0).infEvento.cStat = 135 Then
                NoTipoEvento = retEvento.retEvento(0).infEvento.tpEvento
                NoSituacaoNfe = retEvento.retEvento(0).infEvento.cStat
                DsMotivoRejeicao = String.Empty
                _alterar()
                Return True
            ElseIf retEvento.retEvento(0).infEvento.cStat = 573 And retEvento.retEvento(0).infEvento.xMotivo = "Rejeicao: Duplicidade de evento" Then
                NoTipoEvento = retEvento.retEvento(0).infEvento.tpEvento
                NoSituacaoNfe = retEvento.retEvento(0).infEvento.cStat
                DsMotivoRejeicao = retEvento.retEvento(0).infEvento.xMotivo & " - Status " & retEvento.retEvento(0).infEvento.cStat
                IcFoiBaixadoXml = True 'Realmente foi baixado na pratica, mas na teoria nao
                _alterar()
                Return True
            Else
                ' Both sides go through ToUpper, so the match ignores case. Throwing here leaves
                ' this object and its row unchanged.
                If retEvento.retEvento(0).infEvento.xMotivo.ToUpper = "Rejeicao: O autor do evento diverge do destinatario da NF-e".ToUpper Then
                    Throw New Exception(retEvento.retEvento(0).infEvento.xMotivo & " - Status " & retEvento.retEvento(0).infEvento.cStat)
                End If
                DsMotivoRejeicao = retEvento.retEvento(0).infEvento.xMotivo & " - Status " & retEvento.retEvento(0).infEvento.cStat
                NoSituacaoNfe = retEvento.retEvento(0).infEvento.cStat
                _alterar()
                Return False
            End If

        Else
            DsMotivoRejeicao = retEvento.xMotivo & " - Status " & retEvento.cStat
            If Not retEvento.retEvento Is Nothing Then NoSituacaoNfe = retEvento.retEvento(0).infEvento.cStat
            _alterar()
            Return False
        End If
    End Function

    ''' <summary>
    ''' Imports an NF-e XML file: the protocol and invoice parts fill this object, which is saved
    ''' under a negative NSU, and the file is then parsed again and saved to the hosted store. The
    ''' local row is written first, so a failure in the hosted save leaves it in place.
    ''' </summary>
    Friend Function _salvarXmlNfe(DsCaminhoXml As String) As Boolean
        Dim MeuXml As String = File.ReadAllText(DsCaminhoXml)

        Dim XmlNfe As TNfeProc = Util.Deserializar(Of TNfeProc)(MeuXml)

        Dim tipoAmbiente As TipoAmbiente
        If My.Computer.Name = "DEVPC01" Then
            tipoAmbiente = TipoAmbiente.Homologacao
        ElseIf My.Computer.Name.Length < 8 Then
            tipoAmbiente = TipoAmbiente.Producao
        ElseIf My.Computer.Name = "DEVPC-002" OrElse
            My.Computer.Name = "DEVPC-003" OrElse
            My.Computer.Name.Substring(0, 8) = "DEVPC-04" OrElse
            My.Computer.Name = "DEVPC-005" OrElse
                My.Computer.Name = "QAPC-0006" Then
            tipoAmbiente = TipoAmbiente.Homologacao
        Else
            tipoAmbiente = TipoAmbiente.Producao

        End If

        With Me
            .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
            .NoTipoEvento = 0
            .NoNota = XmlNfe.protNFe.infProt.chNFe.Substring(25, 9)
            ' A file import is always recorded with situation 100, whatever the file contains.
            .NoSituacaoNfe = 100
            .DsProtocolo = XmlNfe.protNFe.infProt.nProt
            .HrAutorizacao = XmlNfe.protNFe.infProt.dhRecbto
            .DsDigestValue = Convert.ToBase64String(XmlNfe.protNFe.infProt.digVal)
            .VlTotal = XmlNfe.NFe.infNFe.total.ICMSTot.vNF.Replace(".", ",")
            .NoTipoOperacao = XmlNfe.NFe.infNFe.ide.tpNF
            .HrEmissao = XmlNfe.NFe.infNFe.ide.dhEmi
            .DsInscricaoEstadual = XmlNfe.NFe.infNFe.emit.IE
            .DsCnpjOuCpf = XmlNfe.NFe.infNFe.emit.Item
            ' The access key is the infNFe Id with the text NFe removed; Replace removes every
            ' occurrence, not only a leading one.
            .DsChaveNfe = XmlNfe.NFe.infNFe.Id.Replace("NFe", "")
            .NoVersaoLeiaute = XmlNfe.NFe.infNFe.versao
            ' Imported files get a negative NSU so their rows cannot share a number with NSUs from
            ' the national service. Examples: smallest stored NSU 5 gives -5, and -3 gives -4.
            ' Zero gives -1.
            .NoNsu = _obterMenorNsuParaSavalNoBanco()
            If .NoNsu <= 0 Then
                .NoNsu -= 1
            Else
                .NoNsu *= (-1)
            End If
            .NmPessoaEmitente = XmlNfe.NFe.infNFe.emit.xNome
            ._salvar()
        End With

        ' A second deserialization gives a separate object for the hosted save.
        Dim NotaDownload As TNfeProc = Util.Deserializar(Of TNfeProc)(MeuXml)

        NotaDownload.SalvarBancoHospedadoBriviLio(tipoAmbiente,
                                                Comum.Enumerador.TipoNF.NFeEmissaoTerceiro)

        Return True
    End Function

    ''' <summary>
    ''' Shows the DANFE for this record's key over the record's connection; it returns True whenever
    ''' GetDANFe returns without throwing.
    ''' </summary>
    Friend Function _visualizarDanfe(IcNotaDeEntrada As Boolean) As Boolean
        _visualizarDanfe = False
        Dim DANFe As New DANFe
        DANFe.GetDANFe(BDados.Conexao, DsChaveNfe, IcNotaDeEntrada)

        _visualizarDanfe = True
        Return _visualizarDanfe
    End Function

    ''' <summary>
    ''' Exports the stored XML for this record's user and key to DsCaminho; returns True on success
    ''' and rethrows any failure.
    ''' </summary>
    Friend Function _baixarXml(ByRef DsConexaoLocal As SqlConnection,
                               DsCaminho As String,
                               CdTipoNF As Integer) As Boolean
        _baixarXml = False

        Try

            TNfeProc.BaixarXml(DsConexaoLocal,
                               Me.CdPessoaUsuaria,
                               CdTipoNF,
                               Me.DsChaveNfe,
                               DsCaminho)
            _baixarXml = True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Walks NSUs one at a time from the given NSU up to maxNSU of the latest answer, asking for
    ''' each with the flag True. Each document found updates this object, and after each NSU the
    ''' company's last NSU is stored so a later run can resume. The parameter CdPessoaUsuaria
    ''' shadows the property: inside With Me, .CdPessoaUsuaria is the property and the bare name is
    ''' the parameter.
    ''' </summary>
    Friend Function _baixarXmlDoSefaz(ByVal CdPessoaUsuaria As Integer, ByVal NSU As Integer) As Boolean
        Dim ManifestacaoNFeDAl As IManifestacaoNFeDAL = BriviLio.Valor.FabricaDeDados.FabricarManifestacaoNfeDAL
        Dim TipoAmbienteEmUso As TipoAmbiente

        'Especificando o tipo do ambiente que é 1 para Produção e 2 para homologação
        If My.Computer.Name = "DEVPC01" Then
            TipoAmbienteEmUso = TipoAmbiente.Homologacao
        ElseIf My.Computer.Name.Length < 8 Then
            TipoAmbienteEmUso = TipoAmbiente.Producao
        ElseIf My.Computer.Name = "DEVPC-002" OrElse
            My.Computer.Name = "DEVPC-003" OrElse
            My.Computer.Name.Substring(0, 8) = "DEVPC-04" OrElse
            My.Computer.Name = "DEVPC-005" OrElse
                My.Computer.Name = "QAPC-0006" Then
            TipoAmbienteEmUso = TipoAmbiente.Homologacao
        Else
            TipoAmbienteEmUso = TipoAmbiente.Producao
        End If

        'Obtendo Pessoa
        Dim EmitenteNota As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        If (EmitenteNota Is Nothing) Then
            Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
        End If
        'Obtendo Cidade
        Dim CidadeNota As CidadeBO = EmitenteNota._obterCidade(False)
        If (CidadeNota Is Nothing) Then
            Throw New Exception("Não possivel obter a Cidade na Nota de Saida")
        End If
        'Obtendo UF
        Dim UF As UFBO = CidadeNota._obterUF(False)
        If (UF Is Nothing) Then
            Throw New Exception("Não possivel obter a UF na Nota de Saida")
        End If

        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        Try

            Dim RetornoDistDFe As retDistDFeInt, DistDFe As distDFeInt
            Do
                ' The UF code is the company's UF, as in _dFeSefaz.
                DistDFe = New distDFeInt(TipoAmbiente.Producao, EmitenteNota.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), UF.CdUfIBGE, NSU, True)
                RetornoDistDFe = DistDFe.Consultar(UF.CdUfIBGE, Contexto.CertificadoBO.DsCertificado)

                ' With this status every document in the page is handled; with any other, the row
                ' for this NSU is reloaded with the key cleared and passed through _alterar.
                If RetornoDistDFe.cStat = "138" Then 'Documento(s) localizado(s)
                    For I As Integer = 0 To RetornoDistDFe.loteDistDFeInt.docZip.Count - 1 'lotesDistribuição
                        RaiseEvent AndamentoDoDownload("Iniciou o download da nota com NSU : " & I.ToString)

                        Dim XML As String

                        ' Schema names are matched with Contains, so every version of a layout
                        ' lands in the same branch.
                        If RetornoDistDFe.loteDistDFeInt.docZip(I).schema.Contains("procNFe") Then
                            XML = Unzip(RetornoDistDFe.loteDistDFeInt.docZip(I).Value)
                            Try
                                ' The full invoice goes to the hosted store first; then the row
                                ' found by the parameter user, the invoice key and the current NSU
                                ' is reloaded and marked downloaded. Any failure here is written
                                ' to the shared error text file and the loop goes on.
                                Dim Xmlzinho As TNfeProc = Util.Deserializar(Of TNfeProc)(XML)
                                Xmlzinho.SalvarBancoHospedadoBriviLio(TipoAmbienteEmUso, Comum.Enumerador.TipoNF.NFeEmissaoTerceiro)
                                If Not Xmlzinho.protNFe.infProt.chNFe.ToString = String.Empty Then
                                    With Me
                                        .CdPessoaUsuaria = CdPessoaUsuaria
                                        .DsChaveNfe = Xmlzinho.protNFe.infProt.chNFe
                                        .NoNsu = NSU
                                        ._consultar()
                                        .IcFoiBaixadoXml = True
                                        ._alterar()
                                    End With
                                End If
                            Catch ex As Exception
                                'O arquivo deve ter sido baixado no ambiente de Producao, logo nao ha necessidade de faer nada
                                Comum.Texto.Escrever(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS, "ManifestacaoErro", ex.Message)
                            End Try

                        ElseIf RetornoDistDFe.loteDistDFeInt.docZip(I).schema.Contains("resNFe") Then
                            ' A summary fills every field and is saved under the document's own
                            ' NSU, with the user taken from Contexto rather than the parameter.
                            XML = Unzip(RetornoDistDFe.loteDistDFeInt.docZip(I).Value)
                            Dim resNFe As resNFe = Util.Deserializar(Of resNFe)(XML)
                            With Me
                                .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                                .NoTipoEvento = 0
                                .NoSituacaoNfe = resNFe.cSitNFe
                                .DsProtocolo = resNFe.nProt
                                .HrAutorizacao = resNFe.dhRecbto
                                .DsDigestValue = Convert.ToBase64String(resNFe.digVal)
                                .VlTotal = resNFe.vNF.Replace(".", ",")
                                .NoTipoOperacao = resNFe.tpNF
                                .HrEmissao = resNFe.dhEmi
                                .DsInscricaoEstadual = resNFe.IE
                                .DsCnpjOuCpf = resNFe.Item
                                .DsChaveNfe = resNFe.chNFe
                                .NoVersaoLeiaute = resNFe.versao
                                .NoNsu = RetornoDistDFe.loteDistDFeInt.docZip(I).NSU
                                .NmPessoaEmitente = resNFe.xNome.Trim.ToUpper
                                .NoNota = resNFe.chNFe.Substring(25, 9)
                                ._salvar()
                            End With

                        ElseIf RetornoDistDFe.loteDistDFeInt.docZip(I).schema.Contains("resEvento") Then
                            ' Event documents are decompressed and deserialized only; nothing is
                            ' saved for them in this method.
                            XML = Unzip(RetornoDistDFe.loteDistDFeInt.docZip(I).Value)
                            Dim resEvento As resEvento = Util.Deserializar(Of resEvento)(XML)

                        ElseIf RetornoDistDFe.loteDistDFeInt.docZip(I).schema.Contains("procEvento") Then
                            XML = Unzip(RetornoDistDFe.loteDistDFeInt.docZip(I).Value)
                            Dim procEvento As TProcEvento = Util.Deserializar(Of TProcEvento)(XML)

                        Else 'Caso seja uma nota sem manifestação
                            ' Any other schema marks the row for the current NSU as downloaded
                            ' without reading the document.
                            With Me
                                .CdPessoaUsuaria = CdPessoaUsuaria
                                .NoNsu = NSU
                                ._consultar()
                                .IcFoiBaixadoXml = True
                                ._alterar()
                            End With
                        End If

                        RaiseEvent AndamentoDoDownload("Concluido o Download")
                    Next
                Else 'Caso não existe o XML completo no servidor nacional
                    With Me
                        .CdPessoaUsuaria = CdPessoaUsuaria
                        .NoNsu = NSU
                        .DsChaveNfe = String.Empty
                        ._consultar()
                        ._alterar()
                    End With
                End If

                'Atualizando a tabela de Empresa
                ManifestacaoNFeDAl._atualizarUltimoNSUEmpresaUsuaria(BDados, Me.CdPessoaUsuaria, NSU)
                ' Moves to the next NSU; the loop ends once it passes maxNSU of the last answer.
                ' With NSU 41 and maxNSU 41, 41 is stored, NSU becomes 42 and the loop stops.
                NSU += 1
            Loop Until NSU > RetornoDistDFe.maxNSU
            Return True

        Catch ex As Exception
            ' These three rejections mark the row as downloaded and record the reason, then return
            ' False. The row is found by the NSU being queried. Any other error propagates.
            If ex.Message = "Rejeicao: Solicitacao fora de prazo, a NF-e nao esta mais disponivel para download" Then
                With Me
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoNsu = NSU
                    ._consultar()
                    .DsMotivoRejeicao = ex.Message
                    .IcFoiBaixadoXml = True
                    ._alterar()
                    Return False
                End With
            ElseIf ex.Message = "Rejeicao: NF-e Cancelada, arquivo indisponivel para download" Then
                With Me
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoNsu = NSU
                    ._consultar()
                    .DsMotivoRejeicao = ex.Message
                    .IcFoiBaixadoXml = True
                    ._alterar()
                    Return False
                End With
            ElseIf ex.Message = "Rejeicao: NF-e indisponivel para download devido a ausencia de Manifestacao do Destinatario" Then
                With Me
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoNsu = NSU
                    ._consultar()
                    .DsMotivoRejeicao = ex.Message
                    .IcFoiBaixadoXml = True
                    ._alterar()
                    Return False
                End With
            Else
                Throw ex
            End If


        End Try

    End Function

    ''' <summary>
    ''' Returns the smallest stored NSU, with only the handle passed as filter; _salvarXmlNfe turns
    ''' it into the next negative NSU.
    ''' </summary>
    Friend Function _obterMenorNsuParaSavalNoBanco() As Integer
        Dim ManifestacaoNFeDAl As IManifestacaoNFeDAL = FabricaDeDados.FabricarManifestacaoNfeDAL
        Try
            Return ManifestacaoNFeDAl._obterMenorNsuParaSavalNoBanco(BDados)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Last NSU stored for the current Contexto user rather than this object's user; _dFeSefaz
    ''' starts from it when called with 0.
    ''' </summary>
    Friend Function _obterUltimoNsu() As Integer
        Dim ManifestacaoNFeDAl As IManifestacaoNFeDAL = FabricaDeDados.FabricarManifestacaoNfeDAL
        Try
            Return ManifestacaoNFeDAl._obterUltimoNsu(BDados, Contexto.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Decompresses a gzip byte array fully in memory and decodes the result as UTF-8; all three
    ''' streams are disposed on exit, including when decompression throws.
    ''' </summary>
    Private Function Unzip(bytes As Byte()) As String
        Using msi = New MemoryStream(bytes)
            Using mso = New MemoryStream()
                Using gs = New GZipStream(msi, CompressionMode.Decompress)
                    gs.CopyTo(mso)
                End Using
                Return Encoding.UTF8.GetString(mso.ToArray())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Copies src to dest in blocks of up to 4096 bytes until Read returns 0; neither stream is
    ''' closed or rewound.
    ''' </summary>
    Private Sub CopiarPara(src As Stream, dest As Stream)
        Dim bytes As Byte() = New Byte(4095) {}
        Dim cnt As Integer

        cnt = src.Read(bytes, 0, bytes.Length)
        Do While cnt <> 0
            dest.Write(bytes, 0, cnt)
            cnt = src.Read(bytes, 0, bytes.Length)
        Loop
    End Sub

End Class
