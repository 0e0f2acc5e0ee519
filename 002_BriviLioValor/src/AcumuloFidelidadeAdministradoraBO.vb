' Keeps one record in memory, identified by the pair CdAcumuloFidelidadeAdministradora and
' CdPessoaUsuaria, and persists it through an IAcumuloFidelidadeAdministradoraDAL that
' FabricaDeDados builds anew for each operation. Property setters raise a dirty flag only when a
' value really changes, and _consultar fills the object from a data reader and then clears that
' flag. _salvar sends the object to _incluir or _alterar according to NoEdicaoObjeto, or asks the
' DAL whether the row exists when the mode is neither. Both paths run _validar, which collects
' every failed rule before throwing. _alterar also reloads a clone from the database and writes
' only when the compared fields differ, and the BancoDeDados handle given at construction or
' through DefinirBDados is passed to every DAL call.
Imports BriviLio.Valor.Comum

Public Class AcumuloFidelidadeAdministradoraBO

    Private _conexao As Common.DbConnection

    Private _cdAcumuloFidelidadeAdministradora As Integer

    Private _cdPessoaUsuaria As Integer

    Private _cdProgramaFidelidadeAdministradora As Integer

    Private _dsCPFCliente As String

    Private _dsIdentificacaoVenda As String

    Private _dtAcumuloFidelidadeAdministradora As DateTime

    Private _dtFechamento As DateTime

    Private _dtVencimento As DateTime

    Private _icFechada As Boolean

    Private _icSincronizado As Boolean

    Private _noAndamento As Integer

    ''' <summary>
    ''' Limpar and _consultar both use -1, not 0, as the empty value of this field.
    ''' </summary>
    Private _noBDFezAtualizacao As Integer

    Private _noContasAPagar As Integer

    Private _vlCompra As Decimal

    Private _vlCustoAcumuloFidelidadeAdministradora As Decimal

    Private _nmUsuario As String

    Private _dsAndamento As String

    Private _noNota As Integer
    Private _cdTipoNF As Integer

    Private _dsJson As String

    ''' <summary>
    ''' Loaded by _consultar and compared by _validar, in Alteracao mode, against the checksum the
    ''' DAL reports for the stored row; its setter never raises the dirty flag.
    ''' </summary>
    Private _noCheckSum As Integer

    ''' <summary>
    ''' Chooses the path taken by _salvar and turns on the checksum rule in _validar; Limpar does
    ''' not reset it.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao

    ''' <summary>
    ''' When True, _validar returns at once and skips every rule, the checksum rule included.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Set by the change-detecting setters and cleared only at the end of _consultar; Limpar writes
    ''' the fields directly, so it leaves this flag as it was.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' Friend, so only code in the same assembly creates instances; the handle is simply stored,
    ''' and ByRef has no further effect here.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Every setter of this kind follows the same pattern: assigning an equal value leaves the flag
    ''' untouched. The flag therefore means that at least one property took a different value since
    ''' creation or since the last _consultar.
    ''' </summary>
    Public Property CdAcumuloFidelidadeAdministradora() As Integer
        Get
            Return _cdAcumuloFidelidadeAdministradora
        End Get
        Set(value As Integer)
            If _cdAcumuloFidelidadeAdministradora <> value Then
                _cdAcumuloFidelidadeAdministradora = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProgramaFidelidadeAdministradora() As Integer
        Get
            Return _cdProgramaFidelidadeAdministradora
        End Get
        Set(value As Integer)
            If _cdProgramaFidelidadeAdministradora <> value Then
                _cdProgramaFidelidadeAdministradora = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' VB string comparison treats Nothing and String.Empty as equal, so switching between them
    ''' does not mark the object dirty; this holds for every String property here.
    ''' </summary>
    Public Property DsCPFCliente() As String
        Get
            Return _dsCPFCliente
        End Get
        Set(value As String)
            If _dsCPFCliente <> value Then
                _dsCPFCliente = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsIdentificacaoVenda() As String
        Get
            Return _dsIdentificacaoVenda
        End Get
        Set(value As String)
            If _dsIdentificacaoVenda <> value Then
                _dsIdentificacaoVenda = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtAcumuloFidelidadeAdministradora() As DateTime
        Get
            Return _dtAcumuloFidelidadeAdministradora
        End Get
        Set(value As DateTime)
            If _dtAcumuloFidelidadeAdministradora <> value Then
                _dtAcumuloFidelidadeAdministradora = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtFechamento() As DateTime
        Get
            Return _dtFechamento
        End Get
        Set(value As DateTime)
            If _dtFechamento <> value Then
                _dtFechamento = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtVencimento() As DateTime
        Get
            Return _dtVencimento
        End Get
        Set(value As DateTime)
            If _dtVencimento <> value Then
                _dtVencimento = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcFechada() As Boolean
        Get
            Return _icFechada
        End Get
        Set(value As Boolean)
            If _icFechada <> value Then
                _icFechada = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoAndamento() As Integer
        Get
            Return _noAndamento
        End Get
        Set(value As Integer)
            If _noAndamento <> value Then
                _noAndamento = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBDFezAtualizacao() As Integer
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(value As Integer)
            If _noBDFezAtualizacao <> value Then
                _noBDFezAtualizacao = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoContasAPagar() As Integer
        Get
            Return _noContasAPagar
        End Get
        Set(value As Integer)
            If _noContasAPagar <> value Then
                _noContasAPagar = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCompra() As Decimal
        Get
            Return _vlCompra
        End Get
        Set(value As Decimal)
            If _vlCompra <> value Then
                _vlCompra = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCustoAcumuloFidelidadeAdministradora() As Decimal
        Get
            Return _vlCustoAcumuloFidelidadeAdministradora
        End Get
        Set(value As Decimal)
            If _vlCustoAcumuloFidelidadeAdministradora <> value Then
                _vlCustoAcumuloFidelidadeAdministradora = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmUsuario() As String
        Get
            Return _nmUsuario
        End Get
        Set(value As String)
            If _nmUsuario <> value Then
                _nmUsuario = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsAndamento() As String
        Get
            Return _dsAndamento
        End Get
        Set(value As String)
            If _dsAndamento <> value Then
                _dsAndamento = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNota() As Integer
        Get
            Return _noNota
        End Get
        Set(value As Integer)
            If _noNota <> value Then
                _noNota = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoNF() As Integer
        Get
            Return _cdTipoNF
        End Get
        Set(value As Integer)
            If _cdTipoNF <> value Then
                _cdTipoNF = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsJson() As String
        Get
            Return _dsJson
        End Get
        Set(value As String)
            If _dsJson <> value Then
                _dsJson = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain assignment with no dirty flag, so storing a checksum alone never counts as an edit.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)

            _noCheckSum = value

        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; the handle is replaced only through DefinirBDados or the constructor.
    ''' </summary>
    ReadOnly Property BDados As BriviLio.Valor.Comum.BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets each data field to the same empty value _consultar uses for a DBNull column, for
    ''' example -1 for NoBDFezAtualizacao. It does not touch the edit mode, the synchronising flag,
    ''' the database handle or the dirty flag.
    ''' </summary>
    Public Sub Limpar()

        _cdAcumuloFidelidadeAdministradora = 0

        _cdPessoaUsuaria = 0

        _cdProgramaFidelidadeAdministradora = 0

        _dsCPFCliente = String.Empty

        _dsIdentificacaoVenda = String.Empty

        _dtAcumuloFidelidadeAdministradora = Date.MinValue

        _dtFechamento = Date.MinValue

        _dtVencimento = Date.MinValue

        _icFechada = False

        _icSincronizado = False

        _noAndamento = 0

        _noBDFezAtualizacao = -1

        _noContasAPagar = 0

        _vlCompra = 0

        _vlCustoAcumuloFidelidadeAdministradora = 0

        _nmUsuario = String.Empty

        _dsAndamento = String.Empty

        _cdTipoNF = 0

        _noNota = 0

        _dsJson = String.Empty

        _noCheckSum = 0

    End Sub

    ''' <summary>
    ''' Returns the dirty flag. For example, after _consultar it is False; setting VlCompra from 10
    ''' to 12 makes it True, and setting it back to 10 keeps it True.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' All later DAL calls, and any clone made by _clonarObjeto, use the new handle.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Both key codes must be non-zero before the lookup. The pair goes to the DAL, and the DAL's
    ''' other filter arguments are given as 0, String.Empty or DateTime.MinValue. Only the first row
    ''' returned is read.
    ''' </summary>
    Friend Sub _consultar()
        If (CdAcumuloFidelidadeAdministradora = 0) OrElse (CdPessoaUsuaria = 0) Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradora, não foi informado o código para pesquisa")
        Dim _dal As IAcumuloFidelidadeAdministradoraDAL
        Dim dataReader As Common.DbDataReader = Nothing

        _dal = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraDAL()

        Try
            dataReader = _dal._consultar(BDados, CdPessoaUsuaria, 0, CdAcumuloFidelidadeAdministradora, String.Empty, 0, 0, 0, String.Empty, DateTime.MinValue, DateTime.MinValue)

            ' When no row comes back, every property keeps its current value and no error is
            ' raised, but the dirty flag is still cleared below.
            If dataReader.Read() Then

                ' Each column follows the same rule: a DBNull becomes the empty value Limpar uses,
                ' and any other value goes through the property setter with an implicit conversion
                ' from the column's type.
                If dataReader("Cd_AcumuloFidelidadeAdministradora") IsNot DBNull.Value Then
                    CdAcumuloFidelidadeAdministradora = dataReader("Cd_AcumuloFidelidadeAdministradora")
                Else
                    CdAcumuloFidelidadeAdministradora = 0
                End If

                If dataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dataReader("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If

                If dataReader("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then
                    CdProgramaFidelidadeAdministradora = dataReader("Cd_ProgramaFidelidadeAdministradora")
                Else
                    CdProgramaFidelidadeAdministradora = 0
                End If

                If dataReader("Ds_CPFCliente") IsNot DBNull.Value Then
                    DsCPFCliente = dataReader("Ds_CPFCliente")
                Else
                    DsCPFCliente = String.Empty
                End If

                If dataReader("Ds_IdentificacaoVenda") IsNot DBNull.Value Then
                    DsIdentificacaoVenda = dataReader("Ds_IdentificacaoVenda")
                Else
                    DsIdentificacaoVenda = String.Empty
                End If

                If dataReader("Dt_AcumuloFidelidadeAdministradora") IsNot DBNull.Value Then
                    DtAcumuloFidelidadeAdministradora = dataReader("Dt_AcumuloFidelidadeAdministradora")
                Else
                    DtAcumuloFidelidadeAdministradora = DateTime.MinValue
                End If

                If dataReader("Dt_Fechamento") IsNot DBNull.Value Then
                    DtFechamento = dataReader("Dt_Fechamento")
                Else
                    DtFechamento = DateTime.MinValue
                End If

                If dataReader("Dt_Vencimento") IsNot DBNull.Value Then
                    DtVencimento = dataReader("Dt_Vencimento")
                Else
                    DtVencimento = DateTime.MinValue
                End If

                If dataReader("Ic_Fechada") IsNot DBNull.Value Then
                    IcFechada = dataReader("Ic_Fechada")
                Else
                    IcFechada = False
                End If

                If dataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dataReader("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If

                If dataReader("No_Andamento") IsNot DBNull.Value Then
                    NoAndamento = dataReader("No_Andamento")
                Else
                    NoAndamento = 0
                End If

                ' A null column maps to -1, the same value Limpar gives this field.
                If dataReader("No_BDFezAtualizacao") IsNot DBNull.Value Then
                    NoBDFezAtualizacao = dataReader("No_BDFezAtualizacao")
                Else
                    NoBDFezAtualizacao = -1
                End If

                If dataReader("No_ContasAPagar") IsNot DBNull.Value Then
                    NoContasAPagar = dataReader("No_ContasAPagar")
                Else
                    NoContasAPagar = 0
                End If

                If dataReader("Vl_Compra") IsNot DBNull.Value Then
                    VlCompra = dataReader("Vl_Compra")
                Else
                    VlCompra = Decimal.Zero
                End If

                If dataReader("Vl_CustoAcumuloFidelidadeAdministradora") IsNot DBNull.Value Then
                    VlCustoAcumuloFidelidadeAdministradora = dataReader("Vl_CustoAcumuloFidelidadeAdministradora")
                Else
                    VlCustoAcumuloFidelidadeAdministradora = Decimal.Zero
                End If

                If dataReader("Nm_Usuario") IsNot DBNull.Value Then
                    NmUsuario = dataReader("Nm_Usuario")
                Else
                    NmUsuario = String.Empty
                End If

                If dataReader("Ds_Andamento") IsNot DBNull.Value Then
                    DsAndamento = dataReader("Ds_Andamento")
                Else
                    DsAndamento = String.Empty
                End If

                If dataReader("Cd_TipoNF") IsNot DBNull.Value Then
                    CdTipoNF = dataReader("Cd_TipoNF")
                Else
                    CdTipoNF = 0
                End If

                If dataReader("No_Nota") IsNot DBNull.Value Then
                    NoNota = dataReader("No_Nota")
                Else
                    NoNota = 0
                End If

                If dataReader("Ds_Json") IsNot DBNull.Value Then
                    DsJson = dataReader("Ds_Json")
                Else
                    DsJson = String.Empty
                End If

                ' This checksum is the one _validar compares later in Alteracao mode, so if the
                ' stored row changes after this load, the comparison fails.
                If dataReader("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dataReader("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If

            ' Runs after the copy because each setter call above may have raised the flag; the
            ' loaded state counts as unmodified.
            _icFoiAtualizado = False

        Catch ex As Exception

            Throw ex

        Finally

            ' Closes the reader on both success and failure; it is still Nothing if the DAL call
            ' itself threw before returning a reader.
            If dataReader IsNot Nothing Then dataReader.Close()

        End Try
    End Sub

    ''' <summary>
    ''' Inclusao always inserts and Alteracao always updates; any other mode asks the DAL whether
    ''' the key pair already exists and picks the path from the answer.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If _noEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf _noEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                ' On this path the mode is not Alteracao, so _validar skips the checksum rule even
                ' when the row turns out to exist and _alterar runs.
                Dim dal As IAcumuloFidelidadeAdministradoraDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraDAL()

                If dal._existe(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria) Then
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
    ''' Returns the key code so the caller can learn a generated identifier. For example, with
    ''' CdAcumuloFidelidadeAdministradora at 0, the DAL supplies a new value, which is assigned
    ''' before the insert.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            Dim dal As IAcumuloFidelidadeAdministradoraDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraDAL()

            If CdAcumuloFidelidadeAdministradora = 0 Then CdAcumuloFidelidadeAdministradora = _consultarIdentificadorAcumuloFidelidadeAdministradora(dal)

            ' Runs after the identifier is assigned, so the required-code rule in _validar passes
            ' unless the DAL returned 0; with the order reversed, every new record would fail that
            ' rule.
            _validar()

            dal._incluir(BDados, Me)

            Return CdAcumuloFidelidadeAdministradora

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Validation comes first, so a checksum mismatch blocks the update before any comparison or
    ''' write happens.
    ''' </summary>
    Friend Function _alterar()

        Try
            _validar()

            Dim dal As IAcumuloFidelidadeAdministradoraDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraDAL()

            ' The comparison costs an extra database read; when the stored row matches the
            ' compared fields, no update is sent.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Deletes by the key pair alone, with no validation or existence check at this level.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IAcumuloFidelidadeAdministradoraDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraDAL()

            dal._excluir(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)

        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' The clone carries the current keys, so _consultar on it replaces its fields with the stored
    ''' values. If no row is found, the clone keeps the copied values, compares equal, and _alterar
    ''' skips the write.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim AcumuloFidelidadeAdministradoraAntiga As AcumuloFidelidadeAdministradoraBO = _clonarObjeto()

        AcumuloFidelidadeAdministradoraAntiga._consultar()

        Return Not _objetoEIgual(AcumuloFidelidadeAdministradoraAntiga)
    End Function

    ''' <summary>
    ''' Copies through the setters, so the clone's dirty flag is raised. DsAndamento, CdTipoNF,
    ''' NoNota, NoCheckSum, the edit mode and the synchronising flag are not copied, and the clone
    ''' shares this object's database handle.
    ''' </summary>
    Friend Function _clonarObjeto() As AcumuloFidelidadeAdministradoraBO
        Dim AcumuloFidelidadeAdministradora As New AcumuloFidelidadeAdministradoraBO(BDados)

        With AcumuloFidelidadeAdministradora
            .CdAcumuloFidelidadeAdministradora = CdAcumuloFidelidadeAdministradora

            .CdPessoaUsuaria = CdPessoaUsuaria

            .CdProgramaFidelidadeAdministradora = CdProgramaFidelidadeAdministradora

            .DsCPFCliente = DsCPFCliente

            .DsIdentificacaoVenda = DsIdentificacaoVenda

            .DtAcumuloFidelidadeAdministradora = DtAcumuloFidelidadeAdministradora

            .DtFechamento = DtFechamento

            .DtVencimento = DtVencimento

            .IcFechada = IcFechada

            .IcSincronizado = IcSincronizado

            .NoAndamento = NoAndamento

            .NoBDFezAtualizacao = NoBDFezAtualizacao

            .NoContasAPagar = NoContasAPagar

            .VlCompra = VlCompra

            .VlCustoAcumuloFidelidadeAdministradora = VlCustoAcumuloFidelidadeAdministradora

            .NmUsuario = NmUsuario

            .DsJson = DsJson

        End With

        Return AcumuloFidelidadeAdministradora
    End Function

    ''' <summary>
    ''' Compares 16 fields and skips NoBDFezAtualizacao, DsAndamento, CdTipoNF, NoNota and
    ''' NoCheckSum. A change confined to those fields therefore yields True here, and _alterar does
    ''' not write it.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO) As Boolean
        With AcumuloFidelidadeAdministradoraBO
            If .CdAcumuloFidelidadeAdministradora <> CdAcumuloFidelidadeAdministradora Then Return False

            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False

            If .CdProgramaFidelidadeAdministradora <> CdProgramaFidelidadeAdministradora Then Return False

            ' Nothing and String.Empty compare equal here, as in the setters.
            If .DsCPFCliente <> DsCPFCliente Then Return False

            If .DsIdentificacaoVenda <> DsIdentificacaoVenda Then Return False

            If .DtAcumuloFidelidadeAdministradora <> DtAcumuloFidelidadeAdministradora Then Return False

            If .DtFechamento <> DtFechamento Then Return False

            If .DtVencimento <> DtVencimento Then Return False

            If .IcFechada <> IcFechada Then Return False

            If .IcSincronizado <> IcSincronizado Then Return False

            If .NoAndamento <> NoAndamento Then Return False

            If .NoContasAPagar <> NoContasAPagar Then Return False

            If .VlCompra <> VlCompra Then Return False

            If .VlCustoAcumuloFidelidadeAdministradora <> VlCustoAcumuloFidelidadeAdministradora Then Return False

            If .NmUsuario <> NmUsuario Then Return False

            If .DsJson <> DsJson Then Return False

        End With

        Return True
    End Function

    ''' <summary>
    ''' Asks the DAL for a new identifier; _incluir calls it only when the current code is 0.
    ''' </summary>
    Private Function _consultarIdentificadorAcumuloFidelidadeAdministradora(ByRef dal As IAcumuloFidelidadeAdministradoraDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects every failed rule into one list and throws once, so the caller sees all problems
    ''' together rather than only the first.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IAcumuloFidelidadeAdministradoraDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraDAL()

        Dim erros As New List(Of ExceptionValidacaoVO)

        Dim erro As Boolean = False

        ' Runs before every rule, so while synchronising no check is made, not even the checksum.
        If IcSincronizando Then Exit Sub

        ' Only in Alteracao mode. For example, if _consultar loaded NoCheckSum 5 and the DAL now
        ' reports 7 for the same key pair, the record counts as outdated and an error is added.
        If _noEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            If Not dal._obterNoCheckSum(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria) = NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("CdAcumuloFidelidadeAdministradora", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        If CdPessoaUsuaria = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            erro = True
        End If

        If CdAcumuloFidelidadeAdministradora = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdAcumuloFidelidadeAdministradora", "Obrigatório"))
            erro = True
        End If

        ' For an Integer, comparing with Nothing is the same as comparing with 0, so this is the
        ' same required-value test as the two above.
        If CdProgramaFidelidadeAdministradora = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdProgramaFidelidadeAdministradora", "Obrigatório"))
            erro = True
        End If

        ' A DsCPFCliente of Nothing also matches, because VB compares Nothing equal to
        ' String.Empty.
        If DsCPFCliente = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("DsCPFCliente", "Obrigatório"))
            erro = True
        End If


        ' The message includes the current key code, and the collected list goes to the exception
        ' for per-field reporting.
        If erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdAcumuloFidelidadeAdministradora.ToString), Nothing, erros)
        End If

    End Sub

    ''' <summary>
    ''' The DsCPFCliente parameter hides the property of the same name, so the CPF passed in is
    ''' sent, not the one held by this object; the result is whatever integer the DAL returns for
    ''' that CPF and date.
    ''' </summary>
    Public Function _obterAcumuloPorMesOuDiaPorCPF(DsCPFCliente As String, DtConsulta As Date, IcIncluirDia As Boolean) As Integer
        Dim dal As IAcumuloFidelidadeAdministradoraDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraDAL()
        Return dal._obterAcumuloPorMesOuDiaPorCPF(BDados, DsCPFCliente, DtConsulta, IcIncluirDia)
    End Function

End Class
