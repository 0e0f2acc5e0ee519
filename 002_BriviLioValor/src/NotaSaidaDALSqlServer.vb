' Runs read queries for outgoing notes against SQL Server, each returning an open DbDataReader
' over the connection in BDados. Each method first gets the SELECT text from NotaSaidaDALSQL,
' passing its filter arguments. It then builds a SqlCommand on BDados.Conexao and adds a typed
' parameter only for filters that differ from their "not set" value. It runs ExecuteReader and
' rethrows any SqlException as an ExecuteSqlException. The tests that decide which parameters are
' added must match the SQL builder's choice of placeholders, and closing the returned reader is
' left to the caller.
#Region " Imports "

Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Data

#End Region

Partial Public Class NotaSaidaDALSqlServer
    Implements INotaSaidaDAL

    ''' <summary>
    ''' Filter arguments left at their defaults are treated as absent. Those are 0 for codes, "" for
    ''' text, Nothing for dates and -1 for status and delivery. The three Boolean flags,
    ''' DsListNotaSaida, DsStatusNFe and NoTop get no parameter here, so they affect the query only
    ''' through the text built by _consultarSQLSelect.
    ''' </summary>
    Private Function INotaSaidaDAL_consultar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Integer = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal DsChaveNfe As String = "", Optional ByVal DsChaveNfeOrigem As String = "", Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoStatusNFe As Integer = -1, Optional ByVal NmPessoaDestinatario As String = "", Optional ByVal CdCgcCpf As String = "", Optional ByVal IcNotaFiscalPendenteDeEnvioParaSefaz As Boolean = False, Optional ByVal IcNotaComXML As Boolean = False, Optional ByVal IcNotaEnviadaValidadaNoSefaz As Boolean = False, Optional ByVal IcFazerEntrega As Integer = -1, Optional ByVal DsListNotaSaida As String = "", Optional ByVal DsStatusNFe As String = "", Optional ByVal CdOperacao As Integer = 0, Optional ByVal CdCaixa As Integer = 0, Optional ByVal NoTop As Integer = 0) As System.Data.Common.DbDataReader Implements INotaSaidaDAL._consultar
        Dim sSQLSelect As String = NotaSaidaDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTipoNF, NoNota, DsChaveNfe, DsChaveNfeOrigem, DtEmissaoInicial, DtEmissaoFinal, NoStatusNFe, NmPessoaDestinatario, CdCgcCpf, IcNotaFiscalPendenteDeEnvioParaSefaz, IcNotaComXML, IcNotaEnviadaValidadaNoSefaz, IcFazerEntrega, DsListNotaSaida, DsStatusNFe, CdOperacao, CdCaixa, NoTop)

        Dim cmm As New System.Data.SqlClient.SqlCommand(sSQLSelect, BDados.Conexao)

        ' Comparing an Integer with Nothing in VB means comparing with 0, so a code of 0 adds no
        ' parameter and acts as "no filter".
        If CdPessoaUsuaria <> Nothing Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> Nothing Then
            With cmm
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> Nothing Then
            With cmm
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        ' DsChaveNfe must not be Nothing, because Trim is called on it. A key of only spaces
        ' counts as empty and is skipped.
        If DsChaveNfe.Trim <> "" Then
            With cmm
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If

        If DsChaveNfeOrigem.Trim <> "" Then
            With cmm
                .Parameters.Add("@DsChaveNfeOrigem", SqlDbType.VarChar)
                .Parameters("@DsChaveNfeOrigem").Value = DsChaveNfeOrigem
            End With
        End If

        ' The date range is bound only when both ends are set, since Nothing for a Date is its
        ' minimum value. Setting only one end adds neither parameter.
        If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then
            With cmm
                .Parameters.Add("@DtEmissaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEmissaoFinal", SqlDbType.DateTime)
                ' The time of day is dropped from both ends, so 14:30 on a day is sent as 00:00
                ' that day. Any inclusive handling of the final day has to come from the SQL text.
                .Parameters("@DtEmissaoInicial").Value = New Date(DtEmissaoInicial.Year, DtEmissaoInicial.Month, DtEmissaoInicial.Day, 0, 0, 0)
                .Parameters("@DtEmissaoFinal").Value = New Date(DtEmissaoFinal.Year, DtEmissaoFinal.Month, DtEmissaoFinal.Day, 0, 0, 0)
            End With
        End If

        ' -1 stands for "any status" because 0 can be a real status value here.
        If NoStatusNFe <> -1 Then
            With cmm
                .Parameters.Add("@NoStatusNFe", SqlDbType.Int)
                .Parameters("@NoStatusNFe").Value = NoStatusNFe
            End With
        End If

        If NmPessoaDestinatario.Trim <> "" Then
            With cmm
                .Parameters.Add("@NmPessoaDestinatario", SqlDbType.VarChar)
                .Parameters("@NmPessoaDestinatario").Value = NmPessoaDestinatario
            End With
        End If

        ' Unlike the other text filters this one is not trimmed, so a value of only spaces is
        ' still bound. A Nothing value compares equal to "" in VB and is skipped.
        If CdCgcCpf <> "" Then
            With cmm
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If

        ' The Integer is bound to a Bit column, and -1 means the delivery filter is omitted.
        If IcFazerEntrega <> -1 Then
            With cmm
                .Parameters.Add("@IcFazerEntrega", SqlDbType.Bit)
                .Parameters("@IcFazerEntrega").Value = IcFazerEntrega
            End With
        End If

        If CdOperacao <> Nothing Then
            With cmm
                .Parameters.Add("@CdOperacao", SqlDbType.Int)
                .Parameters("@CdOperacao").Value = CdOperacao
            End With
        End If

        If CdCaixa <> Nothing Then
            With cmm
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            ' The timeout is 3600 seconds (one hour). The other two methods keep the SqlCommand
            ' default.
            cmm.CommandTimeout = 3600
            Return cmm.ExecuteReader()
        Catch ex As System.Data.SqlClient.SqlException
            ' The SqlException and the command are both handed to MergeSqlEParametro, and its text
            ' plus the original exception go into ExecuteSqlException.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Works like _consultar with a smaller filter set. CdCaixa defaults to 0 and
    ''' IcNotaFiscalFeitaOffLine defaults to False, because that is what Nothing means for those
    ''' types. IcNotaFiscalFeitaOffLine gets no parameter, so it reaches the query only through
    ''' _consultarNfeSQLSelect.
    ''' </summary>
    Private Function INotaSaidaDAL_consultarNfe(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Integer = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal DsChaveNfe As String = "", Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoStatusNFe As Integer = -1, Optional ByVal NmPessoa As String = "", Optional ByVal CdCaixa As Integer = Nothing, Optional ByVal IcNotaFiscalFeitaOffLine As Boolean = Nothing, Optional ByVal DsSerieHD As String = "", Optional ByVal NmComputador As String = "") As System.Data.Common.DbDataReader Implements INotaSaidaDAL._consultarNfe

        Dim sSQLSelect As String = NotaSaidaDALSQL._consultarNfeSQLSelect(CdPessoaUsuaria, CdTipoNF, NoNota, DsChaveNfe, DtEmissaoInicial, DtEmissaoFinal, NoStatusNFe, NmPessoa, CdCaixa, IcNotaFiscalFeitaOffLine, DsSerieHD, NmComputador)

        Dim cmm As New System.Data.SqlClient.SqlCommand(sSQLSelect, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> Nothing Then
            With cmm
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> Nothing Then
            With cmm
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If DsChaveNfe.Trim <> "" Then
            With cmm
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If

        ' Both dates must be set and are cut to midnight, as in _consultar.
        If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then
            With cmm
                .Parameters.Add("@DtEmissaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEmissaoFinal", SqlDbType.DateTime)
                .Parameters("@DtEmissaoInicial").Value = New Date(DtEmissaoInicial.Year, DtEmissaoInicial.Month, DtEmissaoInicial.Day, 0, 0, 0)
                .Parameters("@DtEmissaoFinal").Value = New Date(DtEmissaoFinal.Year, DtEmissaoFinal.Month, DtEmissaoFinal.Day, 0, 0, 0)
            End With
        End If

        If NoStatusNFe <> -1 Then
            With cmm
                .Parameters.Add("@NoStatusNFe", SqlDbType.Int)
                .Parameters("@NoStatusNFe").Value = NoStatusNFe
            End With
        End If

        ' NmPessoa, DsSerieHD and NmComputador are not trimmed, so text of only spaces is bound as
        ' a filter. Nothing compares equal to String.Empty and is skipped.
        If NmPessoa <> String.Empty Then
            With cmm
                .Parameters.Add("@NmPessoa", SqlDbType.VarChar)
                .Parameters("@NmPessoa").Value = NmPessoa
            End With
        End If

        If CdCaixa <> Nothing Then
            With cmm
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        If DsSerieHD <> String.Empty Then
            With cmm
                .Parameters.Add("@DsSerieHD", SqlDbType.VarChar)
                .Parameters("@DsSerieHD").Value = DsSerieHD
            End With
        End If

        If NmComputador <> String.Empty Then
            With cmm
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If

        ' No CommandTimeout is set, so this query is limited by the default of 30 seconds.
        Try
            Return cmm.ExecuteReader()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Looks up one note by its three key values. They are passed ByRef but never assigned here, so
    ''' the caller's variables are left unchanged.
    ''' </summary>
    Private Function INotaSaidaDAL_obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As System.Data.Common.DbDataReader Implements INotaSaidaDAL._obter

        ' The builder gets the same three values that decide the parameters below. If a key is 0,
        ' the SQL text must also leave out its placeholder, or the server rejects an undeclared
        ' variable.
        Dim sSQLSelect As String = NotaSaidaDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTipoNF, NoNota)

        Dim cmm As New System.Data.SqlClient.SqlCommand(sSQLSelect, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' CdTipoNF is a Byte but is bound as Int, so it widens with no loss. A value of 0 is
        ' treated as absent, like the other keys.
        If CdTipoNF <> Nothing Then
            With cmm
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> Nothing Then
            With cmm
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            Return cmm.ExecuteReader()
        Catch ex As System.Data.SqlClient.SqlException
            ' The error is rethrown in the same form as in the two query methods.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
