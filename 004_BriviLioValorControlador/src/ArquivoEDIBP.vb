' Business layer for stored EDI card-acquirer files. Each public operation checks the caller's
' permission and then drives an IArquivoEDIDAL from FabricaDeDados or the business objects' own
' methods. These operations query, save and delete file headers along with their sales summaries,
' sale receipts, instalments and adjustments. The public methods share the one BancoDeDados made
' in the constructor: each opens it at the start and closes it in a Finally block, while the
' Friend query methods leave the connection to their caller. List writes run in a new
' TransactionScope that is entered after the permission check. Imports go through
' SalvarRegistrosEDI, which splits a summary per instalment and cascades header, summary,
' adjustments and receipts, remembering the last inserted header in instance fields.
Imports System.Data.Common
Imports Npgsql
Imports BriviLio.Valor.Comum

Public Class ArquivoEDIBP

    ''' <summary>
    ''' Single database handle used by the methods of this instance and handed to each business
    ''' object through DefinirBDados, so the reads and writes of one call go through the same
    ''' connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identity given to Contexto._obterUsuario on every permission check; its NmControlador picked
    ''' the database in the constructor.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    ''' <summary>
    ''' Id returned by the last header insert made by this instance. SalvarRegistrosEDI returns it,
    ''' and later imports with the same file number attach their summaries to it. It starts at 0 and
    ''' is never reset, so it carries over from one call to the next.
    ''' </summary>
    Private _IdAquivoEDIIncluso As Integer
    ''' <summary>
    ''' NoAquivoEDI of the last header inserted here; _incluirArquivoEDI inserts a header only when
    ''' the incoming number differs from it. Because it starts at 0, a file numbered 0 on a fresh
    ''' instance gets no header insert and is given id 0.
    ''' </summary>
    Private _noUltimoArquivoEDI As Integer

    ''' <summary>
    ''' Resolves the database from the user's NmControlador through FabricaDeDados and keeps the
    ''' user for later permission checks; no connection is opened here.
    ''' </summary>
    Sub New(ByVal UsuarioVO As UsuarioVO)
        Me._BDados = FabricaDeDados.BancoDeDadosBriviLio(UsuarioVO.NmControlador)
        Me._usuarioVO = UsuarioVO


    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoArquivoEDI(ByVal DsAndamento As String)

    ''' <summary>
    ''' Public search. Every argument is an optional filter whose unset value is 0, an empty string
    ''' or DateTime.MinValue, and how each is applied is up to the DAL's _consultar. It opens the
    ''' shared connection, checks the Consultar permission and maps every returned row into a new
    ''' ArquivoEDIBO. An empty result gives an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal DtEmissao As DateTime = #12:00:00 AM#,
                              Optional ByVal IdAdministradoraCartao As Integer = 0,
                              Optional ByVal IdArquivoEDI As Integer = 0,
                              Optional ByVal NmEmpresa As String = "",
                              Optional ByVal NoEstabelecimento As Integer = 0,
                              Optional ByVal NoSequenciaArquivo As Integer = 0,
                              Optional ByVal NoTipoArquivoEDI As Integer = 0,
                              Optional ByVal NoTipoMovimento As Integer = 0) As List(Of ArquivoEDIBO)

        ' A fresh DAL instance is taken from the factory on each call; the method keeps no DAL
        ' state between calls.
        Dim oArquivoEDIDAL As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oArquivoEDIBOLst As New List(Of ArquivoEDIBO)

        Try

            ' The permission check below reads the user and group from the database, so the
            ' connection must be open before it runs.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            With oArquivoEDIDAL
                ' The reader depends on the open connection, so all rows are consumed inside the
                ' Try before the Finally closes it.
                oDataReader = ._consultar(Me.BDados, DtEmissao, IdAdministradoraCartao, IdArquivoEDI, NmEmpresa, NoEstabelecimento, NoSequenciaArquivo, NoTipoArquivoEDI, NoTipoMovimento)
            End With

            While oDataReader.Read

                ' Each object is built with the shared database so it can later save itself
                ' through the same handle.
                Dim oArquivoEDIBO As New ArquivoEDIBO(Me.BDados)

                With oArquivoEDIBO
                    ' Every column is tested with IsDBNull before assignment: a database NULL
                    ' becomes String.Empty for text and Nothing, the type's default (0 or
                    ' DateTime.MinValue), for the rest, so DBNull never reaches a property.
                    If IsDBNull(oDataReader("DsCodigoEstabelecimento")) = False Then .DsCodigoEstabelecimento = oDataReader("DsCodigoEstabelecimento") Else .DsCodigoEstabelecimento = String.Empty
                    If IsDBNull(oDataReader("DsUsoAdministradoraCartao")) = False Then .DsUsoAdministradoraCartao = oDataReader("DsUsoAdministradoraCartao") Else .DsUsoAdministradoraCartao = String.Empty
                    If IsDBNull(oDataReader("DtEmissao")) = False Then .DtEmissao = oDataReader("DtEmissao") Else .DtEmissao = Nothing
                    If IsDBNull(oDataReader("IdAdministradoraCartao")) = False Then .IdAdministradoraCartao = oDataReader("IdAdministradoraCartao") Else .IdAdministradoraCartao = Nothing
                    If IsDBNull(oDataReader("IdArquivoEDI")) = False Then .IdArquivoEDI = oDataReader("IdArquivoEDI") Else .IdArquivoEDI = Nothing
                    If IsDBNull(oDataReader("NmEmpresa")) = False Then .NmEmpresa = oDataReader("NmEmpresa") Else .NmEmpresa = String.Empty
                    If IsDBNull(oDataReader("NoEstabelecimento")) = False Then .NoEstabelecimento = oDataReader("NoEstabelecimento") Else .NoEstabelecimento = Nothing
                    If IsDBNull(oDataReader("NoSequenciaArquivo")) = False Then .NoSequenciaArquivo = oDataReader("NoSequenciaArquivo") Else .NoSequenciaArquivo = Nothing
                    If IsDBNull(oDataReader("NoTipoArquivoEDI")) = False Then .NoTipoArquivoEDI = oDataReader("NoTipoArquivoEDI") Else .NoTipoArquivoEDI = Nothing
                    If IsDBNull(oDataReader("NoTipoMovimento")) = False Then .NoTipoMovimento = oDataReader("NoTipoMovimento") Else .NoTipoMovimento = Nothing
                    If IsDBNull(oDataReader("QtComprovanteVendaAcatado")) = False Then .QtComprovanteVendaAcatado = oDataReader("QtComprovanteVendaAcatado") Else .QtComprovanteVendaAcatado = Nothing
                    If IsDBNull(oDataReader("QtComprovanteVendaRejeitado")) = False Then .QtComprovanteVendaRejeitado = oDataReader("QtComprovanteVendaRejeitado") Else .QtComprovanteVendaRejeitado = Nothing
                    If IsDBNull(oDataReader("QtRegistros")) = False Then .QtRegistros = oDataReader("QtRegistros") Else .QtRegistros = Nothing
                    If IsDBNull(oDataReader("VlTotalBruto")) = False Then .VlTotalBruto = oDataReader("VlTotalBruto") Else .VlTotalBruto = Nothing
                    If IsDBNull(oDataReader("VlTotalDesconto")) = False Then .VlTotalDesconto = oDataReader("VlTotalDesconto") Else .VlTotalDesconto = Nothing
                    If IsDBNull(oDataReader("VlTotalGorjeta")) = False Then .VlTotalGorjeta = oDataReader("VlTotalGorjeta") Else .VlTotalGorjeta = Nothing
                    If IsDBNull(oDataReader("VlTotalLiquido")) = False Then .VlTotalLiquido = oDataReader("VlTotalLiquido") Else .VlTotalLiquido = Nothing
                    If IsDBNull(oDataReader("VlTotalParceladoSemJuros")) = False Then .VlTotalParceladoSemJuros = oDataReader("VlTotalParceladoSemJuros") Else .VlTotalParceladoSemJuros = Nothing
                    If IsDBNull(oDataReader("VlTotalRejeitado")) = False Then .VlTotalRejeitado = oDataReader("VlTotalRejeitado") Else .VlTotalRejeitado = Nothing
                    If IsDBNull(oDataReader("VlTotalRotativo")) = False Then .VlTotalRotativo = oDataReader("VlTotalRotativo") Else .VlTotalRotativo = Nothing

                    ' The checksum is the only column of this query read under an underscore name,
                    ' No_CheckSum.
                    If IsDBNull(oDataReader("No_CheckSum")) = False Then .NoCheckSum = oDataReader("No_CheckSum") Else .NoCheckSum = Nothing

                End With

                oArquivoEDIBOLst.Add(oArquivoEDIBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is released even when the
            ' permission check or the mapping throws. The reader is closed only if the DAL call
            ' got as far as returning one.
            Me.BDados.FecharConexao()
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try

        ' Reached only when nothing threw; a failure leaves through the rethrow instead.
        Return oArquivoEDIBOLst

    End Function

    ''' <summary>
    ''' Single-record variant: the DAL's _obter takes only the database, and only the first row is
    ''' mapped. It returns Nothing when the query yields no row, and any further rows are ignored.
    ''' </summary>
    Public Function Obter() As ArquivoEDIBO

        Dim oArquivoEDIDAL As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oArquivoEDIBO As ArquivoEDIBO = Nothing

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            With oArquivoEDIDAL
                oDataReader = ._obter(Me.BDados)
            End With

            ' If rather than While, so at most one row becomes an object.
            If oDataReader.Read Then

                oArquivoEDIBO = New ArquivoEDIBO(Me.BDados)

                With oArquivoEDIBO
                    If IsDBNull(oDataReader("DsCodigoEstabelecimento")) = False Then .DsCodigoEstabelecimento = oDataReader("DsCodigoEstabelecimento") Else .DsCodigoEstabelecimento = String.Empty
                    If IsDBNull(oDataReader("DsUsoAdministradoraCartao")) = False Then .DsUsoAdministradoraCartao = oDataReader("DsUsoAdministradoraCartao") Else .DsUsoAdministradoraCartao = String.Empty
                    If IsDBNull(oDataReader("DtEmissao")) = False Then .DtEmissao = oDataReader("DtEmissao") Else .DtEmissao = Nothing
                    If IsDBNull(oDataReader("IdAdministradoraCartao")) = False Then .IdAdministradoraCartao = oDataReader("IdAdministradoraCartao") Else .IdAdministradoraCartao = Nothing
                    If IsDBNull(oDataReader("IdArquivoEDI")) = False Then .IdArquivoEDI = oDataReader("IdArquivoEDI") Else .IdArquivoEDI = Nothing
                    If IsDBNull(oDataReader("NmEmpresa")) = False Then .NmEmpresa = oDataReader("NmEmpresa") Else .NmEmpresa = String.Empty
                    If IsDBNull(oDataReader("NoEstabelecimento")) = False Then .NoEstabelecimento = oDataReader("NoEstabelecimento") Else .NoEstabelecimento = Nothing
                    If IsDBNull(oDataReader("NoSequenciaArquivo")) = False Then .NoSequenciaArquivo = oDataReader("NoSequenciaArquivo") Else .NoSequenciaArquivo = Nothing
                    If IsDBNull(oDataReader("NoTipoArquivoEDI")) = False Then .NoTipoArquivoEDI = oDataReader("NoTipoArquivoEDI") Else .NoTipoArquivoEDI = Nothing
                    If IsDBNull(oDataReader("NoTipoMovimento")) = False Then .NoTipoMovimento = oDataReader("NoTipoMovimento") Else .NoTipoMovimento = Nothing
                    If IsDBNull(oDataReader("QtComprovanteVendaAcatado")) = False Then .QtComprovanteVendaAcatado = oDataReader("QtComprovanteVendaAcatado") Else .QtComprovanteVendaAcatado = Nothing
                    If IsDBNull(oDataReader("QtComprovanteVendaRejeitado")) = False Then .QtComprovanteVendaRejeitado = oDataReader("QtComprovanteVendaRejeitado") Else .QtComprovanteVendaRejeitado = Nothing
                    If IsDBNull(oDataReader("QtRegistros")) = False Then .QtRegistros = oDataReader("QtRegistros") Else .QtRegistros = Nothing
                    If IsDBNull(oDataReader("VlTotalBruto")) = False Then .VlTotalBruto = oDataReader("VlTotalBruto") Else .VlTotalBruto = Nothing
                    If IsDBNull(oDataReader("VlTotalDesconto")) = False Then .VlTotalDesconto = oDataReader("VlTotalDesconto") Else .VlTotalDesconto = Nothing
                    If IsDBNull(oDataReader("VlTotalGorjeta")) = False Then .VlTotalGorjeta = oDataReader("VlTotalGorjeta") Else .VlTotalGorjeta = Nothing
                    If IsDBNull(oDataReader("VlTotalLiquido")) = False Then .VlTotalLiquido = oDataReader("VlTotalLiquido") Else .VlTotalLiquido = Nothing
                    If IsDBNull(oDataReader("VlTotalParceladoSemJuros")) = False Then .VlTotalParceladoSemJuros = oDataReader("VlTotalParceladoSemJuros") Else .VlTotalParceladoSemJuros = Nothing
                    If IsDBNull(oDataReader("VlTotalRejeitado")) = False Then .VlTotalRejeitado = oDataReader("VlTotalRejeitado") Else .VlTotalRejeitado = Nothing
                    If IsDBNull(oDataReader("VlTotalRotativo")) = False Then .VlTotalRotativo = oDataReader("VlTotalRotativo") Else .VlTotalRotativo = Nothing

                    If IsDBNull(oDataReader("No_CheckSum")) = False Then .NoCheckSum = oDataReader("No_CheckSum") Else .NoCheckSum = Nothing

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try

        Return oArquivoEDIBO

    End Function

    ''' <summary>
    ''' Friend twin of Consultar for callers that already hold BDados open. It neither opens nor
    ''' closes the connection and closes only its own reader, so it must be called while the
    ''' connection is open. It then runs on the caller's connection and inside whatever transaction
    ''' that connection is part of.
    ''' </summary>
    Friend Function _consultar(Optional ByVal DtEmissao As DateTime = #12:00:00 AM#,
                               Optional ByVal IdAdministradoraCartao As Integer = 0,
                               Optional ByVal IdArquivoEDI As Integer = 0,
                               Optional ByVal NmEmpresa As String = "",
                               Optional ByVal NoEstabelecimento As Integer = 0,
                               Optional ByVal NoSequenciaArquivo As Integer = 0,
                               Optional ByVal NoTipoArquivoEDI As Integer = 0,
                               Optional ByVal NoTipoMovimento As Integer = 0) As List(Of ArquivoEDIBO)

        Dim oArquivoEDIDAL As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oArquivoEDIBOLst As New List(Of ArquivoEDIBO)

        Try

            ' The permission lookup also uses the open connection, which here belongs to the
            ' caller.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            With oArquivoEDIDAL
                oDataReader = ._consultar(Me.BDados, DtEmissao, IdAdministradoraCartao, IdArquivoEDI, NmEmpresa, NoEstabelecimento, NoSequenciaArquivo, NoTipoArquivoEDI, NoTipoMovimento)
            End With

            While oDataReader.Read

                Dim oArquivoEDIBO As New ArquivoEDIBO(Me.BDados)

                With oArquivoEDIBO
                    If IsDBNull(oDataReader("DsCodigoEstabelecimento")) = False Then .DsCodigoEstabelecimento = oDataReader("DsCodigoEstabelecimento") Else .DsCodigoEstabelecimento = String.Empty
                    If IsDBNull(oDataReader("DsUsoAdministradoraCartao")) = False Then .DsUsoAdministradoraCartao = oDataReader("DsUsoAdministradoraCartao") Else .DsUsoAdministradoraCartao = String.Empty
                    If IsDBNull(oDataReader("DtEmissao")) = False Then .DtEmissao = oDataReader("DtEmissao") Else .DtEmissao = Nothing
                    If IsDBNull(oDataReader("IdAdministradoraCartao")) = False Then .IdAdministradoraCartao = oDataReader("IdAdministradoraCartao") Else .IdAdministradoraCartao = Nothing
                    If IsDBNull(oDataReader("IdArquivoEDI")) = False Then .IdArquivoEDI = oDataReader("IdArquivoEDI") Else .IdArquivoEDI = Nothing
                    If IsDBNull(oDataReader("NmEmpresa")) = False Then .NmEmpresa = oDataReader("NmEmpresa") Else .NmEmpresa = String.Empty
                    If IsDBNull(oDataReader("NoEstabelecimento")) = False Then .NoEstabelecimento = oDataReader("NoEstabelecimento") Else .NoEstabelecimento = Nothing
                    If IsDBNull(oDataReader("NoSequenciaArquivo")) = False Then .NoSequenciaArquivo = oDataReader("NoSequenciaArquivo") Else .NoSequenciaArquivo = Nothing
                    If IsDBNull(oDataReader("NoTipoArquivoEDI")) = False Then .NoTipoArquivoEDI = oDataReader("NoTipoArquivoEDI") Else .NoTipoArquivoEDI = Nothing
                    If IsDBNull(oDataReader("NoTipoMovimento")) = False Then .NoTipoMovimento = oDataReader("NoTipoMovimento") Else .NoTipoMovimento = Nothing
                    If IsDBNull(oDataReader("QtComprovanteVendaAcatado")) = False Then .QtComprovanteVendaAcatado = oDataReader("QtComprovanteVendaAcatado") Else .QtComprovanteVendaAcatado = Nothing
                    If IsDBNull(oDataReader("QtComprovanteVendaRejeitado")) = False Then .QtComprovanteVendaRejeitado = oDataReader("QtComprovanteVendaRejeitado") Else .QtComprovanteVendaRejeitado = Nothing
                    If IsDBNull(oDataReader("QtRegistros")) = False Then .QtRegistros = oDataReader("QtRegistros") Else .QtRegistros = Nothing
                    If IsDBNull(oDataReader("VlTotalBruto")) = False Then .VlTotalBruto = oDataReader("VlTotalBruto") Else .VlTotalBruto = Nothing
                    If IsDBNull(oDataReader("VlTotalDesconto")) = False Then .VlTotalDesconto = oDataReader("VlTotalDesconto") Else .VlTotalDesconto = Nothing
                    If IsDBNull(oDataReader("VlTotalGorjeta")) = False Then .VlTotalGorjeta = oDataReader("VlTotalGorjeta") Else .VlTotalGorjeta = Nothing
                    If IsDBNull(oDataReader("VlTotalLiquido")) = False Then .VlTotalLiquido = oDataReader("VlTotalLiquido") Else .VlTotalLiquido = Nothing
                    If IsDBNull(oDataReader("VlTotalParceladoSemJuros")) = False Then .VlTotalParceladoSemJuros = oDataReader("VlTotalParceladoSemJuros") Else .VlTotalParceladoSemJuros = Nothing
                    If IsDBNull(oDataReader("VlTotalRejeitado")) = False Then .VlTotalRejeitado = oDataReader("VlTotalRejeitado") Else .VlTotalRejeitado = Nothing
                    If IsDBNull(oDataReader("VlTotalRotativo")) = False Then .VlTotalRotativo = oDataReader("VlTotalRotativo") Else .VlTotalRotativo = Nothing

                    If IsDBNull(oDataReader("No_CheckSum")) = False Then .NoCheckSum = oDataReader("No_CheckSum") Else .NoCheckSum = Nothing

                End With

                oArquivoEDIBOLst.Add(oArquivoEDIBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for the caller.
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try

        Return oArquivoEDIBOLst

    End Function

    ''' <summary>
    ''' Friend twin of Obter with the same connection rule as _consultar: BDados must already be
    ''' open and stays open on return. It gives Nothing when there is no row.
    ''' </summary>
    Friend Function _obter() As ArquivoEDIBO

        Dim oArquivoEDIDAL As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oArquivoEDIBO As ArquivoEDIBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            With oArquivoEDIDAL
                oDataReader = ._obter(Me.BDados)
            End With

            If oDataReader.Read Then

                oArquivoEDIBO = New ArquivoEDIBO(Me.BDados)

                With oArquivoEDIBO
                    If IsDBNull(oDataReader("DsCodigoEstabelecimento")) = False Then .DsCodigoEstabelecimento = oDataReader("DsCodigoEstabelecimento") Else .DsCodigoEstabelecimento = String.Empty
                    If IsDBNull(oDataReader("DsUsoAdministradoraCartao")) = False Then .DsUsoAdministradoraCartao = oDataReader("DsUsoAdministradoraCartao") Else .DsUsoAdministradoraCartao = String.Empty
                    If IsDBNull(oDataReader("DtEmissao")) = False Then .DtEmissao = oDataReader("DtEmissao") Else .DtEmissao = Nothing
                    If IsDBNull(oDataReader("IdAdministradoraCartao")) = False Then .IdAdministradoraCartao = oDataReader("IdAdministradoraCartao") Else .IdAdministradoraCartao = Nothing
                    If IsDBNull(oDataReader("IdArquivoEDI")) = False Then .IdArquivoEDI = oDataReader("IdArquivoEDI") Else .IdArquivoEDI = Nothing
                    If IsDBNull(oDataReader("NmEmpresa")) = False Then .NmEmpresa = oDataReader("NmEmpresa") Else .NmEmpresa = String.Empty
                    If IsDBNull(oDataReader("NoEstabelecimento")) = False Then .NoEstabelecimento = oDataReader("NoEstabelecimento") Else .NoEstabelecimento = Nothing
                    If IsDBNull(oDataReader("NoSequenciaArquivo")) = False Then .NoSequenciaArquivo = oDataReader("NoSequenciaArquivo") Else .NoSequenciaArquivo = Nothing
                    If IsDBNull(oDataReader("NoTipoArquivoEDI")) = False Then .NoTipoArquivoEDI = oDataReader("NoTipoArquivoEDI") Else .NoTipoArquivoEDI = Nothing
                    If IsDBNull(oDataReader("NoTipoMovimento")) = False Then .NoTipoMovimento = oDataReader("NoTipoMovimento") Else .NoTipoMovimento = Nothing
                    If IsDBNull(oDataReader("QtComprovanteVendaAcatado")) = False Then .QtComprovanteVendaAcatado = oDataReader("QtComprovanteVendaAcatado") Else .QtComprovanteVendaAcatado = Nothing
                    If IsDBNull(oDataReader("QtComprovanteVendaRejeitado")) = False Then .QtComprovanteVendaRejeitado = oDataReader("QtComprovanteVendaRejeitado") Else .QtComprovanteVendaRejeitado = Nothing
                    If IsDBNull(oDataReader("QtRegistros")) = False Then .QtRegistros = oDataReader("QtRegistros") Else .QtRegistros = Nothing
                    If IsDBNull(oDataReader("VlTotalBruto")) = False Then .VlTotalBruto = oDataReader("VlTotalBruto") Else .VlTotalBruto = Nothing
                    If IsDBNull(oDataReader("VlTotalDesconto")) = False Then .VlTotalDesconto = oDataReader("VlTotalDesconto") Else .VlTotalDesconto = Nothing
                    If IsDBNull(oDataReader("VlTotalGorjeta")) = False Then .VlTotalGorjeta = oDataReader("VlTotalGorjeta") Else .VlTotalGorjeta = Nothing
                    If IsDBNull(oDataReader("VlTotalLiquido")) = False Then .VlTotalLiquido = oDataReader("VlTotalLiquido") Else .VlTotalLiquido = Nothing
                    If IsDBNull(oDataReader("VlTotalParceladoSemJuros")) = False Then .VlTotalParceladoSemJuros = oDataReader("VlTotalParceladoSemJuros") Else .VlTotalParceladoSemJuros = Nothing
                    If IsDBNull(oDataReader("VlTotalRejeitado")) = False Then .VlTotalRejeitado = oDataReader("VlTotalRejeitado") Else .VlTotalRejeitado = Nothing
                    If IsDBNull(oDataReader("VlTotalRotativo")) = False Then .VlTotalRotativo = oDataReader("VlTotalRotativo") Else .VlTotalRotativo = Nothing

                    If IsDBNull(oDataReader("No_CheckSum")) = False Then .NoCheckSum = oDataReader("No_CheckSum") Else .NoCheckSum = Nothing

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try

        Return oArquivoEDIBO

    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is set, all in one new transaction. Either every
    ''' changed item is saved, or none is when any _salvar throws, because Complete is then never
    ''' reached.
    ''' </summary>
    Public Sub Salvar(ByRef ArquivoEDIBO As List(Of ArquivoEDIBO))

        Try

            ' Opened only for the permission lookup and closed again before the transaction
            ' starts, so the write connection is opened inside the scope.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction separate from any ambient one the caller may have.
            ' Opening the connection while this scope is ambient is what lets an ADO.NET
            ' connection take part in it.
            Using oTransactionScope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each oArquivoEDIBO In ArquivoEDIBO
                    ' Unchanged items are skipped, so a list with no changed item commits an empty
                    ' transaction.
                    If oArquivoEDIBO.FoiAtualizado Then
                        ' Each item is pointed at this controller's database before saving,
                        ' because it may have been built with another handle.
                        oArquivoEDIBO.DefinirBDados(Me.BDados)
                        oArquivoEDIBO._salvar()
                    End If
                Next

                ' Marks the scope for commit. Disposing it at End Using without this call rolls
                ' the writes back.
                oTransactionScope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, whether the scope committed or not.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item save in its own new transaction; unlike the list overload, it calls _salvar
    ''' without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ArquivoEDIBO As ArquivoEDIBO)


        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using oTransactionScope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope, as in the list overload, so the save runs under the
                ' new transaction.
                Me.BDados.AbrirConexao()
                ArquivoEDIBO.DefinirBDados(Me.BDados)
                ArquivoEDIBO._salvar()
                oTransactionScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty ArquivoEDIBO bound to the shared database after an Alterar permission
    ''' check. The connection is open only for that check, and the Finally closes it once the return
    ''' value has been built.
    ''' </summary>
    Public Function Novo() As ArquivoEDIBO

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ArquivoEDIBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one header on the shared connection without a TransactionScope, after an Incluir
    ''' check, and returns whatever _incluir yields.
    ''' </summary>
    Public Function Incluir(ByRef ArquivoEDI As ArquivoEDIBO) As Integer

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Binds the object to this database so its insert runs on the connection just opened.
            ArquivoEDI.DefinirBDados(Me.BDados)
            Return ArquivoEDI._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one header through its own _alterar on the shared open connection, with no
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef ArquivoEDI As ArquivoEDIBO)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ArquivoEDI.DefinirBDados(Me.BDados)
            ArquivoEDI._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item of the list in one new transaction, with no FoiAtualizado filter. If one
    ''' _excluir throws, Complete is skipped and none of the deletions are kept.
    ''' </summary>
    Public Sub Excluir(ByRef ArquivoEDIBO As List(Of ArquivoEDIBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            ' Same sequence as Salvar: permission check on a short-lived connection, then a
            ' connection opened inside the new scope for the deletes.
            Using oTransactionScope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each oArquivoEDIBO In ArquivoEDIBO
                    oArquivoEDIBO.DefinirBDados(Me.BDados)
                    oArquivoEDIBO._excluir()
                Next

                oTransactionScope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item delete wrapped in its own new transaction, after an Excluir check.
    ''' </summary>
    Public Sub Excluir(ByRef ArquivoEDIBO As ArquivoEDIBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using oTransactionScope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                ArquivoEDIBO.DefinirBDados(Me.BDados)
                ArquivoEDIBO._excluir()
                oTransactionScope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Loads the user and then that user's group from the open connection on every call, so it
    ''' needs BDados open and costs two lookups each time. Each of the five names Consultar,
    ''' Incluir, Alterar, Excluir and Imprimir yields True. Any other name raises
    ''' ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim acessoPermitido As Boolean = False

        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.BDados, Me._usuarioVO)
        Dim oGrupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(Me.BDados, oUsuarioBO.IdGrupoUsuario)

        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Imprimir"
                acessoPermitido = True
            Case Else
                ' The method name and the support hint are joined into the single placeholder of
                ' the message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return acessoPermitido

    End Function


    ''' <summary>
    ''' Import entry point for one summary with its receipts, instalments and adjustments. With no
    ''' instalments, the summary is stored once as given. With instalments, it is rewritten and
    ''' inserted once per instalment in NoParcela order, so one incoming summary becomes as many
    ''' stored summaries as there are instalments. Returns the id of the header the rows were
    ''' attached to.
    ''' </summary>
    Public Function SalvarRegistrosEDI(ByVal ArquivoEDIBO As ArquivoEDIBO, ByVal ResumoDeVendaEDIBO As ResumoDeVendaEDIBO, ByVal ListComprovanteDeVendaEDIBO As List(Of ComprovanteDeVendaEDIBO), ByVal ListParcelaComprovanteDeVendaEDIBO As List(Of ParcelaComprovanteDeVendaEDIBO), ByVal ListAjusteEDIBO As List(Of AjusteEDIBO)) As Integer
        Try
            Dim VlRejeitado As Decimal
            ' The original rejected amount is kept aside because the loop overwrites
            ' ResumoDeVendaEDIBO.VlRejeitado with a per-instalment share; a missing summary counts
            ' as 0.
            VlRejeitado = If(ResumoDeVendaEDIBO Is Nothing, 0D, ResumoDeVendaEDIBO.VlRejeitado)

            ' One connection serves the whole cascade of inserts below; there is no
            ' TransactionScope around them.
            Me.BDados.AbrirConexao()
            Dim PrimeiraParcela As Boolean = True
            ' A non-empty instalment list needs a non-null summary, because the loop dereferences
            ' it; the list itself must not be Nothing.
            If ListParcelaComprovanteDeVendaEDIBO.Count > 0 Then
                ' Sorted copy, so instalments are stored in NoParcela order whatever the input
                ' order. The same summary and receipt objects are reused and reinserted on every
                ' pass.
                For Each oParcela As ParcelaComprovanteDeVendaEDIBO In ListParcelaComprovanteDeVendaEDIBO.OrderBy(Function(d) d.NoParcela).ToList
                    ' Reset on each pass, so the remainder correction below applies to the first
                    ' receipt of every instalment pass.
                    PrimeiraParcela = True
                    ' Copies this instalment's credit date and amounts into the summary, so the
                    ' VlBruto, VlLiquido and VlDesconto read below are the instalment's values,
                    ' not the original totals.
                    ConverteParcelasEmResumodeVenda(ListParcelaComprovanteDeVendaEDIBO, ArquivoEDIBO, ResumoDeVendaEDIBO, oParcela, PrimeiraParcela)
                    ' Every stored summary records the total number of instalments, not its own
                    ' position, which is in NoParcela.
                    ResumoDeVendaEDIBO.QtParcela = ListParcelaComprovanteDeVendaEDIBO.Count
                    ' Per-instalment share of the rejected amount, truncated to cents. Example:
                    ' 100.00 over 3 instalments gives Truncate(10000 / 3) = 3333, so 33.33. The
                    ' missing cent is added back further down.
                    ResumoDeVendaEDIBO.VlRejeitado = (Math.Truncate(VlRejeitado * 100 / ListParcelaComprovanteDeVendaEDIBO.Count)) / 100

                    For Each oCompl As ComprovanteDeVendaEDIBO In ListComprovanteDeVendaEDIBO
                        ' Each receipt gets an equal share of the instalment, truncated to cents.
                        ' Example: VlDesconto 10.00 over 3 receipts gives Truncate(1000 / 3) =
                        ' 333, so 3.33 each. An empty receipt list never enters this loop, so no
                        ' division by zero occurs.
                        oCompl.VlDesconto = (Math.Truncate(ResumoDeVendaEDIBO.VlDesconto * 100 / ListComprovanteDeVendaEDIBO.Count)) / 100
                        ' Gross and net are split the same way. An instalment of 50.00 over 2
                        ' receipts gives exactly 25.00 each, and the checks below then find no
                        ' difference.
                        oCompl.VlComprovanteVenda = (Math.Truncate(ResumoDeVendaEDIBO.VlBruto * 100 / ListComprovanteDeVendaEDIBO.Count)) / 100
                        oCompl.VlLiquido = (Math.Truncate(ResumoDeVendaEDIBO.VlLiquido * 100 / ListComprovanteDeVendaEDIBO.Count)) / 100


                        'CONFERE OS TOTAIS NO FINAL
                        If PrimeiraParcela Then
                            ' Cleared at once, so only the first receipt visited in this pass
                            ' absorbs the rounding remainders; later receipts keep the plain
                            ' truncated share.
                            PrimeiraParcela = False
                            Dim VlDiferenca As Decimal
                            ' Remainder check: 3.33 for each of 3 receipts totals 9.99 against
                            ' 10.00, so the 0.01 difference goes to this first receipt, which
                            ' becomes 3.34, and the receipts sum to 10.00.
                            If (oCompl.VlDesconto * ListComprovanteDeVendaEDIBO.Count) <> ResumoDeVendaEDIBO.VlDesconto Then
                                VlDiferenca = ResumoDeVendaEDIBO.VlDesconto - (oCompl.VlDesconto * ListComprovanteDeVendaEDIBO.Count)
                                oCompl.VlDesconto += VlDiferenca
                            End If

                            ' The same remainder correction for the gross amount of the
                            ' instalment.
                            If (oCompl.VlComprovanteVenda * ListComprovanteDeVendaEDIBO.Count) <> ResumoDeVendaEDIBO.VlBruto Then
                                VlDiferenca = ResumoDeVendaEDIBO.VlBruto - (oCompl.VlComprovanteVenda * ListComprovanteDeVendaEDIBO.Count)
                                oCompl.VlComprovanteVenda += VlDiferenca
                            End If

                            ' And for the net amount of the instalment.
                            If (oCompl.VlLiquido * ListComprovanteDeVendaEDIBO.Count) <> ResumoDeVendaEDIBO.VlLiquido Then
                                VlDiferenca = ResumoDeVendaEDIBO.VlLiquido - (oCompl.VlLiquido * ListComprovanteDeVendaEDIBO.Count)
                                oCompl.VlLiquido += VlDiferenca
                            End If

                            ' The rejected remainder goes onto the summary itself. With 33.33 per
                            ' instalment and 3 instalments, 99.99 against 100.00 adds 0.01, giving
                            ' 33.34. Because this check sits inside the receipt loop, it runs only
                            ' when the receipt list is non-empty.
                            If (ResumoDeVendaEDIBO.VlRejeitado * ListParcelaComprovanteDeVendaEDIBO.Count) <> VlRejeitado Then
                                VlDiferenca = VlRejeitado - (ResumoDeVendaEDIBO.VlRejeitado * ListParcelaComprovanteDeVendaEDIBO.Count)
                                ResumoDeVendaEDIBO.VlRejeitado += VlDiferenca
                            End If
                        End If
                    Next
                    ' Inserts the header if it is needed, then this instalment's version of the
                    ' summary with its adjustments and receipts. The same receipt and adjustment
                    ' objects get new ids on the next pass.
                    _incluirArquivoEDI(ArquivoEDIBO, ResumoDeVendaEDIBO, ListComprovanteDeVendaEDIBO, ListAjusteEDIBO)
                Next
            Else
                ' No instalments: the summary is stored once with its own values, and receipt
                ' amounts are not split.
                _incluirArquivoEDI(ArquivoEDIBO, ResumoDeVendaEDIBO, ListComprovanteDeVendaEDIBO, ListAjusteEDIBO)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        ' Read after the Finally. It holds the header id set in this call or, when the header
        ' insert was skipped, in an earlier call.
        Return _IdAquivoEDIIncluso
    End Function

    ''' <summary>
    ''' Turns the shared summary into the record for one instalment by overwriting its credit date,
    ''' amounts and NoParcela with the instalment's own values.
    ''' </summary>
    Private Sub ConverteParcelasEmResumodeVenda(ByVal ListParcelaComprovanteDeVendaEDIBO As List(Of ParcelaComprovanteDeVendaEDIBO), ByVal ArquivoEDIBO As ArquivoEDIBO, ByRef ResumoDeVendaEDIBOConvert As ResumoDeVendaEDIBO, ByVal oParcela As ParcelaComprovanteDeVendaEDIBO, ByVal PrimeiraParcela As Boolean)
        'CASO TENHA MAIS DE UMA PARCELA
        With ResumoDeVendaEDIBOConvert
            ' The identifier joins the establishment number, the instalment and summary-type
            ' numbers padded to three digits, and the summary number. Example: establishment 1234,
            ' instalment 2, type 1 and summary 567 give 1234002001567, which differs for each
            ' instalment. It must be non-blank for _incluirArquivoEDI to store the summary.
            .DsIdentificadorUnico = ArquivoEDIBO.NoEstabelecimento.ToString & oParcela.NoParcela.ToString("000") & .NoTipoResumoVenda.ToString("000") & .NoResumoDeVenda

            .DtCredito = oParcela.DtCreditoParcela
            .VlBruto = oParcela.VlParcela
            .VlLiquido = oParcela.VlLiquido
            .VlDesconto = oParcela.VlDesconto
            .NoParcela = oParcela.NoParcela
        End With
    End Sub

    ''' <summary>
    ''' Removes stored files for the given administrator, establishment and file number through the
    ''' DAL in one new transaction, with no permission check. The connection is opened inside the
    ''' scope and closed by the Finally after the scope has been disposed.
    ''' </summary>
    Public Sub ExcluirArquivosEDI(ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer, ByVal NoArquivoEDI As Integer)
        Dim oArquivoEDIDAL As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL()
        Try
            Using oTransactionScope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                With oArquivoEDIDAL
                    ._excluirAquivosEDI(Me.BDados, IdAdministradoraCartao, NoEstabelecimento, NoArquivoEDI)
                End With

                ' Without this call, disposing the scope rolls the deletion back.
                oTransactionScope.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the given header fields through the DAL, keyed by the object's administrator,
    ''' establishment and file id. It then regenerates the object's generated sale receipts and
    ''' rebuilds its critique list. The optional values default to an empty string, 0 and
    ''' DateTime.MinValue. There is no permission check and no TransactionScope.
    ''' </summary>
    Public Sub AtualizarArquivoEDI(ByRef ArquivoEDIBO As ArquivoEDIBO,
                                   Optional ByVal NmEmpresa As String = "",
                                   Optional ByVal NoTipoMovimento As Integer = 0,
                                   Optional ByVal QtRegistros As Decimal = 0,
                                   Optional ByVal VlTotalRotativo As Decimal = 0,
                                   Optional ByVal VlTotalParceladoSemJuros As Decimal = 0,
                                   Optional ByVal HrFinalImportacao As DateTime = Nothing)

        Dim oArquivoEDIDAL As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL

        Try
            Me.BDados.AbrirConexao()

            With oArquivoEDIDAL
                ._atualizarArquivoEDI(Me.BDados, ArquivoEDIBO.IdAdministradoraCartao, ArquivoEDIBO.NoEstabelecimento, ArquivoEDIBO.IdArquivoEDI, NmEmpresa, NoTipoMovimento, QtRegistros, VlTotalRotativo, VlTotalParceladoSemJuros, HrFinalImportacao)
            End With

            ' Runs after the DAL update so the regeneration follows the written header; the object
            ' is passed to its own method.
            ArquivoEDIBO._GerarComprovantesGeradosDeVendas(ArquivoEDIBO)

            ' The old list is emptied before being replaced, so any other reference to it also
            ' sees it empty; a Nothing list is simply replaced.
            If ArquivoEDIBO.ListCriticas IsNot Nothing Then
                ArquivoEDIBO.ListCriticas.Clear()
            End If
            ArquivoEDIBO.ListCriticas = ArquivoEDIBO._ValidarCriticas(ArquivoEDIBO)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the DAL's _AssociarRecebimentoAVenda in one call on the shared connection, with no
    ''' arguments, no permission check and no transaction scope.
    ''' </summary>
    Public Sub AssociarRecebimentoAVenda()

        Dim oArquivoEDIDAL As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL

        Try

            Me.BDados.AbrirConexao()

            With oArquivoEDIDAL
                ._AssociarRecebimentoAVenda(Me.BDados)
            End With

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Reads the electronic summaries for the given CdCgcCpf and summary id, passing False as the
    ''' DAL's last flag, and maps one VO per row. There is no permission check here.
    ''' </summary>
    Public Function ObterResumoEletronicoCartaoEDI(ByVal CdCgcCpf As String,
                                                 ByVal IdResumoEletronicoCartaoEDI As Integer) As List(Of ResumoEletronicoCartaoEDIVO)
        Dim oArquivoEDIDAL As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oLsResumoEletronicoCartaoEDIVO As New List(Of ResumoEletronicoCartaoEDIVO)
        Try
            Me.BDados.AbrirConexao()
            With oArquivoEDIDAL
                oDataReader = ._obterResumoEletronicoCartaoEDI(Me.BDados, CdCgcCpf, IdResumoEletronicoCartaoEDI, False)
            End With

            While oDataReader.Read
                Dim oResumoEletronicoCartaoEDIVO As New ResumoEletronicoCartaoEDIVO
                With oResumoEletronicoCartaoEDIVO
                    If IsDBNull(oDataReader("Id_ResumoEletronicoCartaoEDI")) = False Then .IdResumoEletronicoCartaoEDI = oDataReader("Id_ResumoEletronicoCartaoEDI") Else .IdResumoEletronicoCartaoEDI = Nothing
                    If IsDBNull(oDataReader("Cd_AdministradoraCartaoEDI")) = False Then .CdAdministradoraCartaoEDI = oDataReader("Cd_AdministradoraCartaoEDI") Else .CdAdministradoraCartaoEDI = Nothing
                    If IsDBNull(oDataReader("Cd_BandeiraCartaoEDI")) = False Then .CdBandeiraCartaoEDI = oDataReader("Cd_BandeiraCartaoEDI") Else .CdBandeiraCartaoEDI = Nothing
                    If IsDBNull(oDataReader("No_SequenciaArquivo")) = False Then .NoSequenciaArquivo = oDataReader("No_SequenciaArquivo") Else .NoSequenciaArquivo = Nothing
                    If IsDBNull(oDataReader("Nm_AdministradoraCartao")) = False Then .NmAdministradoraCartao = oDataReader("Nm_AdministradoraCartao") Else .NmAdministradoraCartao = 0
                    If IsDBNull(oDataReader("Nm_Bandeira")) = False Then .NmBandeira = oDataReader("Nm_Bandeira") Else .NmBandeira = String.Empty
                    If IsDBNull(oDataReader("No_TipoResumoVenda")) = False Then .NoTipoResumoVenda = oDataReader("No_TipoResumoVenda") Else .NoTipoResumoVenda = Nothing
                    If IsDBNull(oDataReader("Ds_TipoResumoVenda")) = False Then .DsTipoResumoVenda = oDataReader("Ds_TipoResumoVenda") Else .DsTipoResumoVenda = String.Empty
                    If IsDBNull(oDataReader("No_Estabelecimento")) = False Then .NoEstabelecimento = oDataReader("No_Estabelecimento") Else .NoEstabelecimento = 0
                    If IsDBNull(oDataReader("Id_ArquivoEDI")) = False Then .IdArquivoEDI = oDataReader("Id_ArquivoEDI") Else .IdArquivoEDI = Nothing
                    If IsDBNull(oDataReader("No_ResumoDeVenda")) = False Then .NoResumoDeVenda = oDataReader("No_ResumoDeVenda") Else .NoResumoDeVenda = Nothing
                    If IsDBNull(oDataReader("No_Banco")) = False Then .NoBanco = oDataReader("No_Banco") Else .NoBanco = Nothing
                    If IsDBNull(oDataReader("No_Agencia")) = False Then .NoAgencia = oDataReader("No_Agencia") Else .NoAgencia = Nothing
                    ' No_Conta arrives as text and may exceed the Integer range. Comparing it with
                    ' a number converts the string to a number first, so text that is not numeric
                    ' makes this comparison throw.
                    If IsDBNull(oDataReader("No_Conta")) = False Then
                        Dim strConta As String = oDataReader("No_Conta")
                        If strConta > 2147483647 Then
                            ' Above 2147483647, the first character is dropped and the next nine
                            ' are kept: 12345678901 becomes 234567890. A digit string above that
                            ' limit has at least ten characters, so Substring(1, 9) has enough to
                            ' read.
                            .NoConta = CInt(strConta.Substring(1, 9))
                        Else
                            .NoConta = strConta
                        End If
                    Else
                        .NoConta = Nothing
                    End If
                    If IsDBNull(oDataReader("Dt_ResumoVenda")) = False Then .DtResumoVenda = oDataReader("Dt_ResumoVenda") Else .DtResumoVenda = Nothing
                    If IsDBNull(oDataReader("Qt_ComprovanteVendaAceito")) = False Then .QtComprovanteVendaAceito = oDataReader("Qt_ComprovanteVendaAceito") Else .QtComprovanteVendaAceito = Nothing
                    If IsDBNull(oDataReader("Qt_ComprovanteVendaRejeitado")) = False Then .QtComprovanteVendaRejeitado = oDataReader("Qt_ComprovanteVendaRejeitado") Else .QtComprovanteVendaRejeitado = Nothing
                    If IsDBNull(oDataReader("Vl_Bruto")) = False Then .VlBruto = oDataReader("Vl_Bruto") Else .VlBruto = Nothing
                    If IsDBNull(oDataReader("Vl_Rejeitado")) = False Then .VlRejeitado = oDataReader("Vl_Rejeitado") Else .VlRejeitado = Nothing
                    If IsDBNull(oDataReader("Vl_Desconto")) = False Then .VlDesconto = oDataReader("Vl_Desconto") Else .VlDesconto = Nothing
                    If IsDBNull(oDataReader("Vl_Liquido")) = False Then .VlLiquido = oDataReader("Vl_Liquido") Else .VlLiquido = Nothing
                    If IsDBNull(oDataReader("Dt_Credito")) = False Then .DtCredito = oDataReader("Dt_Credito") Else .DtCredito = Nothing
                    If IsDBNull(oDataReader("Dt_CapturaTransacao")) = False Then .DtCapturaTransacao = oDataReader("Dt_CapturaTransacao") Else .DtCapturaTransacao = Nothing
                    If IsDBNull(oDataReader("Dt_EmissaoArquivo")) = False Then .DtEmissaoArquivo = oDataReader("Dt_EmissaoArquivo") Else .DtEmissaoArquivo = Nothing
                    If IsDBNull(oDataReader("Tx_Comissao")) = False Then .TxComissao = oDataReader("Tx_Comissao") Else .TxComissao = Nothing
                    If IsDBNull(oDataReader("Tx_Garantia")) = False Then .TxGarantia = oDataReader("Tx_Garantia") Else .TxGarantia = String.Empty
                    If IsDBNull(oDataReader("Ic_Duplicado")) = False Then .IcDuplicado = oDataReader("Ic_Duplicado") Else .IcDuplicado = Nothing
                End With
                oLsResumoEletronicoCartaoEDIVO.Add(oResumoEletronicoCartaoEDIVO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
                oDataReader = Nothing
            End If
        End Try
        Return oLsResumoEletronicoCartaoEDIVO
    End Function

    ''' <summary>
    ''' Same query with True as the last flag, after a Consultar check, but filling a single VO.
    ''' Each row overwrites the previous values, so the last row wins, and with no rows an empty VO
    ''' is returned rather than Nothing. Cd_BandeiraCartaoEDI is not read here.
    ''' </summary>
    Public Function ObterResumoEletronicoCartaoEDIParaIncluirBDLocal(ByVal CdCgcCpf As String,
                                                 ByVal IdResumoEletronicoCartaoEDI As Integer) As ResumoEletronicoCartaoEDIVO

        Dim oArquivoEDIDAL As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oResumoEletronicoCartaoEDIVO As New ResumoEletronicoCartaoEDIVO
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            With oArquivoEDIDAL
                oDataReader = ._obterResumoEletronicoCartaoEDI(Me.BDados, CdCgcCpf, IdResumoEletronicoCartaoEDI, True)
            End With

            While oDataReader.Read
                With oResumoEletronicoCartaoEDIVO
                    If IsDBNull(oDataReader("Id_ResumoEletronicoCartaoEDI")) = False Then .IdResumoEletronicoCartaoEDI = oDataReader("Id_ResumoEletronicoCartaoEDI") Else .IdResumoEletronicoCartaoEDI = Nothing
                    If IsDBNull(oDataReader("Cd_AdministradoraCartaoEDI")) = False Then .CdAdministradoraCartaoEDI = oDataReader("Cd_AdministradoraCartaoEDI") Else .CdAdministradoraCartaoEDI = Nothing
                    If IsDBNull(oDataReader("No_SequenciaArquivo")) = False Then .NoSequenciaArquivo = oDataReader("No_SequenciaArquivo") Else .NoSequenciaArquivo = Nothing
                    If IsDBNull(oDataReader("Nm_AdministradoraCartao")) = False Then .NmAdministradoraCartao = oDataReader("Nm_AdministradoraCartao") Else .NmAdministradoraCartao = 0
                    If IsDBNull(oDataReader("Nm_Bandeira")) = False Then .NmBandeira = oDataReader("Nm_Bandeira") Else .NmBandeira = String.Empty
                    If IsDBNull(oDataReader("No_TipoResumoVenda")) = False Then .NoTipoResumoVenda = oDataReader("No_TipoResumoVenda") Else .NoTipoResumoVenda = Nothing
                    If IsDBNull(oDataReader("Ds_TipoResumoVenda")) = False Then .DsTipoResumoVenda = oDataReader("Ds_TipoResumoVenda") Else .DsTipoResumoVenda = String.Empty
                    If IsDBNull(oDataReader("No_Estabelecimento")) = False Then .NoEstabelecimento = oDataReader("No_Estabelecimento") Else .NoEstabelecimento = 0
                    If IsDBNull(oDataReader("Id_ArquivoEDI")) = False Then .IdArquivoEDI = oDataReader("Id_ArquivoEDI") Else .IdArquivoEDI = Nothing
                    If IsDBNull(oDataReader("No_ResumoDeVenda")) = False Then .NoResumoDeVenda = oDataReader("No_ResumoDeVenda") Else .NoResumoDeVenda = Nothing

                    If IsDBNull(oDataReader("No_Banco")) = False Then .NoBanco = oDataReader("No_Banco") Else .NoBanco = Nothing
                    If IsDBNull(oDataReader("No_Agencia")) = False Then .NoAgencia = oDataReader("No_Agencia") Else .NoAgencia = Nothing
                    If IsDBNull(oDataReader("No_Conta")) = False Then
                        Dim strConta As String = oDataReader("No_Conta")
                        ' Same Integer-range handling of No_Conta as in
                        ' ObterResumoEletronicoCartaoEDI.
                        If strConta > 2147483647 Then
                            .NoConta = CInt(strConta.Substring(1, 9))
                        Else
                            .NoConta = strConta
                        End If

                    Else
                        .NoConta = Nothing
                    End If
                    If IsDBNull(oDataReader("Dt_ResumoVenda")) = False Then .DtResumoVenda = oDataReader("Dt_ResumoVenda") Else .DtResumoVenda = Nothing
                    If IsDBNull(oDataReader("Qt_ComprovanteVendaAceito")) = False Then .QtComprovanteVendaAceito = oDataReader("Qt_ComprovanteVendaAceito") Else .QtComprovanteVendaAceito = Nothing
                    If IsDBNull(oDataReader("Qt_ComprovanteVendaRejeitado")) = False Then .QtComprovanteVendaRejeitado = oDataReader("Qt_ComprovanteVendaRejeitado") Else .QtComprovanteVendaRejeitado = Nothing
                    If IsDBNull(oDataReader("Vl_Bruto")) = False Then .VlBruto = oDataReader("Vl_Bruto") Else .VlBruto = Nothing
                    If IsDBNull(oDataReader("Vl_Rejeitado")) = False Then .VlRejeitado = oDataReader("Vl_Rejeitado") Else .VlRejeitado = Nothing
                    If IsDBNull(oDataReader("Vl_Desconto")) = False Then .VlDesconto = oDataReader("Vl_Desconto") Else .VlDesconto = Nothing
                    If IsDBNull(oDataReader("Vl_Liquido")) = False Then .VlLiquido = oDataReader("Vl_Liquido") Else .VlLiquido = Nothing
                    If IsDBNull(oDataReader("Dt_Credito")) = False Then .DtCredito = oDataReader("Dt_Credito") Else .DtCredito = Nothing
                    If IsDBNull(oDataReader("Dt_CapturaTransacao")) = False Then .DtCapturaTransacao = oDataReader("Dt_CapturaTransacao") Else .DtCapturaTransacao = Nothing
                    If IsDBNull(oDataReader("Dt_EmissaoArquivo")) = False Then .DtEmissaoArquivo = oDataReader("Dt_EmissaoArquivo") Else .DtEmissaoArquivo = Nothing
                    If IsDBNull(oDataReader("Tx_Comissao")) = False Then .TxComissao = oDataReader("Tx_Comissao") Else .TxComissao = Nothing
                    If IsDBNull(oDataReader("Tx_Garantia")) = False Then .TxGarantia = oDataReader("Tx_Garantia") Else .TxGarantia = String.Empty
                    If IsDBNull(oDataReader("Ic_Duplicado")) = False Then .IcDuplicado = oDataReader("Ic_Duplicado") Else .IcDuplicado = Nothing
                End With
            End While
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try
        Return oResumoEletronicoCartaoEDIVO
    End Function

    ''' <summary>
    ''' Sale-level rows for one summary, read through _obterExtratoEletronicoVendaCartaoEDI with
    ''' True, one VO per row, after a Consultar check.
    ''' </summary>
    Public Function ObterExtratoEletronicoVendaCartaoEDI(ByVal CdCgcCpf As String,
                                                 ByVal IdResumoEletronicoCartaoEDI As Integer) As List(Of ResumoEletronicoCartaoEDIVO)
        Dim oArquivoEDIDAL As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oLsResumoEletronicoCartaoEDIVO As New List(Of ResumoEletronicoCartaoEDIVO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            With oArquivoEDIDAL
                oDataReader = ._obterExtratoEletronicoVendaCartaoEDI(Me.BDados, CdCgcCpf, IdResumoEletronicoCartaoEDI, True)
            End With

            While oDataReader.Read
                Dim oResumoEletronicoCartaoEDIVO As New ResumoEletronicoCartaoEDIVO
                With oResumoEletronicoCartaoEDIVO
                    If IsDBNull(oDataReader("Id_ResumoEletronicoCartaoEDI")) = False Then .IdResumoEletronicoCartaoEDI = oDataReader("Id_ResumoEletronicoCartaoEDI") Else .IdResumoEletronicoCartaoEDI = Nothing
                    If IsDBNull(oDataReader("Id_LancamentoEDI")) = False Then .IdLancamentoEDI = oDataReader("Id_LancamentoEDI") Else .IdLancamentoEDI = Nothing
                    If IsDBNull(oDataReader("Ds_Terminal")) = False Then .DsTerminal = oDataReader("Ds_Terminal") Else .DsTerminal = String.Empty
                    If IsDBNull(oDataReader("Ds_TipoCaptura")) = False Then .DsTipoCaptura = oDataReader("Ds_TipoCaptura") Else .DsTipoCaptura = String.Empty
                    If IsDBNull(oDataReader("Ds_NumeroCartao")) = False Then .DsNumeroCartao = oDataReader("Ds_NumeroCartao") Else .DsNumeroCartao = String.Empty
                    ' The receipt column Ds_ComprovanteVenda is stored in NoTransacao.
                    If IsDBNull(oDataReader("Ds_ComprovanteVenda")) = False Then .NoTransacao = oDataReader("Ds_ComprovanteVenda") Else .NoTransacao = Nothing
                    If IsDBNull(oDataReader("Ds_Autorizacao")) = False Then .DsAutorizacao = oDataReader("Ds_Autorizacao") Else .DsAutorizacao = String.Empty
                    If IsDBNull(oDataReader("Ds_MotivoRejeicao")) = False Then .DsMotivoRejeicao = oDataReader("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
                    If IsDBNull(oDataReader("Dt_ComprovanteVenda")) = False Then .DtComprovanteVenda = oDataReader("Dt_ComprovanteVenda") Else .DtComprovanteVenda = Nothing
                    If IsDBNull(oDataReader("Vl_ComprovanteVenda")) = False Then .VlComprovanteVenda = oDataReader("Vl_ComprovanteVenda") Else .VlComprovanteVenda = Nothing
                    If IsDBNull(oDataReader("Vl_Desconto")) = False Then .VlDesconto = oDataReader("Vl_Desconto") Else .VlDesconto = Nothing
                    If IsDBNull(oDataReader("Vl_Liquido")) = False Then .VlLiquido = oDataReader("Vl_Liquido") Else .VlLiquido = Nothing
                    If IsDBNull(oDataReader("Ic_Duplicado")) = False Then .IcDuplicado = oDataReader("Ic_Duplicado") Else .IcDuplicado = Nothing
                End With
                oLsResumoEletronicoCartaoEDIVO.Add(oResumoEletronicoCartaoEDIVO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
                oDataReader = Nothing
            End If
        End Try
        Return oLsResumoEletronicoCartaoEDIVO
    End Function

    ''' <summary>
    ''' Same mapping with no permission check, over
    ''' _obterExtratoEletronicoVendaCartaoEDIDepoisDaPesquisa, which supplies No_Transacao for
    ''' NoTransacao instead of Ds_ComprovanteVenda.
    ''' </summary>
    Public Function ObterExtratoEletronicoVendaCartaoEDIDepisDaPequisa(ByVal CdCgcCpf As String,
                                             ByVal IdResumoEletronicoCartaoEDI As Integer) As List(Of ResumoEletronicoCartaoEDIVO)
        Dim oArquivoEDIDAL As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oLsResumoEletronicoCartaoEDIVO As New List(Of ResumoEletronicoCartaoEDIVO)
        Try
            Me.BDados.AbrirConexao()
            With oArquivoEDIDAL
                oDataReader = ._obterExtratoEletronicoVendaCartaoEDIDepoisDaPesquisa(Me.BDados, CdCgcCpf, IdResumoEletronicoCartaoEDI)
            End With

            While oDataReader.Read
                Dim oResumoEletronicoCartaoEDIVO As New ResumoEletronicoCartaoEDIVO
                With oResumoEletronicoCartaoEDIVO
                    If IsDBNull(oDataReader("Id_ResumoEletronicoCartaoEDI")) = False Then .IdResumoEletronicoCartaoEDI = oDataReader("Id_ResumoEletronicoCartaoEDI") Else .IdResumoEletronicoCartaoEDI = Nothing
                    If IsDBNull(oDataReader("Id_LancamentoEDI")) = False Then .IdLancamentoEDI = oDataReader("Id_LancamentoEDI") Else .IdLancamentoEDI = Nothing
                    If IsDBNull(oDataReader("Ds_Terminal")) = False Then .DsTerminal = oDataReader("Ds_Terminal") Else .DsTerminal = String.Empty
                    If IsDBNull(oDataReader("Ds_TipoCaptura")) = False Then .DsTipoCaptura = oDataReader("Ds_TipoCaptura") Else .DsTipoCaptura = String.Empty
                    If IsDBNull(oDataReader("Ds_NumeroCartao")) = False Then .DsNumeroCartao = oDataReader("Ds_NumeroCartao") Else .DsNumeroCartao = String.Empty
                    If IsDBNull(oDataReader("No_Transacao")) = False Then .NoTransacao = oDataReader("No_Transacao") Else .NoTransacao = Nothing
                    If IsDBNull(oDataReader("Ds_Autorizacao")) = False Then .DsAutorizacao = oDataReader("Ds_Autorizacao") Else .DsAutorizacao = String.Empty
                    If IsDBNull(oDataReader("Ds_MotivoRejeicao")) = False Then .DsMotivoRejeicao = oDataReader("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
                    If IsDBNull(oDataReader("Dt_ComprovanteVenda")) = False Then .DtComprovanteVenda = oDataReader("Dt_ComprovanteVenda") Else .DtComprovanteVenda = Nothing
                    If IsDBNull(oDataReader("Vl_ComprovanteVenda")) = False Then .VlComprovanteVenda = oDataReader("Vl_ComprovanteVenda") Else .VlComprovanteVenda = Nothing
                    If IsDBNull(oDataReader("Vl_Desconto")) = False Then .VlDesconto = oDataReader("Vl_Desconto") Else .VlDesconto = Nothing
                    If IsDBNull(oDataReader("Vl_Liquido")) = False Then .VlLiquido = oDataReader("Vl_Liquido") Else .VlLiquido = Nothing
                    If IsDBNull(oDataReader("Ic_Duplicado")) = False Then .IcDuplicado = oDataReader("Ic_Duplicado") Else .IcDuplicado = Nothing
                End With
                oLsResumoEletronicoCartaoEDIVO.Add(oResumoEletronicoCartaoEDIVO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
                oDataReader = Nothing
            End If
        End Try
        Return oLsResumoEletronicoCartaoEDIVO
    End Function

    ''' <summary>
    ''' Adjustments of one summary, keyed by administrator, establishment, file id and summary id,
    ''' with no permission check.
    ''' </summary>
    Public Function ObterAjusteEDI(ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer, ByVal IdArquivoEDI As Integer, ByVal IdResumoDeVenda As Integer) As List(Of AjusteEDIVO)

        Dim oArquivoEDIDAL As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL
        Dim oDataReader As DbDataReader = Nothing
        Dim oLsAjusteEDIVO As New List(Of AjusteEDIVO)

        Try
            Me.BDados.AbrirConexao()
            With oArquivoEDIDAL
                oDataReader = ._obterAjusteEDI(Me.BDados, IdAdministradoraCartao, NoEstabelecimento, IdArquivoEDI, IdResumoDeVenda)
            End With

            While oDataReader.Read
                Dim oAjusteEDIVO As New AjusteEDIVO
                With oAjusteEDIVO
                    If IsDBNull(oDataReader("IdAdministradoraCartao")) = False Then .IdAdministradoraCartao = oDataReader("IdAdministradoraCartao") Else .IdAdministradoraCartao = Nothing
                    If IsDBNull(oDataReader("NoEstabelecimento")) = False Then .NoEstabelecimento = oDataReader("NoEstabelecimento") Else .NoEstabelecimento = Nothing
                    If IsDBNull(oDataReader("IdArquivoEDI")) = False Then .IdArquivoEDI = oDataReader("IdArquivoEDI") Else .IdArquivoEDI = Nothing
                    If IsDBNull(oDataReader("IdResumoDeVenda")) = False Then .IdResumoDeVenda = oDataReader("IdResumoDeVenda") Else .IdResumoDeVenda = Nothing
                    If IsDBNull(oDataReader("IdTipoAjusteEDI")) = False Then .IdTipoAjusteEDI = oDataReader("IdTipoAjusteEDI") Else .IdTipoAjusteEDI = Nothing
                    If IsDBNull(oDataReader("IdAjusteEDI")) = False Then .IdAjusteEDI = oDataReader("IdAjusteEDI") Else .IdAjusteEDI = Nothing
                    If IsDBNull(oDataReader("DsTipoAjusteEDI")) = False Then .DsTipoAjusteEDI = oDataReader("DsTipoAjusteEDI") Else .DsTipoAjusteEDI = String.Empty
                    If IsDBNull(oDataReader("DsNumeroDocumento")) = False Then .DsNumeroDocumento = oDataReader("DsNumeroDocumento") Else .DsNumeroDocumento = String.Empty
                    If IsDBNull(oDataReader("VlAjusteEDI")) = False Then .VlAjusteEDI = oDataReader("VlAjusteEDI") Else .VlAjusteEDI = Nothing
                    If IsDBNull(oDataReader("NoTipoAjusteEDI")) = False Then .NoTipoAjusteEDI = oDataReader("NoTipoAjusteEDI") Else .NoTipoAjusteEDI = Nothing
                    If IsDBNull(oDataReader("DtSolicitacaoCancelamento")) = False Then .DtSolicitacaoCancelamento = oDataReader("DtSolicitacaoCancelamento") Else .DtSolicitacaoCancelamento = Nothing
                    If IsDBNull(oDataReader("DsNumeroCartao")) = False Then .DsNumeroCartao = oDataReader("DsNumeroCartao") Else .DsNumeroCartao = String.Empty
                    If IsDBNull(oDataReader("NoResumoDeVendaOriginal")) = False Then .NoResumoDeVendaOriginal = oDataReader("NoResumoDeVendaOriginal") Else .NoResumoDeVendaOriginal = Nothing
                    ' This column alone defaults to 0 on NULL; the other non-text columns of this
                    ' query default to Nothing.
                    If IsDBNull(oDataReader("DsComprovanteVendaOriginal")) = False Then .DsComprovanteVendaOriginal = oDataReader("DsComprovanteVendaOriginal") Else .DsComprovanteVendaOriginal = 0
                    If IsDBNull(oDataReader("DtTransacaoOriginal")) = False Then .DtTransacaoOriginal = oDataReader("DtTransacaoOriginal") Else .DtTransacaoOriginal = Nothing
                    If IsDBNull(oDataReader("DsTerminal")) = False Then .DsTerminal = oDataReader("DsTerminal") Else .DsTerminal = String.Empty
                    If IsDBNull(oDataReader("DtPagamentoOriginal")) = False Then .DtPagamentoOriginal = oDataReader("DtPagamentoOriginal") Else .DtPagamentoOriginal = Nothing
                End With
                oLsAjusteEDIVO.Add(oAjusteEDIVO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
                oDataReader = Nothing
            End If
        End Try
        Return oLsAjusteEDIVO
    End Function

    ''' <summary>
    ''' Inserts the header at most once for a run of the same file number, then the summary if its
    ''' DsIdentificadorUnico is not blank. It returns the id of the header in use and also writes
    ''' that id back into the object.
    ''' </summary>
    Private Function _incluirArquivoEDI(ByVal ArquivoEDIBO As ArquivoEDIBO, ByVal ResumoDeVendaEDIBO As ResumoDeVendaEDIBO, ByVal ListComprovanteDeVendaEDIBO As List(Of ComprovanteDeVendaEDIBO), ByVal ListAjusteEDIBO As List(Of AjusteEDIBO)) As Integer

        With ArquivoEDIBO

            .DefinirBDados(Me.BDados)
            ' Zeroed so that _incluir creates a new row instead of reusing an id left from an
            ' earlier pass.
            .IdArquivoEDI = 0
            ' Consecutive calls with the same NoAquivoEDI share one header: the first inserts it
            ' and records the number, and later calls skip the insert and reuse
            ' _IdAquivoEDIIncluso. A different number starts a new header, and returning to an
            ' earlier number inserts again.
            If _noUltimoArquivoEDI <> .NoAquivoEDI Then
                _IdAquivoEDIIncluso = ._incluir()
                _noUltimoArquivoEDI = .NoAquivoEDI
            End If

            ' Summaries with an empty or whitespace identifier are not stored, and their receipts
            ' and adjustments are skipped with them.
            If ResumoDeVendaEDIBO IsNot Nothing AndAlso (String.IsNullOrEmpty(ResumoDeVendaEDIBO.DsIdentificadorUnico) = False And String.IsNullOrWhiteSpace(ResumoDeVendaEDIBO.DsIdentificadorUnico) = False) Then
                _incluirResumoDeVendaEDI(.IdAdministradoraCartao, .NoEstabelecimento, _IdAquivoEDIIncluso, ResumoDeVendaEDIBO, ListComprovanteDeVendaEDIBO, ListAjusteEDIBO)
            End If

            ' Whether inserted now or earlier, the object ends up carrying the header id its rows
            ' were attached to.
            .IdArquivoEDI = _IdAquivoEDIIncluso

        End With

        Return _IdAquivoEDIIncluso

    End Function

    ''' <summary>
    ''' Inserts the summary under the given header keys. Only if that insert returns a positive id
    ''' are the adjustments and then the receipts inserted under it. IdResumoDeVenda is reset to 0
    ''' first, which lets the same object be inserted again for the next instalment.
    ''' </summary>
    Private Sub _incluirResumoDeVendaEDI(ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer, ByVal IdArquivoEDI As Integer, ByVal ResumoDeVendaEDIBO As ResumoDeVendaEDIBO, ByVal ListComprovanteDeVendaEDIBO As List(Of ComprovanteDeVendaEDIBO), ByVal ListAjusteEDIBO As List(Of AjusteEDIBO))

        If ResumoDeVendaEDIBO IsNot Nothing Then

            With ResumoDeVendaEDIBO
                Dim IdResumoDeVendaEDI As Integer
                .DefinirBDados(Me.BDados)
                .IdAdministradoraCartao = IdAdministradoraCartao
                .NoEstabelecimento = NoEstabelecimento
                .IdArquivoEDI = IdArquivoEDI
                .IdResumoDeVenda = 0
                IdResumoDeVendaEDI = ._incluir()
                If IdResumoDeVendaEDI > 0 Then
                    _incluirAjusteEDI(IdAdministradoraCartao, NoEstabelecimento, IdArquivoEDI, IdResumoDeVendaEDI, ListAjusteEDIBO)
                    ' The With-block keys were just set from the parameters, so they match the
                    ' keys given to the adjustments.
                    _incluirComprovanteDeVendaEDI(.IdAdministradoraCartao, .NoEstabelecimento, .IdArquivoEDI, IdResumoDeVendaEDI, ListComprovanteDeVendaEDIBO)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Stamps each receipt with the parent keys, zeroes its own id and inserts it; an empty list
    ''' inserts nothing. The objects are shared across instalment passes, so their keys are
    ''' overwritten on each pass.
    ''' </summary>
    Private Sub _incluirComprovanteDeVendaEDI(ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer, ByVal IdArquivoEDI As Integer, ByVal IdResumoDeVenda As Integer, ByVal ListComprovanteDeVendaEDIBO As List(Of ComprovanteDeVendaEDIBO))

        Dim IdComprovanteVenda As Integer

        For Each oComprovanteDeVendaEDIBO In ListComprovanteDeVendaEDIBO

            With oComprovanteDeVendaEDIBO
                .DefinirBDados(Me.BDados)
                .IdAdministradoraCartao = IdAdministradoraCartao
                .NoEstabelecimento = NoEstabelecimento
                .IdArquivoEDI = IdArquivoEDI
                .IdResumoDeVenda = IdResumoDeVenda
                .IdComprovanteVenda = 0
                IdComprovanteVenda = ._incluir()

            End With
        Next

    End Sub

    ''' <summary>
    ''' Same pattern for the instalments of one receipt, also stamping the receipt id; each item is
    ''' inserted with the database bound just before.
    ''' </summary>
    Private Sub _incluirParcelaComprovanteDeVendaEDI(ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer, ByVal IdArquivoEDI As Integer, ByVal IdResumoDeVenda As Integer, ByVal IdComprovanteVenda As Integer, ByVal ListParcelaComprovanteDeVendaEDIBO As List(Of ParcelaComprovanteDeVendaEDIBO))
        For Each oParcelaComprovanteDeVendaEDIBO In ListParcelaComprovanteDeVendaEDIBO

            With oParcelaComprovanteDeVendaEDIBO
                .DefinirBDados(Me.BDados)
                .IdAdministradoraCartao = IdAdministradoraCartao
                .NoEstabelecimento = NoEstabelecimento
                .IdArquivoEDI = IdArquivoEDI
                .IdResumoDeVenda = IdResumoDeVenda
                .IdComprovanteVenda = IdComprovanteVenda
                ._incluir()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Stamps each adjustment with the parent keys, zeroes its id so a new row is created, and
    ''' inserts it. ListAjusteEDIBO must not be Nothing, because it is enumerated directly.
    ''' </summary>
    Private Sub _incluirAjusteEDI(ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer, ByVal IdArquivoEDI As Integer, ByVal IdResumoDeVenda As Integer, ByVal ListAjusteEDIBO As List(Of AjusteEDIBO))
        For Each oAjusteEDIBO In ListAjusteEDIBO

            With oAjusteEDIBO
                .DefinirBDados(Me.BDados)
                .IdAdministradoraCartao = IdAdministradoraCartao
                .NoEstabelecimento = NoEstabelecimento
                .IdArquivoEDI = IdArquivoEDI
                .IdResumoDeVenda = IdResumoDeVenda
                .IdTipoAjusteEDI = oAjusteEDIBO.IdTipoAjusteEDI
                .IdAjusteEDI = 0
                .DsNumeroDocumento = oAjusteEDIBO.DsNumeroDocumento
                .VlAjusteEDI = oAjusteEDIBO.VlAjusteEDI
                .NoTipoAjusteEDI = oAjusteEDIBO.NoTipoAjusteEDI
                .DtSolicitacaoCancelamento = oAjusteEDIBO.DtSolicitacaoCancelamento
                .DsNumeroCartao = oAjusteEDIBO.DsNumeroCartao
                .NoResumoDeVendaOriginal = oAjusteEDIBO.NoResumoDeVendaOriginal
                .DsComprovanteVendaOriginal = oAjusteEDIBO.DsComprovanteVendaOriginal
                .DtTransacaoOriginal = oAjusteEDIBO.DtTransacaoOriginal
                .DsTerminal = oAjusteEDIBO.DsTerminal
                .DtPagamentoOriginal = oAjusteEDIBO.DtPagamentoOriginal
                ._incluir()
            End With
        Next

    End Sub

End Class
