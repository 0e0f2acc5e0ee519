' Manages EDI adjustment records for a user: it reads rows through a data-access object from
' FabricaDeDados, turns each row into an AjusteEDIBO, and hands inserts, updates, saves and
' deletes to the business objects themselves. Every public method opens the shared BancoDeDados,
' runs _acessoPermitido, does its work, and closes the connection in a Finally block. The Friend
' _consultar and _obter methods never open or close the connection, so the caller controls it.
' Saves and deletes run inside a new TransactionScope, while Incluir and Alterar do not. Database
' nulls become empty strings, Date.MinValue or zero when rows are mapped.
Imports BriviLio.Valor.Comum
Imports System
Imports System.Data.Common
Imports System.Transactions

''' <summary>
''' Controller for adjustment records that shares one BancoDeDados instance across all of its
''' methods and across every AjusteEDIBO it creates or receives.
''' </summary>
Public Class AjusteEDIBP

#Region " Propriedades "

    ''' <summary>
    ''' Created once in the constructor and never replaced, so every call on this instance uses the
    ''' same database object and the same connection state.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed to the permission lookup in _acessoPermitido on every public call.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region " Construtores "

    ''' <summary>
    ''' Reads UsuarioVO.NmControlador right away, so passing Nothing fails here with a
    ''' NullReferenceException before any field is set.
    ''' </summary>
    Public Sub New(UsuarioVO As UsuarioVO)
        ' The controller name picks which database object the factory returns, so every query and
        ' write later made through this instance goes to that database.
        _BDados = FabricaDeDados.BancoDeDadosBriviLio(UsuarioVO.NmControlador)
        _usuarioVO = UsuarioVO
    End Sub


#End Region

#Region " Consultar "

    ''' <summary>
    ''' Every filter defaults to 0 and is passed to the data-access query unchanged. The query
    ''' decides how a zero value filters. The result is a new list that holds one AjusteEDIBO for
    ''' each row read, or an empty list when no row comes back.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdAdministradoraCartao As Integer = 0, Optional ByVal IdAjusteEDI As Integer = 0, Optional ByVal IdArquivoEDI As Integer = 0, Optional ByVal IdResumoDeVenda As Integer = 0, Optional ByVal IdTipoAjusteEDI As Integer = 0, Optional ByVal NoEstabelecimento As Integer = 0) As List(Of AjusteEDIBO)
        Dim AjusteEDIDAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL
        Dim rdr As DbDataReader = Nothing
        Dim lista As New List(Of AjusteEDIBO)
        Dim AjusteEDIBO As AjusteEDIBO

        Try
            ' The connection is opened before the permission check because _acessoPermitido
            ' queries the user and group through the same BDados.
            Me.BDados.AbrirConexao()

            ' Runs for every call, so any failure in the user or group lookup also stops the query
            ' before it starts.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader stays open while the loop below maps rows, and it is closed only in the
            ' Finally block.
            rdr = AjusteEDIDAL._consultar(Me.BDados, IdAdministradoraCartao, IdAjusteEDI, IdArquivoEDI, IdResumoDeVenda, IdTipoAjusteEDI, NoEstabelecimento)
            With rdr
                ' Read advances one row at a time, so one business object is built for each row.
                While .Read()
                    ' Each object gets the shared BDados, so a later save on it can use this
                    ' controller's database without DefinirBDados.
                    AjusteEDIBO = New AjusteEDIBO(Me.BDados)
                    With AjusteEDIBO
                        ' Text columns that are null map to String.Empty, so a null
                        ' DsComprovanteVendaOriginal and an empty one look the same to callers.
                        If (Not (rdr("DsComprovanteVendaOriginal") Is System.DBNull.Value)) Then
                            .DsComprovanteVendaOriginal = rdr("DsComprovanteVendaOriginal")
                        Else
                            .DsComprovanteVendaOriginal = String.Empty
                        End If
                        If (Not (rdr("DsNumeroCartao") Is System.DBNull.Value)) Then
                            .DsNumeroCartao = rdr("DsNumeroCartao")
                        Else
                            .DsNumeroCartao = String.Empty
                        End If
                        If (Not (rdr("DsNumeroDocumento") Is System.DBNull.Value)) Then
                            .DsNumeroDocumento = rdr("DsNumeroDocumento")
                        Else
                            .DsNumeroDocumento = String.Empty
                        End If
                        If (Not (rdr("DsTerminal") Is System.DBNull.Value)) Then
                            .DsTerminal = rdr("DsTerminal")
                        Else
                            .DsTerminal = String.Empty
                        End If
                        ' Null dates map to Date.MinValue. Callers must compare against that value
                        ' to find a missing payment, cancellation or transaction date.
                        If (Not (rdr("DtPagamentoOriginal") Is System.DBNull.Value)) Then
                            .DtPagamentoOriginal = rdr("DtPagamentoOriginal")
                        Else
                            .DtPagamentoOriginal = Date.MinValue
                        End If
                        If (Not (rdr("DtSolicitacaoCancelamento") Is System.DBNull.Value)) Then
                            .DtSolicitacaoCancelamento = rdr("DtSolicitacaoCancelamento")
                        Else
                            .DtSolicitacaoCancelamento = Date.MinValue
                        End If
                        If (Not (rdr("DtTransacaoOriginal") Is System.DBNull.Value)) Then
                            .DtTransacaoOriginal = rdr("DtTransacaoOriginal")
                        Else
                            .DtTransacaoOriginal = Date.MinValue
                        End If
                        ' Null numeric columns map to 0. A row with a null IdAdministradoraCartao
                        ' therefore reads the same as one whose value really is 0.
                        If (Not (rdr("IdAdministradoraCartao") Is System.DBNull.Value)) Then
                            .IdAdministradoraCartao = rdr("IdAdministradoraCartao")
                        Else
                            .IdAdministradoraCartao = 0
                        End If
                        If (Not (rdr("IdAjusteEDI") Is System.DBNull.Value)) Then
                            .IdAjusteEDI = rdr("IdAjusteEDI")
                        Else
                            .IdAjusteEDI = 0
                        End If
                        If (Not (rdr("IdArquivoEDI") Is System.DBNull.Value)) Then
                            .IdArquivoEDI = rdr("IdArquivoEDI")
                        Else
                            .IdArquivoEDI = 0
                        End If
                        If (Not (rdr("IdResumoDeVenda") Is System.DBNull.Value)) Then
                            .IdResumoDeVenda = rdr("IdResumoDeVenda")
                        Else
                            .IdResumoDeVenda = 0
                        End If
                        If (Not (rdr("IdTipoAjusteEDI") Is System.DBNull.Value)) Then
                            .IdTipoAjusteEDI = rdr("IdTipoAjusteEDI")
                        Else
                            .IdTipoAjusteEDI = 0
                        End If
                        If (Not (rdr("NoEstabelecimento") Is System.DBNull.Value)) Then
                            .NoEstabelecimento = rdr("NoEstabelecimento")
                        Else
                            .NoEstabelecimento = 0
                        End If
                        If (Not (rdr("NoResumoDeVendaOriginal") Is System.DBNull.Value)) Then
                            .NoResumoDeVendaOriginal = rdr("NoResumoDeVendaOriginal")
                        Else
                            .NoResumoDeVendaOriginal = 0
                        End If
                        If (Not (rdr("NoTipoAjusteEDI") Is System.DBNull.Value)) Then
                            .NoTipoAjusteEDI = rdr("NoTipoAjusteEDI")
                        Else
                            .NoTipoAjusteEDI = 0
                        End If
                        If (Not (rdr("VlAjusteEDI") Is System.DBNull.Value)) Then
                            .VlAjusteEDI = rdr("VlAjusteEDI")
                        Else
                            .VlAjusteEDI = 0
                        End If
                        ' The source column is No_CheckSum, with an underscore, but the property
                        ' is NoCheckSum. Renaming either side means changing this mapping and the
                        ' three copies of it below.
                        If (Not (rdr("No_CheckSum") Is System.DBNull.Value)) Then
                            .NoCheckSum = rdr("No_CheckSum")
                        Else
                            .NoCheckSum = 0
                        End If
                    End With
                    ' The object is added only after all fifteen columns are mapped. If a column
                    ' is missing or a cast fails, the exception leaves the list unreturned.
                    lista.Add(AjusteEDIBO)
                End While
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed whether or not the query
            ' throws.
            Me.BDados.FecharConexao()
            If Not rdr Is Nothing Then rdr.Close()
        End Try
        Return lista

    End Function

    ''' <summary>
    ''' Returns a single record, or Nothing when the query finds no row. Only the first row is read
    ''' even if the filters match several.
    ''' </summary>
    Public Function Obter(ByRef IdAdministradoraCartao As Integer, ByRef IdAjusteEDI As Integer, ByRef IdArquivoEDI As Integer, ByRef IdResumoDeVenda As Integer, ByRef IdTipoAjusteEDI As Integer, ByRef NoEstabelecimento As Integer) As AjusteEDIBO
        ' All six keys are checked with And, so the call fails only when every key is 0. For
        ' example, Obter(0, 15, 0, 0, 0, 0) passes this check because IdAjusteEDI is 15.
        If IdAdministradoraCartao = 0 And
           IdAjusteEDI = 0 And
           IdArquivoEDI = 0 And
           IdResumoDeVenda = 0 And
           IdTipoAjusteEDI = 0 And
           NoEstabelecimento = 0 Then
            Throw New Exception("Erro na consulta da AjusteEDI, não foi informado o código para pesquisa")
        End If

        Dim AjusteEDIDAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL
        Dim rdr As DbDataReader = Nothing
        Dim AjusteEDIBO As AjusteEDIBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The key arguments are passed ByRef, so any change the data-access method makes to
            ' them reaches the caller's variables.
            rdr = AjusteEDIDAL._obter(Me.BDados, IdAdministradoraCartao, IdAjusteEDI, IdArquivoEDI, IdResumoDeVenda, IdTipoAjusteEDI, NoEstabelecimento)
            ' When the reader returns no row, AjusteEDIBO stays Nothing and that is what the
            ' method returns.
            If rdr.Read Then
                AjusteEDIBO = New AjusteEDIBO(Me.BDados)

                With AjusteEDIBO
                    If (Not (rdr("DsComprovanteVendaOriginal") Is System.DBNull.Value)) Then
                        .DsComprovanteVendaOriginal = rdr("DsComprovanteVendaOriginal")
                    Else
                        .DsComprovanteVendaOriginal = String.Empty
                    End If
                    If (Not (rdr("DsNumeroCartao") Is System.DBNull.Value)) Then
                        .DsNumeroCartao = rdr("DsNumeroCartao")
                    Else
                        .DsNumeroCartao = String.Empty
                    End If
                    If (Not (rdr("DsNumeroDocumento") Is System.DBNull.Value)) Then
                        .DsNumeroDocumento = rdr("DsNumeroDocumento")
                    Else
                        .DsNumeroDocumento = String.Empty
                    End If
                    If (Not (rdr("DsTerminal") Is System.DBNull.Value)) Then
                        .DsTerminal = rdr("DsTerminal")
                    Else
                        .DsTerminal = String.Empty
                    End If
                    If (Not (rdr("DtPagamentoOriginal") Is System.DBNull.Value)) Then
                        .DtPagamentoOriginal = rdr("DtPagamentoOriginal")
                    Else
                        .DtPagamentoOriginal = Date.MinValue
                    End If
                    If (Not (rdr("DtSolicitacaoCancelamento") Is System.DBNull.Value)) Then
                        .DtSolicitacaoCancelamento = rdr("DtSolicitacaoCancelamento")
                    Else
                        .DtSolicitacaoCancelamento = Date.MinValue
                    End If
                    If (Not (rdr("DtTransacaoOriginal") Is System.DBNull.Value)) Then
                        .DtTransacaoOriginal = rdr("DtTransacaoOriginal")
                    Else
                        .DtTransacaoOriginal = Date.MinValue
                    End If
                    If (Not (rdr("IdAdministradoraCartao") Is System.DBNull.Value)) Then
                        .IdAdministradoraCartao = rdr("IdAdministradoraCartao")
                    Else
                        .IdAdministradoraCartao = 0
                    End If
                    If (Not (rdr("IdAjusteEDI") Is System.DBNull.Value)) Then
                        .IdAjusteEDI = rdr("IdAjusteEDI")
                    Else
                        .IdAjusteEDI = 0
                    End If
                    If (Not (rdr("IdArquivoEDI") Is System.DBNull.Value)) Then
                        .IdArquivoEDI = rdr("IdArquivoEDI")
                    Else
                        .IdArquivoEDI = 0
                    End If
                    If (Not (rdr("IdResumoDeVenda") Is System.DBNull.Value)) Then
                        .IdResumoDeVenda = rdr("IdResumoDeVenda")
                    Else
                        .IdResumoDeVenda = 0
                    End If
                    If (Not (rdr("IdTipoAjusteEDI") Is System.DBNull.Value)) Then
                        .IdTipoAjusteEDI = rdr("IdTipoAjusteEDI")
                    Else
                        .IdTipoAjusteEDI = 0
                    End If
                    If (Not (rdr("NoEstabelecimento") Is System.DBNull.Value)) Then
                        .NoEstabelecimento = rdr("NoEstabelecimento")
                    Else
                        .NoEstabelecimento = 0
                    End If
                    If (Not (rdr("NoResumoDeVendaOriginal") Is System.DBNull.Value)) Then
                        .NoResumoDeVendaOriginal = rdr("NoResumoDeVendaOriginal")
                    Else
                        .NoResumoDeVendaOriginal = 0
                    End If
                    If (Not (rdr("NoTipoAjusteEDI") Is System.DBNull.Value)) Then
                        .NoTipoAjusteEDI = rdr("NoTipoAjusteEDI")
                    Else
                        .NoTipoAjusteEDI = 0
                    End If
                    If (Not (rdr("VlAjusteEDI") Is System.DBNull.Value)) Then
                        .VlAjusteEDI = rdr("VlAjusteEDI")
                    Else
                        .VlAjusteEDI = 0
                    End If
                    If (Not (rdr("No_CheckSum") Is System.DBNull.Value)) Then
                        .NoCheckSum = rdr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not rdr Is Nothing Then rdr.Close()
        End Try
        ' Callers must check for Nothing before using the result.
        Return AjusteEDIBO

    End Function

#End Region

#Region " ConsultarTX "

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. It is meant for
    ''' callers that already hold BDados open, for example inside their own transaction, so opening
    ''' or closing would break their connection state.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdAdministradoraCartao As Integer = 0, Optional ByVal IdAjusteEDI As Integer = 0, Optional ByVal IdArquivoEDI As Integer = 0, Optional ByVal IdResumoDeVenda As Integer = 0, Optional ByVal IdTipoAjusteEDI As Integer = 0, Optional ByVal NoEstabelecimento As Integer = 0) As List(Of AjusteEDIBO)
        Dim AjusteEDIDAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL
        Dim rdr As DbDataReader = Nothing
        Dim lista As New List(Of AjusteEDIBO)
        Dim AjusteEDIBO As AjusteEDIBO

        Try
            ' The permission lookup still runs, and it uses whatever connection state the caller
            ' left in BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' If BDados is not open here, whatever happens depends on the data-access layer; this
            ' method does not check the connection state.
            rdr = AjusteEDIDAL._consultar(Me.BDados, IdAdministradoraCartao, IdAjusteEDI, IdArquivoEDI, IdResumoDeVenda, IdTipoAjusteEDI, NoEstabelecimento)
            With rdr
                While .Read()
                    AjusteEDIBO = New AjusteEDIBO(Me.BDados)
                    With AjusteEDIBO
                        If (Not (rdr("DsComprovanteVendaOriginal") Is System.DBNull.Value)) Then
                            .DsComprovanteVendaOriginal = rdr("DsComprovanteVendaOriginal")
                        Else
                            .DsComprovanteVendaOriginal = String.Empty
                        End If
                        If (Not (rdr("DsNumeroCartao") Is System.DBNull.Value)) Then
                            .DsNumeroCartao = rdr("DsNumeroCartao")
                        Else
                            .DsNumeroCartao = String.Empty
                        End If
                        If (Not (rdr("DsNumeroDocumento") Is System.DBNull.Value)) Then
                            .DsNumeroDocumento = rdr("DsNumeroDocumento")
                        Else
                            .DsNumeroDocumento = String.Empty
                        End If
                        If (Not (rdr("DsTerminal") Is System.DBNull.Value)) Then
                            .DsTerminal = rdr("DsTerminal")
                        Else
                            .DsTerminal = String.Empty
                        End If
                        If (Not (rdr("DtPagamentoOriginal") Is System.DBNull.Value)) Then
                            .DtPagamentoOriginal = rdr("DtPagamentoOriginal")
                        Else
                            .DtPagamentoOriginal = Date.MinValue
                        End If
                        If (Not (rdr("DtSolicitacaoCancelamento") Is System.DBNull.Value)) Then
                            .DtSolicitacaoCancelamento = rdr("DtSolicitacaoCancelamento")
                        Else
                            .DtSolicitacaoCancelamento = Date.MinValue
                        End If
                        If (Not (rdr("DtTransacaoOriginal") Is System.DBNull.Value)) Then
                            .DtTransacaoOriginal = rdr("DtTransacaoOriginal")
                        Else
                            .DtTransacaoOriginal = Date.MinValue
                        End If
                        If (Not (rdr("IdAdministradoraCartao") Is System.DBNull.Value)) Then
                            .IdAdministradoraCartao = rdr("IdAdministradoraCartao")
                        Else
                            .IdAdministradoraCartao = 0
                        End If
                        If (Not (rdr("IdAjusteEDI") Is System.DBNull.Value)) Then
                            .IdAjusteEDI = rdr("IdAjusteEDI")
                        Else
                            .IdAjusteEDI = 0
                        End If
                        If (Not (rdr("IdArquivoEDI") Is System.DBNull.Value)) Then
                            .IdArquivoEDI = rdr("IdArquivoEDI")
                        Else
                            .IdArquivoEDI = 0
                        End If
                        If (Not (rdr("IdResumoDeVenda") Is System.DBNull.Value)) Then
                            .IdResumoDeVenda = rdr("IdResumoDeVenda")
                        Else
                            .IdResumoDeVenda = 0
                        End If
                        If (Not (rdr("IdTipoAjusteEDI") Is System.DBNull.Value)) Then
                            .IdTipoAjusteEDI = rdr("IdTipoAjusteEDI")
                        Else
                            .IdTipoAjusteEDI = 0
                        End If
                        If (Not (rdr("NoEstabelecimento") Is System.DBNull.Value)) Then
                            .NoEstabelecimento = rdr("NoEstabelecimento")
                        Else
                            .NoEstabelecimento = 0
                        End If
                        If (Not (rdr("NoResumoDeVendaOriginal") Is System.DBNull.Value)) Then
                            .NoResumoDeVendaOriginal = rdr("NoResumoDeVendaOriginal")
                        Else
                            .NoResumoDeVendaOriginal = 0
                        End If
                        If (Not (rdr("NoTipoAjusteEDI") Is System.DBNull.Value)) Then
                            .NoTipoAjusteEDI = rdr("NoTipoAjusteEDI")
                        Else
                            .NoTipoAjusteEDI = 0
                        End If
                        If (Not (rdr("VlAjusteEDI") Is System.DBNull.Value)) Then
                            .VlAjusteEDI = rdr("VlAjusteEDI")
                        Else
                            .VlAjusteEDI = 0
                        End If
                        If (Not (rdr("No_CheckSum") Is System.DBNull.Value)) Then
                            .NoCheckSum = rdr("No_CheckSum")
                        Else
                            .NoCheckSum = 0
                        End If
                    End With
                    lista.Add(AjusteEDIBO)
                End While
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here, and the connection is left to the caller.
            If Not rdr Is Nothing Then rdr.Close()
        End Try
        Return lista

    End Function

    ''' <summary>
    ''' Friend version of Obter that applies the same all-zero key check but leaves connection
    ''' handling to the caller.
    ''' </summary>
    Friend Function _obter(ByRef IdAdministradoraCartao As Integer, ByRef IdAjusteEDI As Integer, ByRef IdArquivoEDI As Integer, ByRef IdResumoDeVenda As Integer, ByRef IdTipoAjusteEDI As Integer, ByRef NoEstabelecimento As Integer) As AjusteEDIBO
        If IdAdministradoraCartao = 0 And
           IdAjusteEDI = 0 And
           IdArquivoEDI = 0 And
           IdResumoDeVenda = 0 And
           IdTipoAjusteEDI = 0 And
           NoEstabelecimento = 0 Then
            Throw New Exception("Erro na consulta da AjusteEDI, não foi informado o código para pesquisa")
        End If

        Dim AjusteEDIDAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL
        Dim rdr As DbDataReader = Nothing
        Dim AjusteEDIBO As AjusteEDIBO = Nothing

        Try
            ' Checks the same "Consultar" permission as the public Obter.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rdr = AjusteEDIDAL._obter(Me.BDados, IdAdministradoraCartao, IdAjusteEDI, IdArquivoEDI, IdResumoDeVenda, IdTipoAjusteEDI, NoEstabelecimento)
            ' Only the first matching row is mapped. With no row, the method returns Nothing.
            If rdr.Read Then
                AjusteEDIBO = New AjusteEDIBO(Me.BDados)

                With AjusteEDIBO
                    If (Not (rdr("DsComprovanteVendaOriginal") Is System.DBNull.Value)) Then
                        .DsComprovanteVendaOriginal = rdr("DsComprovanteVendaOriginal")
                    Else
                        .DsComprovanteVendaOriginal = String.Empty
                    End If
                    If (Not (rdr("DsNumeroCartao") Is System.DBNull.Value)) Then
                        .DsNumeroCartao = rdr("DsNumeroCartao")
                    Else
                        .DsNumeroCartao = String.Empty
                    End If
                    If (Not (rdr("DsNumeroDocumento") Is System.DBNull.Value)) Then
                        .DsNumeroDocumento = rdr("DsNumeroDocumento")
                    Else
                        .DsNumeroDocumento = String.Empty
                    End If
                    If (Not (rdr("DsTerminal") Is System.DBNull.Value)) Then
                        .DsTerminal = rdr("DsTerminal")
                    Else
                        .DsTerminal = String.Empty
                    End If
                    If (Not (rdr("DtPagamentoOriginal") Is System.DBNull.Value)) Then
                        .DtPagamentoOriginal = rdr("DtPagamentoOriginal")
                    Else
                        .DtPagamentoOriginal = Date.MinValue
                    End If
                    If (Not (rdr("DtSolicitacaoCancelamento") Is System.DBNull.Value)) Then
                        .DtSolicitacaoCancelamento = rdr("DtSolicitacaoCancelamento")
                    Else
                        .DtSolicitacaoCancelamento = Date.MinValue
                    End If
                    If (Not (rdr("DtTransacaoOriginal") Is System.DBNull.Value)) Then
                        .DtTransacaoOriginal = rdr("DtTransacaoOriginal")
                    Else
                        .DtTransacaoOriginal = Date.MinValue
                    End If
                    If (Not (rdr("IdAdministradoraCartao") Is System.DBNull.Value)) Then
                        .IdAdministradoraCartao = rdr("IdAdministradoraCartao")
                    Else
                        .IdAdministradoraCartao = 0
                    End If
                    If (Not (rdr("IdAjusteEDI") Is System.DBNull.Value)) Then
                        .IdAjusteEDI = rdr("IdAjusteEDI")
                    Else
                        .IdAjusteEDI = 0
                    End If
                    If (Not (rdr("IdArquivoEDI") Is System.DBNull.Value)) Then
                        .IdArquivoEDI = rdr("IdArquivoEDI")
                    Else
                        .IdArquivoEDI = 0
                    End If
                    If (Not (rdr("IdResumoDeVenda") Is System.DBNull.Value)) Then
                        .IdResumoDeVenda = rdr("IdResumoDeVenda")
                    Else
                        .IdResumoDeVenda = 0
                    End If
                    If (Not (rdr("IdTipoAjusteEDI") Is System.DBNull.Value)) Then
                        .IdTipoAjusteEDI = rdr("IdTipoAjusteEDI")
                    Else
                        .IdTipoAjusteEDI = 0
                    End If
                    If (Not (rdr("NoEstabelecimento") Is System.DBNull.Value)) Then
                        .NoEstabelecimento = rdr("NoEstabelecimento")
                    Else
                        .NoEstabelecimento = 0
                    End If
                    If (Not (rdr("NoResumoDeVendaOriginal") Is System.DBNull.Value)) Then
                        .NoResumoDeVendaOriginal = rdr("NoResumoDeVendaOriginal")
                    Else
                        .NoResumoDeVendaOriginal = 0
                    End If
                    If (Not (rdr("NoTipoAjusteEDI") Is System.DBNull.Value)) Then
                        .NoTipoAjusteEDI = rdr("NoTipoAjusteEDI")
                    Else
                        .NoTipoAjusteEDI = 0
                    End If
                    If (Not (rdr("VlAjusteEDI") Is System.DBNull.Value)) Then
                        .VlAjusteEDI = rdr("VlAjusteEDI")
                    Else
                        .VlAjusteEDI = 0
                    End If
                    If (Not (rdr("No_CheckSum") Is System.DBNull.Value)) Then
                        .NoCheckSum = rdr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not rdr Is Nothing Then rdr.Close()
        End Try
        ' Nothing means no row matched the given keys.
        Return AjusteEDIBO

    End Function

#End Region

#Region " Salvar "

    ''' <summary>
    ''' Saves every changed object in the list in one new transaction, so either all of the saves
    ''' commit or none of them do.
    ''' </summary>
    Public Sub Salvar(ByRef AjusteEDIBO As List(Of AjusteEDIBO))
        Try
            Me.BDados.AbrirConexao()
            ' Saving checks the "Alterar" permission; there is no separate "Salvar" case in
            ' _acessoPermitido.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed before the scope starts so that it is reopened while the
            ' new ambient transaction is current.
            Me.BDados.FecharConexao()
            ' RequiresNew starts its own transaction even when the caller already has one, so this
            ' commit or rollback does not depend on the caller's transaction.
            Using txScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Opened inside the scope, so the saves below run while this transaction is
                ' current.
                Me.BDados.AbrirConexao()
                For Each objAjusteEDIBO As AjusteEDIBO In AjusteEDIBO
                    ' Unchanged objects are skipped. In a list of three where only one reports
                    ' FoiAtualizado as True, _salvar runs once.
                    If objAjusteEDIBO.FoiAtualizado() Then
                        objAjusteEDIBO.DefinirBDados(Me.BDados)
                        objAjusteEDIBO._salvar()
                    End If
                Next

                ' Runs only after every save succeeds. If any _salvar throws, Complete is skipped
                ' and disposing the scope rolls back the earlier saves.
                txScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Saves one object in its own new transaction. Unlike the list overload, it does not check
    ''' FoiAtualizado, so _salvar always runs.
    ''' </summary>
    Public Sub Salvar(ByRef AjusteEDIBO As AjusteEDIBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()
            ' The same close-then-reopen-inside-scope order as the list overload, so the save runs
            ' under the new transaction.
            Using txScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                AjusteEDIBO.DefinirBDados(Me.BDados)
                AjusteEDIBO._salvar()
                txScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region " Novo "

    ''' <summary>
    ''' Builds an empty business object tied to this controller's BDados after checking the
    ''' "Alterar" permission.
    ''' </summary>
    Public Function Novo() As AjusteEDIBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The Finally block still runs after this Return, so the connection is already closed
            ' when the caller gets the object.
            Return New AjusteEDIBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            ' The object keeps its BDados reference, so later operations on it must open the
            ' connection again, as Salvar and Incluir do.
            Me.BDados.FecharConexao()
        End Try

    End Function

#End Region

#Region " Incluir "

    ''' <summary>
    ''' Inserts one record without a TransactionScope and returns whatever integer _incluir
    ''' produces.
    ''' </summary>
    Public Function Incluir(ByRef AjusteEDI As AjusteEDIBO) As Integer
        ' Sets a default return value; any exception below is rethrown, so callers get either
        ' _incluir's result or an exception.
        Incluir = 0
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            AjusteEDI.DefinirBDados(Me.BDados)
            ' DefinirBDados first ties the object to this controller's open database, because the
            ' object may have been created by another controller or instance.
            Return AjusteEDI._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

#End Region

#Region " Alterar "

    ''' <summary>
    ''' Updates one record on a plain open connection, with no TransactionScope, after checking the
    ''' "Alterar" permission.
    ''' </summary>
    Public Sub Alterar(ByRef AjusteEDI As AjusteEDIBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The object is tied to this controller's open BDados before _alterar, so the update
            ' uses the connection opened just above.
            AjusteEDI.DefinirBDados(Me.BDados)
            AjusteEDI._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try


    End Sub

#End Region

#Region " Excluir "

    ''' <summary>
    ''' Deletes every object in the list in one new transaction. No per-item check is made, so each
    ''' one reaches _excluir.
    ''' </summary>
    Public Sub Excluir(ByRef AjusteEDIBO As List(Of AjusteEDIBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()
            Using txScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' If any _excluir throws, the loop stops and the scope is disposed without
                ' Complete, so the deletes already made roll back.
                For Each objAjusteEDIBO As AjusteEDIBO In AjusteEDIBO
                    objAjusteEDIBO.DefinirBDados(Me.BDados)
                    objAjusteEDIBO._excluir()
                Next
                ' Commits only after every item in the list has been deleted.
                txScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Deletes one object in its own new transaction, using the same close-then-reopen order as the
    ''' list overload.
    ''' </summary>
    Public Sub Excluir(ByRef AjusteEDIBO As AjusteEDIBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()
            Using txScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                AjusteEDIBO.DefinirBDados(Me.BDados)
                AjusteEDIBO._excluir()
                txScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try


    End Sub

#End Region

#Region " Outros   "

    ''' <summary>
    ''' Loads the user and the user's group first, then decides by method name alone. The five names
    ''' "Consultar", "Incluir", "Alterar", "Excluir" and "Imprimir" return True, and any other name
    ''' throws.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False

        ' Needs an open BDados. The public callers open it first, while the Friend methods rely on
        ' their caller having done so.
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.BDados, _usuarioVO)
        Dim oGrupoUsuario As GrupoUsuarioBO = Contexto._obterGrupoUsuario(Me.BDados, oUsuarioBO.IdGrupoUsuario)

        ' The match is an exact, case-sensitive string comparison, so a name such as "consultar"
        ' falls through to Case Else.
        Select Case dsMetodo

            Case "Consultar" ' Faça Todos acessarem este método
                Return True

            Case "Incluir"
                Return True

            Case "Alterar" ' Faça Todos acessarem este método
                Return True

            Case "Excluir" ' Faça Todos acessarem este método
                Return True

            Case "Imprimir" ' Faça Todos acessarem este método
                Return True
            ' An unknown method name ends in an exception rather than False, so the False result
            ' set at the top is never returned.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

    End Function

#End Region

    ''' <summary>
    ''' Handlers receive a single progress text as DsAndamento.
    ''' </summary>
    Public Event AndamentoAjusteEDI(ByVal DsAndamento As String)
End Class
