' Holds one ICMS entry-register row in memory, tracks whether its mapped values changed, and moves
' it to and from storage through the IRegistroDeEntradaICMSDAL that FabricaDeDados builds. Loading
' goes through _consultar (by an eight-value key) or _consultarRegistroDeEntradaICMS (by entry
' number). Both copy reader columns into the properties and then clear the change flag. Saving
' goes through _salvar, which picks _incluir or _alterar from NoEdicaoObjeto or, if neither is
' set, from whether the key already exists; both run _validar first. _alterar writes only when a
' reload of the same key differs from the in-memory values, and _validar rejects an Alterar whose
' NoCheckSum no longer matches the stored one. Every operation uses the BancoDeDados given to the
' constructor or to DefinirBDados.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class RegistroDeEntradaICMSBO

#Region " Atributos "

    Private _cdCfop As Integer 
    Private _cdPessoa As Integer 
    Private _cdPessoaUsuaria As Integer 
    ''' <summary>
    ''' Byte, so any value loaded into it must fit 0 to 255.
    ''' </summary>
    Private _cdTipoNF As Byte 
    Private _dsObservacaoUsuario As String
    Private _dtEscrituracao As Date 
    Private _icSincronizado As Boolean 
    Private _noAno As Integer 
    Private _noDocumentoFiscal As Integer 
    Private _noEntrada As Integer 
    Private _noMes As Integer 
    ''' <summary>
    ''' The required-field checks treat -1 as "not informed" and accept 0, so a zero rate counts as
    ''' a valid key part.
    ''' </summary>
    Private _txIcms As Decimal 
    Private _vlBasCalIcmsNF As Decimal 
    Private _vlBasCalIcmsSTNF As Decimal 
    Private _vlBaseCalculoICMS As Decimal 
    Private _vlContabil As Decimal 
    Private _vlIcms As Decimal 
    Private _vlIcmsNF As Decimal 
    Private _vlIcmsSTNF As Decimal 
    Private _vlIsentasOuNaoTributada As Decimal 
    Private _vlOutras As Decimal 
    Private _cdCgcCpf As String
    Private _dsSiglaUF As String
    Private _dsEspecie As String
    Private _dsSerieSubSerie As String
    Private _dtEmissao As Date 
    ''' <summary>
    ''' Token read from the store and compared in _validar before an Alterar; its setter never
    ''' raises the change flag.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Decides which write path _salvar takes and whether _validar runs the checksum comparison.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao 
    ''' <summary>
    ''' When True, _validar returns at once and skips every check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados as BancoDeDados
    
    ''' <summary>
    ''' Raised by the data setters when a value really changes and cleared after a successful load;
    ''' Limpar writes fields directly and leaves it as it is.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

    Private _idConexaoCarregada As Integer
    
#Region " Construtor "

    ''' <summary>
    ''' Friend constructor, so instances are created inside this assembly; it only keeps the
    ''' reference, and every DAL call reads it back through BDados.
    ''' </summary>
    Friend Sub New( ByRef BDados as BancoDeDados )
        _BDados = BDados
    End Sub
#End Region

#Region " Propriedades "

    ''' <summary>
    ''' Each data setter below follows one pattern: assign and raise _icFoiAtualizado only when the
    ''' new value differs. For example, setting CdCfop from 5102 to 5102 leaves a False flag False,
    ''' while setting it to 5405 makes it True.
    ''' </summary>
    Public Property CdCfop() As Integer 
        Get
            Return _cdCfop
        End Get
        Set(ByVal value As Integer )
            If _cdCfop <> value Then
                _cdCfop = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoa() As Integer 
        Get
            Return _cdPessoa
        End Get
        Set(ByVal value As Integer )
            If _cdPessoa <> value Then
                _cdPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer 
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer )
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoNF() As Byte 
        Get
            Return _cdTipoNF
        End Get
        Set(ByVal value As Byte )
            If _cdTipoNF <> value Then
                _cdTipoNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' VB string comparison treats Nothing and "" as equal, so changing this from Nothing to
    ''' String.Empty does not raise the flag.
    ''' </summary>
    Public Property DsObservacaoUsuario() As String 
        Get
            Return _dsObservacaoUsuario
        End Get
        Set(ByVal value As String )
            If _dsObservacaoUsuario <> value Then
                _dsObservacaoUsuario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing to a Date stores DateTime.MinValue, which is what the loaders use for a
    ''' null column.
    ''' </summary>
    Public Property DtEscrituracao() As Date 
        Get
            Return _dtEscrituracao
        End Get
        Set(ByVal value As Date )
            If _dtEscrituracao <> value Then
                _dtEscrituracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean 
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean )
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoAno() As Integer 
        Get
            Return _noAno
        End Get
        Set(ByVal value As Integer )
            If _noAno <> value Then
                _noAno = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoDocumentoFiscal() As Integer 
        Get
            Return _noDocumentoFiscal
        End Get
        Set(ByVal value As Integer )
            If _noDocumentoFiscal <> value Then
                _noDocumentoFiscal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEntrada() As Integer 
        Get
            Return _noEntrada
        End Get
        Set(ByVal value As Integer )
            If _noEntrada <> value Then
                _noEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoMes() As Integer 
        Get
            Return _noMes
        End Get
        Set(ByVal value As Integer )
            If _noMes <> value Then
                _noMes = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TxIcms() As Decimal 
        Get
            Return _txIcms
        End Get
        Set(ByVal value As Decimal )
            If _txIcms <> value Then
                _txIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlBasCalIcmsNF() As Decimal 
        Get
            Return _vlBasCalIcmsNF
        End Get
        Set(ByVal value As Decimal )
            If _vlBasCalIcmsNF <> value Then
                _vlBasCalIcmsNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlBasCalIcmsSTNF() As Decimal 
        Get
            Return _vlBasCalIcmsSTNF
        End Get
        Set(ByVal value As Decimal )
            If _vlBasCalIcmsSTNF <> value Then
                _vlBasCalIcmsSTNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlBaseCalculoICMS() As Decimal 
        Get
            Return _vlBaseCalculoICMS
        End Get
        Set(ByVal value As Decimal )
            If _vlBaseCalculoICMS <> value Then
                _vlBaseCalculoICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlContabil() As Decimal 
        Get
            Return _vlContabil
        End Get
        Set(ByVal value As Decimal )
            If _vlContabil <> value Then
                _vlContabil = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlIcms() As Decimal 
        Get
            Return _vlIcms
        End Get
        Set(ByVal value As Decimal )
            If _vlIcms <> value Then
                _vlIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlIcmsNF() As Decimal 
        Get
            Return _vlIcmsNF
        End Get
        Set(ByVal value As Decimal )
            If _vlIcmsNF <> value Then
                _vlIcmsNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlIcmsSTNF() As Decimal 
        Get
            Return _vlIcmsSTNF
        End Get
        Set(ByVal value As Decimal )
            If _vlIcmsSTNF <> value Then
                _vlIcmsSTNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlIsentasOuNaoTributada() As Decimal 
        Get
            Return _vlIsentasOuNaoTributada
        End Get
        Set(ByVal value As Decimal )
            If _vlIsentasOuNaoTributada <> value Then
                _vlIsentasOuNaoTributada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlOutras() As Decimal 
        Get
            Return _vlOutras
        End Get
        Set(ByVal value As Decimal )
            If _vlOutras <> value Then
                _vlOutras = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCgcCpf() As String 
        Get
            Return _cdCgcCpf
        End Get
        Set(ByVal value As String )
            If _cdCgcCpf <> value Then
                _cdCgcCpf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSiglaUF() As String 
        Get
            Return _dsSiglaUF
        End Get
        Set(ByVal value As String )
            If _dsSiglaUF <> value Then
                _dsSiglaUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsEspecie() As String 
        Get
            Return _dsEspecie
        End Get
        Set(ByVal value As String )
            ' Compares through the getter, which returns _dsEspecie, so it behaves the same as the
            ' field comparisons in the other setters.
            If DsEspecie <> value Then
                _dsEspecie = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSerieSubSerie() As String 
        Get
            Return _dsSerieSubSerie
        End Get
        Set(ByVal value As String )
            If _dsSerieSubSerie <> value Then
                _dsSerieSubSerie = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtEmissao() As Date 
        Get
            Return _dtEmissao
        End Get
        Set(ByVal value As Date )
            If _dtEmissao <> value Then
                _dtEmissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain setter with no change tracking, so loading or resetting the checksum never marks the
    ''' object as modified.
    ''' </summary>
    Public Property NoCheckSum() As Integer 
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer )
            _noCheckSum = value
        End Set
    End Property


    ''' <summary>
    ''' Plain setter; choosing an edit mode does not mark the data as modified.
    ''' </summary>
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao 
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao )
            _noEdicaoObjeto = value
        End Set
    End Property


    ''' <summary>
    ''' Plain setter; set by synchronisation code paths to bypass validation on write.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property    
    
    ''' <summary>
    ''' Read-only here; the connection can be replaced only through DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados() as BancoDeDados
        Get
            Return _BDados
        End Get
    End Property    

#End Region

#Region "Funções"

    ''' <summary>
    ''' Resets the data fields to type defaults and empty strings. It leaves _icFoiAtualizado,
    ''' NoEdicaoObjeto, IcSincronizando and BDados untouched. TxIcms becomes 0, which the required
    ''' checks accept, unlike -1.
    ''' </summary>
    Public Sub Limpar() 
        _cdCfop = 0
        _cdPessoa = 0 
        _cdPessoaUsuaria = 0 
        _cdTipoNF = 0 
        _dsObservacaoUsuario = String.Empty 
        _dtEscrituracao = Nothing 
        _icSincronizado = False 
        _noAno = 0 
        _noDocumentoFiscal = 0 
        _noEntrada = 0 
        _noMes = 0 
        _txIcms = 0 
        _vlBasCalIcmsNF = 0 
        _vlBasCalIcmsSTNF = 0 
        _vlBaseCalculoICMS = 0 
        _vlContabil = 0 
        _vlIcms = 0 
        _vlIcmsNF = 0 
        _vlIcmsSTNF = 0 
        _vlIsentasOuNaoTributada = 0 
        _vlOutras = 0 
        _cdCgcCpf = String.Empty  
        _dsSiglaUF = String.Empty  
        _dsEspecie = string.Empty  
        _dtEmissao = Nothing 
        _dsSerieSubSerie = string.Empty  
        _noCheckSum = 0 
    End Sub

    ''' <summary>
    ''' True once any tracked setter has changed a value since the last successful load.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean 
        Return _icFoiAtualizado 
    End Function

    ''' <summary>
    ''' Swaps the connection used by later DAL calls; objects already made by _clonarObjeto keep the
    ''' one they were given.
    ''' </summary>
    Public Sub DefinirBDados( ByRef BDados as BancoDeDados )
        _BDados = BDados 
    End Sub 

#End Region

#Region "Métodos Internos"

    ''' <summary>
    ''' Loads the row identified by the eight key values. Each key part must be set first, or a
    ''' plain Exception names the missing part.
    ''' </summary>
    Friend Sub _consultar() 
        If CdCfop =  0 Then
            Throw New Exception( "Erro na consulta da RegistroDeEntradaICMS, não foi informado o código CdCfop para pesquisa" )
        End if 
        If CdPessoa =  0 Then
            Throw New Exception( "Erro na consulta da RegistroDeEntradaICMS, não foi informado o código CdPessoa para pesquisa" )
        End if 
        If CdPessoaUsuaria =  0 Then
            Throw New Exception( "Erro na consulta da RegistroDeEntradaICMS, não foi informado o código CdPessoaUsuaria para pesquisa" )
        End if 
        If CdTipoNF =  0 Then
            Throw New Exception( "Erro na consulta da RegistroDeEntradaICMS, não foi informado o código CdTipoNF para  pesquisa" )
        End if 
        If NoAno =  0 Then
            Throw New Exception( "Erro na consulta da RegistroDeEntradaICMS, não foi informado o código NoAno para pesquisa" )
        End if 
        If NoDocumentoFiscal =  0 Then
            Throw New Exception( "Erro na consulta da RegistroDeEntradaICMS, não foi informado o código NoDocumentoFiscal para pesquisa" )
        End if 
        If NoMes =  0 Then
            Throw New Exception( "Erro na consulta da RegistroDeEntradaICMS, não foi informado o código NoMes para pesquisa" )
        End if 
        ' Tests TxIcms for the -1 sentinel rather than 0, matching _validar.
        If TxIcms = -1 Then
            Throw New Exception( "Erro na consulta da RegistroDeEntradaICMS, não foi informado o código  TxIcms para pesquisa" )
        End if 

        Dim dal As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL()
        Dim dr as DbDataReader = Nothing
        Try
            ' The tenth argument is 0 here; _consultarRegistroDeEntradaICMS passes NoEntrada in
            ' that position and zeros for the key parts instead.
            dr = dal._consultar(BDados, CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms, 0 )
            ' Only the first row is read. If none comes back, every property keeps its current
            ' value and the flag is still cleared below.
            If dr.Read Then
                ' Each column follows the same rule: copy it when not DBNull, otherwise store the
                ' type default (0, False, DateTime.MinValue) or String.Empty for text. The
                ' assignments go through the setters, so the flag may be raised here.
                If Not dr.Item("Cd_Cfop") Is DBNull.Value Then
                    CdCfop = dr.Item("Cd_Cfop")
                Else
                    CdCfop = Nothing
                End If
                If Not dr.Item("Cd_Pessoa") Is DBNull.Value Then
                    CdPessoa = dr.Item("Cd_Pessoa")
                Else
                    CdPessoa = Nothing
                End If
                If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If
                ' The reader value is converted implicitly to Byte, so a stored code above 255
                ' raises an overflow instead of loading.
                If Not dr.Item("Cd_TipoNF") Is DBNull.Value Then
                    CdTipoNF = dr.Item("Cd_TipoNF")
                Else
                    CdTipoNF = Nothing
                End If
                If Not dr.Item("Ds_ObservacaoUsuario") Is DBNull.Value Then
                    DsObservacaoUsuario = dr.Item("Ds_ObservacaoUsuario")
                Else
                    DsObservacaoUsuario = String.Empty
                End If
                If Not dr.Item("Dt_Escrituracao") Is DBNull.Value Then
                    DtEscrituracao = dr.Item("Dt_Escrituracao")
                Else
                    DtEscrituracao = Nothing
                End If
                If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = dr.Item("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If
                If Not dr.Item("No_Ano") Is DBNull.Value Then
                    NoAno = dr.Item("No_Ano")
                Else
                    NoAno = Nothing
                End If
                If Not dr.Item("No_DocumentoFiscal") Is DBNull.Value Then
                    NoDocumentoFiscal = dr.Item("No_DocumentoFiscal")
                Else
                    NoDocumentoFiscal = Nothing
                End If
                If Not dr.Item("No_Entrada") Is DBNull.Value Then
                    NoEntrada = dr.Item("No_Entrada")
                Else
                    NoEntrada = Nothing
                End If
                If Not dr.Item("No_Mes") Is DBNull.Value Then
                    NoMes = dr.Item("No_Mes")
                Else
                    NoMes = Nothing
                End If
                If Not dr.Item("Tx_Icms") Is DBNull.Value Then
                    TxIcms = dr.Item("Tx_Icms")
                Else
                    TxIcms = Nothing
                End If
                If Not dr.Item("Vl_BasCalIcmsNF") Is DBNull.Value Then
                    VlBasCalIcmsNF = dr.Item("Vl_BasCalIcmsNF")
                Else
                    VlBasCalIcmsNF = Nothing
                End If
                If Not dr.Item("Vl_BasCalIcmsSTNF") Is DBNull.Value Then
                    VlBasCalIcmsSTNF = dr.Item("Vl_BasCalIcmsSTNF")
                Else
                    VlBasCalIcmsSTNF = Nothing
                End If
                If Not dr.Item("Vl_BaseCalculoICMS") Is DBNull.Value Then
                    VlBaseCalculoICMS = dr.Item("Vl_BaseCalculoICMS")
                Else
                    VlBaseCalculoICMS = Nothing
                End If
                If Not dr.Item("Vl_Contabil") Is DBNull.Value Then
                    VlContabil = dr.Item("Vl_Contabil")
                Else
                    VlContabil = Nothing
                End If
                If Not dr.Item("Vl_Icms") Is DBNull.Value Then
                    VlIcms = dr.Item("Vl_Icms")
                Else
                    VlIcms = Nothing
                End If
                If Not dr.Item("Vl_IcmsNF") Is DBNull.Value Then
                    VlIcmsNF = dr.Item("Vl_IcmsNF")
                Else
                    VlIcmsNF = Nothing
                End If
                If Not dr.Item("Vl_IcmsSTNF") Is DBNull.Value Then
                    VlIcmsSTNF = dr.Item("Vl_IcmsSTNF")
                Else
                    VlIcmsSTNF = Nothing
                End If
                If Not dr.Item("Vl_IsentasOuNaoTributada") Is DBNull.Value Then
                    VlIsentasOuNaoTributada = dr.Item("Vl_IsentasOuNaoTributada")
                Else
                    VlIsentasOuNaoTributada = Nothing
                End If
                If Not dr.Item("Vl_Outras") Is DBNull.Value Then
                    VlOutras = dr.Item("Vl_Outras")
                Else
                    VlOutras = Nothing
                End If
                If Not dr.Item("Cd_CgcCpf") Is DBNull.Value Then
                    CdCgcCpf = dr.Item("Cd_CgcCpf")
                Else
                    CdCgcCpf = String.Empty
                End If
                If Not dr.Item("Ds_SiglaUF") Is DBNull.Value Then
                    DsSiglaUF = dr.Item("Ds_SiglaUF")
                Else
                    DsSiglaUF = String.Empty
                End If
                If Not dr.Item("Ds_Especie") Is DBNull.Value Then
                    DsEspecie = dr.Item("Ds_Especie")
                Else
                    DsEspecie = String.Empty
                End If
                If Not dr.Item("Dt_Emissao") Is DBNull.Value Then
                    DtEmissao = dr.Item("Dt_Emissao")
                Else
                    DtEmissao = Nothing
                End If
                If Not dr.Item("Ds_SerieSubSerie") Is DBNull.Value Then
                    DsSerieSubSerie = dr.Item("Ds_SerieSubSerie")
                Else
                    DsSerieSubSerie = String.Empty
                End If
                ' Keeps the stored checksum so a later Alterar can detect that the row changed
                ' since this load.
                If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = dr.Item("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Must run after all the setter calls above, which can raise the flag, so that a
            ' freshly loaded object reports no pending change.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' dr stays Nothing when the DAL call itself throws, so the reader is closed only if it
            ' was obtained.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on NoEdicaoObjeto. Incluir and Alterar are taken as given; any other mode asks
    ''' the store whether the eight-value key exists and updates or inserts accordingly.
    ''' </summary>
    Friend Sub _salvar()
        Try

            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' On this path NoEdicaoObjeto is not Alterar, so the _alterar call below runs
                ' _validar without the checksum comparison.
                Dim dal As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL()
                If dal._existe(BDados, CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms ) Then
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
    ''' Validates, then hands the whole object to the DAL for insertion; validation errors stop the
    ''' insert before any write.
    ''' </summary>
    Friend Function _incluir() As Integer  
        Try
            Dim dal As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL()
            _validar()
           dal._incluir(BDados, Me)
  
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates first, so a stale checksum or a missing key part throws before the extra read that
    ''' checks for changes.
    ''' </summary>
    Friend Function _alterar() 
        Try
            _validar()
            Dim dal As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL()
            ' Reloads the stored row and writes only if something differs, costing one extra query
            ' per update.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
           End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Deletes by the eight-value key without running _validar or comparing checksums.
    ''' </summary>
    Friend Sub _excluir() 
        Try
            Dim dal As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL()
            dal._excluir(BDados, CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies the current values into a new object, reloads that copy from the store by the same
    ''' key, and compares. For example, VlIcms 180.00 in memory against 162.00 stored makes the copy
    ''' differ, so it returns True. If the key has no stored row, the copy keeps the copied values,
    ''' the comparison matches, and it returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean 
        Dim obj As RegistroDeEntradaICMSBO = _clonarObjeto()
        obj._consultar()
        Return Not _objetoEIgual(obj)
    End Function

    ''' <summary>
    ''' Copies 21 properties: the key parts and the values. CdCgcCpf, DsSiglaUF, DsEspecie,
    ''' DsSerieSubSerie, DtEmissao, NoCheckSum, NoEdicaoObjeto and IcSincronizando are left at
    ''' defaults. The copy shares this object's BancoDeDados.
    ''' </summary>
    Friend Function _clonarObjeto() As RegistroDeEntradaICMSBO 

        Dim novoObjeto As RegistroDeEntradaICMSBO
        novoObjeto = new RegistroDeEntradaICMSBO( BDados ) 
        With novoObjeto
            .CdCfop = CdCfop
            .CdPessoa = CdPessoa
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipoNF = CdTipoNF
            .DsObservacaoUsuario = DsObservacaoUsuario
            .DtEscrituracao = DtEscrituracao
            .IcSincronizado = IcSincronizado
            .NoAno = NoAno
            .NoDocumentoFiscal = NoDocumentoFiscal
            .NoEntrada = NoEntrada
            .NoMes = NoMes
            .TxIcms = TxIcms
            .VlBasCalIcmsNF = VlBasCalIcmsNF
            .VlBasCalIcmsSTNF = VlBasCalIcmsSTNF
            .VlBaseCalculoICMS = VlBaseCalculoICMS
            .VlContabil = VlContabil
            .VlIcms = VlIcms
            .VlIcmsNF = VlIcmsNF
            .VlIcmsSTNF = VlIcmsSTNF
            .VlIsentasOuNaoTributada = VlIsentasOuNaoTributada
            .VlOutras = VlOutras
        End With
        Return novoObjeto

    End Function


    ''' <summary>
    ''' Compares the same 21 properties that _clonarObjeto copies and returns False at the first
    ''' difference. A difference only in CdCgcCpf, DsSiglaUF, DsEspecie, DsSerieSubSerie or
    ''' DtEmissao still yields True. Text fields use VB comparison, where Nothing equals "".
    ''' </summary>
    Friend Function _objetoEIgual( RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO ) As Boolean 
        With RegistroDeEntradaICMSBO
            If ( .CdCfop <> CdCfop) Then
                Return False
            End If
            If ( .CdPessoa <> CdPessoa) Then
                Return False
            End If
            If ( .CdPessoaUsuaria <> CdPessoaUsuaria) Then
                Return False
            End If
            If ( .CdTipoNF <> CdTipoNF) Then
                Return False
            End If
            If ( .DsObservacaoUsuario <> DsObservacaoUsuario) Then
                Return False
            End If
            If ( .DtEscrituracao <> DtEscrituracao) Then
                Return False
            End If
            If ( .IcSincronizado <> IcSincronizado) Then
                Return False
            End If
            If ( .NoAno <> NoAno) Then
                Return False
            End If
            If ( .NoDocumentoFiscal <> NoDocumentoFiscal) Then
                Return False
            End If
            If ( .NoEntrada <> NoEntrada) Then
                Return False
            End If
            If ( .NoMes <> NoMes) Then
                Return False
            End If
            If ( .TxIcms <> TxIcms) Then
                Return False
            End If
            If ( .VlBasCalIcmsNF <> VlBasCalIcmsNF) Then
                Return False
            End If
            If ( .VlBasCalIcmsSTNF <> VlBasCalIcmsSTNF) Then
                Return False
            End If
            If ( .VlBaseCalculoICMS <> VlBaseCalculoICMS) Then
                Return False
            End If
            If ( .VlContabil <> VlContabil) Then
                Return False
            End If
            If ( .VlIcms <> VlIcms) Then
                Return False
            End If
            If ( .VlIcmsNF <> VlIcmsNF) Then
                Return False
            End If
            If ( .VlIcmsSTNF <> VlIcmsSTNF) Then
                Return False
            End If
            If ( .VlIsentasOuNaoTributada <> VlIsentasOuNaoTributada) Then
                Return False
            End If
            If ( .VlOutras <> VlOutras) Then
                Return False
            End If
        End With
        Return True

    End Function


    ''' <summary>
    ''' Asks the given DAL for an identifier on the current connection and returns it as is.
    ''' </summary>
    Private Function _consultarIdentificadorRegistroDeEntradaICMS( ByRef dal as IRegistroDeEntradaICMSDAL ) As Integer
        Return dal._consultarIdentificador( BDados )
    End Function

    ''' <summary>
    ''' Collects every failed rule into a list and throws a single ErroValidacaoException, so the
    ''' caller sees all problems at once rather than the first one.
    ''' </summary>
    Private Sub _validar() 
        Dim dal As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL()
        Dim validacoes As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False
        Dim noCheckSumBD As Integer

        ' Synchronisation writes skip both the checksum comparison and the required-field checks.
        If IcSincronizando Then
            Return
        End If

        '------validar a atualização
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' Optimistic concurrency check: the stored checksum must still equal the one read at
            ' load time. A row saved by someone else after this object was loaded has a different
            ' value and is rejected.
            noCheckSumBD = dal._obterNoCheckSum( BDados, CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms )
            If noCheckSumBD <> NoCheckSum Then
                ' The stale-record message is attached to the CdPessoa key, so UI code that maps
                ' errors by field shows it there.
                validacoes.Add(New ExceptionValidacaoVO("CdPessoa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If
        ' Zero counts as missing for the integer and byte key parts, so a legitimate code of 0
        ' cannot pass.
        If CdPessoaUsuaria =  0 Then
            validacoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            erro = True
        End if 
        If CdCfop =  0 Then
            validacoes.Add(new ExceptionValidacaoVO("CdCfop", "Obrigatório"))
            erro = True
        End if 
        If CdPessoa =  0 Then
            validacoes.Add(new ExceptionValidacaoVO("CdPessoa", "Obrigatório"))
            erro = True
        End if 
        If CdTipoNF =  0 Then
            validacoes.Add(new ExceptionValidacaoVO("CdTipoNF", "Obrigatório"))
            erro = True
        End if 
        If NoAno =  0 Then
            validacoes.Add(new ExceptionValidacaoVO("NoAno", "Obrigatório"))
            erro = True
        End if 
        If NoDocumentoFiscal =  0 Then
            validacoes.Add(new ExceptionValidacaoVO("NoDocumentoFiscal", "Obrigatório"))
            erro = True
        End if 
        If NoMes =  0 Then
            validacoes.Add(new ExceptionValidacaoVO("NoMes", "Obrigatório"))
            erro = True
        End if 
        ' Uses the same -1 sentinel as _consultar, so TxIcms = 0 passes validation.
        If TxIcms = -1 Then
            validacoes.Add(new ExceptionValidacaoVO("TxIcms", "Obrigatório"))
            erro = True
        End if 


        ' erro is True exactly when validacoes has at least one entry; the list travels inside the
        ' exception.
        If erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Registro De Entrada ICMS {0}", CdPessoa.ToString), Nothing, validacoes)
        End If
    End Sub
    
    ''' <summary>
    ''' The parameters share their names with the CdPessoaUsuaria and NoEntrada properties and
    ''' shadow them, so the DAL receives the arguments, not the object's own values. Nothing is read
    ''' back into this object.
    ''' </summary>
    Friend Sub _gerarRegistroDeEntrada(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer)            
        
        Dim dal As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL()
        Dim dr as DbDataReader = Nothing
        Dim lstRegistroDeEntradaICMS As New List ( Of RegistroDeEntradaICMSBO )
                
        dal._gerarRegistroDeEntrada( BDados, CdPessoaUsuaria, NoEntrada)

    End Sub
    
    ''' <summary>
    ''' Alternate lookup by person, user, note type and entry number rather than by the eight-value
    ''' key. Each of the four must be non-zero, or a plain Exception names the missing one.
    ''' </summary>
    Friend Sub _consultarRegistroDeEntradaICMS() 
        If CdPessoaUsuaria =  0 Then
            Throw New Exception( "Erro na consulta da RegistroDeEntradaICMS, não foi informado o código CdPessoaUsuaria para pesquisa" )
        End if 
        If CdPessoa =  0 Then
            Throw New Exception( "Erro na consulta da RegistroDeEntradaICMS, não foi informado o código CdPessoa para pesquisa" )
        End if 
        If CdTipoNF =  0 Then
            Throw New Exception( "Erro na consulta da RegistroDeEntradaICMS, não foi informado o código CdTipoNF para  pesquisa" )
        End if 
        If NoEntrada =  0 Then
            Throw New Exception( "Erro na consulta da RegistroDeEntradaICMS, não foi informado o código NoEntrada para pesquisa" )
        End if 

        Dim dal As IRegistroDeEntradaICMSDAL = FabricaDeDados.FabricarRegistroDeEntradaICMSDAL()
        Dim dr as DbDataReader = Nothing
        Try
            ' The other key parts go as 0 and TxIcms as 0D, with NoEntrada as the tenth argument,
            ' matching the DAL signature used by _consultar.
            dr = dal._consultar(BDados, 0, CdPessoa, CdPessoaUsuaria, CdTipoNF, 0, 0, 0, 0D, NoEntrada )
            ' Only the first matching row is loaded, even if several entries share these four
            ' values. The column mapping below is the same as in _consultar.
            If dr.Read Then
                If Not dr.Item("Cd_Cfop") Is DBNull.Value Then
                    CdCfop = dr.Item("Cd_Cfop")
                Else
                    CdCfop = Nothing
                End If
                If Not dr.Item("Cd_Pessoa") Is DBNull.Value Then
                    CdPessoa = dr.Item("Cd_Pessoa")
                Else
                    CdPessoa = Nothing
                End If
                If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If Not dr.Item("Cd_TipoNF") Is DBNull.Value Then
                    CdTipoNF = dr.Item("Cd_TipoNF")
                Else
                    CdTipoNF = Nothing
                End If
                If Not dr.Item("Ds_ObservacaoUsuario") Is DBNull.Value Then
                    DsObservacaoUsuario = dr.Item("Ds_ObservacaoUsuario")
                Else
                    DsObservacaoUsuario = String.Empty
                End If
                If Not dr.Item("Dt_Escrituracao") Is DBNull.Value Then
                    DtEscrituracao = dr.Item("Dt_Escrituracao")
                Else
                    DtEscrituracao = Nothing
                End If
                If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = dr.Item("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If
                If Not dr.Item("No_Ano") Is DBNull.Value Then
                    NoAno = dr.Item("No_Ano")
                Else
                    NoAno = Nothing
                End If
                If Not dr.Item("No_DocumentoFiscal") Is DBNull.Value Then
                    NoDocumentoFiscal = dr.Item("No_DocumentoFiscal")
                Else
                    NoDocumentoFiscal = Nothing
                End If
                If Not dr.Item("No_Entrada") Is DBNull.Value Then
                    NoEntrada = dr.Item("No_Entrada")
                Else
                    NoEntrada = Nothing
                End If
                If Not dr.Item("No_Mes") Is DBNull.Value Then
                    NoMes = dr.Item("No_Mes")
                Else
                    NoMes = Nothing
                End If
                If Not dr.Item("Tx_Icms") Is DBNull.Value Then
                    TxIcms = dr.Item("Tx_Icms")
                Else
                    TxIcms = Nothing
                End If
                If Not dr.Item("Vl_BasCalIcmsNF") Is DBNull.Value Then
                    VlBasCalIcmsNF = dr.Item("Vl_BasCalIcmsNF")
                Else
                    VlBasCalIcmsNF = Nothing
                End If
                If Not dr.Item("Vl_BasCalIcmsSTNF") Is DBNull.Value Then
                    VlBasCalIcmsSTNF = dr.Item("Vl_BasCalIcmsSTNF")
                Else
                    VlBasCalIcmsSTNF = Nothing
                End If
                If Not dr.Item("Vl_BaseCalculoICMS") Is DBNull.Value Then
                    VlBaseCalculoICMS = dr.Item("Vl_BaseCalculoICMS")
                Else
                    VlBaseCalculoICMS = Nothing
                End If
                If Not dr.Item("Vl_Contabil") Is DBNull.Value Then
                    VlContabil = dr.Item("Vl_Contabil")
                Else
                    VlContabil = Nothing
                End If
                If Not dr.Item("Vl_Icms") Is DBNull.Value Then
                    VlIcms = dr.Item("Vl_Icms")
                Else
                    VlIcms = Nothing
                End If
                If Not dr.Item("Vl_IcmsNF") Is DBNull.Value Then
                    VlIcmsNF = dr.Item("Vl_IcmsNF")
                Else
                    VlIcmsNF = Nothing
                End If
                If Not dr.Item("Vl_IcmsSTNF") Is DBNull.Value Then
                    VlIcmsSTNF = dr.Item("Vl_IcmsSTNF")
                Else
                    VlIcmsSTNF = Nothing
                End If
                If Not dr.Item("Vl_IsentasOuNaoTributada") Is DBNull.Value Then
                    VlIsentasOuNaoTributada = dr.Item("Vl_IsentasOuNaoTributada")
                Else
                    VlIsentasOuNaoTributada = Nothing
                End If
                If Not dr.Item("Vl_Outras") Is DBNull.Value Then
                    VlOutras = dr.Item("Vl_Outras")
                Else
                    VlOutras = Nothing
                End If
                If Not dr.Item("Cd_CgcCpf") Is DBNull.Value Then
                    CdCgcCpf = dr.Item("Cd_CgcCpf")
                Else
                    CdCgcCpf = String.Empty
                End If
                If Not dr.Item("Ds_SiglaUF") Is DBNull.Value Then
                    DsSiglaUF = dr.Item("Ds_SiglaUF")
                Else
                    DsSiglaUF = String.Empty
                End If
                If Not dr.Item("Ds_Especie") Is DBNull.Value Then
                    DsEspecie = dr.Item("Ds_Especie")
                Else
                    DsEspecie = String.Empty
                End If
                If Not dr.Item("Dt_Emissao") Is DBNull.Value Then
                    DtEmissao = dr.Item("Dt_Emissao")
                Else
                    DtEmissao = Nothing
                End If
                If Not dr.Item("Ds_SerieSubSerie") Is DBNull.Value Then
                    DsSerieSubSerie = dr.Item("Ds_SerieSubSerie")
                Else
                    DsSerieSubSerie = String.Empty
                End If
                If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = dr.Item("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Cleared after the copy for the same reason as in _consultar: the setters above may
            ' have raised the flag.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader whether the copy succeeded or threw, but only if the DAL call
            ' returned one.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub    
    

#End Region

End Class
