' Loads and stores the installment rows of EDI sale receipts for one user. Each data-reader row
' from the IParcelaComprovanteDeVendaEDIDAL object becomes a ParcelaComprovanteDeVendaEDIBO, and
' writes go back through that object's own _salvar, _incluir, _alterar and _excluir. Every public
' method opens the shared BDados connection, runs _acessoPermitido before any data work and closes
' the connection in its Finally block. The Friend _consultar and _obter repeat the read mapping
' but never open or close the connection, so their caller must already hold it open. Salvar and
' Excluir run their writes inside a new TransactionScope, while Incluir and Alterar do not.
Imports System
Imports System.Collections.Generic
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Public Class ParcelaComprovanteDeVendaEDIBP
    ''' <summary>
    ''' One BancoDeDados per instance, created with the object and reused by every method. Each
    ''' public method opens and closes it around its own work, and every business object built here
    ''' keeps a reference to it.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio("")
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' The identity given to the constructor, which _acessoPermitido passes to
    ''' Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    ''' <summary>
    ''' Only stores the user; no connection is opened until a method runs.
    ''' </summary>
    Public Sub New(UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _usuarioVO = UsuarioVO
    End Sub
    '''<Sumary> 
    ''' Evento que informa o andamento do processamento da consulta
    ''' </Sumary>  
    Public Event AndamentoParcelaComprovanteDeVendaEDI(ByVal DsAndamento As String)
    ''' <summary>
    ''' Returns every row the DAL's _consultar yields for these filters, as a list that is empty
    ''' rather than Nothing when nothing matches. The filter values are passed to the DAL unchanged,
    ''' and this method adds no filtering of its own. That includes the date default, which is the
    ''' VB literal for midnight of 1 January of year 1 (DateTime.MinValue).
    ''' </summary>
    Public Function Consultar(Optional ByVal DtCreditoParcela As DateTime = #12:00:00 AM#,Optional     ByVal IdAdministradoraCartao As Integer = 0,Optional     ByVal IdArquivoEDI As Integer = 0,Optional     ByVal IdComprovanteVenda As Integer = 0,Optional     ByVal IdResumoDeVenda As Integer = 0,Optional     ByVal NoEstabelecimento As Integer = 0) As List(Of ParcelaComprovanteDeVendaEDIBO) 
        Dim ParcelaComprovanteDeVendaEDIDAL As IParcelaComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarParcelaComprovanteDeVendaEDIDAL()
        Dim dataReader As DbDataReader = Nothing
        Dim ParcelaComprovanteDeVendaEDIBOLista As New List(Of ParcelaComprovanteDeVendaEDIBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user and group through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dataReader = ParcelaComprovanteDeVendaEDIDAL._consultar(BDados, DtCreditoParcela,IdAdministradoraCartao,IdArquivoEDI,IdComprovanteVenda,IdResumoDeVenda,NoEstabelecimento)
            ' Each row becomes a new business object bound to the same BDados, so later writes
            ' through it use this connection object.
            While dataReader.Read()
                Dim ParcelaComprovanteDeVendaEDIBO As New ParcelaComprovanteDeVendaEDIBO(BDados)
                With ParcelaComprovanteDeVendaEDIBO
                    ' A DBNull column gets a default instead of being assigned, because converting
                    ' DBNull to a number or date would throw. Dates become Nothing, ids and
                    ' counters 0, and amounts 0.0. For example, a row with VlDesconto NULL and
                    ' VlParcela 150.00 yields VlDesconto 0.0 and VlParcela 150.00, so after
                    ' loading a stored zero looks the same as a missing value.
                    If dataReader("DtCreditoParcela") IsNot DBNull.Value Then
                        .DtCreditoParcela = dataReader("DtCreditoParcela")
                    Else
                        .DtCreditoParcela = Nothing
                    End If

                    If dataReader("IdAdministradoraCartao") IsNot DBNull.Value Then
                        .IdAdministradoraCartao = dataReader("IdAdministradoraCartao")
                    Else
                        .IdAdministradoraCartao = 0
                    End If

                    If dataReader("IdArquivoEDI") IsNot DBNull.Value Then
                        .IdArquivoEDI = dataReader("IdArquivoEDI")
                    Else
                        .IdArquivoEDI = 0
                    End If

                    If dataReader("IdComprovanteVenda") IsNot DBNull.Value Then
                        .IdComprovanteVenda = dataReader("IdComprovanteVenda")
                    Else
                        .IdComprovanteVenda = 0
                    End If

                    If dataReader("IdResumoDeVenda") IsNot DBNull.Value Then
                        .IdResumoDeVenda = dataReader("IdResumoDeVenda")
                    Else
                        .IdResumoDeVenda = 0
                    End If

                    If dataReader("NoEstabelecimento") IsNot DBNull.Value Then
                        .NoEstabelecimento = dataReader("NoEstabelecimento")
                    Else
                        .NoEstabelecimento = 0
                    End If

                    If dataReader("NoParcela") IsNot DBNull.Value Then
                        .NoParcela = dataReader("NoParcela")
                    Else
                        .NoParcela = 0
                    End If

                    If dataReader("VlDesconto") IsNot DBNull.Value Then
                        .VlDesconto = dataReader("VlDesconto")
                    Else
                        .VlDesconto = 0.0
                    End If

                    If dataReader("VlLiquido") IsNot DBNull.Value Then
                        .VlLiquido = dataReader("VlLiquido")
                    Else
                        .VlLiquido = 0.0
                    End If

                    If dataReader("VlParcela") IsNot DBNull.Value Then
                        .VlParcela = dataReader("VlParcela")
                    Else
                        .VlParcela = 0.0
                    End If

                    ' The column is read as No_CheckSum, with an underscore, while the property is
                    ' NoCheckSum; a rename on either side must keep this pairing.
                    If dataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ParcelaComprovanteDeVendaEDIBOLista.Add(ParcelaComprovanteDeVendaEDIBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is also released when the
            ' permission check or the DAL throws.
            BDados.FecharConexao()
            If Not (dataReader Is Nothing) Then
                dataReader.Close()
            End If

        End Try
        Return ParcelaComprovanteDeVendaEDIBOLista
    End Function
    ''' <summary>
    ''' Takes no filter and maps only the first row the DAL's _obter returns; later rows are
    ''' ignored. It returns Nothing when there is no row, so callers must test the result before
    ''' use.
    ''' </summary>
    Public Function Obter() As ParcelaComprovanteDeVendaEDIBO
        Dim ParcelaComprovanteDeVendaEDIDAL As IParcelaComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarParcelaComprovanteDeVendaEDIDAL()
        Dim dataReader As DbDataReader = Nothing
        Dim ParcelaComprovanteDeVendaEDIBO As ParcelaComprovanteDeVendaEDIBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' _obter receives only BDados, so which row comes first is decided by the DAL.
            dataReader = ParcelaComprovanteDeVendaEDIDAL._obter(BDados)
            If dataReader.Read() Then
                ParcelaComprovanteDeVendaEDIBO = New ParcelaComprovanteDeVendaEDIBO(BDados)
                With ParcelaComprovanteDeVendaEDIBO
                    If dataReader("DtCreditoParcela") IsNot DBNull.Value Then
                        .DtCreditoParcela = dataReader("DtCreditoParcela")
                    Else
                        .DtCreditoParcela = Nothing
                    End If

                    If dataReader("IdAdministradoraCartao") IsNot DBNull.Value Then
                        .IdAdministradoraCartao = dataReader("IdAdministradoraCartao")
                    Else
                        .IdAdministradoraCartao = 0
                    End If

                    If dataReader("IdArquivoEDI") IsNot DBNull.Value Then
                        .IdArquivoEDI = dataReader("IdArquivoEDI")
                    Else
                        .IdArquivoEDI = 0
                    End If

                    If dataReader("IdComprovanteVenda") IsNot DBNull.Value Then
                        .IdComprovanteVenda = dataReader("IdComprovanteVenda")
                    Else
                        .IdComprovanteVenda = 0
                    End If

                    If dataReader("IdResumoDeVenda") IsNot DBNull.Value Then
                        .IdResumoDeVenda = dataReader("IdResumoDeVenda")
                    Else
                        .IdResumoDeVenda = 0
                    End If

                    If dataReader("NoEstabelecimento") IsNot DBNull.Value Then
                        .NoEstabelecimento = dataReader("NoEstabelecimento")
                    Else
                        .NoEstabelecimento = 0
                    End If

                    If dataReader("NoParcela") IsNot DBNull.Value Then
                        .NoParcela = dataReader("NoParcela")
                    Else
                        .NoParcela = 0
                    End If

                    If dataReader("VlDesconto") IsNot DBNull.Value Then
                        .VlDesconto = dataReader("VlDesconto")
                    Else
                        .VlDesconto = 0.0
                    End If

                    If dataReader("VlLiquido") IsNot DBNull.Value Then
                        .VlLiquido = dataReader("VlLiquido")
                    Else
                        .VlLiquido = 0.0
                    End If

                    If dataReader("VlParcela") IsNot DBNull.Value Then
                        .VlParcela = dataReader("VlParcela")
                    Else
                        .VlParcela = 0.0
                    End If

                    If dataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not (dataReader Is Nothing) Then
                dataReader.Close()
            End If
        End Try
        Return ParcelaComprovanteDeVendaEDIBO
    End Function
    ''' <summary>
    ''' Same mapping as Consultar, for callers in the same assembly that have already opened BDados.
    ''' It neither opens nor closes the connection and only closes its own reader.
    ''' </summary>
    Friend Function _consultar(Optional ByVal DtCreditoParcela As DateTime = #12:00:00 AM#,Optional     ByVal IdAdministradoraCartao As Integer = 0,Optional     ByVal IdArquivoEDI As Integer = 0,Optional     ByVal IdComprovanteVenda As Integer = 0,Optional     ByVal IdResumoDeVenda As Integer = 0,Optional     ByVal NoEstabelecimento As Integer = 0) As List(Of ParcelaComprovanteDeVendaEDIBO) 
        Dim ParcelaComprovanteDeVendaEDIDAL As IParcelaComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarParcelaComprovanteDeVendaEDIDAL()
        Dim dataReader As DbDataReader = Nothing
        Dim ParcelaComprovanteDeVendaEDIBOLista As New List(Of ParcelaComprovanteDeVendaEDIBO)
        Try
            ' The permission check still runs here, so it too relies on the connection the caller
            ' opened.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dataReader = ParcelaComprovanteDeVendaEDIDAL._consultar(BDados, DtCreditoParcela,IdAdministradoraCartao,IdArquivoEDI,IdComprovanteVenda,IdResumoDeVenda,NoEstabelecimento)
            Dim ParcelaComprovanteDeVendaEDIBO As ParcelaComprovanteDeVendaEDIBO
            While dataReader.Read()
                ParcelaComprovanteDeVendaEDIBO = New ParcelaComprovanteDeVendaEDIBO(BDados)
                With ParcelaComprovanteDeVendaEDIBO

                    If dataReader("DtCreditoParcela") IsNot DBNull.Value Then
                        .DtCreditoParcela = dataReader("DtCreditoParcela")
                    Else
                        .DtCreditoParcela = Nothing
                    End If

                    If dataReader("IdAdministradoraCartao") IsNot DBNull.Value Then
                        .IdAdministradoraCartao = dataReader("IdAdministradoraCartao")
                    Else
                        .IdAdministradoraCartao = 0
                    End If

                    If dataReader("IdArquivoEDI") IsNot DBNull.Value Then
                        .IdArquivoEDI = dataReader("IdArquivoEDI")
                    Else
                        .IdArquivoEDI = 0
                    End If

                    If dataReader("IdComprovanteVenda") IsNot DBNull.Value Then
                        .IdComprovanteVenda = dataReader("IdComprovanteVenda")
                    Else
                        .IdComprovanteVenda = 0
                    End If

                    If dataReader("IdResumoDeVenda") IsNot DBNull.Value Then
                        .IdResumoDeVenda = dataReader("IdResumoDeVenda")
                    Else
                        .IdResumoDeVenda = 0
                    End If

                    If dataReader("NoEstabelecimento") IsNot DBNull.Value Then
                        .NoEstabelecimento = dataReader("NoEstabelecimento")
                    Else
                        .NoEstabelecimento = 0
                    End If

                    If dataReader("NoParcela") IsNot DBNull.Value Then
                        .NoParcela = dataReader("NoParcela")
                    Else
                        .NoParcela = 0
                    End If

                    If dataReader("VlDesconto") IsNot DBNull.Value Then
                        .VlDesconto = dataReader("VlDesconto")
                    Else
                        .VlDesconto = 0.0
                    End If

                    If dataReader("VlLiquido") IsNot DBNull.Value Then
                        .VlLiquido = dataReader("VlLiquido")
                    Else
                        .VlLiquido = 0.0
                    End If

                    If dataReader("VlParcela") IsNot DBNull.Value Then
                        .VlParcela = dataReader("VlParcela")
                    Else
                        .VlParcela = 0.0
                    End If

                    If dataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ParcelaComprovanteDeVendaEDIBOLista.Add(ParcelaComprovanteDeVendaEDIBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for the caller that owns it.
            If Not (dataReader Is Nothing) Then
                dataReader.Close()
            End If 
        End Try
        Return ParcelaComprovanteDeVendaEDIBOLista
    End Function
    ''' <summary>
    ''' Friend counterpart of Obter: it returns the first row or Nothing, and the caller opens and
    ''' closes the connection.
    ''' </summary>
    Friend Function _obter() As ParcelaComprovanteDeVendaEDIBO
        Dim ParcelaComprovanteDeVendaEDIDAL As IParcelaComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarParcelaComprovanteDeVendaEDIDAL()
        Dim dataReader As DbDataReader = Nothing
        Dim ParcelaComprovanteDeVendaEDIBO As ParcelaComprovanteDeVendaEDIBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dataReader = ParcelaComprovanteDeVendaEDIDAL._obter(BDados)
            If dataReader.Read() Then
                ParcelaComprovanteDeVendaEDIBO = New ParcelaComprovanteDeVendaEDIBO(BDados)
                With ParcelaComprovanteDeVendaEDIBO
                    If dataReader("DtCreditoParcela") IsNot DBNull.Value Then
                        .DtCreditoParcela = dataReader("DtCreditoParcela")
                    Else
                        .DtCreditoParcela = Nothing
                    End If

                    If dataReader("IdAdministradoraCartao") IsNot DBNull.Value Then
                        .IdAdministradoraCartao = dataReader("IdAdministradoraCartao")
                    Else
                        .IdAdministradoraCartao = 0
                    End If

                    If dataReader("IdArquivoEDI") IsNot DBNull.Value Then
                        .IdArquivoEDI = dataReader("IdArquivoEDI")
                    Else
                        .IdArquivoEDI = 0
                    End If

                    If dataReader("IdComprovanteVenda") IsNot DBNull.Value Then
                        .IdComprovanteVenda = dataReader("IdComprovanteVenda")
                    Else
                        .IdComprovanteVenda = 0
                    End If

                    If dataReader("IdResumoDeVenda") IsNot DBNull.Value Then
                        .IdResumoDeVenda = dataReader("IdResumoDeVenda")
                    Else
                        .IdResumoDeVenda = 0
                    End If

                    If dataReader("NoEstabelecimento") IsNot DBNull.Value Then
                        .NoEstabelecimento = dataReader("NoEstabelecimento")
                    Else
                        .NoEstabelecimento = 0
                    End If

                    If dataReader("NoParcela") IsNot DBNull.Value Then
                        .NoParcela = dataReader("NoParcela")
                    Else
                        .NoParcela = 0
                    End If

                    If dataReader("VlDesconto") IsNot DBNull.Value Then
                        .VlDesconto = dataReader("VlDesconto")
                    Else
                        .VlDesconto = 0.0
                    End If

                    If dataReader("VlLiquido") IsNot DBNull.Value Then
                        .VlLiquido = dataReader("VlLiquido")
                    Else
                        .VlLiquido = 0.0
                    End If

                    If dataReader("VlParcela") IsNot DBNull.Value Then
                        .VlParcela = dataReader("VlParcela")
                    Else
                        .VlParcela = 0.0
                    End If
                    If dataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not (dataReader Is Nothing) Then
                dataReader.Close()
            End If 
        End Try
        Return ParcelaComprovanteDeVendaEDIBO
    End Function
    ''' <summary>
    ''' Saves only the items whose FoiAtualizado flag is set, all within one transaction, and skips
    ''' the rest. If any _salvar throws, Complete is never reached and disposing the scope aborts
    ''' the transaction instead of committing it. An empty list, or one with no changed item,
    ''' completes a scope that did no work.
    ''' </summary>
    Public Sub Salvar(ByRef ParcelaComprovanteDeVendaEDIBO As List(Of ParcelaComprovanteDeVendaEDIBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed before the scope is created
            ' and opened again inside it. The writes then run while the new transaction is the
            ' ambient one, not on a connection opened before it existed.
            BDados.FecharConexao()
            ' RequiresNew starts its own transaction even when the caller is already inside one,
            ' so this save commits or aborts independently of any outer scope.
            Using transacao As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ParcelaComprovanteDeVendaEDIBOItem As ParcelaComprovanteDeVendaEDIBO In ParcelaComprovanteDeVendaEDIBO
                    If ParcelaComprovanteDeVendaEDIBOItem.FoiAtualizado Then
                        ' Rebinding each item to this BDados makes _salvar use the connection
                        ' opened inside the scope, whichever connection object the item was built
                        ' with.
                        ParcelaComprovanteDeVendaEDIBOItem.DefinirBDados(BDados)
                        ParcelaComprovanteDeVendaEDIBOItem._salvar()
                    End If
                Next
                ' Complete is called only after the whole loop, which marks the transaction to
                ' commit when the Using block disposes the scope.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed, and also on the path where
            ' the permission check threw.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item save: unlike the list overload it does not look at FoiAtualizado, so the object
    ''' reaches _salvar whether or not it changed.
    ''' </summary>
    Public Sub Salvar(ByRef ParcelaComprovanteDeVendaEDIBO As ParcelaComprovanteDeVendaEDIBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using transacao As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                    ParcelaComprovanteDeVendaEDIBO.DefinirBDados(BDados)
                    ParcelaComprovanteDeVendaEDIBO._salvar()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Checks the Alterar permission, not Incluir, and returns a new business object bound to
    ''' BDados. The Finally runs after the return value is built, so the object comes back with its
    ''' connection closed. Incluir and Salvar reopen the connection and rebind the object before
    ''' writing.
    ''' </summary>
    Public Function Novo() As ParcelaComprovanteDeVendaEDIBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ParcelaComprovanteDeVendaEDIBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts through the object's own _incluir and returns its Integer result unchanged. No
    ''' TransactionScope is created, so the insert runs on the plain connection opened here.
    ''' </summary>
    Public Function Incluir(ByRef ParcelaComprovanteDeVendaEDI As ParcelaComprovanteDeVendaEDIBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ParcelaComprovanteDeVendaEDI.DefinirBDados(BDados)
            Return ParcelaComprovanteDeVendaEDI._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates through _alterar after the Alterar check, with no transaction scope, on the
    ''' connection opened here and closed in the Finally.
    ''' </summary>
    Public Sub Alterar(ByRef ParcelaComprovanteDeVendaEDI As ParcelaComprovanteDeVendaEDIBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ParcelaComprovanteDeVendaEDI.DefinirBDados(BDados)
            ParcelaComprovanteDeVendaEDI._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no change-flag filter, inside one RequiresNew
    ''' transaction. A failure on any item leaves Complete uncalled, so the whole transaction
    ''' aborts. An empty list creates and completes a scope with no work.
    ''' </summary>
    Public Sub Excluir(ByRef ParcelaComprovanteDeVendaEDIBO As List(Of ParcelaComprovanteDeVendaEDIBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using transacao As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ParcelaComprovanteDeVendaEDIBOItem As ParcelaComprovanteDeVendaEDIBO In ParcelaComprovanteDeVendaEDIBO
                    ParcelaComprovanteDeVendaEDIBOItem.DefinirBDados(BDados)
                    ParcelaComprovanteDeVendaEDIBOItem._excluir()
                Next
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete that follows the same order as the list overload: check, close, create
    ''' scope, reopen, delete, complete.
    ''' </summary>
    Public Sub Excluir(ByRef ParcelaComprovanteDeVendaEDIBO As ParcelaComprovanteDeVendaEDIBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using transacao As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                    ParcelaComprovanteDeVendaEDIBO.DefinirBDados(BDados)
                    ParcelaComprovanteDeVendaEDIBO._excluir()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub



    ''' <summary>
    ''' Returns True for each of the names Consultar, Incluir, Alterar, Excluir and Imprimir. Any
    ''' other name, such as a misspelled one, throws ErroGenericoException, so callers must pass one
    ''' of these five exact strings.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Retorno As Boolean = False
        ' The user and group lookups run against BDados before the name is tested, so every call
        ' needs the connection open. Any failure in these lookups reaches the caller before a
        ' permission result exists.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim GrupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, UsuarioBO.IdGrupoUsuario)
        Select Case dsMetodo
            Case "Consultar"
                Retorno = True
            Case "Incluir"
                Retorno = True
            Case "Alterar"
                Retorno = True
            Case "Excluir"
                Retorno = True
            Case "Imprimir"
                Retorno = True
            Case Else
                ' The method name and the support hint fill one placeholder, so an unknown name
                ' such as Excluir2 yields "modulo  : Excluir2 procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return Retorno
    End Function
End Class
