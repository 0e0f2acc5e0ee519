' Holds one TEF statement record, keyed by the pair CdExtratoTef and CdPessoaUsuaria, and moves it
' between memory and the database through the IExtratoTEFDAL that FabricaDeDados supplies.
' _consultar fills the properties from a data reader, _salvar routes to _incluir or _alterar by
' NoEdicaoObjeto or an existence check, and _excluir deletes by the key pair. Before an update,
' _validar compares the loaded NoCheckSum with the stored one when editing, and _alterar skips the
' write when a freshly loaded clone matches this object field by field. Tracked setters raise a
' dirty flag that a load clears. Option Strict Off lets reader values of type Object be assigned
' to typed properties without explicit casts.
Option Strict Off

Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' Every DAL read, existence check and delete identifies the row by CdExtratoTef together with
''' CdPessoaUsuaria, so both must be set before those calls.
''' </summary>
Public Class ExtratoTEFBO


#Region " Atributos "
    Private _conexao As System.Data.Common.DbConnection
    ''' <summary>
    ''' First half of the record key, held as Long although several calls narrow it with CInt.
    ''' </summary>
    Private _cdExtratoTef As Long
    ''' <summary>
    ''' Second half of the record key; _consultar refuses to run while it is zero.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _cdTefHouse As Integer
    Private _dsAutorizacao As String
    Private _dsEstadoTransacao As String
    Private _dsLoja As String
    Private _dsModoEntrada As String
    Private _dsNumeroCartao As String
    Private _dsPDV As String
    Private _dsTipoCartao As String
    Private _dsTipoProduto As String
    Private _dtDocumentoFiscal As Date
    Private _dtTransacao As Date
    Private _icDuplicado As Boolean
    Private _nmBandeira As String
    Private _nmRede As String
    Private _noDocumentoFiscal As Long
    Private _noEstabelecimento As Long
    Private _noParcela As Integer
    Private _noTransacaoAdquirente As Long
    Private _noTransacaoTefHouse As Long
    Private _vlSaque As Decimal
    Private _vlTransacao As Decimal
    ''' <summary>
    ''' Concurrency token read from No_CheckSum; it is left out of the dirty flag, the clone and the
    ''' equality check, and _validar compares it with the stored value during edits.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the save path in _salvar and whether _validar runs the checksum comparison; Limpar
    ''' leaves it unchanged.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so no checksum comparison runs.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Database handle passed to every DAL call; clones made by _clonarObjeto share it.
    ''' </summary>
    Private _BDados As BancoDeDados
#End Region

    ''' <summary>
    ''' The handle given here is what _consultar, _salvar, _excluir and the helpers pass to the DAL.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region " Propriedades "
    ''' <summary>
    ''' Dirty flag: raised by any tracked setter when the new value differs, reset to False (Nothing
    ''' on a Boolean) at the end of _consultar; Limpar writes fields directly and does not touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    Public Property CdExtratoTef As Long
        Get
            Return _cdExtratoTef
        End Get
        Set(ByVal value As Long)
            ' Assigning the value already held leaves the flag as it was, so reloading unchanged
            ' data does not mark the object dirty.
            If _cdExtratoTef <> value Then
                _cdExtratoTef = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria As Integer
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
    Public Property CdTefHouse As Integer
        Get
            Return _cdTefHouse
        End Get
        Set(ByVal value As Integer)
            If _cdTefHouse <> value Then
                _cdTefHouse = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsAutorizacao As String
        Get
            Return _dsAutorizacao
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so switching between
            ' them is not a change and does not raise the flag.
            If _dsAutorizacao <> value Then
                _dsAutorizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsEstadoTransacao As String
        Get
            Return _dsEstadoTransacao
        End Get
        Set(ByVal value As String)
            If _dsEstadoTransacao <> value Then
                _dsEstadoTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsLoja As String
        Get
            Return _dsLoja
        End Get
        Set(ByVal value As String)
            If _dsLoja <> value Then
                _dsLoja = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsModoEntrada As String
        Get
            Return _dsModoEntrada
        End Get
        Set(ByVal value As String)
            If _dsModoEntrada <> value Then
                _dsModoEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsNumeroCartao As String
        Get
            Return _dsNumeroCartao
        End Get
        Set(ByVal value As String)
            If _dsNumeroCartao <> value Then
                _dsNumeroCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsPDV As String
        Get
            Return _dsPDV
        End Get
        Set(ByVal value As String)
            If _dsPDV <> value Then
                _dsPDV = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoCartao As String
        Get
            Return _dsTipoCartao
        End Get
        Set(ByVal value As String)
            If _dsTipoCartao <> value Then
                _dsTipoCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoProduto As String
        Get
            Return _dsTipoProduto
        End Get
        Set(ByVal value As String)
            If _dsTipoProduto <> value Then
                _dsTipoProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtDocumentoFiscal As DateTime
        Get
            Return _dtDocumentoFiscal
        End Get
        Set(ByVal value As DateTime)
            If _dtDocumentoFiscal <> value Then
                _dtDocumentoFiscal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtTransacao As DateTime
        Get
            Return _dtTransacao
        End Get
        Set(ByVal value As DateTime)
            If _dtTransacao <> value Then
                _dtTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcDuplicado As Boolean
        Get
            Return _icDuplicado
        End Get
        Set(ByVal value As Boolean)
            If _icDuplicado <> value Then
                _icDuplicado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmBandeira As String
        Get
            Return _nmBandeira
        End Get
        Set(ByVal value As String)
            If _nmBandeira <> value Then
                _nmBandeira = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmRede As String
        Get
            Return _nmRede
        End Get
        Set(ByVal value As String)
            If _nmRede <> value Then
                _nmRede = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoDocumentoFiscal As Long
        Get
            Return _noDocumentoFiscal
        End Get
        Set(ByVal value As Long)
            If _noDocumentoFiscal <> value Then
                _noDocumentoFiscal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoEstabelecimento As Long
        Get
            Return _noEstabelecimento
        End Get
        Set(ByVal value As Long)
            If _noEstabelecimento <> value Then
                _noEstabelecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoParcela As Integer
        Get
            Return _noParcela
        End Get
        Set(ByVal value As Integer)
            If _noParcela <> value Then
                _noParcela = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTransacaoAdquirente As Long
        Get
            Return _noTransacaoAdquirente
        End Get
        Set(ByVal value As Long)
            If _noTransacaoAdquirente <> value Then
                _noTransacaoAdquirente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTransacaoTefHouse As Long
        Get
            Return _noTransacaoTefHouse
        End Get
        Set(ByVal value As Long)
            If _noTransacaoTefHouse <> value Then
                _noTransacaoTefHouse = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlSaque As Decimal
        Get
            Return _vlSaque
        End Get
        Set(ByVal value As Decimal)
            If _vlSaque <> value Then
                _vlSaque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlTransacao As Decimal
        Get
            Return _vlTransacao
        End Get
        Set(ByVal value As Decimal)
            If _vlTransacao <> value Then
                _vlTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain setter with no comparison, so the checksum can change without marking the object
    ''' dirty.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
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

    ''' <summary>
    ''' Resets data fields to zero, empty strings and the default Date by writing the backing fields
    ''' directly, bypassing the setters; the dirty flag, NoEdicaoObjeto, IcSincronizando and the
    ''' database handle keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdExtratoTef = 0
        _cdPessoaUsuaria = 0
        _cdTefHouse = 0
        _dsAutorizacao = String.Empty
        _dsEstadoTransacao = String.Empty
        _dsLoja = String.Empty
        _dsModoEntrada = String.Empty
        _dsNumeroCartao = String.Empty
        _dsPDV = String.Empty
        _dsTipoCartao = String.Empty
        _dsTipoProduto = String.Empty
        _dtDocumentoFiscal = Nothing
        _dtTransacao = Nothing
        _icDuplicado = False
        _nmBandeira = String.Empty
        _nmRede = String.Empty
        _noDocumentoFiscal = 0
        _noEstabelecimento = 0
        _noParcela = 0
        _noTransacaoAdquirente = 0
        _noTransacaoTefHouse = 0
        _vlSaque = 0
        _vlTransacao = 0
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' True once any tracked property has been given a different value since construction or the
    ''' last _consultar that finished.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function


    ''' <summary>
    ''' Swaps the database handle; later DAL calls and any clone made afterwards use the new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region " Métodos Públicos "

    ''' <summary>
    ''' Consulta os dados da ExtratoTEF para uma classe de negócio
    ''' </summary>
    Friend Sub _consultar()
        ' Both key parts must be non-zero; with either at zero nothing is read and an exception is
        ' thrown.
        If Me.CdExtratoTef = 0 OrElse _
           Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ExtratoTEF, não foi informado o código para pesquisa")
        End If
        ' The DAL is obtained from the factory on each call rather than kept in a field.
        Dim dao As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL
        Dim dr As DbDataReader = Nothing
        Try
            ' CInt narrows the Long key, so a CdExtratoTef above Integer.MaxValue raises an
            ' OverflowException before the DAL is reached.
            dr = dao._consultar(Me.BDados, CInt(Me.CdExtratoTef), Me.CdPessoaUsuaria)
            ' Only the first row is read; if none comes back, every property keeps its current
            ' value, yet the dirty flag is still cleared afterwards.
            If dr.Read = True Then
                If (dr.Item("Cd_ExtratoTef") IsNot System.DBNull.Value) Then
                    ' Columns go through the setters, so each value that differs raises the dirty
                    ' flag until the reset that follows the column reads.
                    Me.CdExtratoTef = dr.Item("Cd_ExtratoTef")
                Else
                    ' Nothing on a numeric property becomes 0, so a null key column reads the same
                    ' as an unset key.
                    Me.CdExtratoTef = Nothing
                End If
                If (dr.Item("Cd_PessoaUsuaria") IsNot System.DBNull.Value) Then
                    Me.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If (dr.Item("Cd_TefHouse") IsNot System.DBNull.Value) Then
                    Me.CdTefHouse = dr.Item("Cd_TefHouse")
                Else
                    Me.CdTefHouse = Nothing
                End If
                If (dr.Item("Ds_Autorizacao") IsNot System.DBNull.Value) Then
                    Me.DsAutorizacao = dr.Item("Ds_Autorizacao")
                Else
                    ' Null text columns become String.Empty, which the string comparisons treat as
                    ' equal to Nothing.
                    Me.DsAutorizacao = String.Empty
                End If
                If (dr.Item("Ds_EstadoTransacao") IsNot System.DBNull.Value) Then
                    Me.DsEstadoTransacao = dr.Item("Ds_EstadoTransacao")
                Else
                    Me.DsEstadoTransacao = String.Empty
                End If
                If (dr.Item("Ds_Loja") IsNot System.DBNull.Value) Then
                    Me.DsLoja = dr.Item("Ds_Loja")
                Else
                    Me.DsLoja = String.Empty
                End If
                If (dr.Item("Ds_ModoEntrada") IsNot System.DBNull.Value) Then
                    Me.DsModoEntrada = dr.Item("Ds_ModoEntrada")
                Else
                    Me.DsModoEntrada = String.Empty
                End If
                If (dr.Item("Ds_NumeroCartao") IsNot System.DBNull.Value) Then
                    Me.DsNumeroCartao = dr.Item("Ds_NumeroCartao")
                Else
                    Me.DsNumeroCartao = String.Empty
                End If
                If (dr.Item("Ds_PDV") IsNot System.DBNull.Value) Then
                    Me.DsPDV = dr.Item("Ds_PDV")
                Else
                    Me.DsPDV = String.Empty
                End If
                If (dr.Item("Ds_TipoCartao") IsNot System.DBNull.Value) Then
                    Me.DsTipoCartao = dr.Item("Ds_TipoCartao")
                Else
                    Me.DsTipoCartao = String.Empty
                End If
                If (dr.Item("Ds_TipoProduto") IsNot System.DBNull.Value) Then
                    Me.DsTipoProduto = dr.Item("Ds_TipoProduto")
                Else
                    Me.DsTipoProduto = String.Empty
                End If
                If (dr.Item("Dt_DocumentoFiscal") IsNot System.DBNull.Value) Then
                    Me.DtDocumentoFiscal = dr.Item("Dt_DocumentoFiscal")
                Else
                    ' A null date becomes the default Date value, with no separate marker for
                    ' null.
                    Me.DtDocumentoFiscal = Nothing
                End If
                If (dr.Item("Dt_Transacao") IsNot System.DBNull.Value) Then
                    Me.DtTransacao = dr.Item("Dt_Transacao")
                Else
                    Me.DtTransacao = Nothing
                End If
                If (dr.Item("Ic_Duplicado") IsNot System.DBNull.Value) Then
                    Me.IcDuplicado = dr.Item("Ic_Duplicado")
                Else
                    ' Nothing on a Boolean is False, so a null Ic_Duplicado loads as False.
                    Me.IcDuplicado = Nothing
                End If
                If (dr.Item("Nm_Bandeira") IsNot System.DBNull.Value) Then
                    Me.NmBandeira = dr.Item("Nm_Bandeira")
                Else
                    Me.NmBandeira = String.Empty
                End If
                If (dr.Item("Nm_Rede") IsNot System.DBNull.Value) Then
                    Me.NmRede = dr.Item("Nm_Rede")
                Else
                    Me.NmRede = String.Empty
                End If
                If (dr.Item("No_DocumentoFiscal") IsNot System.DBNull.Value) Then
                    Me.NoDocumentoFiscal = dr.Item("No_DocumentoFiscal")
                Else
                    Me.NoDocumentoFiscal = Nothing
                End If
                If (dr.Item("No_Estabelecimento") IsNot System.DBNull.Value) Then
                    Me.NoEstabelecimento = dr.Item("No_Estabelecimento")
                Else
                    Me.NoEstabelecimento = Nothing
                End If
                If (dr.Item("No_Parcela") IsNot System.DBNull.Value) Then
                    Me.NoParcela = dr.Item("No_Parcela")
                Else
                    Me.NoParcela = Nothing
                End If
                If (dr.Item("No_TransacaoAdquirente") IsNot System.DBNull.Value) Then
                    Me.NoTransacaoAdquirente = dr.Item("No_TransacaoAdquirente")
                Else
                    Me.NoTransacaoAdquirente = Nothing
                End If
                If (dr.Item("No_TransacaoTefHouse") IsNot System.DBNull.Value) Then
                    Me.NoTransacaoTefHouse = dr.Item("No_TransacaoTefHouse")
                Else
                    Me.NoTransacaoTefHouse = Nothing
                End If
                If (dr.Item("Vl_Saque") IsNot System.DBNull.Value) Then
                    Me.VlSaque = dr.Item("Vl_Saque")
                Else
                    ' Null amounts load as 0; for a row with Vl_Saque null and Vl_Transacao 50.00,
                    ' VlSaque becomes 0 and VlTransacao 50.00.
                    Me.VlSaque = 0
                End If
                If (dr.Item("Vl_Transacao") IsNot System.DBNull.Value) Then
                    Me.VlTransacao = dr.Item("Vl_Transacao")
                Else
                    Me.VlTransacao = 0
                End If

                If (dr.Item("No_CheckSum") IsNot System.DBNull.Value) Then
                    ' Uses the plain setter, so loading the checksum never affects the dirty flag.
                    Me.NoCheckSum = dr.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Clears the flag raised by the setters above, so a freshly loaded object reports
            ' FoiAtualizado as False.
            _icFoiAtualizado = Nothing
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the reader is closed on both paths.
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Salva os dados da ExtratoTEF. Se o identificador existir altera os dados,
    ''' caso contrário cria um novo registro no banco
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' An explicit edit mode decides first; otherwise the DAL is asked whether the key pair
            ' exists. With the mode neither Incluindo nor Alterando, CdExtratoTef = 10 and
            ' CdPessoaUsuaria = 3, a stored row leads to _alterar and a missing one to _incluir.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else
                ' On this path NoEdicaoObjeto is not Alterando, so the _alterar reached here runs
                ' _validar without the checksum comparison.
                If FabricaDeDados.FabricarExtratoTEFDAL._existe(Me.BDados, Me.CdExtratoTef, Me.CdPessoaUsuaria) = True Then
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
    ''' Inclui os dados da ExtratoTEF em um novo registro no banco
    ''' </summary>
    ''' <returns>Retorna o codigo novo do registro</returns>
    Friend Function _incluir() As Integer
        Try
            Dim dao As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL()
            ' Caso o identificador não esteja definido, obtendo o novo identificador
            If Me.CdExtratoTef = 0 Then
                ' A zero key is filled with the next identifier from the DAL before validation and
                ' insert, and stays in CdExtratoTef, which raises the dirty flag.
                Me.CdExtratoTef = Me._consultarIdentificadorExtratoTEF(dao)
            End If
            ' _validar runs its checksum comparison only when NoEdicaoObjeto is Alterando.
            Me._validar()
            dao._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        ' Returns the key narrowed with CInt, whether it came from the DAL or was already set.
        Return CInt(CdExtratoTef)
    End Function

    ''' <summary>
    ''' Altera os dados da ExtratoTEF com as informações do objeto quando o registro no banco for diferente.
    ''' </summary>
    ''' <returns>O identificador da ExtratoTEF, ou Nothing se não houve alteração</returns>
    Friend Function _alterar() As Object
        Try
            ' Validation comes first, so a stale checksum stops the update before the stored row
            ' is read for comparison.
            Me._validar()
            Dim dao As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL
            ' Reads the stored row and writes only if some compared field differs; NoCheckSum is
            ' not among the compared fields.
            If (Me._registroFoiAlterado()) Then
                dao._alterar(Me.BDados, Me)
            Else
                ' Nothing tells the caller no write happened; after a write the Long key is
                ' returned boxed as Object.
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.CdExtratoTef
    End Function

    ''' <summary>
    ''' Exclui a ExtratoTEF atual
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dao As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL
            ' Deletes by the key pair alone, with no validation or existence check first.
            dao._excluir(Me.BDados, Me.CdExtratoTef, Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Verifica se há diferença entre os dados do objeto e os dados no banco
    ''' </summary>
    ''' <returns>True se os dados do objeto forem diferentes dos do banco, False caso contrário</returns>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key pair and data fields; its _consultar replaces them with the
        ' stored row, so comparing it with Me shows whether memory differs from the database. If
        ' no row matches, the clone keeps the copied values and compares equal, and _alterar
        ' writes nothing. A zero key part makes the clone's _consultar throw.
        Dim objClone As ExtratoTEFBO = Me._clonarObjeto
        objClone._consultar()
        Return Not Me._objetoEIgual(objClone)
    End Function

    ''' <summary>
    ''' Cria uma nova instância da classe, igual ao objeto atual
    ''' </summary>
    ''' <returns>Um objeto do tipo ExtratoTEFBO</returns>
    Friend Function _clonarObjeto() As ExtratoTEFBO
        ' Shares this object's database handle; NoCheckSum, NoEdicaoObjeto and IcSincronizando are
        ' not copied and stay at their defaults.
        Dim obj As New ExtratoTEFBO(Me.BDados)
        With obj
            .CdExtratoTef = Me.CdExtratoTef
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTefHouse = Me.CdTefHouse
            .DsAutorizacao = Me.DsAutorizacao
            .DsEstadoTransacao = Me.DsEstadoTransacao
            .DsLoja = Me.DsLoja
            .DsModoEntrada = Me.DsModoEntrada
            .DsNumeroCartao = Me.DsNumeroCartao
            .DsPDV = Me.DsPDV
            .DsTipoCartao = Me.DsTipoCartao
            .DsTipoProduto = Me.DsTipoProduto
            .DtDocumentoFiscal = Me.DtDocumentoFiscal
            .DtTransacao = Me.DtTransacao
            .IcDuplicado = Me.IcDuplicado
            .NmBandeira = Me.NmBandeira
            .NmRede = Me.NmRede
            .NoDocumentoFiscal = Me.NoDocumentoFiscal
            .NoEstabelecimento = Me.NoEstabelecimento
            .NoParcela = Me.NoParcela
            .NoTransacaoAdquirente = Me.NoTransacaoAdquirente
            .NoTransacaoTefHouse = Me.NoTransacaoTefHouse
            .VlSaque = Me.VlSaque
            .VlTransacao = Me.VlTransacao
        End With
        Return obj
    End Function

    ''' <summary>
    ''' Verifica se dois objetos do tipo ExtratoTEFBO possuem os mesmos dados
    ''' </summary>
    ''' <param name="ExtratoTEFBO">Objeto do tipo ExtratoTEFBO</param>
    ''' <returns>True se são iguais, False caso contrário</returns>
    Friend Function _objetoEIgual(ByVal ExtratoTEFBO As ExtratoTEFBO) As Boolean
        ' Compares the same fields the clone copies and stops at the first difference; strings
        ' follow VB rules, so Nothing and String.Empty match.
        With ExtratoTEFBO
            If .CdExtratoTef <> Me.CdExtratoTef Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdTefHouse <> Me.CdTefHouse Then Return False
            If .DsAutorizacao <> Me.DsAutorizacao Then Return False
            If .DsEstadoTransacao <> Me.DsEstadoTransacao Then Return False
            If .DsLoja <> Me.DsLoja Then Return False
            If .DsModoEntrada <> Me.DsModoEntrada Then Return False
            If .DsNumeroCartao <> Me.DsNumeroCartao Then Return False
            If .DsPDV <> Me.DsPDV Then Return False
            If .DsTipoCartao <> Me.DsTipoCartao Then Return False
            If .DsTipoProduto <> Me.DsTipoProduto Then Return False
            If .DtDocumentoFiscal <> Me.DtDocumentoFiscal Then Return False
            If .DtTransacao <> Me.DtTransacao Then Return False
            If .IcDuplicado <> Me.IcDuplicado Then Return False
            If .NmBandeira <> Me.NmBandeira Then Return False
            If .NmRede <> Me.NmRede Then Return False
            If .NoDocumentoFiscal <> Me.NoDocumentoFiscal Then Return False
            If .NoEstabelecimento <> Me.NoEstabelecimento Then Return False
            If .NoParcela <> Me.NoParcela Then Return False
            If .NoTransacaoAdquirente <> Me.NoTransacaoAdquirente Then Return False
            If .NoTransacaoTefHouse <> Me.NoTransacaoTefHouse Then Return False
            If .VlSaque <> Me.VlSaque Then Return False
            If .VlTransacao <> Me.VlTransacao Then Return False
        End With
        Return True
    End Function

#End Region

#Region " Métodos Exclusivos "

    ''' <summary>
    ''' Obtem o Código identificador do Tabela ExtratoTEF
    ''' </summary>
    ''' <param name="dal">Interface de comunicação com o banco de dados</param>
    ''' <returns>A identificação da ExtratoTEF</returns>
    Private Function _consultarIdentificadorExtratoTEF(ByRef dal As IExtratoTEFDAL) As Integer
        ' The DAL result is narrowed with CInt, so a value outside the Integer range throws
        ' OverflowException.
        Return CInt(dal._consultarIdentificador(Me.BDados))
    End Function

    ''' <summary>
    ''' Verifica se o registro é valido.
    ''' Na alteração, o NoCheckSum do objeto é comparado com o do banco.
    ''' </summary>
    Private Sub _validar()
        Dim daoConvenio As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL
        Dim listaValidacoes As New List(Of ExceptionValidacaoVO)
        Dim icAlteraoInvalida As Boolean = False

        ' Sync mode returns before any check, so records saved while synchronizing are never
        ' compared by checksum.
        If Me.IcSincronizando = True Then Exit Sub

        If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando) Then
            ' Optimistic concurrency: the checksum held in memory must still match the stored one;
            ' if 41 was loaded and the row now holds 42, the edit is rejected until the record is
            ' queried again.
            If daoConvenio._obterNoCheckSum(Me.BDados, Me.CdExtratoTef, Me.CdPessoaUsuaria) <> Me.NoCheckSum Then
                listaValidacoes.Add(New ExceptionValidacaoVO("CdExtratoTEF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icAlteraoInvalida = True
            End If
        End If

        If icAlteraoInvalida Then
            ' The collected problems travel inside the exception; only the checksum comparison
            ' adds one, so the list holds a single entry whenever this throws.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdExtratoTef.ToString), Nothing, listaValidacoes)
        End If
    End Sub
#End Region

End Class
