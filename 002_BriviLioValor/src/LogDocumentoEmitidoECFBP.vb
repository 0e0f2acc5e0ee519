' Provides read, save, insert, update and delete operations for LogDocumentoEmitidoECF records.
' Reads get a data reader from the ILogDocumentoEmitidoECFDAL built by FabricaDeDados and map each
' row into a LogDocumentoEmitidoECFBO. Writes pass the BancoDeDados to each BO and then call the
' BO's own _salvar, _incluir, _alterar or _excluir. Every method shares the BancoDeDados and
' UsuarioVO set by a constructor. Public methods open the connection, ask _acessoPermitido about
' the operation, do the work and close the connection in Finally. The Friend _consultar and _obter
' skip the open and close, and the list Salvar and Excluir wrap their items in one
' TransactionScope.
Imports BriviLio.Valor.Comum
Public Class LogDocumentoEmitidoECFBP

    ''' <summary>
    ''' Set once by a constructor and shared by every method. It supplies the connection opened and
    ''' closed around each public call and is passed to each BO that is created or saved.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The logged-in user's data, passed with BDados to Contexto._obterUsuario whenever
    ''' _acessoPermitido runs.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#Region "Construtor"

    ''' <summary>
    ''' Always throws, so an instance can only be built with an explicit module or an existing
    ''' BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LogDocumentoEmitidoECFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that a caller in the same assembly already holds. Both objects then
    ''' share one connection object instead of this class creating its own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the chosen module, always with an empty second argument.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Only the eleven modules listed below get a BancoDeDados. The Select has no Case Else, so
        ' any other ModuloSistema value leaves _BDados as Nothing, while _usuarioVO is still
        ' assigned.
        Select Case NoModuloSistema

            Case Enumerador.ModuloSistema.Bancario
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Bancario, "")

            Case Enumerador.ModuloSistema.Especifico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Especifico, "")

            Case Enumerador.ModuloSistema.FiscalContabil
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FiscalContabil, "")

            Case Enumerador.ModuloSistema.Frota
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Frota, "")

            Case Enumerador.ModuloSistema.Pessoal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Pessoal, "")

            Case Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")

            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")

            Case Enumerador.ModuloSistema.DFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.DFe, "")

            Case Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")

            Case Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSe, "")

            Case Enumerador.ModuloSistema.Ponto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Ponto, "")

        End Select
        _usuarioVO = UsuarioVO

    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Every method reads the connection through this property, never directly through _BDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Delegates"

    Public Delegate Sub AndamentoLogDocumentoEmitidoECFEventHandler(ByVal DsAndamento As String)

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Progress notification that carries one string per raise, with the signature of the delegate
    ''' above.
    ''' </summary>
    Public Event AndamentoLogDocumentoEmitidoECF As AndamentoLogDocumentoEmitidoECFEventHandler

#End Region

#Region "Metodos Núcleos"
    ''' <summary>
    ''' Consulta uma coleção de LogDocumentoEmitidoECFBO
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Parametro Cd_PessoaUsuaria da tabela LogDocumentoEmitidoECF</param>
    ''' <returns>List(Of LogDocumentoEmitidoECFBO)</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As Date = Nothing, Optional ByVal NoCOO As Integer = 0, Optional ByVal NoImpressora As Byte = 0) As List(Of LogDocumentoEmitidoECFBO)

        ' Builds a data-access object through FabricaDeDados on every call. Nothing is cached
        ' between calls.
        Dim LogDocumentoEmitidoECFDAL As ILogDocumentoEmitidoECFDAL = FabricaDeDados.FabricarLogDocumentoEmitidoECFDAL()
        ' Starts as Nothing so the Finally block can tell whether the DAL ever returned a reader
        ' before a failure.
        Dim dtrConsulta As Data.Common.DbDataReader = Nothing
        Dim logs As New List(Of LogDocumentoEmitidoECFBO)
        Dim log As LogDocumentoEmitidoECFBO

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto._obterUsuario with this same BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The four filters reach the DAL exactly as received, default 0 and Nothing values
            ' included. Row selection is decided inside the DAL.
            dtrConsulta = LogDocumentoEmitidoECFDAL._consultar(BDados, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora)

            ' Each row becomes one new BO bound to BDados. Columns holding DBNull fall back to
            ' defaults: 0 for the numeric fields, String.Empty for DsTipoDocumento, and the type
            ' default (Nothing) for the dates and Ic flags.
            Do While dtrConsulta.Read()
                log = New LogDocumentoEmitidoECFBO(BDados)
                With log
                    If dtrConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dtrConsulta("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If dtrConsulta("Ds_TipoDocumento") IsNot DBNull.Value Then
                        .DsTipoDocumento = dtrConsulta("Ds_TipoDocumento")
                    Else
                        .DsTipoDocumento = String.Empty
                    End If

                    If dtrConsulta("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = dtrConsulta("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If dtrConsulta("Dt_Fim") IsNot DBNull.Value Then
                        .DtFim = dtrConsulta("Dt_Fim")
                    Else
                        .DtFim = Nothing
                    End If

                    If dtrConsulta("Dt_Inicio") IsNot DBNull.Value Then
                        .DtInicio = dtrConsulta("Dt_Inicio")
                    Else
                        .DtInicio = Nothing
                    End If

                    If dtrConsulta("Ic_Sangria") IsNot DBNull.Value Then
                        .IcSangria = dtrConsulta("Ic_Sangria")
                    Else
                        .IcSangria = Nothing
                    End If

                    If dtrConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dtrConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If dtrConsulta("Ic_Suprimento") IsNot DBNull.Value Then
                        .IcSuprimento = dtrConsulta("Ic_Suprimento")
                    Else
                        .IcSuprimento = Nothing
                    End If

                    If dtrConsulta("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = dtrConsulta("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = 0
                    End If

                    If dtrConsulta("No_ContadorCDC") IsNot DBNull.Value Then
                        .NoContadorCDC = dtrConsulta("No_ContadorCDC")
                    Else
                        .NoContadorCDC = 0
                    End If

                    If dtrConsulta("No_ContadorGNF") IsNot DBNull.Value Then
                        .NoContadorGNF = dtrConsulta("No_ContadorGNF")
                    Else
                        .NoContadorGNF = 0
                    End If

                    If dtrConsulta("No_ContadorGRG") IsNot DBNull.Value Then
                        .NoContadorGRG = dtrConsulta("No_ContadorGRG")
                    Else
                        .NoContadorGRG = 0
                    End If

                    If dtrConsulta("No_COO") IsNot DBNull.Value Then
                        .NoCOO = dtrConsulta("No_COO")
                    Else
                        .NoCOO = 0
                    End If

                    If dtrConsulta("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = dtrConsulta("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If dtrConsulta("Vl_Documento") IsNot DBNull.Value Then
                        .VlDocumento = dtrConsulta("Vl_Documento")
                    Else
                        ' A NULL Vl_Documento is stored as zero, so a missing value and a real
                        ' zero look the same on the BO.
                        .VlDocumento = 0.00
                    End If

                    If dtrConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dtrConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                logs.Add(log)
            Loop

        Catch ex As Exception
            ' Any failure, including the permission exception, propagates to the caller, and the
            ' Finally below still runs.
            Throw ex
        Finally
            ' Runs on success and on failure, so a failed query still releases the connection
            ' opened above.
            BDados.FecharConexao()
            If dtrConsulta IsNot Nothing Then dtrConsulta.Close()
        End Try

        ' When the reader yields no rows, this is an empty list, not Nothing.
        Return logs

    End Function

    ''' <summary>
    ''' Obtem um item de LogDocumentoEmitidoECFBO
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Chave CdPessoaUsuaria da tabela LogDocumentoEmitidoECF</param>
    ''' <returns>LogDocumentoEmitidoECFBO</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCOO As Integer, ByRef NoImpressora As Byte) As LogDocumentoEmitidoECFBO

        ' Refuses a lookup only when all four keys hold their defaults. With 0, Nothing (the Date
        ' default), 0 and 0 it throws; with NoCOO = 15 and the others at default it proceeds. And
        ' evaluates every operand here.
        If CdPessoaUsuaria = 0 And DtEmissao = Nothing And NoCOO = 0 And NoImpressora = 0 Then
            Throw New Exception("Erro na consulta da LogDocumentoEmitidoECF, não foi informado o código para pesquisa")
        End If

        Dim LogDocumentoEmitidoECFDAL As ILogDocumentoEmitidoECFDAL = FabricaDeDados.FabricarLogDocumentoEmitidoECFDAL()
        ' As a local reference it is already Nothing without an initializer, so the Nothing test
        ' in Finally works if the DAL call never returns.
        Dim dtrConsulta As Data.Common.DbDataReader
        Dim log As LogDocumentoEmitidoECFBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrConsulta = LogDocumentoEmitidoECFDAL._obter(BDados, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora)

            ' Only the first row is read. Any further rows from _obter are ignored.
            If dtrConsulta.Read() Then
                log = New LogDocumentoEmitidoECFBO(BDados)
                With log
                    If dtrConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dtrConsulta("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If dtrConsulta("Ds_TipoDocumento") IsNot DBNull.Value Then
                        .DsTipoDocumento = dtrConsulta("Ds_TipoDocumento")
                    Else
                        .DsTipoDocumento = String.Empty
                    End If

                    If dtrConsulta("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = dtrConsulta("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If dtrConsulta("Dt_Fim") IsNot DBNull.Value Then
                        .DtFim = dtrConsulta("Dt_Fim")
                    Else
                        .DtFim = Nothing
                    End If

                    If dtrConsulta("Dt_Inicio") IsNot DBNull.Value Then
                        .DtInicio = dtrConsulta("Dt_Inicio")
                    Else
                        .DtInicio = Nothing
                    End If

                    If dtrConsulta("Ic_Sangria") IsNot DBNull.Value Then
                        .IcSangria = dtrConsulta("Ic_Sangria")
                    Else
                        .IcSangria = Nothing
                    End If

                    If dtrConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dtrConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If dtrConsulta("Ic_Suprimento") IsNot DBNull.Value Then
                        .IcSuprimento = dtrConsulta("Ic_Suprimento")
                    Else
                        .IcSuprimento = Nothing
                    End If

                    If dtrConsulta("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = dtrConsulta("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = 0
                    End If

                    If dtrConsulta("No_ContadorCDC") IsNot DBNull.Value Then
                        .NoContadorCDC = dtrConsulta("No_ContadorCDC")
                    Else
                        .NoContadorCDC = 0
                    End If

                    If dtrConsulta("No_ContadorGNF") IsNot DBNull.Value Then
                        .NoContadorGNF = dtrConsulta("No_ContadorGNF")
                    Else
                        .NoContadorGNF = 0
                    End If

                    If dtrConsulta("No_ContadorGRG") IsNot DBNull.Value Then
                        .NoContadorGRG = dtrConsulta("No_ContadorGRG")
                    Else
                        .NoContadorGRG = 0
                    End If

                    If dtrConsulta("No_COO") IsNot DBNull.Value Then
                        .NoCOO = dtrConsulta("No_COO")
                    Else
                        .NoCOO = 0
                    End If

                    If dtrConsulta("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = dtrConsulta("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If dtrConsulta("Vl_Documento") IsNot DBNull.Value Then
                        .VlDocumento = dtrConsulta("Vl_Documento")
                    Else
                        .VlDocumento = 0.00
                    End If

                    If dtrConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dtrConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dtrConsulta IsNot Nothing Then dtrConsulta.Close()
        End Try

        ' Nothing when no row matched, so callers must test the result before using it.
        Return log

    End Function

    ''' <summary>
    ''' Consulta uma coleção de LogDocumentoEmitidoECFBO
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Parametro Cd_PessoaUsuaria da tabela LogDocumentoEmitidoECF</param>
    ''' <returns>List(Of LogDocumentoEmitidoECFBO)</returns>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As Date = Nothing, Optional ByVal NoCOO As Integer = 0, Optional ByVal NoImpressora As Byte = 0) As List(Of LogDocumentoEmitidoECFBO)

        Dim LogDocumentoEmitidoECFDAL As ILogDocumentoEmitidoECFDAL = FabricaDeDados.FabricarLogDocumentoEmitidoECFDAL()
        Dim dtrConsulta As Data.Common.DbDataReader = Nothing
        Dim logs As New List(Of LogDocumentoEmitidoECFBO)
        Dim log As LogDocumentoEmitidoECFBO

        Try

            ' The permission check still runs even though the caller manages the connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrConsulta = LogDocumentoEmitidoECFDAL._consultar(BDados, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora)

            Do While dtrConsulta.Read()
                log = New LogDocumentoEmitidoECFBO(BDados)
                With log
                    If dtrConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dtrConsulta("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If dtrConsulta("Ds_TipoDocumento") IsNot DBNull.Value Then
                        .DsTipoDocumento = dtrConsulta("Ds_TipoDocumento")
                    Else
                        .DsTipoDocumento = String.Empty
                    End If

                    If dtrConsulta("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = dtrConsulta("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If dtrConsulta("Dt_Fim") IsNot DBNull.Value Then
                        .DtFim = dtrConsulta("Dt_Fim")
                    Else
                        .DtFim = Nothing
                    End If

                    If dtrConsulta("Dt_Inicio") IsNot DBNull.Value Then
                        .DtInicio = dtrConsulta("Dt_Inicio")
                    Else
                        .DtInicio = Nothing
                    End If

                    If dtrConsulta("Ic_Sangria") IsNot DBNull.Value Then
                        .IcSangria = dtrConsulta("Ic_Sangria")
                    Else
                        .IcSangria = Nothing
                    End If

                    If dtrConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dtrConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If dtrConsulta("Ic_Suprimento") IsNot DBNull.Value Then
                        .IcSuprimento = dtrConsulta("Ic_Suprimento")
                    Else
                        .IcSuprimento = Nothing
                    End If

                    If dtrConsulta("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = dtrConsulta("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = 0
                    End If

                    If dtrConsulta("No_ContadorCDC") IsNot DBNull.Value Then
                        .NoContadorCDC = dtrConsulta("No_ContadorCDC")
                    Else
                        .NoContadorCDC = 0
                    End If

                    If dtrConsulta("No_ContadorGNF") IsNot DBNull.Value Then
                        .NoContadorGNF = dtrConsulta("No_ContadorGNF")
                    Else
                        .NoContadorGNF = 0
                    End If

                    If dtrConsulta("No_ContadorGRG") IsNot DBNull.Value Then
                        .NoContadorGRG = dtrConsulta("No_ContadorGRG")
                    Else
                        .NoContadorGRG = 0
                    End If

                    If dtrConsulta("No_COO") IsNot DBNull.Value Then
                        .NoCOO = dtrConsulta("No_COO")
                    Else
                        .NoCOO = 0
                    End If

                    If dtrConsulta("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = dtrConsulta("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If dtrConsulta("Vl_Documento") IsNot DBNull.Value Then
                        .VlDocumento = dtrConsulta("Vl_Documento")
                    Else
                        .VlDocumento = 0.00
                    End If

                    If dtrConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dtrConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                logs.Add(log)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection stays open for the caller that opened
            ' it.
            If dtrConsulta IsNot Nothing Then dtrConsulta.Close()
        End Try

        ' Empty list when no row matched.
        Return logs

    End Function

    ''' <summary>
    ''' Obtem um item de LogDocumentoEmitidoECFBO
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Chave CdPessoaUsuaria da tabela LogDocumentoEmitidoECF</param>
    ''' <returns>LogDocumentoEmitidoECFBO</returns>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCOO As Integer, ByRef NoImpressora As Byte) As LogDocumentoEmitidoECFBO

        ' Same guard as Obter: all four keys at their defaults throws before any DAL call.
        If CdPessoaUsuaria = 0 And DtEmissao = Nothing And NoCOO = 0 And NoImpressora = 0 Then
            Throw New Exception("Erro na consulta da LogDocumentoEmitidoECF, não foi informado o código para pesquisa")
        End If

        Dim LogDocumentoEmitidoECFDAL As ILogDocumentoEmitidoECFDAL = FabricaDeDados.FabricarLogDocumentoEmitidoECFDAL()
        Dim dtrConsulta As Data.Common.DbDataReader
        Dim log As LogDocumentoEmitidoECFBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader comes from the caller's already open BDados, and only its first row is
            ' mapped below.
            dtrConsulta = LogDocumentoEmitidoECFDAL._obter(BDados, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora)

            If dtrConsulta.Read() Then
                log = New LogDocumentoEmitidoECFBO(BDados)
                With log
                    If dtrConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dtrConsulta("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If dtrConsulta("Ds_TipoDocumento") IsNot DBNull.Value Then
                        .DsTipoDocumento = dtrConsulta("Ds_TipoDocumento")
                    Else
                        .DsTipoDocumento = String.Empty
                    End If

                    If dtrConsulta("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = dtrConsulta("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If dtrConsulta("Dt_Fim") IsNot DBNull.Value Then
                        .DtFim = dtrConsulta("Dt_Fim")
                    Else
                        .DtFim = Nothing
                    End If

                    If dtrConsulta("Dt_Inicio") IsNot DBNull.Value Then
                        .DtInicio = dtrConsulta("Dt_Inicio")
                    Else
                        .DtInicio = Nothing
                    End If

                    If dtrConsulta("Ic_Sangria") IsNot DBNull.Value Then
                        .IcSangria = dtrConsulta("Ic_Sangria")
                    Else
                        .IcSangria = Nothing
                    End If

                    If dtrConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dtrConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If dtrConsulta("Ic_Suprimento") IsNot DBNull.Value Then
                        .IcSuprimento = dtrConsulta("Ic_Suprimento")
                    Else
                        .IcSuprimento = Nothing
                    End If

                    If dtrConsulta("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = dtrConsulta("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = 0
                    End If

                    If dtrConsulta("No_ContadorCDC") IsNot DBNull.Value Then
                        .NoContadorCDC = dtrConsulta("No_ContadorCDC")
                    Else
                        .NoContadorCDC = 0
                    End If

                    If dtrConsulta("No_ContadorGNF") IsNot DBNull.Value Then
                        .NoContadorGNF = dtrConsulta("No_ContadorGNF")
                    Else
                        .NoContadorGNF = 0
                    End If

                    If dtrConsulta("No_ContadorGRG") IsNot DBNull.Value Then
                        .NoContadorGRG = dtrConsulta("No_ContadorGRG")
                    Else
                        .NoContadorGRG = 0
                    End If

                    If dtrConsulta("No_COO") IsNot DBNull.Value Then
                        .NoCOO = dtrConsulta("No_COO")
                    Else
                        .NoCOO = 0
                    End If

                    If dtrConsulta("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = dtrConsulta("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If dtrConsulta("Vl_Documento") IsNot DBNull.Value Then
                        .VlDocumento = dtrConsulta("Vl_Documento")
                    Else
                        .VlDocumento = 0.00
                    End If

                    If dtrConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dtrConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader only. The connection remains under the caller's control.
            If dtrConsulta IsNot Nothing Then dtrConsulta.Close()
        End Try

        ' Nothing when no row was found.
        Return log

    End Function
    ''' <summary>
    ''' Salva a LogDocumentoEmitidoECFBO
    ''' </summary> 
    ''' <param name="LogDocumentoEmitidoECFBO">LogDocumentoEmitidoECFBO a ser salvo</param>
    Public Sub Salvar(ByRef LogDocumentoEmitidoECFBO As List(Of LogDocumentoEmitidoECFBO))

        Try

            ' The connection is opened before the TransactionScope below is created.
            BDados.AbrirConexao()

            ' Saving a list is checked under "Alterar", not under a separate save permission.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' RequiresNew starts a transaction of its own, separate from any ambient one. If any
            ' item's _salvar throws, Complete is skipped and disposing the scope rolls the whole
            ' batch back.
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                For Each log As LogDocumentoEmitidoECFBO In LogDocumentoEmitidoECFBO

                    ' Items whose FoiAtualizado is False are skipped, so an unchanged list causes
                    ' no save calls at all.
                    If log.FoiAtualizado Then
                        ' Passes this instance's BancoDeDados to the item before its _salvar runs.
                        log.DefinirBDados(BDados)
                        log._salvar()
                    End If

                Next

                ' Reached only after every selected item has saved. This is what lets the scope
                ' commit on dispose.
                escopo.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Salva a LogDocumentoEmitidoECFBO
    ''' </summary> 
    ''' <param name="LogDocumentoEmitidoECFBO">LogDocumentoEmitidoECFBO a ser salvo</param>
    Public Sub Salvar(ByRef LogDocumentoEmitidoECFBO As LogDocumentoEmitidoECFBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Unlike the list overload, this one calls _salvar without checking FoiAtualizado. The
            ' single save runs in its own RequiresNew scope.
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                LogDocumentoEmitidoECFBO.DefinirBDados(BDados)
                LogDocumentoEmitidoECFBO._salvar()

                escopo.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Inicializa uma nova Instância de LogDocumentoEmitidoECFBO
    ''' </summary>
    ''' <returns>LogDocumentoEmitidoECFBO</returns>
    Public Function Novo() As LogDocumentoEmitidoECFBO

        Try
            ' The connection is opened only so _acessoPermitido can load the user, and it is
            ' closed again in Finally.
            BDados.AbrirConexao()

            ' Creating a new BO is checked under "Alterar", not "Incluir".
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The Finally runs after this BO is created, so the caller receives a BO bound to
            ' BDados whose connection has already been closed.
            Return New LogDocumentoEmitidoECFBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Insere um LogDocumentoEmitidoECFBO
    ''' </summary> 
    ''' <param name="LogDocumentoEmitidoECF">LogDocumentoEmitidoECFBO a ser inserido</param>
    Public Function Incluir(ByRef LogDocumentoEmitidoECF As LogDocumentoEmitidoECFBO) As Integer

        Try

            BDados.AbrirConexao()

            ' This method passes "Incluir" to the permission check.
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            LogDocumentoEmitidoECF.DefinirBDados(BDados)
            ' Returns whatever Integer the BO's _incluir produces. No TransactionScope surrounds
            ' this call.
            Return LogDocumentoEmitidoECF._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Altera um LogDocumentoEmitidoECFBO
    ''' </summary> 
    ''' <param name="LogDocumentoEmitidoECF">LogDocumentoEmitidoECFBO a ser alterado</param>
    Public Sub Alterar(ByRef LogDocumentoEmitidoECF As LogDocumentoEmitidoECFBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The BO gets this instance's BancoDeDados, then _alterar runs directly without a
            ' TransactionScope.
            LogDocumentoEmitidoECF.DefinirBDados(BDados)
            LogDocumentoEmitidoECF._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Exclui uma coleção de objetos LogDocumentoEmitidoECFBO
    ''' </summary>   
    ''' <param name="LogDocumentoEmitidoECFBO">LogDocumentoEmitidoECFBOs a serem Salvos </param>
    Public Sub Excluir(ByRef LogDocumentoEmitidoECFBO As List(Of LogDocumentoEmitidoECFBO), Optional IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Deletes every item in the list, with no FoiAtualizado filter. A failure on any item
            ' skips Complete and rolls back the deletions already made in this scope.
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                For Each log As LogDocumentoEmitidoECFBO In LogDocumentoEmitidoECFBO

                    ' Each item receives the shared BancoDeDados before its own _excluir runs.
                    log.DefinirBDados(BDados)
                    log._excluir()
                Next

                ' Commits only after every item in the list has been deleted without an exception.
                escopo.Complete()

            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Exclui uma LogDocumentoEmitidoECFBO
    ''' </summary>   
    ''' <param name="LogDocumentoEmitidoECFBO">LogDocumentoEmitidoECFBO a  ser Excluida </param>
    Public Sub Excluir(ByRef LogDocumentoEmitidoECFBO As LogDocumentoEmitidoECFBO, Optional IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' A single delete also gets its own RequiresNew scope, so it commits or rolls back
            ' independently of any surrounding transaction.
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                LogDocumentoEmitidoECFBO.DefinirBDados(BDados)
                LogDocumentoEmitidoECFBO._excluir()

                escopo.Complete()

            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Verifica as permissões do Usuário conectado por Método
    ''' </summary>
    ''' <param name="dsMetodo">Descricão do Método que será verificada as permissões do Usário</param>
    ''' <returns>Retorna um Boolean com True - Caso tenha permissão, e False - caso não tenha</returns>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' The function's own name serves as its result variable. It is set to False first and then
        ' replaced by the Select below.
        Dim Usuario As UsuarioBO

        ' Define permissao padrão
        _acessoPermitido = False

        ' Carrega o usuário conectado
        Usuario = Contexto._obterUsuario(usuarioVO, BDados)

        ' Realiza a validação das permissões
        Select Case dsMetodo
            ' Each of the five listed names, "Impremir" spelled as it stands, yields True. For
            ' example, "Consultar" returns True, while a name such as "Salvar" falls to Case Else.
            ' The user is loaded before this Select, so an exception from Contexto._obterUsuario
            ' surfaces before any name is examined.
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Impremir"
                _acessoPermitido = True
            Case Else
                ' For an unlisted name, an ErroGenericoException is raised that embeds that name,
                ' rather than False being returned, so the caller's own "no permission" exception
                ' is not the one thrown.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Reached only for the five listed names, so this returns True whenever it is reached.
        Return _acessoPermitido

    End Function
#End Region

End Class
