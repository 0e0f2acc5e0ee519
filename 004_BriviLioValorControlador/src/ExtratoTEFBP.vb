' Reads ExtratoTEF records into ExtratoTEFBO objects and drives their insertion, update, saving
' and deletion on behalf of one user. Each public method opens the shared BancoDeDados connection,
' runs _acessoPermitido, does its work through the DAL made by FabricaDeDados or through the
' business object's own methods, and closes the connection in a Finally block. The Friend methods
' _consultar and _obter do the same reads but leave opening and closing to their caller, so BDados
' must already be open. Batch saves and deletes run inside a new TransactionScope, so the items'
' work is committed together only when every item succeeds. Each row read becomes one
' ExtratoTEFBO: NULL text columns become String.Empty and most other NULL columns become Nothing.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports System.Data.Common
''' <summary>
''' An instance is tied to the user given to its constructor and to one BancoDeDados object for its
''' whole lifetime, and every method works through both.
''' </summary>
Public Class ExtratoTEFBP
    ''' <summary>
    ''' Created once when the instance is built and reused by every method; each ExtratoTEFBO built
    ''' or saved here is handed this same object, so a BO read earlier still points at it.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio("")
    ''' <summary>
    ''' The user handed to the constructor; it is the only input _acessoPermitido uses to look up
    ''' the user and the user's group.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    ''' <summary>
    ''' Only stores the user; nothing is checked until a method runs _acessoPermitido, which looks
    ''' the user up through BDados.
    ''' </summary>
    Sub New(ByVal UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Exposes the shared connection object; callers of the Friend methods _consultar and _obter
    ''' are responsible for having opened it.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    Public Event AndamentoExtratoTEF(ByVal DsAndamento As String)
    ''' <summary>
    ''' Returns one ExtratoTEFBO per row that the DAL's _consultar yields for IdExtratoTef; what the
    ''' DAL does with the default of 0 is decided there. The connection is opened before the
    ''' permission check because _acessoPermitido reads the user and group through BDados.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdExtratoTef As Integer = 0) As List(Of ExtratoTEFBO)
        Dim extratoTEFDAL As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL
        ' Starts as Nothing so the Finally block can tell whether a reader was ever obtained; if
        ' opening the connection or the permission check throws, there is no reader to close.
        Dim drlDados As DbDataReader = Nothing
        Dim ExtratoTEFs As New List(Of ExtratoTEFBO)
        Dim extratoTEF As ExtratoTEFBO

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader depends on the open connection, so every row has to be copied into a BO
            ' before the Finally block closes both.
            drlDados = extratoTEFDAL._consultar(BDados, IdExtratoTef)
            While drlDados.Read
                ' Each BO receives BDados so it can later save or delete itself through the same
                ' connection object.
                extratoTEF = New ExtratoTEFBO(BDados)
                With extratoTEF
                    ' Text columns all follow one pattern, with NULL becoming String.Empty so
                    ' these properties never hold Nothing; for example a NULL DsLoja next to an
                    ' NmRede of "X" gives DsLoja = "" and NmRede = "X".
                    If Not drlDados.Item("DsAutorizacao") Is DBNull.Value Then
                        .DsAutorizacao = CStr(drlDados.Item("DsAutorizacao"))
                    Else
                        .DsAutorizacao = String.Empty
                    End If
                    If Not drlDados.Item("DsEstadoTransacao") Is DBNull.Value Then
                        .DsEstadoTransacao = CStr(drlDados.Item("DsEstadoTransacao"))
                    Else
                        .DsEstadoTransacao = String.Empty
                    End If
                    If Not drlDados.Item("DsLoja") Is DBNull.Value Then
                        .DsLoja = CStr(drlDados.Item("DsLoja"))
                    Else
                        .DsLoja = String.Empty
                    End If
                    If Not drlDados.Item("DsModoEntrada") Is DBNull.Value Then
                        .DsModoEntrada = CStr(drlDados.Item("DsModoEntrada"))
                    Else
                        .DsModoEntrada = String.Empty
                    End If
                    If Not drlDados.Item("DsNumeroCartao") Is DBNull.Value Then
                        .DsNumeroCartao = CStr(drlDados.Item("DsNumeroCartao"))
                    Else
                        .DsNumeroCartao = String.Empty
                    End If
                    If Not drlDados.Item("DsPDV") Is DBNull.Value Then
                        .DsPDV = CStr(drlDados.Item("DsPDV"))
                    Else
                        .DsPDV = String.Empty
                    End If
                    If Not drlDados.Item("DsTipoCartao") Is DBNull.Value Then
                        .DsTipoCartao = CStr(drlDados.Item("DsTipoCartao"))
                    Else
                        .DsTipoCartao = String.Empty
                    End If
                    If Not drlDados.Item("DsTipoProduto") Is DBNull.Value Then
                        .DsTipoProduto = CStr(drlDados.Item("DsTipoProduto"))
                    Else
                        .DsTipoProduto = String.Empty
                    End If
                    ' Date and numeric columns map NULL to Nothing, which assigns the property
                    ' type's default value (or no value if the property is nullable), so a NULL
                    ' cannot be told apart from that default unless the property is nullable.
                    If Not drlDados.Item("DtDocumentoFiscal") Is DBNull.Value Then
                        .DtDocumentoFiscal = CDate(drlDados.Item("DtDocumentoFiscal"))
                    Else
                        .DtDocumentoFiscal = Nothing
                    End If
                    If Not drlDados.Item("DtTransacao") Is DBNull.Value Then
                        .DtTransacao = CDate(drlDados.Item("DtTransacao"))
                    Else
                        .DtTransacao = Nothing
                    End If
                    ' CBool gives True for any nonzero number or the text "True"; a NULL becomes
                    ' Nothing, which is False for a plain Boolean property.
                    If Not drlDados.Item("IcDuplicado") Is DBNull.Value Then
                        .IcDuplicado = CBool(drlDados.Item("IcDuplicado"))
                    Else
                        .IcDuplicado = Nothing
                    End If
                    If Not drlDados.Item("IdExtratoTef") Is DBNull.Value Then
                        .IdExtratoTef = CLng(drlDados.Item("IdExtratoTef"))
                    Else
                        .IdExtratoTef = Nothing
                    End If
                    If Not drlDados.Item("IdTefHouse") Is DBNull.Value Then
                        ' IdTefHouse and NoParcela are converted with CInt, so a stored value
                        ' outside the Integer range raises an OverflowException and ends the whole
                        ' read.
                        .IdTefHouse = CInt(drlDados.Item("IdTefHouse"))
                    Else
                        .IdTefHouse = Nothing
                    End If
                    If Not drlDados.Item("NmBandeira") Is DBNull.Value Then
                        .NmBandeira = CStr(drlDados.Item("NmBandeira"))
                    Else
                        .NmBandeira = String.Empty
                    End If
                    If Not drlDados.Item("NmRede") Is DBNull.Value Then
                        .NmRede = CStr(drlDados.Item("NmRede"))
                    Else
                        .NmRede = String.Empty
                    End If
                    If Not drlDados.Item("NoDocumentoFiscal") Is DBNull.Value Then
                        .NoDocumentoFiscal = CLng(drlDados.Item("NoDocumentoFiscal"))
                    Else
                        .NoDocumentoFiscal = Nothing
                    End If
                    If Not drlDados.Item("NoEstabelecimento") Is DBNull.Value Then
                        .NoEstabelecimento = CLng(drlDados.Item("NoEstabelecimento"))
                    Else
                        .NoEstabelecimento = Nothing
                    End If
                    If Not drlDados.Item("NoParcela") Is DBNull.Value Then
                        .NoParcela = CInt(drlDados.Item("NoParcela"))
                    Else
                        .NoParcela = Nothing
                    End If
                    If Not drlDados.Item("NoTransacaoAdquirente") Is DBNull.Value Then
                        .NoTransacaoAdquirente = CLng(drlDados.Item("NoTransacaoAdquirente"))
                    Else
                        .NoTransacaoAdquirente = Nothing
                    End If
                    If Not drlDados.Item("NoTransacaoTefHouse") Is DBNull.Value Then
                        .NoTransacaoTefHouse = CLng(drlDados.Item("NoTransacaoTefHouse"))
                    Else
                        .NoTransacaoTefHouse = Nothing
                    End If
                    ' Money columns go through CDec so amounts keep exact decimal precision; for
                    ' example a VlTransacao of 12.5 with a NULL VlSaque yields 12.5D and, for a
                    ' plain Decimal property, 0.
                    If Not drlDados.Item("VlSaque") Is DBNull.Value Then
                        .VlSaque = CDec(drlDados.Item("VlSaque"))
                    Else
                        .VlSaque = Nothing
                    End If
                    If Not drlDados.Item("VlTransacao") Is DBNull.Value Then
                        .VlTransacao = CDec(drlDados.Item("VlTransacao"))
                    Else
                        .VlTransacao = Nothing
                    End If
                    ' The column is named No_CheckSum while the property is NoCheckSum; unlike the
                    ' other numeric fields, a NULL here is set explicitly to 0.
                    If Not drlDados.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drlDados.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' A BO is added only after all its columns are copied, so a conversion error on
                ' any column leaves the loop and the partly built list is dropped when the
                ' exception is rethrown.
                ExtratoTEFs.Add(extratoTEF)
            End While

        Catch ex As Exception
            Throw (ex)
        Finally
            ' Runs on success and on failure, so each call leaves BDados closed whatever happened.
            BDados.FecharConexao()
            If drlDados IsNot Nothing Then
                drlDados.Close()
            End If
        End Try

        ' An empty list, never Nothing, comes back when no rows match.
        Return ExtratoTEFs
    End Function

    ''' <summary>
    ''' Looks up a single ExtratoTEF by id through the DAL's _obter and returns Nothing when no row
    ''' comes back; only the first row is read, even if the query returns more.
    ''' </summary>
    Public Function Obter(ByRef IdExtratoTef As Integer) As ExtratoTEFBO
        ' A zero id is rejected before any connection is opened, so this error needs no cleanup.
        If IdExtratoTef = 0 Then Throw New Exception("Erro na consulta da ExtratoTEF, não foi informado o código para pesquisa")
        Dim extratoTEFDAL As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL
        Dim drlDados As DbDataReader = Nothing
        Dim ExtratoTEF As ExtratoTEFBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drlDados = extratoTEFDAL._obter(BDados, IdExtratoTef)
            If drlDados.Read Then
                ' The BO is built only when a row exists; otherwise ExtratoTEF stays Nothing and
                ' is returned as such.
                ExtratoTEF = New ExtratoTEFBO(BDados)
                With ExtratoTEF
                    ' Same column-to-property mapping as Consultar; a change here has to be
                    ' repeated in Consultar, _consultar, _obter and, apart from No_CheckSum,
                    ' ConsultarExtratoTEFE.
                    If Not drlDados.Item("DsAutorizacao") Is DBNull.Value Then
                        .DsAutorizacao = CStr(drlDados.Item("DsAutorizacao"))
                    Else
                        .DsAutorizacao = String.Empty
                    End If
                    If Not drlDados.Item("DsEstadoTransacao") Is DBNull.Value Then
                        .DsEstadoTransacao = CStr(drlDados.Item("DsEstadoTransacao"))
                    Else
                        .DsEstadoTransacao = String.Empty
                    End If
                    If Not drlDados.Item("DsLoja") Is DBNull.Value Then
                        .DsLoja = CStr(drlDados.Item("DsLoja"))
                    Else
                        .DsLoja = String.Empty
                    End If
                    If Not drlDados.Item("DsModoEntrada") Is DBNull.Value Then
                        .DsModoEntrada = CStr(drlDados.Item("DsModoEntrada"))
                    Else
                        .DsModoEntrada = String.Empty
                    End If
                    If Not drlDados.Item("DsNumeroCartao") Is DBNull.Value Then
                        .DsNumeroCartao = CStr(drlDados.Item("DsNumeroCartao"))
                    Else
                        .DsNumeroCartao = String.Empty
                    End If
                    If Not drlDados.Item("DsPDV") Is DBNull.Value Then
                        .DsPDV = CStr(drlDados.Item("DsPDV"))
                    Else
                        .DsPDV = String.Empty
                    End If
                    If Not drlDados.Item("DsTipoCartao") Is DBNull.Value Then
                        .DsTipoCartao = CStr(drlDados.Item("DsTipoCartao"))
                    Else
                        .DsTipoCartao = String.Empty
                    End If
                    If Not drlDados.Item("DsTipoProduto") Is DBNull.Value Then
                        .DsTipoProduto = CStr(drlDados.Item("DsTipoProduto"))
                    Else
                        .DsTipoProduto = String.Empty
                    End If
                    If Not drlDados.Item("DtDocumentoFiscal") Is DBNull.Value Then
                        .DtDocumentoFiscal = CDate(drlDados.Item("DtDocumentoFiscal"))
                    Else
                        .DtDocumentoFiscal = Nothing
                    End If
                    If Not drlDados.Item("DtTransacao") Is DBNull.Value Then
                        .DtTransacao = CDate(drlDados.Item("DtTransacao"))
                    Else
                        .DtTransacao = Nothing
                    End If
                    If Not drlDados.Item("IcDuplicado") Is DBNull.Value Then
                        .IcDuplicado = CBool(drlDados.Item("IcDuplicado"))
                    Else
                        .IcDuplicado = Nothing
                    End If
                    If Not drlDados.Item("IdExtratoTef") Is DBNull.Value Then
                        .IdExtratoTef = CLng(drlDados.Item("IdExtratoTef"))
                    Else
                        .IdExtratoTef = Nothing
                    End If
                    If Not drlDados.Item("IdTefHouse") Is DBNull.Value Then
                        .IdTefHouse = CInt(drlDados.Item("IdTefHouse"))
                    Else
                        .IdTefHouse = Nothing
                    End If
                    If Not drlDados.Item("NmBandeira") Is DBNull.Value Then
                        .NmBandeira = CStr(drlDados.Item("NmBandeira"))
                    Else
                        .NmBandeira = String.Empty
                    End If
                    If Not drlDados.Item("NmRede") Is DBNull.Value Then
                        .NmRede = CStr(drlDados.Item("NmRede"))
                    Else
                        .NmRede = String.Empty
                    End If
                    If Not drlDados.Item("NoDocumentoFiscal") Is DBNull.Value Then
                        .NoDocumentoFiscal = CLng(drlDados.Item("NoDocumentoFiscal"))
                    Else
                        .NoDocumentoFiscal = Nothing
                    End If
                    If Not drlDados.Item("NoEstabelecimento") Is DBNull.Value Then
                        .NoEstabelecimento = CLng(drlDados.Item("NoEstabelecimento"))
                    Else
                        .NoEstabelecimento = Nothing
                    End If
                    If Not drlDados.Item("NoParcela") Is DBNull.Value Then
                        .NoParcela = CInt(drlDados.Item("NoParcela"))
                    Else
                        .NoParcela = Nothing
                    End If
                    If Not drlDados.Item("NoTransacaoAdquirente") Is DBNull.Value Then
                        .NoTransacaoAdquirente = CLng(drlDados.Item("NoTransacaoAdquirente"))
                    Else
                        .NoTransacaoAdquirente = Nothing
                    End If
                    If Not drlDados.Item("NoTransacaoTefHouse") Is DBNull.Value Then
                        .NoTransacaoTefHouse = CLng(drlDados.Item("NoTransacaoTefHouse"))
                    Else
                        .NoTransacaoTefHouse = Nothing
                    End If
                    If Not drlDados.Item("VlSaque") Is DBNull.Value Then
                        .VlSaque = CDec(drlDados.Item("VlSaque"))
                    Else
                        .VlSaque = Nothing
                    End If
                    If Not drlDados.Item("VlTransacao") Is DBNull.Value Then
                        .VlTransacao = CDec(drlDados.Item("VlTransacao"))
                    Else
                        .VlTransacao = Nothing
                    End If
                    If Not drlDados.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drlDados.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw (ex)
        Finally
            ' The returned BO comes back with its BDados closed; the write methods below reopen
            ' that connection before using the BO.
            BDados.FecharConexao()
            If drlDados IsNot Nothing Then
                drlDados.Close()
            End If
        End Try

        Return ExtratoTEF
    End Function
    ''' <summary>
    ''' Same read as Consultar, but it neither opens nor closes BDados and only closes its reader,
    ''' so the connection is left in whatever state the caller put it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdExtratoTef As Integer = 0) As List(Of ExtratoTEFBO)
        Dim ExtratoTEFDAL As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL
        Dim drlDados As DbDataReader = Nothing
        Dim ExtratoTEFs As New List(Of ExtratoTEFBO)
        Dim ExtratoTEF As ExtratoTEFBO

        Try
            ' The permission check reads through BDados too, so the caller must have opened it
            ' before calling.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drlDados = ExtratoTEFDAL._consultar(BDados, IdExtratoTef)
            While drlDados.Read
                ExtratoTEF = New ExtratoTEFBO(BDados)
                With ExtratoTEF
                    If Not drlDados.Item("DsAutorizacao") Is DBNull.Value Then
                        .DsAutorizacao = CStr(drlDados.Item("DsAutorizacao"))
                    Else
                        .DsAutorizacao = String.Empty
                    End If
                    If Not drlDados.Item("DsEstadoTransacao") Is DBNull.Value Then
                        .DsEstadoTransacao = CStr(drlDados.Item("DsEstadoTransacao"))
                    Else
                        .DsEstadoTransacao = String.Empty
                    End If
                    If Not drlDados.Item("DsLoja") Is DBNull.Value Then
                        .DsLoja = CStr(drlDados.Item("DsLoja"))
                    Else
                        .DsLoja = String.Empty
                    End If
                    If Not drlDados.Item("DsModoEntrada") Is DBNull.Value Then
                        .DsModoEntrada = CStr(drlDados.Item("DsModoEntrada"))
                    Else
                        .DsModoEntrada = String.Empty
                    End If
                    If Not drlDados.Item("DsNumeroCartao") Is DBNull.Value Then
                        .DsNumeroCartao = CStr(drlDados.Item("DsNumeroCartao"))
                    Else
                        .DsNumeroCartao = String.Empty
                    End If
                    If Not drlDados.Item("DsPDV") Is DBNull.Value Then
                        .DsPDV = CStr(drlDados.Item("DsPDV"))
                    Else
                        .DsPDV = String.Empty
                    End If
                    If Not drlDados.Item("DsTipoCartao") Is DBNull.Value Then
                        .DsTipoCartao = CStr(drlDados.Item("DsTipoCartao"))
                    Else
                        .DsTipoCartao = String.Empty
                    End If
                    If Not drlDados.Item("DsTipoProduto") Is DBNull.Value Then
                        .DsTipoProduto = CStr(drlDados.Item("DsTipoProduto"))
                    Else
                        .DsTipoProduto = String.Empty
                    End If
                    If Not drlDados.Item("DtDocumentoFiscal") Is DBNull.Value Then
                        .DtDocumentoFiscal = CDate(drlDados.Item("DtDocumentoFiscal"))
                    Else
                        .DtDocumentoFiscal = Nothing
                    End If
                    If Not drlDados.Item("DtTransacao") Is DBNull.Value Then
                        .DtTransacao = CDate(drlDados.Item("DtTransacao"))
                    Else
                        .DtTransacao = Nothing
                    End If
                    If Not drlDados.Item("IcDuplicado") Is DBNull.Value Then
                        .IcDuplicado = CBool(drlDados.Item("IcDuplicado"))
                    Else
                        .IcDuplicado = Nothing
                    End If
                    If Not drlDados.Item("IdExtratoTef") Is DBNull.Value Then
                        .IdExtratoTef = CLng(drlDados.Item("IdExtratoTef"))
                    Else
                        .IdExtratoTef = Nothing
                    End If
                    If Not drlDados.Item("IdTefHouse") Is DBNull.Value Then
                        .IdTefHouse = CInt(drlDados.Item("IdTefHouse"))
                    Else
                        .IdTefHouse = Nothing
                    End If
                    If Not drlDados.Item("NmBandeira") Is DBNull.Value Then
                        .NmBandeira = CStr(drlDados.Item("NmBandeira"))
                    Else
                        .NmBandeira = String.Empty
                    End If
                    If Not drlDados.Item("NmRede") Is DBNull.Value Then
                        .NmRede = CStr(drlDados.Item("NmRede"))
                    Else
                        .NmRede = String.Empty
                    End If
                    If Not drlDados.Item("NoDocumentoFiscal") Is DBNull.Value Then
                        .NoDocumentoFiscal = CLng(drlDados.Item("NoDocumentoFiscal"))
                    Else
                        .NoDocumentoFiscal = Nothing
                    End If
                    If Not drlDados.Item("NoEstabelecimento") Is DBNull.Value Then
                        .NoEstabelecimento = CLng(drlDados.Item("NoEstabelecimento"))
                    Else
                        .NoEstabelecimento = Nothing
                    End If
                    If Not drlDados.Item("NoParcela") Is DBNull.Value Then
                        .NoParcela = CInt(drlDados.Item("NoParcela"))
                    Else
                        .NoParcela = Nothing
                    End If
                    If Not drlDados.Item("NoTransacaoAdquirente") Is DBNull.Value Then
                        .NoTransacaoAdquirente = CLng(drlDados.Item("NoTransacaoAdquirente"))
                    Else
                        .NoTransacaoAdquirente = Nothing
                    End If
                    If Not drlDados.Item("NoTransacaoTefHouse") Is DBNull.Value Then
                        .NoTransacaoTefHouse = CLng(drlDados.Item("NoTransacaoTefHouse"))
                    Else
                        .NoTransacaoTefHouse = Nothing
                    End If
                    If Not drlDados.Item("VlSaque") Is DBNull.Value Then
                        .VlSaque = CDec(drlDados.Item("VlSaque"))
                    Else
                        .VlSaque = Nothing
                    End If
                    If Not drlDados.Item("VlTransacao") Is DBNull.Value Then
                        .VlTransacao = CDec(drlDados.Item("VlTransacao"))
                    Else
                        .VlTransacao = Nothing
                    End If
                    If Not drlDados.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drlDados.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ExtratoTEFs.Add(ExtratoTEF)
            End While

        Catch ex As Exception
            Throw (ex)
        Finally
            ' Only the reader is closed; the connection is left as the caller had it.
            If drlDados IsNot Nothing Then
                drlDados.Close()
            End If
        End Try
        Return ExtratoTEFs
    End Function
    ''' <summary>
    ''' Friend counterpart of Obter: same zero-id check and first-row-only read, with opening and
    ''' closing the connection left to the caller.
    ''' </summary>
    Friend Function _obter(ByRef IdExtratoTef As Integer) As ExtratoTEFBO
        If IdExtratoTef = 0 Then Throw New Exception("Erro na consulta da ExtratoTEF, não foi informado o código para pesquisa")
        Dim ExtratoTEFDAL As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL
        Dim drlDados As DbDataReader = Nothing
        Dim ExtratoTEF As ExtratoTEFBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drlDados = ExtratoTEFDAL._obter(BDados, IdExtratoTef)
            If drlDados.Read Then
                ExtratoTEF = New ExtratoTEFBO(BDados)
                With ExtratoTEF
                    If Not drlDados.Item("DsAutorizacao") Is DBNull.Value Then
                        .DsAutorizacao = CStr(drlDados.Item("DsAutorizacao"))
                    Else
                        .DsAutorizacao = String.Empty
                    End If
                    If Not drlDados.Item("DsEstadoTransacao") Is DBNull.Value Then
                        .DsEstadoTransacao = CStr(drlDados.Item("DsEstadoTransacao"))
                    Else
                        .DsEstadoTransacao = String.Empty
                    End If
                    If Not drlDados.Item("DsLoja") Is DBNull.Value Then
                        .DsLoja = CStr(drlDados.Item("DsLoja"))
                    Else
                        .DsLoja = String.Empty
                    End If
                    If Not drlDados.Item("DsModoEntrada") Is DBNull.Value Then
                        .DsModoEntrada = CStr(drlDados.Item("DsModoEntrada"))
                    Else
                        .DsModoEntrada = String.Empty
                    End If
                    If Not drlDados.Item("DsNumeroCartao") Is DBNull.Value Then
                        .DsNumeroCartao = CStr(drlDados.Item("DsNumeroCartao"))
                    Else
                        .DsNumeroCartao = String.Empty
                    End If
                    If Not drlDados.Item("DsPDV") Is DBNull.Value Then
                        .DsPDV = CStr(drlDados.Item("DsPDV"))
                    Else
                        .DsPDV = String.Empty
                    End If
                    If Not drlDados.Item("DsTipoCartao") Is DBNull.Value Then
                        .DsTipoCartao = CStr(drlDados.Item("DsTipoCartao"))
                    Else
                        .DsTipoCartao = String.Empty
                    End If
                    If Not drlDados.Item("DsTipoProduto") Is DBNull.Value Then
                        .DsTipoProduto = CStr(drlDados.Item("DsTipoProduto"))
                    Else
                        .DsTipoProduto = String.Empty
                    End If
                    If Not drlDados.Item("DtDocumentoFiscal") Is DBNull.Value Then
                        .DtDocumentoFiscal = CDate(drlDados.Item("DtDocumentoFiscal"))
                    Else
                        .DtDocumentoFiscal = Nothing
                    End If
                    If Not drlDados.Item("DtTransacao") Is DBNull.Value Then
                        .DtTransacao = CDate(drlDados.Item("DtTransacao"))
                    Else
                        .DtTransacao = Nothing
                    End If
                    If Not drlDados.Item("IcDuplicado") Is DBNull.Value Then
                        .IcDuplicado = CBool(drlDados.Item("IcDuplicado"))
                    Else
                        .IcDuplicado = Nothing
                    End If
                    If Not drlDados.Item("IdExtratoTef") Is DBNull.Value Then
                        .IdExtratoTef = CLng(drlDados.Item("IdExtratoTef"))
                    Else
                        .IdExtratoTef = Nothing
                    End If
                    If Not drlDados.Item("IdTefHouse") Is DBNull.Value Then
                        .IdTefHouse = CInt(drlDados.Item("IdTefHouse"))
                    Else
                        .IdTefHouse = Nothing
                    End If
                    If Not drlDados.Item("NmBandeira") Is DBNull.Value Then
                        .NmBandeira = CStr(drlDados.Item("NmBandeira"))
                    Else
                        .NmBandeira = String.Empty
                    End If
                    If Not drlDados.Item("NmRede") Is DBNull.Value Then
                        .NmRede = CStr(drlDados.Item("NmRede"))
                    Else
                        .NmRede = String.Empty
                    End If
                    If Not drlDados.Item("NoDocumentoFiscal") Is DBNull.Value Then
                        .NoDocumentoFiscal = CLng(drlDados.Item("NoDocumentoFiscal"))
                    Else
                        .NoDocumentoFiscal = Nothing
                    End If
                    If Not drlDados.Item("NoEstabelecimento") Is DBNull.Value Then
                        .NoEstabelecimento = CLng(drlDados.Item("NoEstabelecimento"))
                    Else
                        .NoEstabelecimento = Nothing
                    End If
                    If Not drlDados.Item("NoParcela") Is DBNull.Value Then
                        .NoParcela = CInt(drlDados.Item("NoParcela"))
                    Else
                        .NoParcela = Nothing
                    End If
                    If Not drlDados.Item("NoTransacaoAdquirente") Is DBNull.Value Then
                        .NoTransacaoAdquirente = CLng(drlDados.Item("NoTransacaoAdquirente"))
                    Else
                        .NoTransacaoAdquirente = Nothing
                    End If
                    If Not drlDados.Item("NoTransacaoTefHouse") Is DBNull.Value Then
                        .NoTransacaoTefHouse = CLng(drlDados.Item("NoTransacaoTefHouse"))
                    Else
                        .NoTransacaoTefHouse = Nothing
                    End If
                    If Not drlDados.Item("VlSaque") Is DBNull.Value Then
                        .VlSaque = CDec(drlDados.Item("VlSaque"))
                    Else
                        .VlSaque = Nothing
                    End If
                    If Not drlDados.Item("VlTransacao") Is DBNull.Value Then
                        .VlTransacao = CDec(drlDados.Item("VlTransacao"))
                    Else
                        .VlTransacao = Nothing
                    End If
                    If Not drlDados.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drlDados.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw (ex)
        Finally
            ' As in _consultar, only the reader is closed here.
            If drlDados IsNot Nothing Then
                drlDados.Close()
            End If
        End Try
        Return ExtratoTEF
    End Function
    ''' <summary>
    ''' Saves every BO in the list whose FoiAtualizado flag is set, all within one new transaction;
    ''' unflagged items are skipped without touching the database. The list is passed ByRef, but
    ''' this method doesn't reassign it.
    ''' </summary>
    Public Sub Salvar(ByRef ExtratoTEFBO As List(Of ExtratoTEFBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed and then reopened inside the
            ' scope, because an ADO.NET connection enlists in the ambient transaction when it is
            ' opened while that transaction exists.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even if the caller is already inside a
            ' TransactionScope, so this save commits or rolls back independently of any outer one.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Iterates the caller's list as given; an empty list, or one with no flagged
                ' items, still opens and completes an empty transaction.
                For Each extratoTEF As ExtratoTEFBO In ExtratoTEFBO
                    If extratoTEF.FoiAtualizado Then
                        ' Each BO is pointed at this class's BDados before saving, so a BO created
                        ' elsewhere or read by another instance writes through the connection
                        ' opened just above.
                        extratoTEF.DefinirBDados(BDados)
                        extratoTEF._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned without throwing. For example, with three
                ' items of which the first two are flagged, if the second _salvar throws, the
                ' scope is disposed without Complete and the first item's enlisted work is rolled
                ' back too.
                transacao.Complete()
            End Using
        Catch ex As Exception : Throw (ex)
        Finally
            ' Runs after the scope is disposed; it closes the connection opened inside the scope,
            ' or the one from the permission check if that check threw.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item form: saves the BO whatever its FoiAtualizado flag, inside its own new
    ''' transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ExtratoTEFBO As ExtratoTEFBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ExtratoTEFBO.DefinirBDados(BDados)
                ExtratoTEFBO._salvar()
                transacao.Complete()
            End Using
        Catch ex As Exception : Throw (ex)
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Checks the Alterar permission and returns an empty BO bound to BDados. The connection is
    ''' opened only for the check and is closed by the Finally block after the return value is set,
    ''' so the new BO's connection is closed when the caller gets it.
    ''' </summary>
    Public Function Novo() As ExtratoTEFBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ExtratoTEFBO(BDados)
        Catch ex As Exception
            Throw (ex)
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts one BO through its _incluir and returns that Integer result. No TransactionScope is
    ''' created here, unlike Salvar, so any transaction comes from _incluir itself or from a scope
    ''' the caller already holds.
    ''' </summary>
    Public Function Incluir(ByRef ExtratoTEF As ExtratoTEFBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Binding the BO before _incluir makes the insert run through this instance's BDados,
            ' which was opened above.
            ExtratoTEF.DefinirBDados(BDados)
            Return ExtratoTEF._incluir
        Catch ex As Exception
            Throw (ex)
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one BO through _alterar under the Alterar permission, again without a
    ''' TransactionScope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef ExtratoTEF As ExtratoTEFBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ExtratoTEF.DefinirBDados(BDados)
            ' Runs after DefinirBDados for the same reason as in Incluir.
            ExtratoTEF._alterar()
        Catch ex As Exception
            Throw (ex)
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every BO in the list, with no flag test, inside one new transaction: if any _excluir
    ''' throws, the scope is disposed without Complete and the enlisted deletions are rolled back
    ''' together.
    ''' </summary>
    Public Sub Excluir(ByRef ExtratoTEFBO As List(Of ExtratoTEFBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Same close-then-reopen sequence as in Salvar, so the connection doing the deletes is
            ' opened inside the scope.
            BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each extratoTEF As ExtratoTEFBO In ExtratoTEFBO
                    extratoTEF.DefinirBDados(BDados)
                    extratoTEF._excluir()
                Next
                transacao.Complete()
            End Using
        Catch ex As Exception : Throw (ex)
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete, with the same permission check and its own RequiresNew transaction.
    ''' </summary>
    Public Sub Excluir(ByRef ExtratoTEFBO As ExtratoTEFBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ExtratoTEFBO.DefinirBDados(BDados)
                ExtratoTEFBO._excluir()
                transacao.Complete()
            End Using
        Catch ex As Exception : Throw (ex)
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Loads the user and the user's group through Contexto using BDados, so BDados must be open
    ''' before any call. The result depends only on dsMetodo: each of the five names listed returns
    ''' True, and any other name throws ErroGenericoException naming the method; for example
    ''' "Imprimir" returns True while "Apagar" throws.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False
        ''** Obtem dados do usuário e o grupo de usuários
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        ' The group is fetched by the IdGrupoUsuario of the user just loaded, so the user lookup
        ' has to run first.
        Dim grupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, usuarioBO.IdGrupoUsuario)

        ''** Verifica se o usuário possui permissão para este método, para
        ''** qualquer outro método, lança uma exceção
        Select Case dsMetodo
            Case "Consultar" : Return True
            Case "Incluir" : Return True
            Case "Alterar" : Return True
            Case "Excluir" : Return True
            Case "Imprimir" : Return True
            ' Matching is exact, and under Option Compare Binary also case-sensitive, so a
            ' lowercase "consultar" lands in this branch and throws.
            Case Else : Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function
    ''' <summary>
    ''' Filtered read: passes IdTefHouse, DsCNPJ and IdExtratoTef to the DAL's _consultarExtratoTEFE
    ''' and returns one BO per row. Its mapping differs from Consultar's: IdExtratoTef is read first
    ''' and set to 0 when NULL, and No_CheckSum is not read, so NoCheckSum keeps whatever value the
    ''' ExtratoTEFBO constructor gives it.
    ''' </summary>
    Public Function ConsultarExtratoTEFE(ByVal IdTefHouse As Integer, ByVal DsCNPJ As String, ByVal IdExtratoTef As Long) As List(Of ExtratoTEFBO)
        Dim extratoTEFDAL As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL
        Dim drlDados As DbDataReader = Nothing
        Dim ExtratoTEFs As New List(Of ExtratoTEFBO)
        Dim extratoTEF As ExtratoTEFBO

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The filter values go to the DAL as given; an empty DsCNPJ or a zero id is not
            ' rejected here.
            drlDados = extratoTEFDAL._consultarExtratoTEFE(BDados, IdTefHouse, DsCNPJ, IdExtratoTef)
            While drlDados.Read
                extratoTEF = New ExtratoTEFBO(BDados)
                With extratoTEF
                    If Not drlDados.Item("IdExtratoTef") Is DBNull.Value Then .IdExtratoTef = CLng(drlDados.Item("IdExtratoTef")) Else .IdExtratoTef = 0
                    If Not drlDados.Item("DsAutorizacao") Is DBNull.Value Then .DsAutorizacao = CStr(drlDados.Item("DsAutorizacao")) Else .DsAutorizacao = String.Empty
                    If Not drlDados.Item("DsEstadoTransacao") Is DBNull.Value Then .DsEstadoTransacao = CStr(drlDados.Item("DsEstadoTransacao")) Else .DsEstadoTransacao = String.Empty
                    If Not drlDados.Item("DsLoja") Is DBNull.Value Then .DsLoja = CStr(drlDados.Item("DsLoja")) Else .DsLoja = String.Empty
                    If Not drlDados.Item("DsModoEntrada") Is DBNull.Value Then .DsModoEntrada = CStr(drlDados.Item("DsModoEntrada")) Else .DsModoEntrada = String.Empty
                    If Not drlDados.Item("DsNumeroCartao") Is DBNull.Value Then .DsNumeroCartao = CStr(drlDados.Item("DsNumeroCartao")) Else .DsNumeroCartao = String.Empty
                    If Not drlDados.Item("DsPDV") Is DBNull.Value Then .DsPDV = CStr(drlDados.Item("DsPDV")) Else .DsPDV = String.Empty
                    If Not drlDados.Item("DsTipoCartao") Is DBNull.Value Then .DsTipoCartao = CStr(drlDados.Item("DsTipoCartao")) Else .DsTipoCartao = String.Empty
                    If Not drlDados.Item("DsTipoProduto") Is DBNull.Value Then .DsTipoProduto = CStr(drlDados.Item("DsTipoProduto")) Else .DsTipoProduto = String.Empty
                    If Not drlDados.Item("DtDocumentoFiscal") Is DBNull.Value Then .DtDocumentoFiscal = CDate(drlDados.Item("DtDocumentoFiscal")) Else .DtDocumentoFiscal = Nothing
                    If Not drlDados.Item("DtTransacao") Is DBNull.Value Then .DtTransacao = CDate(drlDados.Item("DtTransacao")) Else .DtTransacao = Nothing
                    If Not drlDados.Item("IcDuplicado") Is DBNull.Value Then .IcDuplicado = CBool(drlDados.Item("IcDuplicado")) Else .IcDuplicado = Nothing
                    If Not drlDados.Item("IdTefHouse") Is DBNull.Value Then .IdTefHouse = CInt(drlDados.Item("IdTefHouse")) Else .IdTefHouse = Nothing
                    If Not drlDados.Item("NmBandeira") Is DBNull.Value Then .NmBandeira = CStr(drlDados.Item("NmBandeira")) Else .NmBandeira = String.Empty
                    If Not drlDados.Item("NmRede") Is DBNull.Value Then .NmRede = CStr(drlDados.Item("NmRede")) Else .NmRede = String.Empty
                    If Not drlDados.Item("NoDocumentoFiscal") Is DBNull.Value Then .NoDocumentoFiscal = CLng(drlDados.Item("NoDocumentoFiscal")) Else .NoDocumentoFiscal = Nothing
                    If Not drlDados.Item("NoEstabelecimento") Is DBNull.Value Then .NoEstabelecimento = CLng(drlDados.Item("NoEstabelecimento")) Else .NoEstabelecimento = Nothing
                    If Not drlDados.Item("NoParcela") Is DBNull.Value Then .NoParcela = CInt(drlDados.Item("NoParcela")) Else .NoParcela = Nothing
                    If Not drlDados.Item("NoTransacaoAdquirente") Is DBNull.Value Then .NoTransacaoAdquirente = CLng(drlDados.Item("NoTransacaoAdquirente")) Else .NoTransacaoAdquirente = Nothing
                    If Not drlDados.Item("NoTransacaoTefHouse") Is DBNull.Value Then .NoTransacaoTefHouse = CLng(drlDados.Item("NoTransacaoTefHouse")) Else .NoTransacaoTefHouse = Nothing
                    If Not drlDados.Item("VlSaque") Is DBNull.Value Then .VlSaque = CDec(drlDados.Item("VlSaque")) Else .VlSaque = Nothing
                    If Not drlDados.Item("VlTransacao") Is DBNull.Value Then .VlTransacao = CDec(drlDados.Item("VlTransacao")) Else .VlTransacao = Nothing
                End With
                ExtratoTEFs.Add(extratoTEF)
            End While

        Catch ex As Exception
            Throw (ex)
        Finally
            ' Closes the connection whether the query succeeded or threw, as in Consultar.
            BDados.FecharConexao()
            If drlDados IsNot Nothing Then
                drlDados.Close()
            End If
        End Try

        ' An empty list comes back when nothing matches the three filters.
        Return ExtratoTEFs
    End Function

End Class
