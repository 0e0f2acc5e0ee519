' Holds one EDI adjustment record, keyed by six identifiers, and moves it to and from the database
' through the IAjusteEDIDAL that FabricaDeDados supplies, using the BancoDeDados given at
' construction. The property setters raise a dirty flag only when a value really changes, and
' _consultar loads a row through those setters and then clears the flag. _salvar chooses insert or
' update from NoEdicaoObjeto, or from an existence check when neither is set. _alterar re-reads
' the stored row into a clone and writes only when a compared field differs. All six key parts
' must be nonzero before _consultar or _alterar runs.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System

Public Class AjusteEDIBO

    Private _conexao as System.Data.Common.DbConnection
    Private _dsComprovanteVendaOriginal as String
    Private _dsNumeroCartao as String
    Private _dsNumeroDocumento as String
    Private _dsTerminal as String
    Private _dtPagamentoOriginal as DateTime
    Private _dtSolicitacaoCancelamento as DateTime
    Private _dtTransacaoOriginal as DateTime
    Private _idAdministradoraCartao as Int32
    Private _idAjusteEDI as Int32
    Private _idArquivoEDI as Int32
    Private _idResumoDeVenda as Int32
    Private _idTipoAjusteEDI as Int32
    Private _noEstabelecimento as Int32
    Private _noResumoDeVendaOriginal as Int32
    Private _noTipoAjusteEDI as Int32
    Private _vlAjusteEDI as Decimal
    ''' <summary>
    ''' Set without touching the dirty flag, and left out of cloning and comparison, so a change
    ''' here alone never makes _alterar write.
    ''' </summary>
    Private _noCheckSum As Int32

    ''' <summary>
    ''' Chooses the path _salvar takes; Limpar leaves it unchanged.
    ''' </summary>
    Private _noEdicaoObjeto as TipoEdicao
    Private _icSincronizando as Boolean
    ''' <summary>
    ''' Database context passed to every DAL call; set by the constructor or DefinirBDados.
    ''' </summary>
    Private _BDados as BancoDeDados
    Public Property DsComprovanteVendaOriginal() As String
        Get
            Return _dsComprovanteVendaOriginal
        End Get
        Set(Value As String)
            ' VB string <> treats Nothing and an empty string as equal, so assigning String.Empty
            ' over Nothing leaves the flag unset. For example, if DsTerminal is already "T1",
            ' setting "T1" changes nothing, while setting "T2" raises _icFoiAtualizado. The other
            ' comparing setters follow the same rule.
            If(_dsComprovanteVendaOriginal <> Value)Then
            _dsComprovanteVendaOriginal = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property DsNumeroCartao() As String
        Get
            Return _dsNumeroCartao
        End Get
        Set(Value As String)
            If(_dsNumeroCartao <> Value)Then
            _dsNumeroCartao = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property DsNumeroDocumento() As String
        Get
            Return _dsNumeroDocumento
        End Get
        Set(Value As String)
            If(_dsNumeroDocumento <> Value)Then
            _dsNumeroDocumento = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property DsTerminal() As String
        Get
            Return _dsTerminal
        End Get
        Set(Value As String)
            If(_dsTerminal <> Value)Then
            _dsTerminal = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property DtPagamentoOriginal() As DateTime
        Get
            Return _dtPagamentoOriginal
        End Get
        Set(Value As DateTime)
            If(_dtPagamentoOriginal <> Value)Then
            _dtPagamentoOriginal = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property DtSolicitacaoCancelamento() As DateTime
        Get
            Return _dtSolicitacaoCancelamento
        End Get
        Set(Value As DateTime)
            If(_dtSolicitacaoCancelamento <> Value)Then
            _dtSolicitacaoCancelamento = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property DtTransacaoOriginal() As DateTime
        Get
            Return _dtTransacaoOriginal
        End Get
        Set(Value As DateTime)
            If(_dtTransacaoOriginal <> Value)Then
            _dtTransacaoOriginal = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property IdAdministradoraCartao() As Int32
        Get
            Return _idAdministradoraCartao
        End Get
        Set(Value As Int32)
            If(_idAdministradoraCartao <> Value)Then
            _idAdministradoraCartao = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property IdAjusteEDI() As Int32
        Get
            Return _idAjusteEDI
        End Get
        Set(Value As Int32)
            If(_idAjusteEDI <> Value)Then
            _idAjusteEDI = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property IdArquivoEDI() As Int32
        Get
            Return _idArquivoEDI
        End Get
        Set(Value As Int32)
            If(_idArquivoEDI <> Value)Then
            _idArquivoEDI = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property IdResumoDeVenda() As Int32
        Get
            Return _idResumoDeVenda
        End Get
        Set(Value As Int32)
            If(_idResumoDeVenda <> Value)Then
            _idResumoDeVenda = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property IdTipoAjusteEDI() As Int32
        Get
            Return _idTipoAjusteEDI
        End Get
        Set(Value As Int32)
            If(_idTipoAjusteEDI <> Value)Then
            _idTipoAjusteEDI = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property NoEstabelecimento() As Int32
        Get
            Return _noEstabelecimento
        End Get
        Set(Value As Int32)
            If(_noEstabelecimento <> Value)Then
            _noEstabelecimento = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property NoResumoDeVendaOriginal() As Int32
        Get
            Return _noResumoDeVendaOriginal
        End Get
        Set(Value As Int32)
            If(_noResumoDeVendaOriginal <> Value)Then
            _noResumoDeVendaOriginal = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property NoTipoAjusteEDI() As Int32
        Get
            Return _noTipoAjusteEDI
        End Get
        Set(Value As Int32)
            If(_noTipoAjusteEDI <> Value)Then
            _noTipoAjusteEDI = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property VlAjusteEDI() As Decimal
        Get
            Return _vlAjusteEDI
        End Get
        Set(Value As Decimal)
            If(_vlAjusteEDI <> Value)Then
            _vlAjusteEDI = Value
            _icFoiAtualizado = true
             End If
        End Set
    End Property
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(Value As Int32)
            ' No comparison and no flag here, unlike the data setters above.
            _noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
         Get
             Return _noEdicaoObjeto
         End Get
         Set(value As TipoEdicao)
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

    Public ReadOnly Property BDados() as BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets every data field to its empty value by writing the fields directly, so the dirty
    ''' flag, NoEdicaoObjeto, IcSincronizando and BDados keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _dsComprovanteVendaOriginal =  String.Empty
        _dsNumeroCartao =  String.Empty
        _dsNumeroDocumento =  String.Empty
        _dsTerminal =  String.Empty
        _dtPagamentoOriginal =  DateTime.MinValue
        _dtSolicitacaoCancelamento =  DateTime.MinValue
        _dtTransacaoOriginal =  DateTime.MinValue
        _idAdministradoraCartao =  0
        _idAjusteEDI =  0
        _idArquivoEDI =  0
        _idResumoDeVenda =  0
        _idTipoAjusteEDI =  0
        _noEstabelecimento =  0
        _noResumoDeVendaOriginal =  0
        _noTipoAjusteEDI =  0
        _vlAjusteEDI =  0
        _noCheckSum = 0 
    End Sub

    ''' <summary>
    ''' Dirty flag: raised by the comparing setters and cleared only at the end of a successful
    ''' _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database context that later DAL calls use, and that clones made afterwards
    ''' share.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Friend, so instances are created only within this assembly; _clonarObjeto uses it to give
    ''' the clone the same BDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Friend Sub _consultar()

        ' All six key parts must be nonzero. For example, IdAjusteEDI = 5 with NoEstabelecimento =
        ' 0 throws before any database access. The inner parentheses don't change the result,
        ' since every term is joined by OrElse.
        If(IdAdministradoraCartao = 0 OrElse IdAjusteEDI = 0 OrElse IdArquivoEDI = 0 OrElse IdResumoDeVenda = 0 OrElse IdTipoAjusteEDI = 0) OrElse NoEstabelecimento = 0 Then
            Throw New Exception("Erro na consulta da AjusteEDI, não foi informado o código para pesquisa")
        End If

        Dim AjusteEDIDAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL
        Dim DR As System.Data.Common.DbDataReader = Nothing

        Try

            With AjusteEDIDAL
                DR = ._consultar( BDados, IdAdministradoraCartao,  IdAjusteEDI,  IdArquivoEDI,  IdResumoDeVenda,  IdTipoAjusteEDI,  NoEstabelecimento)

                ' Only the first row is read; when no row matches, every property keeps its
                ' previous value.
                If DR.Read Then
                ' Each column goes through its property setter, so a differing value raises the
                ' dirty flag until the reset after the With block. DBNull becomes the empty
                ' string, DateTime.MinValue or zero, according to the column's type.
                If DR("DsComprovanteVendaOriginal") IsNot DBNull.Value Then
                       DsComprovanteVendaOriginal = CType(DR("DsComprovanteVendaOriginal"), String)
                Else
                    DsComprovanteVendaOriginal = String.Empty
                End If
                If DR("DsNumeroCartao") IsNot DBNull.Value Then
                       DsNumeroCartao = CType(DR("DsNumeroCartao"), String)
                Else
                    DsNumeroCartao = String.Empty
                End If
                If DR("DsNumeroDocumento") IsNot DBNull.Value Then
                       DsNumeroDocumento = CType(DR("DsNumeroDocumento"), String)
                Else
                    DsNumeroDocumento = String.Empty
                End If
                If DR("DsTerminal") IsNot DBNull.Value Then
                       DsTerminal = CType(DR("DsTerminal"), String)
                Else
                    DsTerminal = String.Empty
                End If
                If DR("DtPagamentoOriginal") IsNot DBNull.Value Then
                       DtPagamentoOriginal = CType(DR("DtPagamentoOriginal"), DateTime)
                Else
                    DtPagamentoOriginal = DateTime.MinValue
                End If
                If DR("DtSolicitacaoCancelamento") IsNot DBNull.Value Then
                       DtSolicitacaoCancelamento = CType(DR("DtSolicitacaoCancelamento"), DateTime)
                Else
                    DtSolicitacaoCancelamento = DateTime.MinValue
                End If
                If DR("DtTransacaoOriginal") IsNot DBNull.Value Then
                       DtTransacaoOriginal = CType(DR("DtTransacaoOriginal"), DateTime)
                Else
                    DtTransacaoOriginal = DateTime.MinValue
                End If
                If DR("IdAdministradoraCartao") IsNot DBNull.Value Then
                       IdAdministradoraCartao = CType(DR("IdAdministradoraCartao"), Int32)
                Else
                    IdAdministradoraCartao = 0
                End If
                If DR("IdAjusteEDI") IsNot DBNull.Value Then
                       IdAjusteEDI = CType(DR("IdAjusteEDI"), Int32)
                Else
                    IdAjusteEDI = 0
                End If
                If DR("IdArquivoEDI") IsNot DBNull.Value Then
                       IdArquivoEDI = CType(DR("IdArquivoEDI"), Int32)
                Else
                    IdArquivoEDI = 0
                End If
                If DR("IdResumoDeVenda") IsNot DBNull.Value Then
                       IdResumoDeVenda = CType(DR("IdResumoDeVenda"), Int32)
                Else
                    IdResumoDeVenda = 0
                End If
                If DR("IdTipoAjusteEDI") IsNot DBNull.Value Then
                       IdTipoAjusteEDI = CType(DR("IdTipoAjusteEDI"), Int32)
                Else
                    IdTipoAjusteEDI = 0
                End If
                If DR("NoEstabelecimento") IsNot DBNull.Value Then
                       NoEstabelecimento = CType(DR("NoEstabelecimento"), Int32)
                Else
                    NoEstabelecimento = 0
                End If
                If DR("NoResumoDeVendaOriginal") IsNot DBNull.Value Then
                       NoResumoDeVendaOriginal = CType(DR("NoResumoDeVendaOriginal"), Int32)
                Else
                    NoResumoDeVendaOriginal = 0
                End If
                If DR("NoTipoAjusteEDI") IsNot DBNull.Value Then
                       NoTipoAjusteEDI = CType(DR("NoTipoAjusteEDI"), Int32)
                Else
                    NoTipoAjusteEDI = 0
                End If
                If DR("VlAjusteEDI") IsNot DBNull.Value Then
                       VlAjusteEDI = CType(DR("VlAjusteEDI"), Decimal)
                Else
                    VlAjusteEDI = 0D
                End If
                ' The checksum column is named No_CheckSum, unlike the other columns, which match
                ' their property names.
                If Not DR("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = CType(DR("No_CheckSum"), Integer)
                Else
                    NoCheckSum = 0
                End If
                End If

            End With

            ' Cleared whether or not a row was found, so after any successful query the object
            ' counts as unmodified.
            _icFoiAtualizado = False

        Catch ex As Exception

            Throw ex

        Finally

            ' DR stays Nothing if the DAL call throws, which is why it is checked before closing.
            If(DR IsNot Nothing) Then
                DR.Close()
            End If

        End Try

    End Sub

    Friend Sub _salvar()

        Try

            ' Incluir forces an insert and Alterar forces an update, both skipping the existence
            ' check below.
            If(NoEdicaoObjeto = TipoEdicao.Incluir) Then
                _incluir()
            ElseIf(NoEdicaoObjeto = TipoEdicao.Alterar) Then
                _alterar()
            Else

                ' With no explicit edit kind, the DAL existence check on the six keys decides: an
                ' existing row is updated, otherwise a new one is inserted.
                Dim AjusteEDIDAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL
                If(AjusteEDIDal._existe(BDados,  IdAdministradoraCartao,  IdAjusteEDI,  IdArquivoEDI,  IdResumoDeVenda,  IdTipoAjusteEDI,  NoEstabelecimento))Then
                    _alterar()
                Else
                    _incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Function _incluir() As Int32
        
        Try

            Dim AjusteEDIDAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL
            ' A zero IdAjusteEDI is replaced with the identifier the DAL supplies before
            ' validation and insertion, so the inserted object carries that new key.
            If IdAjusteEDI = 0 Then IdAjusteEDI = _consultarIdentificadorAjusteEDI(AjusteEDIDAL)
            _validar()

            With AjusteEDIDAL
                ._incluir(BDados,Me)
            End With

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar()

        Try

            ' Validation runs before the comparison, so invalid data throws even when nothing
            ' differs from the stored row.
            _validar()

            Dim AjusteEDIDAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL

            ' The write happens only when the stored row differs in a compared field. This check
            ' re-reads the row through _consultar, so it throws if any key part is zero.
            If _registroFoiAlterado() Then

                With AjusteEDIDAL
                    ._alterar(BDados,Me)
                End With

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try
            Dim AjusteEDIDAL as IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL
            ' Deletes by the six key parts only; no key check or prior read happens here.
            AjusteEDIDAL._excluir(BDados, IdAdministradoraCartao, IdAjusteEDI, IdArquivoEDI, IdResumoDeVenda, IdTipoAjusteEDI, NoEstabelecimento)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone shares BDados and copies the keys, so its _consultar fetches this record's
        ' stored row without overwriting the current object's values.
        Dim _objetoEmBanco As AjusteEDIBO = _clonarObjeto()
        _objetoEmBanco._consultar()
        ' If no stored row exists, the clone keeps the copied values and compares equal, so
        ' _alterar writes nothing.
        Return Not _objetoEIgual(_objetoEmBanco)
    End Function

    Friend Function _clonarObjeto() As AjusteEDIBO
        ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied; only the sixteen data
        ' fields reach the clone.
        Dim objetoClonado as New AjusteEDIBO(BDados)
        With objetoClonado
            .DsComprovanteVendaOriginal = DsComprovanteVendaOriginal
            .DsNumeroCartao = DsNumeroCartao
            .DsNumeroDocumento = DsNumeroDocumento
            .DsTerminal = DsTerminal
            .DtPagamentoOriginal = DtPagamentoOriginal
            .DtSolicitacaoCancelamento = DtSolicitacaoCancelamento
            .DtTransacaoOriginal = DtTransacaoOriginal
            .IdAdministradoraCartao = IdAdministradoraCartao
            .IdAjusteEDI = IdAjusteEDI
            .IdArquivoEDI = IdArquivoEDI
            .IdResumoDeVenda = IdResumoDeVenda
            .IdTipoAjusteEDI = IdTipoAjusteEDI
            .NoEstabelecimento = NoEstabelecimento
            .NoResumoDeVendaOriginal = NoResumoDeVendaOriginal
            .NoTipoAjusteEDI = NoTipoAjusteEDI
            .VlAjusteEDI = VlAjusteEDI
        End With
        Return objetoClonado
    End Function

    Friend Function _objetoEIgual(ByVal AjusteEDIBO As AjusteEDIBO) As Boolean
        With AjusteEDIBO
            ' Compares the sixteen data fields in order and returns False at the first difference.
            ' NoCheckSum is not compared, and Nothing and empty strings count as equal.
            If .DsComprovanteVendaOriginal <> DsComprovanteVendaOriginal Then
                Return False
                     ElseIf(.DsNumeroCartao <> DsNumeroCartao)Then
                Return False
            ElseIf(.DsNumeroDocumento <> DsNumeroDocumento)Then
                Return False
            ElseIf(.DsTerminal <> DsTerminal)Then
                Return False
            ElseIf(.DtPagamentoOriginal <> DtPagamentoOriginal)Then
                Return False
            ElseIf(.DtSolicitacaoCancelamento <> DtSolicitacaoCancelamento)Then
                Return False
            ElseIf(.DtTransacaoOriginal <> DtTransacaoOriginal)Then
                Return False
            ElseIf(.IdAdministradoraCartao <> IdAdministradoraCartao)Then
                Return False
            ElseIf(.IdAjusteEDI <> IdAjusteEDI)Then
                Return False
            ElseIf(.IdArquivoEDI <> IdArquivoEDI)Then
                Return False
            ElseIf(.IdResumoDeVenda <> IdResumoDeVenda)Then
                Return False
            ElseIf(.IdTipoAjusteEDI <> IdTipoAjusteEDI)Then
                Return False
            ElseIf(.NoEstabelecimento <> NoEstabelecimento)Then
                Return False
            ElseIf(.NoResumoDeVendaOriginal <> NoResumoDeVendaOriginal)Then
                Return False
            ElseIf(.NoTipoAjusteEDI <> NoTipoAjusteEDI)Then
                Return False
            ElseIf(.VlAjusteEDI <> VlAjusteEDI)Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    Private Function _consultarIdentificadorAjusteEDI(ByRef dal as IAjusteEDIDAL) As Int32
        With dal
            ' Asks the DAL for a new IdAjusteEDI using the current database context.
            Return ._consultarIdentificador( BDados)
        End With
    End Function

    Private Sub _validar()
        ' The list travels with ErroValidacaoException when erro is true, and the message includes
        ' IdAjusteEDI.
        Dim ListaDeExceptionVO As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        If erro Then
            Throw New ErroValidacaoException (String.Format("Erro na validação da {0}", IdAjusteEDI.ToString), Nothing, ListaDeExceptionVO)
        End If
    End Sub
End Class
