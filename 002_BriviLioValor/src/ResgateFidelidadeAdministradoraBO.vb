' Holds one loyalty-redemption record in memory and moves it to and from the database through the
' interface returned by FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL. Every tracked
' property setter raises a shared dirty flag when its value really changes, and both loader
' methods clear that flag after filling the fields from the first row of a data reader. The save
' path runs _salvar, then _incluir or _alterar, and each of those calls _validar before the DAL
' write. _alterar also reloads a clone through _consultar and compares it field by field, so it
' can skip writes that change nothing. NoEdicaoObjeto, NoCheckSum and IcSincronizando are not
' tracked, but they steer which path runs and what validation does.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' The constructor is Friend, so only code in the same assembly can create instances; every
''' instance carries the BancoDeDados it was built with and passes it to each DAL call.
''' </summary>
Public Class ResgateFidelidadeAdministradoraBO

Private _conexao As Common.DbConnection
#Region "Atributos"
    ''' <summary>
    ''' Backing fields, one per column read by _consultar. The composite key used for lookups,
    ''' existence checks and deletes is _cdPessoaUsuaria together with
    ''' _cdResgateFidelidadeAdministradora.
    ''' </summary>
    Private _cdContaAReceber As Integer
Private _cdPessoaUsuaria As Integer
Private _cdProgramaFidelidadeAdministradora As Integer
Private _cdResgateFidelidadeAdministradora As Integer
Private _dsCPFCliente As String
Private _dsIdentificacaoRecebimento As String
Private _dsIdentificacaoVenda As String
Private _dsMensagemRetorno As String
Private _dsNSU As String
Private _dsStringEnviada As String
Private _dsStringRecebida As String
''' <summary>
''' Date fields use DateTime.MinValue to mean no date: Limpar sets that value, and both loaders
''' write it when the column is DBNull.
''' </summary>
Private _dtFechamento As DateTime
Private _dtResgateFidelidadeAdministradora As DateTime
Private _dtVencimento As DateTime
''' <summary>
''' Boolean flags read from the Ic_ columns; a DBNull column loads as False.
''' </summary>
Private _icFechada As Boolean
Private _icSincronizado As Boolean
Private _noAndamento As Integer
Private _noAtualizacao As Integer
Private _noBDFezAtualizacao As Integer
Private _noRecebimento As Integer
''' <summary>
''' Money fields are Decimal, filled with CDec from the Vl_ columns; a DBNull column loads as zero.
''' </summary>
Private _vlCompra As Decimal
Private _vlCusto As Decimal
Private _vlPagoPeloCliente As Decimal
Private _vlResgateFidelidadeAdministradora As Decimal
Private _cdTipoNF As Integer
Private _noNota As Integer
Private _nmUsuario as string
Private _dsAndamento as string
''' <summary>
''' Every tracked property follows this pattern: the setter sets _icFoiAtualizado only when the new
''' value differs from the stored one, so assigning the same value again leaves FoiAtualizado
''' unchanged.
''' </summary>
Public Property CdContaAReceber as integer
Get

Return _cdContaAReceber

End Get
Set

If _cdContaAReceber <> value then

_cdContaAReceber = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property CdPessoaUsuaria as integer
Get

Return _cdPessoaUsuaria

End Get
Set

If _cdPessoaUsuaria <> value then

_cdPessoaUsuaria = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property CdProgramaFidelidadeAdministradora as integer
Get

Return _cdProgramaFidelidadeAdministradora

End Get
Set

If _cdProgramaFidelidadeAdministradora <> value then

_cdProgramaFidelidadeAdministradora = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property CdResgateFidelidadeAdministradora as integer
Get

Return _cdResgateFidelidadeAdministradora

End Get
Set

If _cdResgateFidelidadeAdministradora <> value then

_cdResgateFidelidadeAdministradora = value
_icFoiAtualizado = true

End If

End Set
End Property
''' <summary>
''' String setters compare with VB's &lt;&gt; operator, which treats Nothing and String.Empty as
''' equal. Assigning "" to a field that holds Nothing therefore neither stores the value nor sets
''' the dirty flag.
''' </summary>
Public Property DsCPFCliente as string
Get

Return _dsCPFCliente

End Get
Set

If _dsCPFCliente <> value then

_dsCPFCliente = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property DsIdentificacaoRecebimento as string
Get

Return _dsIdentificacaoRecebimento

End Get
Set

If _dsIdentificacaoRecebimento <> value then

_dsIdentificacaoRecebimento = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property DsIdentificacaoVenda as string
Get

Return _dsIdentificacaoVenda

End Get
Set

If _dsIdentificacaoVenda <> value then

_dsIdentificacaoVenda = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property DsMensagemRetorno as string
Get

Return _dsMensagemRetorno

End Get
Set

If _dsMensagemRetorno <> value then

_dsMensagemRetorno = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property DsNSU as string
Get

Return _dsNSU

End Get
Set

If _dsNSU <> value then

_dsNSU = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property DsStringEnviada as string
Get

Return _dsStringEnviada

End Get
Set

If _dsStringEnviada <> value then

_dsStringEnviada = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property DsStringRecebida as string
Get

Return _dsStringRecebida

End Get
Set

If _dsStringRecebida <> value then

_dsStringRecebida = value
_icFoiAtualizado = true

End If

End Set
End Property
''' <summary>
''' DateTime comparison is exact. Assigning a value that differs from the stored one only in its
''' time of day still counts as a change.
''' </summary>
Public Property DtFechamento as datetime
Get

Return _dtFechamento

End Get
Set

If _dtFechamento <> value then

_dtFechamento = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property DtResgateFidelidadeAdministradora as datetime
Get

Return _dtResgateFidelidadeAdministradora

End Get
Set

If _dtResgateFidelidadeAdministradora <> value then

_dtResgateFidelidadeAdministradora = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property DtVencimento as datetime
Get

Return _dtVencimento

End Get
Set

If _dtVencimento <> value then

_dtVencimento = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property IcFechada as boolean
Get

Return _icFechada

End Get
Set

If _icFechada <> value then

_icFechada = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property IcSincronizado as boolean
Get

Return _icSincronizado

End Get
Set

If _icSincronizado <> value then

_icSincronizado = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property NoAndamento as integer
Get

Return _noAndamento

End Get
Set

If _noAndamento <> value then

_noAndamento = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property NoAtualizacao as integer
Get

Return _noAtualizacao

End Get
Set

If _noAtualizacao <> value then

_noAtualizacao = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property NoBDFezAtualizacao as integer
Get

Return _noBDFezAtualizacao

End Get
Set

If _noBDFezAtualizacao <> value then

_noBDFezAtualizacao = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property NoRecebimento as integer
Get

Return _noRecebimento

End Get
Set

If _noRecebimento <> value then

_noRecebimento = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property VlCompra as decimal
Get

Return _vlCompra

End Get
Set

If _vlCompra <> value then

_vlCompra = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property VlCusto as decimal
Get

Return _vlCusto

End Get
Set

If _vlCusto <> value then

_vlCusto = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property VlPagoPeloCliente as decimal
Get

Return _vlPagoPeloCliente

End Get
Set

If _vlPagoPeloCliente <> value then

_vlPagoPeloCliente = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property VlResgateFidelidadeAdministradora as decimal
Get

Return _vlResgateFidelidadeAdministradora

End Get
Set

If _vlResgateFidelidadeAdministradora <> value then

_vlResgateFidelidadeAdministradora = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property CdTipoNF as integer
Get

Return _cdTipoNF

End Get
Set

If _cdTipoNF <> value then

_cdTipoNF = value
_icFoiAtualizado = true

End If

End Set
End Property
Public Property NoNota as integer
Get

Return _noNota

End Get
Set

If _noNota <> value then

_noNota = value
_icFoiAtualizado = true

End If

End Set
End Property
    ''' <summary>
    ''' NmUsuario is tracked like the columns above, and it is also copied by _clonarObjeto and
    ''' compared by _objetoEIgual.
    ''' </summary>
    Public Property NmUsuario As String
        Get
            Return _nmUsuario
        End Get
        Set

            If _nmUsuario <> value Then

                _nmUsuario = Value
                _icFoiAtualizado = True

            End If

        End Set
    End Property

    ''' <summary>
    ''' _consultar loads DsAndamento, but _clonarObjeto does not copy it and _objetoEIgual does not
    ''' compare it. A change to this property alone makes _registroFoiAlterado return False.
    ''' </summary>
    Public Property DsAndamento As String
        Get
            Return _dsAndamento
        End Get
        Set

            If _dsAndamento <> value Then

                _dsAndamento = Value
                _icFoiAtualizado = True

            End If

        End Set
    End Property

    
    ''' <summary>
    ''' The checksum read from No_CheckSum when the record is loaded. _validar compares it with the
    ''' current database value before an Alteracao, and its setter does not touch the dirty flag.
    ''' </summary>
    Private _noCheckSum As Integer
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set

            _noCheckSum = Value

        End Set
    End Property
    

    ''' <summary>
    ''' The edit mode chosen by the caller. It picks the branch in _salvar and turns the checksum
    ''' check in _validar on or off. Limpar does not reset it, and _clonarObjeto does not copy it.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    Public Property NoEdicaoObjeto As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set

            _noEdicaoObjeto = Value

        End Set
    End Property
    ''' <summary>
    ''' When True, _validar returns at once and runs none of its checks, so _incluir and _alterar
    ''' reach the DAL without key or checksum validation.
    ''' </summary>
    Private _icSincronizando As Boolean
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set

            _icSincronizando = Value

        End Set
    End Property
    ''' <summary>
    ''' The database context given to the constructor or to DefinirBDados. It is passed unchanged as
    ''' the first argument of every DAL call.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados As BancoDeDados
        Get

            Return _BDados

        End Get
    End Property


    ''' <summary>
    ''' Shared dirty flag, set by the tracked property setters and cleared only at the end of the
    ''' two loader methods. Nothing else in this class reads it except FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region


    ''' <summary>
    ''' Resets every column field to its empty value (0, String.Empty, DateTime.MinValue, False,
    ''' zero Decimal). It writes the fields directly and skips the setters, so it leaves
    ''' _icFoiAtualizado, NoEdicaoObjeto, IcSincronizando and BDados as they were.
    ''' </summary>
    Public Sub Limpar()

        _cdContaAReceber = 0
        _cdPessoaUsuaria = 0
        _cdProgramaFidelidadeAdministradora = 0
        _cdResgateFidelidadeAdministradora = 0
        _dsCPFCliente = String.Empty
        _dsIdentificacaoRecebimento = String.Empty
        _dsIdentificacaoVenda = String.Empty
        _dsMensagemRetorno = String.Empty
        _dsNSU = String.Empty
        _dsStringEnviada = String.Empty
        _dsStringRecebida = String.Empty
        _dtFechamento = DateTime.MinValue
        _dtResgateFidelidadeAdministradora = DateTime.MinValue
        _dtVencimento = DateTime.MinValue
        _icFechada = False
        _icSincronizado = False
        _noAndamento = 0
        _noAtualizacao = 0
        _noBDFezAtualizacao = 0
        _noRecebimento = 0
        ' New Decimal is the Decimal default, which is zero.
        _vlCompra = New Decimal
        _vlCusto = New Decimal
        _vlPagoPeloCliente = New Decimal
        _vlResgateFidelidadeAdministradora = New Decimal
        _cdTipoNF = 0
        _noNota = 0
        _nmUsuario = String.Empty
        _dsAndamento = String.Empty

        ' Assigning Nothing to an Integer field stores 0.
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Reports whether any tracked setter changed a value since the last successful load; a new
    ''' instance reports False.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean

        Return _icFoiAtualizado

    End Function

    ''' <summary>
    ''' Replaces the database context used by later DAL calls. ByRef does not matter here, because
    ''' the method only stores the reference and never assigns to the parameter.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)

        _BDados = BDados

    End Sub

    ''' <summary>
    ''' ByRef has no effect on the caller here, because only the reference is stored.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)

        _BDados = BDados

    End Sub

    ''' <summary>
    ''' Reloads this instance from the database using the composite key. Both key parts must be
    ''' non-zero before the call, and _registroFoiAlterado relies on this method to read the stored
    ''' version of the record.
    ''' </summary>
    Friend Sub _consultar()

        ' Example: CdPessoaUsuaria = 5 and CdResgateFidelidadeAdministradora = 0 throws here
        ' before any database access.
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdResgateFidelidadeAdministradora = 0 Then
            Throw New Exception("Erro na consulta da ResgateFidelidadeAdministradora, não foi informado o código para pesquisa")
        End If

        Dim __ResgateFidelidadeAdministradoraDAL As IResgateFidelidadeAdministradoraDAL
        __ResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL()
        Dim _dataReader As Common.DbDataReader = Nothing

        Try

            ' Filters by the person code and this record's code, with the other filter arguments
            ' left at 0, empty string or Nothing. This is the same DAL method that
            ' _consultarResgateFidelidadeAdministradoraEmAndamento calls with a different set of
            ' filters.
            _dataReader = __ResgateFidelidadeAdministradoraDAL._consultar(Me.BDados, 0, Me.CdPessoaUsuaria, 0, Me.CdResgateFidelidadeAdministradora, "", 0, Nothing, Nothing, Nothing, "", "", Nothing, Nothing)
            ' Only the first row is read. If no row comes back, every field keeps its current
            ' value and no exception is raised.
            If _dataReader.Read Then

                ' Each column goes through its property setter, so a value that differs from the
                ' current one sets the dirty flag. The flag is cleared again below once the whole
                ' row is loaded.
                If _dataReader.Item("Cd_ContaAReceber") IsNot DBNull.Value Then

                    CdContaAReceber = CInt(_dataReader.Item("Cd_ContaAReceber"))

                Else

                    CdContaAReceber = 0

                End If


                If _dataReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then

                    CdPessoaUsuaria = CInt(_dataReader.Item("Cd_PessoaUsuaria"))

                Else

                    CdPessoaUsuaria = 0

                End If


                If _dataReader.Item("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then

                    CdProgramaFidelidadeAdministradora = CInt(_dataReader.Item("Cd_ProgramaFidelidadeAdministradora"))

                Else

                    CdProgramaFidelidadeAdministradora = 0

                End If


                If _dataReader.Item("Cd_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then

                    CdResgateFidelidadeAdministradora = CInt(_dataReader.Item("Cd_ResgateFidelidadeAdministradora"))

                Else

                    CdResgateFidelidadeAdministradora = 0

                End If


                If _dataReader.Item("Ds_CPFCliente") IsNot DBNull.Value Then

                    DsCPFCliente = CStr(_dataReader.Item("Ds_CPFCliente"))

                Else

                    DsCPFCliente = String.Empty

                End If


                If _dataReader.Item("Ds_IdentificacaoRecebimento") IsNot DBNull.Value Then

                    DsIdentificacaoRecebimento = CStr(_dataReader.Item("Ds_IdentificacaoRecebimento"))

                Else

                    DsIdentificacaoRecebimento = String.Empty

                End If


                If _dataReader.Item("Ds_IdentificacaoVenda") IsNot DBNull.Value Then

                    DsIdentificacaoVenda = CStr(_dataReader.Item("Ds_IdentificacaoVenda"))

                Else

                    DsIdentificacaoVenda = String.Empty

                End If


                If _dataReader.Item("Ds_MensagemRetorno") IsNot DBNull.Value Then

                    DsMensagemRetorno = CStr(_dataReader.Item("Ds_MensagemRetorno"))

                Else

                    DsMensagemRetorno = String.Empty

                End If


                If _dataReader.Item("Ds_NSU") IsNot DBNull.Value Then

                    DsNSU = CStr(_dataReader.Item("Ds_NSU"))

                Else

                    DsNSU = String.Empty

                End If


                If _dataReader.Item("Ds_StringEnviada") IsNot DBNull.Value Then

                    DsStringEnviada = CStr(_dataReader.Item("Ds_StringEnviada"))

                Else

                    DsStringEnviada = String.Empty

                End If


                If _dataReader.Item("Ds_StringRecebida") IsNot DBNull.Value Then

                    DsStringRecebida = CStr(_dataReader.Item("Ds_StringRecebida"))

                Else

                    DsStringRecebida = String.Empty

                End If


                ' CDate converts the column value to Date; a DBNull column becomes
                ' DateTime.MinValue, which matches what Limpar stores.
                If _dataReader.Item("Dt_Fechamento") IsNot DBNull.Value Then

                    DtFechamento = CDate(_dataReader.Item("Dt_Fechamento"))

                Else

                    DtFechamento = DateTime.MinValue

                End If


                If _dataReader.Item("Dt_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then

                    DtResgateFidelidadeAdministradora = CDate(_dataReader.Item("Dt_ResgateFidelidadeAdministradora"))

                Else

                    DtResgateFidelidadeAdministradora = DateTime.MinValue

                End If


                If _dataReader.Item("Dt_Vencimento") IsNot DBNull.Value Then

                    DtVencimento = CDate(_dataReader.Item("Dt_Vencimento"))

                Else

                    DtVencimento = DateTime.MinValue

                End If


                If _dataReader.Item("Ic_Fechada") IsNot DBNull.Value Then

                    IcFechada = CBool(_dataReader.Item("Ic_Fechada"))

                Else

                    IcFechada = False

                End If


                If _dataReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then

                    IcSincronizado = CBool(_dataReader.Item("Ic_Sincronizado"))

                Else

                    IcSincronizado = False

                End If


                If _dataReader.Item("No_Andamento") IsNot DBNull.Value Then

                    NoAndamento = CInt(_dataReader.Item("No_Andamento"))

                Else

                    NoAndamento = 0

                End If


                If _dataReader.Item("No_Atualizacao") IsNot DBNull.Value Then

                    NoAtualizacao = CInt(_dataReader.Item("No_Atualizacao"))

                Else

                    NoAtualizacao = 0

                End If


                If _dataReader.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then

                    NoBDFezAtualizacao = CInt(_dataReader.Item("No_BDFezAtualizacao"))

                Else

                    NoBDFezAtualizacao = 0

                End If


                If _dataReader.Item("No_Recebimento") IsNot DBNull.Value Then

                    NoRecebimento = CInt(_dataReader.Item("No_Recebimento"))

                Else

                    NoRecebimento = 0

                End If


                ' A DBNull money column becomes zero, so a null column cannot be told apart from a
                ' stored zero after loading.
                If _dataReader.Item("Vl_Compra") IsNot DBNull.Value Then

                    VlCompra = CDec(_dataReader.Item("Vl_Compra"))

                Else

                    VlCompra = 0

                End If


                If _dataReader.Item("Vl_Custo") IsNot DBNull.Value Then

                    VlCusto = CDec(_dataReader.Item("Vl_Custo"))

                Else

                    VlCusto = 0

                End If


                If _dataReader.Item("Vl_PagoPeloCliente") IsNot DBNull.Value Then

                    VlPagoPeloCliente = CDec(_dataReader.Item("Vl_PagoPeloCliente"))

                Else

                    VlPagoPeloCliente = 0

                End If


                If _dataReader.Item("Vl_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then

                    VlResgateFidelidadeAdministradora = CDec(_dataReader.Item("Vl_ResgateFidelidadeAdministradora"))

                Else

                    VlResgateFidelidadeAdministradora = 0

                End If


                If _dataReader.Item("Cd_TipoNF") IsNot DBNull.Value Then

                    CdTipoNF = CInt(_dataReader.Item("Cd_TipoNF"))

                Else

                    CdTipoNF = 0

                End If


                If _dataReader.Item("No_Nota") IsNot DBNull.Value Then

                    NoNota = CInt(_dataReader.Item("No_Nota"))

                Else

                    NoNota = 0

                End If

                If _dataReader.Item("Nm_Usuario") IsNot DBNull.Value Then
                    NmUsuario = CStr(_dataReader.Item("Nm_Usuario"))
                Else
                    NmUsuario = String.Empty
                End If


                ' Ds_Andamento is loaded only in this method; the in-progress query below does not
                ' read it.
                If _dataReader.Item("Ds_Andamento") IsNot DBNull.Value Then
                    DsAndamento = CStr(_dataReader.Item("Ds_Andamento"))
                Else
                    DsAndamento = String.Empty
                End If

                ' The checksum is kept from this load so that _validar can later detect whether
                ' the row changed in the database since it was read.
                If (_dataReader.Item("No_CheckSum") IsNot DBNull.Value) Then
                    Me.NoCheckSum = CInt(_dataReader.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If



            End If

            ' Clears the flag that the setters above may have raised, so a freshly loaded object
            ' counts as unchanged. This also runs when no row was found.
            _icFoiAtualizado = False

        Catch ex As Exception

            Throw ex

        Finally

            ' The reader is closed in Finally, so it is released both after a normal load and when
            ' the DAL call or a conversion throws.
            If _dataReader IsNot Nothing Then

                _dataReader.Close()

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Decides between insert and update and returns the record code that ends up stored.
    ''' </summary>
    Friend Function _salvar() As Integer
        Try
            ' Inclusao mode, or a zero record code, always inserts; a zero code is then filled by
            ' _incluir from the DAL identifier.
            If (Me.NoEdicaoObjeto = TipoEdicao.Inclusao) OrElse (Me.CdResgateFidelidadeAdministradora = 0) Then

                Return _incluir()

            ElseIf (Me.NoEdicaoObjeto = TipoEdicao.Alteracao) Then

                ' Alteracao mode updates without first asking whether the row exists.
                Return _alterar()

            Else

                ' With any other edit mode, the DAL is asked whether the key exists. Example: mode
                ' neither Inclusao nor Alteracao, CdPessoaUsuaria = 7, code 42, row present →
                ' _alterar; row absent → _incluir.
                Dim __ResgateFidelidadeAdministradoraDAL As IResgateFidelidadeAdministradoraDAL
                __ResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL()

                If __ResgateFidelidadeAdministradoraDAL._Existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdResgateFidelidadeAdministradora) Then

                    Return _alterar()
                Else

                    Return _incluir()

                End If

            End If

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Assigns a record code when needed, validates, and inserts; it returns the code that was used
    ''' for the insert.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

Dim __ResgateFidelidadeAdministradoraDAL As IResgateFidelidadeAdministradoraDAL
__ResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL()

            ' The identifier is fetched before _validar, because _validar rejects a zero
            ' CdResgateFidelidadeAdministradora. A code that is already set is kept as it is.
            If (Me.CdResgateFidelidadeAdministradora = 0) Then

                Me.CdResgateFidelidadeAdministradora = _consultarIdentificadorResgateFidelidadeAdministradora(__ResgateFidelidadeAdministradoraDAL)

            End If
            ' A validation failure throws ErroValidacaoException before the DAL insert is called.
            _validar()
            ' The whole instance goes to the DAL, which reads the values it needs from its
            ' properties.
            __ResgateFidelidadeAdministradoraDAL._incluir(Me.BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try

        ' Returns the code after a successful insert; any failure rethrows before this line is
        ' reached.
        Return Me.CdResgateFidelidadeAdministradora

    End Function

    ''' <summary>
    ''' Updates the stored row only when the in-memory values differ from the database, and returns
    ''' the record code in either case.
    ''' </summary>
    Friend Function _alterar() As Integer
        Try

            ' Validation runs first, so in Alteracao mode an outdated checksum throws even when no
            ' field has changed.
            _validar()
            Dim __ResgateFidelidadeAdministradoraDAL As IResgateFidelidadeAdministradoraDAL
            __ResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL()

            ' When _registroFoiAlterado finds no difference, no update is sent and the existing
            ' code is returned.
            If (_registroFoiAlterado() = False) Then

                Return Me.CdResgateFidelidadeAdministradora

            End If

            ' The whole instance is handed to the DAL for the update.
            __ResgateFidelidadeAdministradoraDAL._alterar(Me.BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try

        Return Me.CdResgateFidelidadeAdministradora

    End Function

    ''' <summary>
    ''' Deletes by the composite key. Nothing here checks the keys for zero before the call.
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim __ResgateFidelidadeAdministradoraDAL As IResgateFidelidadeAdministradoraDAL
            __ResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL()

            __ResgateFidelidadeAdministradoraDAL._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdResgateFidelidadeAdministradora)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Builds a clone that carries this object's keys, reloads the clone from the database, and
    ''' reports True when any compared field differs.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim ResgateFidelidadeAdministradoraConsulta As ResgateFidelidadeAdministradoraBO

        ' The clone receives the keys and the current values, so _consultar can query the same
        ' record without overwriting this object's in-memory values.
        ResgateFidelidadeAdministradoraConsulta = _clonarObjeto()
        ' If the database returns no row, the clone keeps the copied values, the comparison finds
        ' them equal, and the method returns False.
        ResgateFidelidadeAdministradoraConsulta._consultar()

        ' Example: VlCompra is 100 here and 90 in the stored row → _objetoEIgual returns False →
        ' this returns True.
        Return Not _objetoEIgual(ResgateFidelidadeAdministradoraConsulta)

    End Function

    ''' <summary>
    ''' Returns a new instance on the same BDados with the column values copied through the setters,
    ''' so the clone's dirty flag is set.
    ''' </summary>
    Friend Function _clonarObjeto() As ResgateFidelidadeAdministradoraBO

        Dim _ResgateFidelidadeAdministradoraBD As New ResgateFidelidadeAdministradoraBO(Me.BDados)

        With _ResgateFidelidadeAdministradoraBD
                ' DsAndamento, NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied and
                ' keep their defaults on the clone.
                .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdResgateFidelidadeAdministradora = Me.CdResgateFidelidadeAdministradora
            .CdProgramaFidelidadeAdministradora = Me.CdProgramaFidelidadeAdministradora
            .DsCPFCliente = Me.DsCPFCliente
            .VlCompra = Me.VlCompra
            .VlCusto = Me.VlCusto
            .NoRecebimento = Me.NoRecebimento
            .CdContaAReceber = Me.CdContaAReceber
            .DtVencimento = Me.DtVencimento
            .DtFechamento = Me.DtFechamento
            .IcFechada = Me.IcFechada
            .VlResgateFidelidadeAdministradora = Me.VlResgateFidelidadeAdministradora
            .VlPagoPeloCliente = Me.VlPagoPeloCliente
            .DsMensagemRetorno = Me.DsMensagemRetorno
            .IcSincronizado = Me.IcSincronizado
            .DsStringEnviada = Me.DsStringEnviada
            .DsStringRecebida = Me.DsStringRecebida
            .NoAndamento = Me.NoAndamento
            .DsIdentificacaoVenda = Me.DsIdentificacaoVenda
            .DsNSU = Me.DsNSU
            .DtResgateFidelidadeAdministradora = Me.DtResgateFidelidadeAdministradora
            .DsIdentificacaoRecebimento = Me.DsIdentificacaoRecebimento
            .CdTipoNF = Me.CdTipoNF
            .NoNota = Me.NoNota
            .NmUsuario = Me.NmUsuario
            .NoAtualizacao = Me.NoAtualizacao
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
End With

Return _ResgateFidelidadeAdministradoraBD

End Function

    ''' <summary>
    ''' Compares the given instance with this one field by field and returns False at the first
    ''' difference.
    ''' </summary>
    Friend Function _objetoEIgual(ResgateFidelidadeAdministradoraBO As ResgateFidelidadeAdministradoraBO) As Boolean

        ' Covers the same fields that _clonarObjeto copies. DsAndamento and NoCheckSum are left
        ' out, so a difference in only those two counts as equal.
        With ResgateFidelidadeAdministradoraBO

            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdResgateFidelidadeAdministradora <> Me.CdResgateFidelidadeAdministradora Then Return False
            If .CdProgramaFidelidadeAdministradora <> Me.CdProgramaFidelidadeAdministradora Then Return False
            ' String comparison uses VB semantics, so Nothing and String.Empty count as equal here
            ' too.
            If .DsCPFCliente <> Me.DsCPFCliente Then Return False
            If .VlCompra <> Me.VlCompra Then Return False
            If .VlCusto <> Me.VlCusto Then Return False
            If .NoRecebimento <> Me.NoRecebimento Then Return False
            If .CdContaAReceber <> Me.CdContaAReceber Then Return False
            If .DtVencimento <> Me.DtVencimento Then Return False
            If .DtFechamento <> Me.DtFechamento Then Return False
            If .IcFechada <> Me.IcFechada Then Return False
            If .VlResgateFidelidadeAdministradora <> Me.VlResgateFidelidadeAdministradora Then Return False
            If .VlPagoPeloCliente <> Me.VlPagoPeloCliente Then Return False
            If .DsMensagemRetorno <> Me.DsMensagemRetorno Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .DsStringEnviada <> Me.DsStringEnviada Then Return False
            If .DsStringRecebida <> Me.DsStringRecebida Then Return False
            If .NoAndamento <> Me.NoAndamento Then Return False
            If .DsIdentificacaoVenda <> Me.DsIdentificacaoVenda Then Return False
            If .DsNSU <> Me.DsNSU Then Return False
            If .DtResgateFidelidadeAdministradora <> Me.DtResgateFidelidadeAdministradora Then Return False
            If .DsIdentificacaoRecebimento <> Me.DsIdentificacaoRecebimento Then Return False
            If .NoAtualizacao <> Me.NoAtualizacao Then Return False
            If .NoBDFezAtualizacao <> Me.NoBDFezAtualizacao Then Return False
            If .CdTipoNF <> Me.CdTipoNF Then Return False
            If .NoNota <> Me.NoNota Then Return False
            If .NmUsuario <> Me.NmUsuario Then Return False
        End With

        ' Reached only when every compared field matched.
        Return True

    End Function

    ''' <summary>
    ''' Asks the DAL for a new record code on the current database context; _incluir calls it only
    ''' when the code is zero.
    ''' </summary>
    Private Function _consultarIdentificadorResgateFidelidadeAdministradora(ByRef dal as IResgateFidelidadeAdministradoraDAL) As Integer

        Return dal._consultarIdentificador(Me.BDados)

    End Function

    ''' <summary>
    ''' Collects every rule violation into one list and throws a single ErroValidacaoException that
    ''' carries the whole list, so the caller sees all failures together.
    ''' </summary>
    Private Sub _validar()

Dim __ResgateFidelidadeAdministradoraDAL As IResgateFidelidadeAdministradoraDAL
__ResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL()
        ' Each entry pairs a property name with its message, so the caller can report each failing
        ' field separately.
        Dim _listaException As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)

        Dim _exceptionGeral As Boolean = False

        ' While IcSincronizando is True, every check is skipped, including the checksum check.
        If Me.IcSincronizando Then

            Return

        End If

        ' The checksum check runs only in Alteracao mode. An update reached through the existence
        ' branch of _salvar skips it.
        If (Me.NoEdicaoObjeto = TipoEdicao.Alteracao) Then

            ' Example: this object was loaded with NoCheckSum = 10, and the row was updated
            ' elsewhere so the DAL now returns 11 → the update is refused as out of date. An
            ' object never loaded keeps NoCheckSum at 0, and the check fails unless the DAL also
            ' returns 0.
            If (__ResgateFidelidadeAdministradoraDAL._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdResgateFidelidadeAdministradora) <> Me.NoCheckSum) Then
                _listaException.Add(New ExceptionValidacaoVO("CdResgateFidelidadeAdministradora", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _exceptionGeral = True
            End If

        End If

        ' Both key parts and the program code must be non-zero. In _incluir the record code has
        ' already been filled before this point.
        If (Me.CdPessoaUsuaria = 0) Then
            _listaException.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório informar o CdPessoaUsuaria na tabela ResgateFidelidadeAdministradora "))
            _exceptionGeral = True
        End If

        If (Me.CdProgramaFidelidadeAdministradora = 0) Then
            _listaException.Add(New ExceptionValidacaoVO("CdProgramaFidelidadeAdministradora", "Obrigatório informar o CdProgramaFidelidadeAdministradora na tabela ResgateFidelidadeAdministradora "))
            _exceptionGeral = True
        End If

        If (Me.CdResgateFidelidadeAdministradora = 0) Then
            _listaException.Add(New ExceptionValidacaoVO("CdResgateFidelidadeAdministradora", "Obrigatório informar o CdResgateFidelidadeAdministradora na tabela ResgateFidelidadeAdministradora "))
            _exceptionGeral = True
        End If

        ' Throws only after all checks have run; the message includes the record code, which may
        ' be 0.
        If _exceptionGeral Then

            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdResgateFidelidadeAdministradora.ToString), Nothing, _listaException)

        End If

    End Sub

    ''' <summary>
    ''' Loads the redemption that matches a person, an invoice type and an invoice number, instead
    ''' of looking it up by record code. All three values must be non-zero.
    ''' </summary>
    Friend Sub _consultarResgateFidelidadeAdministradoraEmAndamento()

        If (Me.CdPessoaUsuaria = 0) Then
            Throw New Exception("Erro na chamar o metodo _consultarResgateFidelidadeAdministradoraEmAndamento, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If

        ' Example: CdPessoaUsuaria = 3, CdTipoNF = 0 → throws here, and NoNota is never checked.
        If (Me.CdTipoNF = 0) Then
            Throw New Exception("Erro na chamar o metodo _consultarResgateFidelidadeAdministradoraEmAndamento, não foi informado o código CdTipoNF para pesquisa")
        End If

        If (Me.NoNota = 0) Then
            Throw New Exception("Erro na chamar o metodo _consultarResgateFidelidadeAdministradoraEmAndamento, não foi informado o código NoNota para pesquisa")
        End If

        Dim __ResgateFidelidadeAdministradoraDAL As IResgateFidelidadeAdministradoraDAL
        __ResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL()
        Dim _dataReader As Common.DbDataReader = Nothing

        Try

            ' Filters by person, invoice type and invoice number, and passes Nothing for the
            ' record code. If several rows match, only the first one read below is used.
            _dataReader = __ResgateFidelidadeAdministradoraDAL._consultar(Me.BDados, 0, Me.CdPessoaUsuaria, 0, Nothing, "", Me.CdTipoNF, Me.NoNota, Nothing, Nothing, "", "", Nothing, Nothing)
            ' With no matching row, the fields keep their values, including the three filter
            ' values used in the query.
            If _dataReader.Read Then

                If _dataReader.Item("Cd_ContaAReceber") IsNot DBNull.Value Then

                    CdContaAReceber = CInt(_dataReader.Item("Cd_ContaAReceber"))

                Else

                    CdContaAReceber = 0

                End If


                If _dataReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then

                    CdPessoaUsuaria = CInt(_dataReader.Item("Cd_PessoaUsuaria"))

                Else

                    CdPessoaUsuaria = 0

                End If


                If _dataReader.Item("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then

                    CdProgramaFidelidadeAdministradora = CInt(_dataReader.Item("Cd_ProgramaFidelidadeAdministradora"))

                Else

                    CdProgramaFidelidadeAdministradora = 0

                End If


                If _dataReader.Item("Cd_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then

                    CdResgateFidelidadeAdministradora = CInt(_dataReader.Item("Cd_ResgateFidelidadeAdministradora"))

                Else

                    CdResgateFidelidadeAdministradora = 0

                End If


                If _dataReader.Item("Ds_CPFCliente") IsNot DBNull.Value Then

                    DsCPFCliente = CStr(_dataReader.Item("Ds_CPFCliente"))

                Else

                    DsCPFCliente = String.Empty

                End If


                If _dataReader.Item("Ds_IdentificacaoRecebimento") IsNot DBNull.Value Then

                    DsIdentificacaoRecebimento = CStr(_dataReader.Item("Ds_IdentificacaoRecebimento"))

                Else

                    DsIdentificacaoRecebimento = String.Empty

                End If


                If _dataReader.Item("Ds_IdentificacaoVenda") IsNot DBNull.Value Then

                    DsIdentificacaoVenda = CStr(_dataReader.Item("Ds_IdentificacaoVenda"))

                Else

                    DsIdentificacaoVenda = String.Empty

                End If


                If _dataReader.Item("Ds_MensagemRetorno") IsNot DBNull.Value Then

                    DsMensagemRetorno = CStr(_dataReader.Item("Ds_MensagemRetorno"))

                Else

                    DsMensagemRetorno = String.Empty

                End If


                If _dataReader.Item("Ds_NSU") IsNot DBNull.Value Then

                    DsNSU = CStr(_dataReader.Item("Ds_NSU"))

                Else

                    DsNSU = String.Empty

                End If


                If _dataReader.Item("Ds_StringEnviada") IsNot DBNull.Value Then

                    DsStringEnviada = CStr(_dataReader.Item("Ds_StringEnviada"))

                Else

                    DsStringEnviada = String.Empty

                End If


                If _dataReader.Item("Ds_StringRecebida") IsNot DBNull.Value Then

                    DsStringRecebida = CStr(_dataReader.Item("Ds_StringRecebida"))

                Else

                    DsStringRecebida = String.Empty

                End If


                If _dataReader.Item("Dt_Fechamento") IsNot DBNull.Value Then

                    DtFechamento = CDate(_dataReader.Item("Dt_Fechamento"))

                Else

                    DtFechamento = DateTime.MinValue

                End If


                If _dataReader.Item("Dt_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then

                    DtResgateFidelidadeAdministradora = CDate(_dataReader.Item("Dt_ResgateFidelidadeAdministradora"))

                Else

                    DtResgateFidelidadeAdministradora = DateTime.MinValue

                End If


                If _dataReader.Item("Dt_Vencimento") IsNot DBNull.Value Then

                    DtVencimento = CDate(_dataReader.Item("Dt_Vencimento"))

                Else

                    DtVencimento = DateTime.MinValue

                End If


                If _dataReader.Item("Ic_Fechada") IsNot DBNull.Value Then

                    IcFechada = CBool(_dataReader.Item("Ic_Fechada"))

                Else

                    IcFechada = False

                End If


                If _dataReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then

                    IcSincronizado = CBool(_dataReader.Item("Ic_Sincronizado"))

                Else

                    IcSincronizado = False

                End If


                If _dataReader.Item("No_Andamento") IsNot DBNull.Value Then

                    NoAndamento = CInt(_dataReader.Item("No_Andamento"))

                Else

                    NoAndamento = 0

                End If


                If _dataReader.Item("No_Atualizacao") IsNot DBNull.Value Then

                    NoAtualizacao = CInt(_dataReader.Item("No_Atualizacao"))

                Else

                    NoAtualizacao = 0

                End If


                If _dataReader.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then

                    NoBDFezAtualizacao = CInt(_dataReader.Item("No_BDFezAtualizacao"))

                Else

                    NoBDFezAtualizacao = 0

                End If


                If _dataReader.Item("No_Recebimento") IsNot DBNull.Value Then

                    NoRecebimento = CInt(_dataReader.Item("No_Recebimento"))

                Else

                    NoRecebimento = 0

                End If


                If _dataReader.Item("Vl_Compra") IsNot DBNull.Value Then

                    VlCompra = CDec(_dataReader.Item("Vl_Compra"))

                Else

                    VlCompra = 0

                End If


                If _dataReader.Item("Vl_Custo") IsNot DBNull.Value Then

                    VlCusto = CDec(_dataReader.Item("Vl_Custo"))

                Else

                    VlCusto = 0

                End If


                If _dataReader.Item("Vl_PagoPeloCliente") IsNot DBNull.Value Then

                    VlPagoPeloCliente = CDec(_dataReader.Item("Vl_PagoPeloCliente"))

                Else

                    VlPagoPeloCliente = 0

                End If


                If _dataReader.Item("Vl_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then

                    VlResgateFidelidadeAdministradora = CDec(_dataReader.Item("Vl_ResgateFidelidadeAdministradora"))

                Else

                    VlResgateFidelidadeAdministradora = 0

                End If


                If _dataReader.Item("Cd_TipoNF") IsNot DBNull.Value Then

                    CdTipoNF = CInt(_dataReader.Item("Cd_TipoNF"))

                Else

                    CdTipoNF = 0

                End If


                If _dataReader.Item("No_Nota") IsNot DBNull.Value Then

                    NoNota = CInt(_dataReader.Item("No_Nota"))

                Else

                    NoNota = 0

                End If

                ' Same column handling as _consultar, except that Ds_Andamento is not read here,
                ' so DsAndamento keeps its previous value.
                If _dataReader.Item("Nm_Usuario") IsNot DBNull.Value Then
                    NmUsuario = CStr(_dataReader.Item("Nm_Usuario"))
                Else
                    NmUsuario = String.Empty
                End If


                ' The checksum is loaded here as well, so an Alteracao after this query passes the
                ' concurrency check in _validar.
                If (_dataReader.Item("No_CheckSum") IsNot DBNull.Value) Then
                    Me.NoCheckSum = CInt(_dataReader.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Clears the dirty flag that the setters above may have raised, so the loaded object
            ' counts as unchanged.
            _icFoiAtualizado = False

        Catch ex As Exception

            Throw ex

        Finally

            ' The reader is closed whether the load succeeded or threw.
            If Not _dataReader Is Nothing Then
                _dataReader.Close()
            End If


        End Try

    End Sub

End Class
