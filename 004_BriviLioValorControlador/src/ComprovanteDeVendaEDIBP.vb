' Acts as the controller between callers and the ComprovanteDeVendaEDIBO data layer. Each public
' method opens the shared BancoDeDados connection, runs a permission check through
' _acessoPermitido, does its work and closes the connection in Finally. Reads go through a DAL
' obtained from FabricaDeDados, and each DbDataReader row is copied field by field into a
' ComprovanteDeVendaEDIBO bound to the same BDados. Writes pass BDados to each BO with
' DefinirBDados and then call the BO's own _salvar, _incluir, _alterar or _excluir; list saves and
' all deletes run inside a new TransactionScope. The Friend _consultar and _obter variants skip
' opening and closing so they can run on a connection the caller already holds.
Imports System.Data.Common
Imports System.Transactions
Imports Npgsql
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Mensagem

''' <summary>
''' Each instance is tied to one user: the UsuarioVO given to the constructor is what
''' _acessoPermitido resolves on every call. One BancoDeDados instance is reused, being opened and
''' closed repeatedly across calls.
''' </summary>
Public Class ComprovanteDeVendaEDIBP

    ''' <summary>
    ''' Taken from FabricaDeDados.BancoDeDadosBriviLio in the constructor. Every method here shares
    ''' this one instance, as does every BO this class creates or rebinds with DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity handed to Contexto._obterUsuario on each permission check; nothing in this
    ''' class replaces it after construction.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO



    Public Sub New(UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = FabricaDeDados.BancoDeDadosBriviLio
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Returns the shared instance itself, so opening or closing it from outside affects the next
    ''' call made here.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get

    End Property

    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get

    End Property

    Public Event AndamentoComprovanteDeVendaEDI(DsAndamento As String)
 
    ''' <summary>
    ''' The optional filters go straight to the DAL. An omitted Integer arrives as 0 and an omitted
    ''' DateTime as DateTime.MinValue, because Nothing means the type's default for value types.
    ''' Returns one BO per row read, or an empty list when the reader yields no rows.
    ''' </summary>
    Public Function Consultar(Optional DtComprovanteVenda As DateTime = Nothing,
                              Optional IdAdministradoraCartao As Integer = Nothing,
                              Optional IdArquivoEDI As Integer = Nothing,
                              Optional IdComprovanteVenda As Integer = Nothing,
                              Optional IdMotivoRejeicao As Integer = Nothing,
                              Optional IdResumoDeVenda As Integer = Nothing,
                              Optional IdTipoCaptura As Integer = Nothing,
                              Optional NoEstabelecimento As Integer = Nothing) As List(Of ComprovanteDeVendaEDIBO)

        ' A new DAL is requested from FabricaDeDados on every call, and nothing about it is kept
        ' between calls.
        Dim comprovanteDeVendaEDIDAL As IComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarComprovanteDeVendaEDIDAL
        Dim dbDataReader As DbDataReader = Nothing
        Dim listaComprovanteDeVendaEDI As New List(Of ComprovanteDeVendaEDIBO)
        Dim ComprovanteDeVendaEDI As ComprovanteDeVendaEDIBO
        Try
            ' Opened before the permission check because _acessoPermitido reads the user and group
            ' through BDados.
            BDados.AbrirConexao()
            ' _acessoPermitido returns True for the names it knows and raises
            ' ErroGenericoException itself for any other name, so this message appears only on a
            ' False result.
            If Not _acessoPermitido("Consultar") Then _
                        Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The DAL receives the BDados that was just opened, and the reader it returns is
            ' consumed row by row while that connection is open.
            dbDataReader = comprovanteDeVendaEDIDAL._consultar(BDados, DtComprovanteVenda, IdAdministradoraCartao, IdArquivoEDI, IdComprovanteVenda, IdMotivoRejeicao, IdResumoDeVenda, IdTipoCaptura, NoEstabelecimento)
            Do While dbDataReader.Read
                ' Each row gets a new BO bound to BDados, so no field value carries over from the
                ' previous row.
                ComprovanteDeVendaEDI = New ComprovanteDeVendaEDIBO(BDados)
                With ComprovanteDeVendaEDI
                    ' Every column is tested against DBNull before conversion because CStr, CDate,
                    ' CInt and CDec throw on DBNull. Null text becomes String.Empty, a null date
                    ' becomes Nothing and null numbers become 0.
                    If Not (dbDataReader("DsAutorizacao") Is DBNull.Value) Then
                        .DsAutorizacao = CStr(dbDataReader("DsAutorizacao"))
                    Else
                        .DsAutorizacao = String.Empty
                    End If
                    If Not (dbDataReader("DsComprovanteVenda") Is DBNull.Value) Then
                        .DsComprovanteVenda = CStr(dbDataReader("DsComprovanteVenda"))
                    Else
                        .DsComprovanteVenda = String.Empty
                    End If
                    If Not (dbDataReader("DsNumeroCartao") Is DBNull.Value) Then
                        .DsNumeroCartao = CStr(dbDataReader("DsNumeroCartao"))
                    Else
                        .DsNumeroCartao = String.Empty
                    End If
                    If Not (dbDataReader("DsTerminal") Is DBNull.Value) Then
                        .DsTerminal = CStr(dbDataReader("DsTerminal"))
                    Else
                        .DsTerminal = String.Empty
                    End If
                    If Not (dbDataReader("DtComprovanteVenda") Is DBNull.Value) Then
                        .DtComprovanteVenda = CDate(dbDataReader("DtComprovanteVenda"))
                    Else
                        .DtComprovanteVenda = Nothing
                    End If
                    If Not (dbDataReader("IdAdministradoraCartao") Is DBNull.Value) Then
                        .IdAdministradoraCartao = CInt(dbDataReader("IdAdministradoraCartao"))
                    Else
                        .IdAdministradoraCartao = 0
                    End If
                    If Not (dbDataReader("IdArquivoEDI") Is DBNull.Value) Then
                        .IdArquivoEDI = CInt(dbDataReader("IdArquivoEDI"))
                    Else
                        .IdArquivoEDI = 0
                    End If
                    If Not (dbDataReader("IdComprovanteVenda") Is DBNull.Value) Then
                        .IdComprovanteVenda = CInt(dbDataReader("IdComprovanteVenda"))
                    Else
                        .IdComprovanteVenda = 0
                    End If
                    If Not (dbDataReader("IdMotivoRejeicao") Is DBNull.Value) Then
                        .IdMotivoRejeicao = CInt(dbDataReader("IdMotivoRejeicao"))
                    Else
                        .IdMotivoRejeicao = 0
                    End If
                    If Not (dbDataReader("IdResumoDeVenda") Is DBNull.Value) Then
                        .IdResumoDeVenda = CInt(dbDataReader("IdResumoDeVenda"))
                    Else
                        .IdResumoDeVenda = 0
                    End If
                    If Not (dbDataReader("IdTipoCaptura") Is DBNull.Value) Then
                        .IdTipoCaptura = CInt(dbDataReader("IdTipoCaptura"))
                    Else
                        .IdTipoCaptura = 0
                    End If
                    If Not (dbDataReader("NoEstabelecimento") Is DBNull.Value) Then
                        .NoEstabelecimento = CInt(dbDataReader("NoEstabelecimento"))
                    Else
                        .NoEstabelecimento = 0
                    End If
                    ' Monetary columns go through CDec. For example, a row with VlGorjeta NULL and
                    ' VlLiquido 95.50 gives VlGorjeta = 0 and VlLiquido = 95.50, so a caller
                    ' cannot tell a stored zero from a missing value.
                    If Not (dbDataReader("VlComprovanteVenda") Is DBNull.Value) Then
                        .VlComprovanteVenda = CDec(dbDataReader("VlComprovanteVenda"))
                    Else
                        .VlComprovanteVenda = 0
                    End If
                    If Not (dbDataReader("VlDesconto") Is DBNull.Value) Then
                        .VlDesconto = CDec(dbDataReader("VlDesconto"))
                    Else
                        .VlDesconto = 0
                    End If
                    If Not (dbDataReader("VlGorjeta") Is DBNull.Value) Then
                        .VlGorjeta = CDec(dbDataReader("VlGorjeta"))
                    Else
                        .VlGorjeta = 0
                    End If
                    If Not (dbDataReader("VlLiquido") Is DBNull.Value) Then
                        .VlLiquido = CDec(dbDataReader("VlLiquido"))
                    Else
                        .VlLiquido = 0
                    End If
                    ' The column is read as No_CheckSum, with an underscore, while the property is
                    ' NoCheckSum; renaming either side must keep this mapping in all four reading
                    ' methods.
                    If Not (dbDataReader("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = CInt(dbDataReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The BO is added only after all its fields are set, so the list holds only fully
                ' populated objects.
                listaComprovanteDeVendaEDI.Add(ComprovanteDeVendaEDI)
            Loop
        Catch ex As Exception
            ' Any failure is passed on to the caller, including the permission exception. The
            ' Finally block still runs as control leaves, so the connection is closed either way.
            Throw ex
        Finally
            ' Because this runs in Finally, the connection is released on success, on an empty
            ' result and on any exception, and the next public call must open it again.
            BDados.FecharConexao()
            ' The reader is Nothing when the failure happened before the DAL returned it, as with
            ' a permission exception.
            If Not dbDataReader Is Nothing Then
                dbDataReader.Close()
            End If
        End Try
        ' Reached only when no exception was thrown; an empty list means the query matched
        ' nothing.
        Return listaComprovanteDeVendaEDI
    End Function

    ''' <summary>
    ''' Takes no key, so which row comes back is decided entirely by the DAL's _obter. Only the
    ''' first row is read, and Nothing is returned when there is none, so callers must check for
    ''' Nothing before using the result.
    ''' </summary>
    Public Function Obter() As ComprovanteDeVendaEDIBO

        Dim comprovanteDeVendaEDIDAL As IComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarComprovanteDeVendaEDIDAL
        Dim dbDataReader As DbDataReader = Nothing
        Dim ComprovanteDeVendaEDI As ComprovanteDeVendaEDIBO = Nothing
        Try
            ' Same open-then-check order as Consultar, for the same reason.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then _
                        Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dbDataReader = comprovanteDeVendaEDIDAL._obter(BDados)
            ' If rather than Do While, so any rows after the first are ignored.
            If dbDataReader.Read Then
                ComprovanteDeVendaEDI = New ComprovanteDeVendaEDIBO(BDados)
                With ComprovanteDeVendaEDI
                    If Not (dbDataReader("DsAutorizacao") Is DBNull.Value) Then
                        .DsAutorizacao = CStr(dbDataReader("DsAutorizacao"))
                    Else
                        .DsAutorizacao = String.Empty
                    End If
                    If Not (dbDataReader("DsComprovanteVenda") Is DBNull.Value) Then
                        .DsComprovanteVenda = CStr(dbDataReader("DsComprovanteVenda"))
                    Else
                        .DsComprovanteVenda = String.Empty
                    End If
                    If Not (dbDataReader("DsNumeroCartao") Is DBNull.Value) Then
                        .DsNumeroCartao = CStr(dbDataReader("DsNumeroCartao"))
                    Else
                        .DsNumeroCartao = String.Empty
                    End If
                    If Not (dbDataReader("DsTerminal") Is DBNull.Value) Then
                        .DsTerminal = CStr(dbDataReader("DsTerminal"))
                    Else
                        .DsTerminal = String.Empty
                    End If
                    If Not (dbDataReader("DtComprovanteVenda") Is DBNull.Value) Then
                        .DtComprovanteVenda = CDate(dbDataReader("DtComprovanteVenda"))
                    Else
                        .DtComprovanteVenda = Nothing
                    End If
                    If Not (dbDataReader("IdAdministradoraCartao") Is DBNull.Value) Then
                        .IdAdministradoraCartao = CInt(dbDataReader("IdAdministradoraCartao"))
                    Else
                        .IdAdministradoraCartao = 0
                    End If
                    If Not (dbDataReader("IdArquivoEDI") Is DBNull.Value) Then
                        .IdArquivoEDI = CInt(dbDataReader("IdArquivoEDI"))
                    Else
                        .IdArquivoEDI = 0
                    End If
                    If Not (dbDataReader("IdComprovanteVenda") Is DBNull.Value) Then
                        .IdComprovanteVenda = CInt(dbDataReader("IdComprovanteVenda"))
                    Else
                        .IdComprovanteVenda = 0
                    End If
                    If Not (dbDataReader("IdMotivoRejeicao") Is DBNull.Value) Then
                        .IdMotivoRejeicao = CInt(dbDataReader("IdMotivoRejeicao"))
                    Else
                        .IdMotivoRejeicao = 0
                    End If
                    If Not (dbDataReader("IdResumoDeVenda") Is DBNull.Value) Then
                        .IdResumoDeVenda = CInt(dbDataReader("IdResumoDeVenda"))
                    Else
                        .IdResumoDeVenda = 0
                    End If
                    If Not (dbDataReader("IdTipoCaptura") Is DBNull.Value) Then
                        .IdTipoCaptura = CInt(dbDataReader("IdTipoCaptura"))
                    Else
                        .IdTipoCaptura = 0
                    End If
                    If Not (dbDataReader("NoEstabelecimento") Is DBNull.Value) Then
                        .NoEstabelecimento = CInt(dbDataReader("NoEstabelecimento"))
                    Else
                        .NoEstabelecimento = 0
                    End If
                    If Not (dbDataReader("VlComprovanteVenda") Is DBNull.Value) Then
                        .VlComprovanteVenda = CDec(dbDataReader("VlComprovanteVenda"))
                    Else
                        .VlComprovanteVenda = 0
                    End If
                    If Not (dbDataReader("VlDesconto") Is DBNull.Value) Then
                        .VlDesconto = CDec(dbDataReader("VlDesconto"))
                    Else
                        .VlDesconto = 0
                    End If
                    If Not (dbDataReader("VlGorjeta") Is DBNull.Value) Then
                        .VlGorjeta = CDec(dbDataReader("VlGorjeta"))
                    Else
                        .VlGorjeta = 0
                    End If
                    If Not (dbDataReader("VlLiquido") Is DBNull.Value) Then
                        .VlLiquido = CDec(dbDataReader("VlLiquido"))
                    Else
                        .VlLiquido = 0
                    End If
                    If Not (dbDataReader("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = CInt(dbDataReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not dbDataReader Is Nothing Then
                dbDataReader.Close()
            End If
        End Try
        ' Still Nothing when the reader produced no row.
        Return ComprovanteDeVendaEDI
    End Function

    ''' <summary>
    ''' Same query and row mapping as Consultar, but BDados is neither opened nor closed here. The
    ''' caller must already have the connection open and remains responsible for closing it.
    ''' </summary>
    Friend Function _consultar(Optional DtComprovanteVenda As DateTime = Nothing,
                               Optional IdAdministradoraCartao As Integer = Nothing,
                               Optional IdArquivoEDI As Integer = Nothing,
                               Optional IdComprovanteVenda As Integer = Nothing,
                               Optional IdMotivoRejeicao As Integer = Nothing,
                               Optional IdResumoDeVenda As Integer = Nothing,
                               Optional IdTipoCaptura As Integer = Nothing,
                               Optional NoEstabelecimento As Integer = Nothing) As List(Of ComprovanteDeVendaEDIBO)

        Dim comprovanteDeVendaEDIDAL As IComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarComprovanteDeVendaEDIDAL
        Dim dbDataReader As DbDataReader = Nothing
        Dim listaComprovanteDeVendaEDI As New List(Of ComprovanteDeVendaEDIBO)
        Dim ComprovanteDeVendaEDI As ComprovanteDeVendaEDIBO
        Try
            ' No AbrirConexao comes before this check, so _acessoPermitido runs on whatever state
            ' BDados is in when the caller arrives.
            If Not _acessoPermitido("Consultar") Then _
                        Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dbDataReader = comprovanteDeVendaEDIDAL._consultar(BDados, DtComprovanteVenda, IdAdministradoraCartao, IdArquivoEDI, IdComprovanteVenda, IdMotivoRejeicao, IdResumoDeVenda, IdTipoCaptura, NoEstabelecimento)
            Do While dbDataReader.Read
                ComprovanteDeVendaEDI = New ComprovanteDeVendaEDIBO(BDados)
                With ComprovanteDeVendaEDI
                    If Not (dbDataReader("DsAutorizacao") Is DBNull.Value) Then
                        .DsAutorizacao = CStr(dbDataReader("DsAutorizacao"))
                    Else
                        .DsAutorizacao = String.Empty
                    End If
                    If Not (dbDataReader("DsComprovanteVenda") Is DBNull.Value) Then
                        .DsComprovanteVenda = CStr(dbDataReader("DsComprovanteVenda"))
                    Else
                        .DsComprovanteVenda = String.Empty
                    End If
                    If Not (dbDataReader("DsNumeroCartao") Is DBNull.Value) Then
                        .DsNumeroCartao = CStr(dbDataReader("DsNumeroCartao"))
                    Else
                        .DsNumeroCartao = String.Empty
                    End If
                    If Not (dbDataReader("DsTerminal") Is DBNull.Value) Then
                        .DsTerminal = CStr(dbDataReader("DsTerminal"))
                    Else
                        .DsTerminal = String.Empty
                    End If
                    If Not (dbDataReader("DtComprovanteVenda") Is DBNull.Value) Then
                        .DtComprovanteVenda = CDate(dbDataReader("DtComprovanteVenda"))
                    Else
                        .DtComprovanteVenda = Nothing
                    End If
                    If Not (dbDataReader("IdAdministradoraCartao") Is DBNull.Value) Then
                        .IdAdministradoraCartao = CInt(dbDataReader("IdAdministradoraCartao"))
                    Else
                        .IdAdministradoraCartao = 0
                    End If
                    If Not (dbDataReader("IdArquivoEDI") Is DBNull.Value) Then
                        .IdArquivoEDI = CInt(dbDataReader("IdArquivoEDI"))
                    Else
                        .IdArquivoEDI = 0
                    End If
                    If Not (dbDataReader("IdComprovanteVenda") Is DBNull.Value) Then
                        .IdComprovanteVenda = CInt(dbDataReader("IdComprovanteVenda"))
                    Else
                        .IdComprovanteVenda = 0
                    End If
                    If Not (dbDataReader("IdMotivoRejeicao") Is DBNull.Value) Then
                        .IdMotivoRejeicao = CInt(dbDataReader("IdMotivoRejeicao"))
                    Else
                        .IdMotivoRejeicao = 0
                    End If
                    If Not (dbDataReader("IdResumoDeVenda") Is DBNull.Value) Then
                        .IdResumoDeVenda = CInt(dbDataReader("IdResumoDeVenda"))
                    Else
                        .IdResumoDeVenda = 0
                    End If
                    If Not (dbDataReader("IdTipoCaptura") Is DBNull.Value) Then
                        .IdTipoCaptura = CInt(dbDataReader("IdTipoCaptura"))
                    Else
                        .IdTipoCaptura = 0
                    End If
                    If Not (dbDataReader("NoEstabelecimento") Is DBNull.Value) Then
                        .NoEstabelecimento = CInt(dbDataReader("NoEstabelecimento"))
                    Else
                        .NoEstabelecimento = 0
                    End If
                    If Not (dbDataReader("VlComprovanteVenda") Is DBNull.Value) Then
                        .VlComprovanteVenda = CDec(dbDataReader("VlComprovanteVenda"))
                    Else
                        .VlComprovanteVenda = 0
                    End If
                    If Not (dbDataReader("VlDesconto") Is DBNull.Value) Then
                        .VlDesconto = CDec(dbDataReader("VlDesconto"))
                    Else
                        .VlDesconto = 0
                    End If
                    If Not (dbDataReader("VlGorjeta") Is DBNull.Value) Then
                        .VlGorjeta = CDec(dbDataReader("VlGorjeta"))
                    Else
                        .VlGorjeta = 0
                    End If
                    If Not (dbDataReader("VlLiquido") Is DBNull.Value) Then
                        .VlLiquido = CDec(dbDataReader("VlLiquido"))
                    Else
                        .VlLiquido = 0
                    End If
                    If Not (dbDataReader("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = CInt(dbDataReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                listaComprovanteDeVendaEDI.Add(ComprovanteDeVendaEDI)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left as the caller had it.
            If Not dbDataReader Is Nothing Then
                dbDataReader.Close()
            End If
        End Try
        Return listaComprovanteDeVendaEDI
    End Function

    ''' <summary>
    ''' Single-row counterpart of _consultar. It follows the same first-row rule and returns Nothing
    ''' on no rows, like Obter, while the caller opens and closes the connection.
    ''' </summary>
    Friend Function _obter() As ComprovanteDeVendaEDIBO

        Dim comprovanteDeVendaEDIDAL As IComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarComprovanteDeVendaEDIDAL
        Dim dbDataReader As DbDataReader = Nothing
        Dim ComprovanteDeVendaEDI As ComprovanteDeVendaEDIBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then _
                        Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dbDataReader = comprovanteDeVendaEDIDAL._obter(BDados)
            If dbDataReader.Read Then
                ComprovanteDeVendaEDI = New ComprovanteDeVendaEDIBO(BDados)
                With ComprovanteDeVendaEDI
                    If Not (dbDataReader("DsAutorizacao") Is DBNull.Value) Then
                        .DsAutorizacao = CStr(dbDataReader("DsAutorizacao"))
                    Else
                        .DsAutorizacao = String.Empty
                    End If
                    If Not (dbDataReader("DsComprovanteVenda") Is DBNull.Value) Then
                        .DsComprovanteVenda = CStr(dbDataReader("DsComprovanteVenda"))
                    Else
                        .DsComprovanteVenda = String.Empty
                    End If
                    If Not (dbDataReader("DsNumeroCartao") Is DBNull.Value) Then
                        .DsNumeroCartao = CStr(dbDataReader("DsNumeroCartao"))
                    Else
                        .DsNumeroCartao = String.Empty
                    End If
                    If Not (dbDataReader("DsTerminal") Is DBNull.Value) Then
                        .DsTerminal = CStr(dbDataReader("DsTerminal"))
                    Else
                        .DsTerminal = String.Empty
                    End If
                    If Not (dbDataReader("DtComprovanteVenda") Is DBNull.Value) Then
                        .DtComprovanteVenda = CDate(dbDataReader("DtComprovanteVenda"))
                    Else
                        .DtComprovanteVenda = Nothing
                    End If
                    If Not (dbDataReader("IdAdministradoraCartao") Is DBNull.Value) Then
                        .IdAdministradoraCartao = CInt(dbDataReader("IdAdministradoraCartao"))
                    Else
                        .IdAdministradoraCartao = 0
                    End If
                    If Not (dbDataReader("IdArquivoEDI") Is DBNull.Value) Then
                        .IdArquivoEDI = CInt(dbDataReader("IdArquivoEDI"))
                    Else
                        .IdArquivoEDI = 0
                    End If
                    If Not (dbDataReader("IdComprovanteVenda") Is DBNull.Value) Then
                        .IdComprovanteVenda = CInt(dbDataReader("IdComprovanteVenda"))
                    Else
                        .IdComprovanteVenda = 0
                    End If
                    If Not (dbDataReader("IdMotivoRejeicao") Is DBNull.Value) Then
                        .IdMotivoRejeicao = CInt(dbDataReader("IdMotivoRejeicao"))
                    Else
                        .IdMotivoRejeicao = 0
                    End If
                    If Not (dbDataReader("IdResumoDeVenda") Is DBNull.Value) Then
                        .IdResumoDeVenda = CInt(dbDataReader("IdResumoDeVenda"))
                    Else
                        .IdResumoDeVenda = 0
                    End If
                    If Not (dbDataReader("IdTipoCaptura") Is DBNull.Value) Then
                        .IdTipoCaptura = CInt(dbDataReader("IdTipoCaptura"))
                    Else
                        .IdTipoCaptura = 0
                    End If
                    If Not (dbDataReader("NoEstabelecimento") Is DBNull.Value) Then
                        .NoEstabelecimento = CInt(dbDataReader("NoEstabelecimento"))
                    Else
                        .NoEstabelecimento = 0
                    End If
                    If Not (dbDataReader("VlComprovanteVenda") Is DBNull.Value) Then
                        .VlComprovanteVenda = CDec(dbDataReader("VlComprovanteVenda"))
                    Else
                        .VlComprovanteVenda = 0
                    End If
                    If Not (dbDataReader("VlDesconto") Is DBNull.Value) Then
                        .VlDesconto = CDec(dbDataReader("VlDesconto"))
                    Else
                        .VlDesconto = 0
                    End If
                    If Not (dbDataReader("VlGorjeta") Is DBNull.Value) Then
                        .VlGorjeta = CDec(dbDataReader("VlGorjeta"))
                    Else
                        .VlGorjeta = 0
                    End If
                    If Not (dbDataReader("VlLiquido") Is DBNull.Value) Then
                        .VlLiquido = CDec(dbDataReader("VlLiquido"))
                    Else
                        .VlLiquido = 0
                    End If
                    If Not (dbDataReader("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = CInt(dbDataReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dbDataReader Is Nothing Then
                dbDataReader.Close()
            End If
        End Try
        Return ComprovanteDeVendaEDI
    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all in one new transaction; unchanged
    ''' items are skipped without a database call. An empty list still runs the permission check and
    ''' completes an empty scope.
    ''' </summary>
    Public Sub Salvar(ByRef ComprovanteDeVendaEDIBO As List(Of ComprovanteDeVendaEDIBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then _
               Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' The connection used for the permission check is closed before the scope exists. It
            ' is then reopened inside the Using block, while the TransactionScope is ambient.
            BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even when the caller is already inside one,
            ' so these saves commit or roll back independently of any outer scope.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each ComprovanteDeVendaEDI As ComprovanteDeVendaEDIBO In ComprovanteDeVendaEDIBO
                    If ComprovanteDeVendaEDI.FoiAtualizado Then
                        ' Rebinding each item before _salvar makes the save use the connection
                        ' opened inside the scope rather than whatever BancoDeDados the BO held
                        ' before.
                        ComprovanteDeVendaEDI.DefinirBDados(BDados)
                        ComprovanteDeVendaEDI._salvar()
                    End If
                Next

                ' Reached only if every _salvar returned normally. If one throws, the scope is
                ' disposed without Complete and the transaction is rolled back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection whether or
            ' not the transaction was completed.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same permission check, RequiresNew scope and reopen-inside-scope order as the list overload,
    ''' but the given object is saved unconditionally, without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ComprovanteDeVendaEDIBO As ComprovanteDeVendaEDIBO)
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then _
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so that DefinirBDados and _salvar run under the new
                ' transaction.
                BDados.AbrirConexao()
                ComprovanteDeVendaEDIBO.DefinirBDados(BDados)
                ComprovanteDeVendaEDIBO._salvar()

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the Alterar permission, not Incluir, and returns a blank BO bound to BDados. Finally
    ''' closes the connection right after the return value is built, so the returned object refers
    ''' to a closed BancoDeDados until Salvar, Incluir or Alterar rebinds it with DefinirBDados.
    ''' </summary>
    Public Function Novo() As ComprovanteDeVendaEDIBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then _
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New ComprovanteDeVendaEDIBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the Integer produced by the BO's _incluir. Unlike Salvar and Excluir, it creates no
    ''' TransactionScope and runs on the same connection opened for the permission check.
    ''' </summary>
    Public Function Incluir(ByRef ComprovanteDeVendaEDI As ComprovanteDeVendaEDIBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then _
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ComprovanteDeVendaEDI.DefinirBDados(BDados)
            ' Returning inside Try still lets Finally close the connection, after _incluir has
            ' finished.
            Return ComprovanteDeVendaEDI._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Calls _alterar on the connection opened for the permission check, without creating a
    ''' TransactionScope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef ComprovanteDeVendaEDI As ComprovanteDeVendaEDIBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then _
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ComprovanteDeVendaEDI.DefinirBDados(BDados)
            ComprovanteDeVendaEDI._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction whose Complete is reached only after the last item.
    ''' </summary>
    Public Sub Excluir(ByRef ComprovanteDeVendaEDIBO As List(Of ComprovanteDeVendaEDIBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then _
               Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Each item is rebound to BDados before _excluir so that the delete runs on the
                ' connection opened inside the scope.
                For Each ComprovanteDeVendaEDI As ComprovanteDeVendaEDIBO In ComprovanteDeVendaEDIBO
                    ComprovanteDeVendaEDI.DefinirBDados(BDados)
                    ComprovanteDeVendaEDI._excluir()
                Next

                ' Completing after the loop commits all deletes together. An exception from any
                ' _excluir skips this line, and the whole batch is rolled back when the scope is
                ' disposed.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of the list Excluir, with the same permission check, RequiresNew scope
    ''' and order of closing before and reopening inside the scope.
    ''' </summary>
    Public Sub Excluir(ByRef ComprovanteDeVendaEDIBO As ComprovanteDeVendaEDIBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then _
               Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ComprovanteDeVendaEDIBO.DefinirBDados(BDados)
                ComprovanteDeVendaEDIBO._excluir()

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user for _usuarioVO, then that user's group, through Contexto, using BDados, so
    ''' the connection must be usable at this point. The decision then depends on the method name
    ''' alone: Consultar, Incluir, Alterar, Excluir and Imprimir yield True. Any other string raises
    ''' ErroGenericoException with the name in its message. The result is assigned to the function
    ''' name, which serves as its return value.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        ' The returned usuario must not be Nothing, because its IdGrupoUsuario is read on the next
        ' line.
        Dim usuario As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim grupoUsuario As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, usuario.IdGrupoUsuario)

        ' A name outside the five cases raises an exception rather than returning False, so
        ' callers pass only these literals.
        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Imprimir"
                _acessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function

End Class
