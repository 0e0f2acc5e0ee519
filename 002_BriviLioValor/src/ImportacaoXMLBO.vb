' Business object for one imported XML record, identified by the pair CdPessoaUsuaria and
' DsChaveNfe, which it loads, inserts, updates and deletes through an IImportacaoXMLDAL obtained
' from FabricaDeDados. The setters of eight persisted values raise an internal change flag only
' when the new value differs, and _consultar clears that flag after loading a row. _salvar picks
' insert or update from NoEdicaoObjeto or, failing that, from an existence check in the database.
' _alterar writes only after cloning itself, reloading the stored row into the clone and finding a
' difference. The properties declared after the friend methods are plain holders that this class
' neither loads, compares nor flags.
Option Explicit On

Public Class ImportacaoXMLBO

#Region " Construtores "
    ''' <summary>
    ''' Only the reference is copied into _BDados; every DAL call made by this object passes that
    ''' same handle, so it must be set before any load or save.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region " Propriedades "
    Private _cdPessoaRemetente As Integer
    Private _cdPessoaTransportador As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dsChaveNfe As String
    Private _dtEmissao As Date
    Private _icSincronizado As Boolean
    Private _noNota As Integer
    Private _vlTotal As Decimal
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Read only by _salvar to choose between insert, update or an existence check; nothing in this
    ''' class sets it.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once, so inserts and updates skip validation.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the tracked setters, cleared only at the end of _consultar; Limpar and NoCheckSum
    ''' leave it untouched.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Public Property CdPessoaRemetente() As Integer
        Get
            Return _cdPessoaRemetente
        End Get
        Set(ByVal value As Integer)
            ' Assigning the value already held does not raise the flag, so copying identical data
            ' back in counts as no change; the next six setters follow the same rule.
            If _cdPessoaRemetente <> value Then
                _cdPessoaRemetente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaTransportador() As Integer
        Get
            Return _cdPessoaTransportador
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaTransportador <> value Then
                _cdPessoaTransportador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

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

    Public Property DsChaveNfe() As String
        Get
            Return _dsChaveNfe
        End Get
        Set(ByVal value As String)
            ' VB string inequality treats Nothing and String.Empty as equal, so switching between
            ' them does not raise the flag.
            If _dsChaveNfe <> value Then
                _dsChaveNfe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtEmissao() As Date
        Get
            Return _dtEmissao
        End Get
        Set(ByVal value As Date)
            If _dtEmissao <> value Then
                _dtEmissao = value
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

    Public Property NoNota() As Integer
        Get
            Return _noNota
        End Get
        Set(ByVal value As Integer)
            If _noNota <> value Then
                _noNota = value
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
    ''' Unlike the eight values above, this setter never raises the change flag, and the checksum is
    ''' neither cloned nor compared when deciding whether to update.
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

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region " Métodos publicos "
    ''' <summary>
    ''' Writes the backing fields directly, so the change flag keeps its current state; edit mode,
    ''' the synchronizing flag, the data handle and all properties of the later regions are left as
    ''' they are.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaRemetente = 0
        _cdPessoaTransportador = 0
        _cdPessoaUsuaria = 0
        _dsChaveNfe = String.Empty
        ' Nothing assigned to a Date yields Date.MinValue, the same value DtEmissao holds after
        ' construction.
        _dtEmissao = Nothing
        _icSincronizado = False
        _noNota = 0
        _vlTotal = 0.0
        _noCheckSum = 0

    End Sub

    ''' <summary>
    ''' True once any tracked setter changed a value since construction or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the data handle later used by every DAL call and passed to clones.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos amigos"

    Friend Sub _consultar()

        ' Both key parts are required because the DAL lookup below filters on exactly this pair; a
        ' zero code or empty key throws before any database access.
        If CdPessoaUsuaria = 0 OrElse DsChaveNfe = String.Empty Then
            Throw New Exception("Erro na consulta da ImportacaoXML, não foi informado o código para pesquisa")
        End If

        Dim dal As IImportacaoXMLDAL = FabricaDeDados.FabricarImportacaoXMLDAL()
        Dim dr As Common.DbDataReader = Nothing

        Try

            ' The first optional argument of the DAL method is skipped, so the row is found only
            ' by user code and key.
            dr = dal._consultar(BDados, , CdPessoaUsuaria, DsChaveNfe)

            ' When no row matches, every property keeps its previous value, yet the change flag is
            ' still cleared below.
            If dr.Read Then
                If dr.Item("Cd_PessoaRemetente") IsNot DBNull.Value Then
                    ' Assignment goes through the property setter, so the flag may rise here; it
                    ' is reset after all columns are read. A null column becomes the type default:
                    ' Nothing gives 0 for Integer and Decimal and False for Boolean.
                    Me.CdPessoaRemetente = dr.Item("Cd_PessoaRemetente")
                Else
                    Me.CdPessoaRemetente = Nothing
                End If
                If dr.Item("Cd_PessoaTransportador") IsNot DBNull.Value Then
                    Me.CdPessoaTransportador = dr.Item("Cd_PessoaTransportador")
                Else
                    Me.CdPessoaTransportador = Nothing
                End If
                If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If dr.Item("Ds_ChaveNfe") IsNot DBNull.Value Then
                    Me.DsChaveNfe = dr.Item("Ds_ChaveNfe")
                Else
                    Me.DsChaveNfe = String.Empty
                End If
                If dr.Item("Dt_Emissao") IsNot DBNull.Value Then
                    Me.DtEmissao = dr.Item("Dt_Emissao")
                Else
                    Me.DtEmissao = Nothing
                End If
                If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = dr.Item("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If dr.Item("No_Nota") IsNot DBNull.Value Then
                    Me.NoNota = dr.Item("No_Nota")
                Else
                    Me.NoNota = Nothing
                End If
                If dr.Item("Vl_Total") IsNot DBNull.Value Then
                    Me.VlTotal = dr.Item("Vl_Total")
                Else
                    Me.VlTotal = Nothing
                End If
                If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = dr.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If
            End If

            ' Values just read from the database must not count as user edits, so FoiAtualizado
            ' reports False right after a load.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeded or threw, releasing the connection
            ' resource held by the DAL.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()
        Try
            ' Explicit edit modes win; any other value of NoEdicaoObjeto falls through to asking
            ' the database whether the key pair already exists, giving an upsert.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim dal As IImportacaoXMLDAL = FabricaDeDados.FabricarImportacaoXMLDAL()
                ' For example with CdPessoaUsuaria 10 and a key already stored under user 10,
                ' _existe returns True and the record is updated instead of inserted.
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.DsChaveNfe) Then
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
    ''' Validation runs before the insert so a validation error stops the write; the function sets
    ''' no return value, so callers receive 0.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IImportacaoXMLDAL = FabricaDeDados.FabricarImportacaoXMLDAL()
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validation comes first, then a database round trip decides whether any write is needed.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As IImportacaoXMLDAL = FabricaDeDados.FabricarImportacaoXMLDAL()
            ' Each call clones this object and reloads the stored row, so an update costs one
            ' extra read; identical data skips dal._alterar entirely.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)

            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()

        Try
            Dim dal As IImportacaoXMLDAL = FabricaDeDados.FabricarImportacaoXMLDAL()
            ' Deletes by the same key pair used for loading; no validation or change check happens
            ' first.
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.DsChaveNfe)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' The clone carries the current key, so _consultar fills it with the stored row and the
    ''' comparison reveals unsaved edits. If no row exists, the clone keeps the copied values, the
    ''' objects compare equal and False is returned.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The key fields must be nonzero and nonempty here, otherwise the _consultar call on the
        ' clone throws.
        Dim controladorOriginal As ImportacaoXMLBO = Me._clonarObjeto()
        controladorOriginal._consultar()
        Return Not Me._objetoEIgual(controladorOriginal)
    End Function

    ''' <summary>
    ''' The clone shares this object's data handle and receives the eight tracked values only; the
    ''' checksum, edit mode, synchronizing flag and all later-region properties stay at their
    ''' defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As ImportacaoXMLBO
        Dim objeto As New ImportacaoXMLBO(Me.BDados)

        With objeto
            .CdPessoaRemetente = Me.CdPessoaRemetente
            .CdPessoaTransportador = Me.CdPessoaTransportador
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsChaveNfe = Me.DsChaveNfe
            .DtEmissao = Me.DtEmissao
            .IcSincronizado = Me.IcSincronizado
            .NoNota = Me.NoNota
            .VlTotal = Me.VlTotal

        End With

        Return objeto
    End Function

    ''' <summary>
    ''' Compares the same eight values that _clonarObjeto copies and returns False at the first
    ''' mismatch, checking in declaration order.
    ''' </summary>
    Friend Function _objetoEIgual(ImportacaoXMLBO As ImportacaoXMLBO) As Boolean

        With ImportacaoXMLBO

            If .CdPessoaRemetente <> Me.CdPessoaRemetente Then
                Return False
            ElseIf .CdPessoaTransportador <> Me.CdPessoaTransportador Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ' Nothing and String.Empty compare equal here, matching the setter's rule.
            ElseIf .DsChaveNfe <> Me.DsChaveNfe Then
                Return False
            ElseIf .DtEmissao <> Me.DtEmissao Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .NoNota <> Me.NoNota Then
                Return False
            ElseIf .VlTotal <> Me.VlTotal Then
                Return False
            End If

        End With

        Return True
    End Function

    Private Function _consultarIdentificadorImportacaoXML(ByRef dal As IImportacaoXMLDAL) As Integer
        ' Delegates straight to the DAL, passing only the data handle.
        Return dal._consultarIdentificador(BDados)
    End Function

#End Region

#Region "Determinação da nota"

    ''' <summary>
    ''' The properties from here to the end hold note, tax, freight, invoice and poverty-fund
    ''' figures; _consultar does not fill them, clones do not copy them and their setters never
    ''' raise the change flag.
    ''' </summary>
    Private _NoNF As Integer
    Public Property NoNF As Integer
        Get
            Return _NoNF
        End Get
        Set(value As Integer)
            _NoNF = value
        End Set
    End Property

    Private _NoModFrete As Integer
    Public Property NoModFrete As Integer
        Get
            Return _NoModFrete
        End Get
        Set(value As Integer)
            _NoModFrete = value
        End Set
    End Property

    Private _NoSerie As Integer
    Public Property NoSerie As Integer
        Get
            Return _NoSerie
        End Get
        Set(value As Integer)
            _NoSerie = value
        End Set
    End Property

    Private _NoMod As Integer
    Public Property NoMod As Integer
        Get
            Return _NoMod
        End Get
        Set(value As Integer)
            _NoMod = value
        End Set
    End Property

    Private _dtSaiEnt As Date
    Public Property DtSaiEnt As Date
        Get
            Return _dtSaiEnt
        End Get
        Set(value As Date)
            _dtSaiEnt = value
        End Set
    End Property

#End Region

#Region "Aba calculo do imposto"
    'Aba Cálculo do Imposto

    Private _VlBC As Decimal
    Public Property VlBC As Decimal
        Get
            Return _VlBC
        End Get
        Set(value As Decimal)
            _VlBC = value
        End Set
    End Property

    Private _VlICMS As Decimal
    Public Property VlICMS As Decimal
        Get
            Return _VlICMS
        End Get
        Set(value As Decimal)
            _VlICMS = value
        End Set
    End Property

    Private _VlICMSDeson As Decimal
    Public Property VlICMSDeson As Decimal
        Get
            Return _VlICMSDeson
        End Get
        Set(value As Decimal)
            _VlICMSDeson = value
        End Set
    End Property

    Private _VlBCST As Decimal
    Public Property VlBCST As Decimal
        Get
            Return _VlBCST
        End Get
        Set(value As Decimal)
            _VlBCST = value
        End Set
    End Property

    Private _VlST As Decimal
    Public Property VlST As Decimal
        Get
            Return _VlST
        End Get
        Set(value As Decimal)
            _VlST = value
        End Set
    End Property

    Private _VlProd As Decimal
    Public Property VlProd As Decimal
        Get
            Return _VlProd
        End Get
        Set(value As Decimal)
            _VlProd = value
        End Set
    End Property

    Private _VlFrete As Decimal
    Public Property VlFrete As Decimal
        Get
            Return _VlFrete
        End Get
        Set(value As Decimal)
            _VlFrete = value
        End Set
    End Property

    Private _VlSeg As Decimal
    Public Property VlSeg As Decimal
        Get
            Return _VlSeg
        End Get
        Set(value As Decimal)
            _VlSeg = value
        End Set
    End Property

    Private _VlDesc As Decimal
    Public Property VlDesc As Decimal
        Get
            Return _VlDesc
        End Get
        Set(value As Decimal)
            _VlDesc = value
        End Set
    End Property

    Private _VlII As Decimal
    Public Property VlII As Decimal
        Get
            Return _VlII
        End Get
        Set(value As Decimal)
            _VlII = value
        End Set
    End Property

    Private _VlIPI As Decimal
    Public Property VlIPI As Decimal
        Get
            Return _VlIPI
        End Get
        Set(value As Decimal)
            _VlIPI = value
        End Set
    End Property

    Private _VlPIS As Decimal
    Public Property VlPIS As Decimal
        Get
            Return _VlPIS
        End Get
        Set(value As Decimal)
            _VlPIS = value
        End Set
    End Property

    Private _VlCOFINS As Decimal
    Public Property VlCOFINS As Decimal
        Get
            Return _VlCOFINS
        End Get
        Set(value As Decimal)
            _VlCOFINS = value
        End Set
    End Property

    Private _VlOutro As Decimal
    Public Property VlOutro As Decimal
        Get
            Return _VlOutro
        End Get
        Set(value As Decimal)
            _VlOutro = value
        End Set
    End Property

    Private _VlNF As Decimal
    Public Property VlNF As Decimal
        Get
            Return _VlNF
        End Get
        Set(value As Decimal)
            _VlNF = value
        End Set
    End Property

#End Region

#Region "Aba informações avulsa"

    Private _IcNotaAvulsa As Boolean
    Public Property IcNotaAvulsa As Boolean
        Get
            Return _IcNotaAvulsa
        End Get
        Set(value As Boolean)
            _IcNotaAvulsa = value
        End Set
    End Property

    Private _DsPlaca1 As String
    Public Property DsPlaca1 As String
        Get
            Return _DsPlaca1
        End Get
        Set(value As String)
            _DsPlaca1 = value
        End Set
    End Property

    Private _DsPlaca2 As String
    Public Property DsPlaca2 As String
        Get
            Return _DsPlaca2
        End Get
        Set(value As String)
            _DsPlaca2 = value
        End Set
    End Property

#End Region

#Region "Faturas"

    Private _DsFaturaCob As String
    Public Property DsFaturaCob As String
        Get
            Return _DsFaturaCob
        End Get
        Set(value As String)
            _DsFaturaCob = value
        End Set
    End Property

    Private _VlOriginalCob As Decimal
    Public Property VlOriginalCob As Decimal
        Get
            Return _VlOriginalCob
        End Get
        Set(value As Decimal)
            _VlOriginalCob = value
        End Set
    End Property

    Private _VlLiquidoCob As Decimal
    Public Property VlLiquidoCob As Decimal
        Get
            Return _VlLiquidoCob
        End Get
        Set(value As Decimal)
            _VlLiquidoCob = value
        End Set
    End Property

    Private _DsDuplicata As String
    Public Property DsDuplicata As String
        Get
            Return _DsDuplicata
        End Get
        Set(value As String)
            _DsDuplicata = value
        End Set
    End Property

    Private _DtVencimentoDup As Date
    Public Property DtVencimentoDup As Date
        Get
            Return _DtVencimentoDup
        End Get
        Set(value As Date)
            _DtVencimentoDup = value
        End Set
    End Property

    Private _VlDuplicata As Decimal
    Public Property VlDuplicata As Decimal
        Get
            Return _VlDuplicata
        End Get
        Set(value As Decimal)
            _VlDuplicata = value
        End Set
    End Property

#End Region

#Region "Campos Fundo de Pobreza"

    Private _vlFCP As Decimal
    Public Property VlFCP As Decimal
        Get
            Return _vlFCP
        End Get
        Set(value As Decimal)
            ' The comparison only skips assigning an equal value; unlike the tracked setters, no
            ' flag is raised either way.
            If _vlFCP <> value Then
                _vlFCP = value

            End If
        End Set
    End Property

    Private _vlFCPST As Decimal
    Public Property VlFCPST As Decimal
        Get
            Return _vlFCPST
        End Get
        Set(value As Decimal)
            _vlFCPST = value
        End Set
    End Property

    Private _vlFCPSTRet As Decimal
    Public Property VlFCPSTRet As Decimal
        Get
            Return _vlFCPSTRet
        End Get
        Set(value As Decimal)
            _vlFCPSTRet = value
        End Set
    End Property

#End Region


#Region "Métodos privados"
    ''' <summary>
    ''' Both the list and the boolean start empty and false, and the check below throws
    ''' ErroValidacaoException carrying the list only when the boolean is True.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IImportacaoXMLDAL = FabricaDeDados.FabricarImportacaoXMLDAL()
        Dim validacoes As New List(Of ExceptionValidacaoVO)
        Dim existeValidacao As Boolean = False

        ' This check comes before any rule, so a synchronizing object always passes validation.
        If Me.IcSincronizando Then
            'Desconsiderar validações durante a sincronização
            Exit Sub
        End If

        If existeValidacao Then
            ' The message embeds DsChaveNfe through ToString, so a Nothing key here would raise
            ' NullReferenceException instead of the validation error.
            Throw New ErroValidacaoException($"Erro na validação da {Me.DsChaveNfe.ToString()}", Nothing, validacoes)
        End If

    End Sub
#End Region

End Class
