' Runs the data access for CTe records on SQL Server through SqlClient, turning filter values and
' CTeBO objects into parameterized SqlCommands on the connection held by the BancoDeDados
' argument. The query text always comes from the shared builder CTeDALSQL, which often receives
' the same optional values, while this class binds only the parameters whose values count as set;
' the builder's placeholders and the bound parameters therefore have to agree. Inserts and updates
' first take a command with every parameter already declared from _consultarComandoIncluir or
' _consultarComandoAtualizar, then fill each parameter from the CTeBO, mapping unset values to SQL
' NULL. Each method that executes SQL turns a SqlException into an ExecuteSqlException whose
' message is built from the command and the error, and rethrows any other exception. The interface
' members are implemented as Private methods, so callers reach them only through an ICTeDAL
' reference.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The class holds no fields, and every method builds its own command on BDados.Conexao. One
''' instance can therefore serve any number of calls. The connection must already be open, because
''' none of these methods opens it, and SqlCommand refuses to execute on a closed connection.
''' </summary>
Public Class CTeDALSqlServer : Implements ICTeDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCidadeFim As Integer = 0, Optional ByVal CdCidadeInicio As Integer = 0, Optional ByVal CdPessoaDestinatario As Integer = 0, Optional ByVal CdPessoaEmitente As Integer = 0, Optional ByVal CdPessoaExpedidor As Integer = 0, Optional ByVal CdPessoaRecebedor As Integer = 0, Optional ByVal CdPessoaRemetente As Integer = 0, Optional ByVal CdPessoaSeguradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoCTe As Integer = 0, Optional ByVal DsChaveCTe As String = "", Optional ByVal DsMotivoRejeicao As String = "", Optional ByVal HrEmissaoInicial As Date = Nothing, Optional ByVal HrEmissaoFinal As Date = Nothing, Optional ByVal NoCTe As Integer = 0, Optional ByVal NoModal As Integer = 0, Optional ByVal NoModelo As Integer = 0, Optional ByVal NoSerie As Integer = 0, Optional ByVal NoStatusCTe As Integer = -1, Optional ByVal NoTipoCTe As Integer = 0, Optional ByVal NoTipoEmissao As Integer = 0, Optional ByVal NmPessoaDestinatario As String = "") As DbDataReader Implements ICTeDAL._consultar

        Dim sSql As String
        ' The placeholders the builder writes into sSql must match the parameters bound below. If
        ' a placeholder has no bound parameter, SQL Server rejects the statement for an undeclared
        ' variable, and that error reaches the caller as an ExecuteSqlException.
        sSql = CTeDALSQL._consultarSQLSelect(CdCidadeFim, CdCidadeInicio, CdPessoaDestinatario, CdPessoaEmitente, CdPessoaExpedidor, CdPessoaRecebedor, CdPessoaRemetente, CdPessoaSeguradora, CdPessoaUsuaria, CdTipoCTe, DsChaveCTe, DsMotivoRejeicao, HrEmissaoInicial, HrEmissaoFinal, NoCTe, NoModal, NoModelo, NoSerie, NoStatusCTe, NoTipoCTe, NoTipoEmissao, NmPessoaDestinatario)

        Dim cmd As New SqlClient.SqlCommand(sSql, BDados.Conexao)
        ' Each filter block declares the parameter with its SQL type and then sets its value by
        ' name, so the name string has to be spelled the same in both lines and in the builder's
        ' text.
        If CdCidadeFim <> 0 Then
            With cmd
                .Parameters.Add("@CdCidadeFim", SqlDbType.Int)
                .Parameters("@CdCidadeFim").Value = CdCidadeFim
            End With
        End If

        If CdCidadeInicio <> 0 Then
            With cmd
                .Parameters.Add("@CdCidadeInicio", SqlDbType.Int)
                .Parameters("@CdCidadeInicio").Value = CdCidadeInicio
            End With
        End If

        If CdPessoaDestinatario <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaDestinatario", SqlDbType.Int)
                .Parameters("@CdPessoaDestinatario").Value = CdPessoaDestinatario
            End With
        End If

        If CdPessoaEmitente <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If

        If CdPessoaExpedidor <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaExpedidor", SqlDbType.Int)
                .Parameters("@CdPessoaExpedidor").Value = CdPessoaExpedidor
            End With
        End If

        If CdPessoaRecebedor <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaRecebedor", SqlDbType.Int)
                .Parameters("@CdPessoaRecebedor").Value = CdPessoaRecebedor
            End With
        End If

        If CdPessoaRemetente <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaRemetente", SqlDbType.Int)
                .Parameters("@CdPessoaRemetente").Value = CdPessoaRemetente
            End With
        End If

        If CdPessoaSeguradora <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaSeguradora", SqlDbType.Int)
                .Parameters("@CdPessoaSeguradora").Value = CdPessoaSeguradora
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCTe <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If

        ' Trim makes a key made only of spaces count as no filter. A key that is set is bound
        ' exactly as given, without trimming.
        If DsChaveCTe.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsChaveCTe", SqlDbType.VarChar)
                .Parameters("@DsChaveCTe").Value = DsChaveCTe
            End With
        End If

        ' Follows the same blank rule as the key. The text is passed whole, so whether it is
        ' matched by equality or as a pattern depends only on the SQL the builder produced.
        If DsMotivoRejeicao.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsMotivoRejeicao", SqlDbType.VarChar)
                .Parameters("@DsMotivoRejeicao").Value = DsMotivoRejeicao
            End With
        End If

        ' The emission range is all or nothing: both dates must differ from the default Date, or
        ' neither parameter is bound. For example, a start date together with a default end date
        ' gives no date filter at all. And does not short-circuit here, but both sides are plain
        ' comparisons, so evaluating both has no side effect.
        If HrEmissaoInicial <> Nothing And HrEmissaoFinal <> Nothing Then
            With cmd
                .Parameters.Add("@HrEmissaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@HrEmissaoFinal", SqlDbType.DateTime)
                .Parameters("@HrEmissaoInicial").Value = HrEmissaoInicial
                .Parameters("@HrEmissaoFinal").Value = HrEmissaoFinal
            End With
        End If

        If NoCTe <> 0 Then
            With cmd
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters("@NoCTe").Value = NoCTe
            End With
        End If

        If NoModal <> 0 Then
            With cmd
                .Parameters.Add("@NoModal", SqlDbType.Int)
                .Parameters("@NoModal").Value = NoModal
            End With
        End If

        If NoModelo <> 0 Then
            With cmd
                .Parameters.Add("@NoModelo", SqlDbType.Int)
                .Parameters("@NoModelo").Value = NoModelo
            End With
        End If

        If NoSerie <> 0 Then
            With cmd
                .Parameters.Add("@NoSerie", SqlDbType.Int)
                .Parameters("@NoSerie").Value = NoSerie
            End With
        End If

        ' Here -1 is the off value. NoStatusCTe = 0 binds @NoStatusCTe = 0 and filters on status
        ' 0, unlike the other numeric filters, where 0 turns the filter off.
        If NoStatusCTe <> -1 Then
            With cmd
                .Parameters.Add("@NoStatusCTe", SqlDbType.Int)
                .Parameters("@NoStatusCTe").Value = NoStatusCTe
            End With
        End If

        If NoTipoCTe <> 0 Then
            With cmd
                .Parameters.Add("@NoTipoCTe", SqlDbType.Int)
                .Parameters("@NoTipoCTe").Value = NoTipoCTe
            End With
        End If

        If NoTipoEmissao <> 0 Then
            With cmd
                .Parameters.Add("@NoTipoEmissao", SqlDbType.Int)
                .Parameters("@NoTipoEmissao").Value = NoTipoEmissao
            End With
        End If

        ' VB string comparison treats Nothing as equal to String.Empty, so a name that is Nothing
        ' or empty skips this filter. Unlike the key and the rejection reason, a name made of
        ' spaces is still bound.
        If NmPessoaDestinatario <> String.Empty Then
            With cmd
                .Parameters.Add("@NmPessoaDestinatario", SqlDbType.VarChar)
                .Parameters("@NmPessoaDestinatario").Value = NmPessoaDestinatario
            End With
        End If

        ' ExecuteReader leaves the reader open on BDados.Conexao, and the caller must close it.
        ' Until the caller does, the connection is busy, and another command on it fails unless
        ' multiple active result sets are enabled on that connection.
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Dim msg = MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            ' Any other failure, such as an InvalidOperationException from a closed connection, is
            ' rethrown without wrapping.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches one CTe, identified by emitter, user account, CTe type and number, as an open
    ''' reader. The key parts are declared ByRef but never assigned here, so the caller's variables
    ''' come back unchanged. The builder receives the same four values, and below a part left at 0
    ''' is simply not bound.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As DbDataReader Implements ICTeDAL._obter
        Dim sSql As String
        sSql = CTeDALSQL._obterSQLSelect(CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe)
        Dim cmd As New SqlClient.SqlCommand(sSql, BDados.Conexao)
        ' A key part of 0 is treated as absent. The result for a partial key therefore depends on
        ' how the builder's WHERE clause treats that missing part.
        If CdPessoaEmitente <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCTe <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If

        If NoCTe <> 0 Then
            With cmd
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters("@NoCTe").Value = NoCTe
            End With
        End If
        ' Reader ownership and error handling are the same as in _consultar: the caller closes the
        ' reader, and SQL errors arrive as ExecuteSqlException.
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Dim msg = MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one CTe built from the CTeBO properties. It takes the pre-declared insert command
    ''' and gives each of its 48 parameters a value by name, so the order of the blocks below does
    ''' not matter. Two null rules are used. Properties compared with &lt;&gt; Nothing send SQL NULL
    ''' when they hold their type's default. Properties checked with IsDBNull send NULL only when
    ''' they hold DBNull, so an ordinary 0 or False among them is stored as it is.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CTeBO As CTeBO) Implements ICTeDAL._incluir
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        ' Under the default-is-NULL rule, CdCfop = 0 is stored as NULL, while CdCfop = 5353 is
        ' stored as 5353. The code properties below follow the same rule.
        If CTeBO.CdCfop <> Nothing Then
            cmd.Parameters("@Cd_Cfop").Value = CTeBO.CdCfop
        Else
            cmd.Parameters("@Cd_Cfop").Value = Convert.DBNull
        End If

        If CTeBO.CdCidadeFim <> Nothing Then
            cmd.Parameters("@Cd_CidadeFim").Value = CTeBO.CdCidadeFim
        Else
            cmd.Parameters("@Cd_CidadeFim").Value = Convert.DBNull
        End If

        If CTeBO.CdCidadeInicio <> Nothing Then
            cmd.Parameters("@Cd_CidadeInicio").Value = CTeBO.CdCidadeInicio
        Else
            cmd.Parameters("@Cd_CidadeInicio").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaDestinatario <> Nothing Then
            cmd.Parameters("@Cd_PessoaDestinatario").Value = CTeBO.CdPessoaDestinatario
        Else
            cmd.Parameters("@Cd_PessoaDestinatario").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaEmitente <> Nothing Then
            cmd.Parameters("@Cd_PessoaEmitente").Value = CTeBO.CdPessoaEmitente
        Else
            cmd.Parameters("@Cd_PessoaEmitente").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaExpedidor <> Nothing Then
            cmd.Parameters("@Cd_PessoaExpedidor").Value = CTeBO.CdPessoaExpedidor
        Else
            cmd.Parameters("@Cd_PessoaExpedidor").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaRecebedor <> Nothing Then
            cmd.Parameters("@Cd_PessoaRecebedor").Value = CTeBO.CdPessoaRecebedor
        Else
            cmd.Parameters("@Cd_PessoaRecebedor").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaRemetente <> Nothing Then
            cmd.Parameters("@Cd_PessoaRemetente").Value = CTeBO.CdPessoaRemetente
        Else
            cmd.Parameters("@Cd_PessoaRemetente").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaSeguradora <> Nothing Then
            cmd.Parameters("@Cd_PessoaSeguradora").Value = CTeBO.CdPessoaSeguradora
        Else
            cmd.Parameters("@Cd_PessoaSeguradora").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaUsuaria <> Nothing Then
            cmd.Parameters("@Cd_PessoaUsuaria").Value = CTeBO.CdPessoaUsuaria
        Else
            cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
        End If

        If CTeBO.CdTipoCTe <> Nothing Then
            cmd.Parameters("@Cd_TipoCTe").Value = CTeBO.CdTipoCTe
        Else
            cmd.Parameters("@Cd_TipoCTe").Value = Convert.DBNull
        End If

        ' String properties use IsNot Nothing instead of <> Nothing. An empty string is therefore
        ' stored as an empty string, and only Nothing becomes NULL. With <> Nothing, VB would
        ' treat "" as equal to Nothing and would store NULL for it.
        If CTeBO.DsChaveCTe IsNot Nothing Then
            cmd.Parameters("@Ds_ChaveCTe").Value = CTeBO.DsChaveCTe
        Else
            cmd.Parameters("@Ds_ChaveCTe").Value = Convert.DBNull
        End If

        If CTeBO.DsClienteRetira IsNot Nothing Then
            cmd.Parameters("@Ds_ClienteRetira").Value = CTeBO.DsClienteRetira
        Else
            cmd.Parameters("@Ds_ClienteRetira").Value = Convert.DBNull
        End If

        If CTeBO.DsCst IsNot Nothing Then
            cmd.Parameters("@Ds_Cst").Value = CTeBO.DsCst
        Else
            cmd.Parameters("@Ds_Cst").Value = Convert.DBNull
        End If

        If CTeBO.DsInformacoesComplmentares IsNot Nothing Then
            cmd.Parameters("@Ds_InformacoesComplmentares").Value = CTeBO.DsInformacoesComplmentares
        Else
            cmd.Parameters("@Ds_InformacoesComplmentares").Value = Convert.DBNull
        End If

        If CTeBO.DsMotivoRejeicao IsNot Nothing Then
            cmd.Parameters("@Ds_MotivoRejeicao").Value = CTeBO.DsMotivoRejeicao
        Else
            cmd.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
        End If

        If CTeBO.DsOutrasCaracteristicasDaCarga IsNot Nothing Then
            cmd.Parameters("@Ds_OutrasCaracteristicasDaCarga").Value = CTeBO.DsOutrasCaracteristicasDaCarga
        Else
            cmd.Parameters("@Ds_OutrasCaracteristicasDaCarga").Value = Convert.DBNull
        End If

        If CTeBO.DsProdutoPredominante IsNot Nothing Then
            cmd.Parameters("@Ds_ProdutoPredominante").Value = CTeBO.DsProdutoPredominante
        Else
            cmd.Parameters("@Ds_ProdutoPredominante").Value = Convert.DBNull
        End If

        ' For dates, the default Date, which is midnight of 1 January of year 1, counts as unset
        ' and is stored as NULL. This matters because the DateTime parameter type cannot carry
        ' dates before 1753, so sending that default as a value would fail.
        If CTeBO.DtPrevistaEntrega <> Nothing Then
            cmd.Parameters("@Dt_PrevistaEntrega").Value = CTeBO.DtPrevistaEntrega
        Else
            cmd.Parameters("@Dt_PrevistaEntrega").Value = Convert.DBNull
        End If

        If CTeBO.HrEmissao <> Nothing Then
            cmd.Parameters("@Hr_Emissao").Value = CTeBO.HrEmissao
        Else
            cmd.Parameters("@Hr_Emissao").Value = Convert.DBNull
        End If

        ' From here on the IsDBNull rule applies: the property value is sent unchanged unless it
        ' holds DBNull. A False flag, or a 0 in the numeric fields that follow, is stored as such
        ' and not as NULL.
        If Not IsDBNull(CTeBO.IcClienteRetira) Then
            cmd.Parameters("@Ic_ClienteRetira").Value = CTeBO.IcClienteRetira
        Else
            cmd.Parameters("@Ic_ClienteRetira").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.IcSincronizado) Then
            cmd.Parameters("@Ic_Sincronizado").Value = CTeBO.IcSincronizado
        Else
            cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End If

        If CTeBO.NoCTe <> Nothing Then
            cmd.Parameters("@No_CTe").Value = CTeBO.NoCTe
        Else
            cmd.Parameters("@No_CTe").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoModal) Then
            cmd.Parameters("@No_Modal").Value = CTeBO.NoModal
        Else
            cmd.Parameters("@No_Modal").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoModelo) Then
            cmd.Parameters("@No_Modelo").Value = CTeBO.NoModelo
        Else
            cmd.Parameters("@No_Modelo").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoSerie) Then
            cmd.Parameters("@No_Serie").Value = CTeBO.NoSerie
        Else
            cmd.Parameters("@No_Serie").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoStatusCTe) Then
            cmd.Parameters("@No_StatusCTe").Value = CTeBO.NoStatusCTe
        Else
            cmd.Parameters("@No_StatusCTe").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoTipoCTe) Then
            cmd.Parameters("@No_TipoCTe").Value = CTeBO.NoTipoCTe
        Else
            cmd.Parameters("@No_TipoCTe").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoTipoEmissao) Then
            cmd.Parameters("@No_TipoEmissao").Value = CTeBO.NoTipoEmissao
        Else
            cmd.Parameters("@No_TipoEmissao").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoTipoMedida) Then
            cmd.Parameters("@No_TipoMedida").Value = CTeBO.NoTipoMedida
        Else
            cmd.Parameters("@No_TipoMedida").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoTipoMedida1) Then
            cmd.Parameters("@No_TipoMedida1").Value = CTeBO.NoTipoMedida1
        Else
            cmd.Parameters("@No_TipoMedida1").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoTomador) Then
            cmd.Parameters("@No_Tomador").Value = CTeBO.NoTomador
        Else
            cmd.Parameters("@No_Tomador").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoUnidadeMedida) Then
            cmd.Parameters("@No_UnidadeMedida").Value = CTeBO.NoUnidadeMedida
        Else
            cmd.Parameters("@No_UnidadeMedida").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.QtCarga) Then
            cmd.Parameters("@Qt_Carga").Value = CTeBO.QtCarga
        Else
            cmd.Parameters("@Qt_Carga").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.QtPesoCarga) Then
            cmd.Parameters("@Qt_PesoCarga").Value = CTeBO.QtPesoCarga
        Else
            cmd.Parameters("@Qt_PesoCarga").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.QtVolume) Then
            cmd.Parameters("@Qt_Volume").Value = CTeBO.QtVolume
        Else
            cmd.Parameters("@Qt_Volume").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.TxIcms) Then
            cmd.Parameters("@Tx_Icms").Value = CTeBO.TxIcms
        Else
            cmd.Parameters("@Tx_Icms").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.TxReducaoBaseCalculo) Then
            cmd.Parameters("@Tx_ReducaoBaseCalculo").Value = CTeBO.TxReducaoBaseCalculo
        Else
            cmd.Parameters("@Tx_ReducaoBaseCalculo").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.VlBaseCalculoICMS) Then
            cmd.Parameters("@Vl_BaseCalculoICMS").Value = CTeBO.VlBaseCalculoICMS
        Else
            cmd.Parameters("@Vl_BaseCalculoICMS").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.VlCredito) Then
            cmd.Parameters("@Vl_Credito").Value = CTeBO.VlCredito
        Else
            cmd.Parameters("@Vl_Credito").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.VlFrete) Then
            cmd.Parameters("@Vl_Frete").Value = CTeBO.VlFrete
        Else
            cmd.Parameters("@Vl_Frete").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.VlIcms) Then
            cmd.Parameters("@Vl_Icms").Value = CTeBO.VlIcms
        Else
            cmd.Parameters("@Vl_Icms").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.VlReceber) Then
            cmd.Parameters("@Vl_Receber").Value = CTeBO.VlReceber
        Else
            cmd.Parameters("@Vl_Receber").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.VlTotalCarga) Then
            cmd.Parameters("@Vl_TotalCarga").Value = CTeBO.VlTotalCarga
        Else
            cmd.Parameters("@Vl_TotalCarga").Value = Convert.DBNull
        End If

        ' The XML content goes to a VarBinary parameter, so DsXML has to hold something the
        ' provider can send as binary, such as a byte array. Nothing is stored as NULL.
        If CTeBO.DsXML IsNot Nothing Then
            cmd.Parameters("@Ds_XML").Value = CTeBO.DsXML
        Else
            cmd.Parameters("@Ds_XML").Value = Convert.DBNull
        End If

        ' NocCT, CdContaAReceber and CdPessoaTomador return to the default-is-NULL rule. For
        ' example, a receivable account code of 0 is stored as NULL rather than 0.
        If CTeBO.NocCT <> Nothing Then
            cmd.Parameters("@No_cCT").Value = CTeBO.NocCT
        Else
            cmd.Parameters("@No_cCT").Value = Convert.DBNull
        End If

        If CTeBO.CdContaAReceber <> Nothing Then
            cmd.Parameters("@Cd_ContaAReceber").Value = CTeBO.CdContaAReceber
        Else
            cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaTomador <> Nothing Then
            cmd.Parameters("@Cd_PessoaTomador").Value = CTeBO.CdPessoaTomador
        Else
            cmd.Parameters("@Cd_PessoaTomador").Value = Convert.DBNull
        End If

        ' The affected-row count from ExecuteNonQuery is discarded, so the method returns nothing
        ' and a failure shows up only as an exception.
        Try
            cmd.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Dim msg = MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates one CTe with exactly the same property-to-parameter mapping and null rules as
    ''' _incluir, but uses the update command. Every parameter is filled from the CTeBO, so any
    ''' column the update text sets takes the object's current value, and a partly loaded object
    ''' writes its defaults or NULLs into those columns. The mapping exists twice, here and in
    ''' _incluir. A change to a column must be made in both methods, in both command factories and
    ''' in the builder's insert and update text.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CTeBO As CTeBO) Implements ICTeDAL._alterar
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        If CTeBO.CdCfop <> Nothing Then
            cmd.Parameters("@Cd_Cfop").Value = CTeBO.CdCfop
        Else
            cmd.Parameters("@Cd_Cfop").Value = Convert.DBNull
        End If

        If CTeBO.CdCidadeFim <> Nothing Then
            cmd.Parameters("@Cd_CidadeFim").Value = CTeBO.CdCidadeFim
        Else
            cmd.Parameters("@Cd_CidadeFim").Value = Convert.DBNull
        End If

        If CTeBO.CdCidadeInicio <> Nothing Then
            cmd.Parameters("@Cd_CidadeInicio").Value = CTeBO.CdCidadeInicio
        Else
            cmd.Parameters("@Cd_CidadeInicio").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaDestinatario <> Nothing Then
            cmd.Parameters("@Cd_PessoaDestinatario").Value = CTeBO.CdPessoaDestinatario
        Else
            cmd.Parameters("@Cd_PessoaDestinatario").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaEmitente <> Nothing Then
            cmd.Parameters("@Cd_PessoaEmitente").Value = CTeBO.CdPessoaEmitente
        Else
            cmd.Parameters("@Cd_PessoaEmitente").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaExpedidor <> Nothing Then
            cmd.Parameters("@Cd_PessoaExpedidor").Value = CTeBO.CdPessoaExpedidor
        Else
            cmd.Parameters("@Cd_PessoaExpedidor").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaRecebedor <> Nothing Then
            cmd.Parameters("@Cd_PessoaRecebedor").Value = CTeBO.CdPessoaRecebedor
        Else
            cmd.Parameters("@Cd_PessoaRecebedor").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaRemetente <> Nothing Then
            cmd.Parameters("@Cd_PessoaRemetente").Value = CTeBO.CdPessoaRemetente
        Else
            cmd.Parameters("@Cd_PessoaRemetente").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaSeguradora <> Nothing Then
            cmd.Parameters("@Cd_PessoaSeguradora").Value = CTeBO.CdPessoaSeguradora
        Else
            cmd.Parameters("@Cd_PessoaSeguradora").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaUsuaria <> Nothing Then
            cmd.Parameters("@Cd_PessoaUsuaria").Value = CTeBO.CdPessoaUsuaria
        Else
            cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
        End If

        If CTeBO.CdTipoCTe <> Nothing Then
            cmd.Parameters("@Cd_TipoCTe").Value = CTeBO.CdTipoCTe
        Else
            cmd.Parameters("@Cd_TipoCTe").Value = Convert.DBNull
        End If

        If CTeBO.DsChaveCTe IsNot Nothing Then
            cmd.Parameters("@Ds_ChaveCTe").Value = CTeBO.DsChaveCTe
        Else
            cmd.Parameters("@Ds_ChaveCTe").Value = Convert.DBNull
        End If

        If CTeBO.DsClienteRetira IsNot Nothing Then
            cmd.Parameters("@Ds_ClienteRetira").Value = CTeBO.DsClienteRetira
        Else
            cmd.Parameters("@Ds_ClienteRetira").Value = Convert.DBNull
        End If

        If CTeBO.DsCst IsNot Nothing Then
            cmd.Parameters("@Ds_Cst").Value = CTeBO.DsCst
        Else
            cmd.Parameters("@Ds_Cst").Value = Convert.DBNull
        End If

        If CTeBO.DsInformacoesComplmentares IsNot Nothing Then
            cmd.Parameters("@Ds_InformacoesComplmentares").Value = CTeBO.DsInformacoesComplmentares
        Else
            cmd.Parameters("@Ds_InformacoesComplmentares").Value = Convert.DBNull
        End If

        If CTeBO.DsMotivoRejeicao IsNot Nothing Then
            cmd.Parameters("@Ds_MotivoRejeicao").Value = CTeBO.DsMotivoRejeicao
        Else
            cmd.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
        End If

        If CTeBO.DsOutrasCaracteristicasDaCarga IsNot Nothing Then
            cmd.Parameters("@Ds_OutrasCaracteristicasDaCarga").Value = CTeBO.DsOutrasCaracteristicasDaCarga
        Else
            cmd.Parameters("@Ds_OutrasCaracteristicasDaCarga").Value = Convert.DBNull
        End If

        If CTeBO.DsProdutoPredominante IsNot Nothing Then
            cmd.Parameters("@Ds_ProdutoPredominante").Value = CTeBO.DsProdutoPredominante
        Else
            cmd.Parameters("@Ds_ProdutoPredominante").Value = Convert.DBNull
        End If

        ' A default Date in the object clears the stored date to NULL on update. It does not keep
        ' the previous value.
        If CTeBO.DtPrevistaEntrega <> Nothing Then
            cmd.Parameters("@Dt_PrevistaEntrega").Value = CTeBO.DtPrevistaEntrega
        Else
            cmd.Parameters("@Dt_PrevistaEntrega").Value = Convert.DBNull
        End If

        If CTeBO.HrEmissao <> Nothing Then
            cmd.Parameters("@Hr_Emissao").Value = CTeBO.HrEmissao
        Else
            cmd.Parameters("@Hr_Emissao").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.IcClienteRetira) Then
            cmd.Parameters("@Ic_ClienteRetira").Value = CTeBO.IcClienteRetira
        Else
            cmd.Parameters("@Ic_ClienteRetira").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.IcSincronizado) Then
            cmd.Parameters("@Ic_Sincronizado").Value = CTeBO.IcSincronizado
        Else
            cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End If

        If CTeBO.NoCTe <> Nothing Then
            cmd.Parameters("@No_CTe").Value = CTeBO.NoCTe
        Else
            cmd.Parameters("@No_CTe").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoModal) Then
            cmd.Parameters("@No_Modal").Value = CTeBO.NoModal
        Else
            cmd.Parameters("@No_Modal").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoModelo) Then
            cmd.Parameters("@No_Modelo").Value = CTeBO.NoModelo
        Else
            cmd.Parameters("@No_Modelo").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoSerie) Then
            cmd.Parameters("@No_Serie").Value = CTeBO.NoSerie
        Else
            cmd.Parameters("@No_Serie").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoStatusCTe) Then
            cmd.Parameters("@No_StatusCTe").Value = CTeBO.NoStatusCTe
        Else
            cmd.Parameters("@No_StatusCTe").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoTipoCTe) Then
            cmd.Parameters("@No_TipoCTe").Value = CTeBO.NoTipoCTe
        Else
            cmd.Parameters("@No_TipoCTe").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoTipoEmissao) Then
            cmd.Parameters("@No_TipoEmissao").Value = CTeBO.NoTipoEmissao
        Else
            cmd.Parameters("@No_TipoEmissao").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoTipoMedida) Then
            cmd.Parameters("@No_TipoMedida").Value = CTeBO.NoTipoMedida
        Else
            cmd.Parameters("@No_TipoMedida").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoTipoMedida1) Then
            cmd.Parameters("@No_TipoMedida1").Value = CTeBO.NoTipoMedida1
        Else
            cmd.Parameters("@No_TipoMedida1").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoTomador) Then
            cmd.Parameters("@No_Tomador").Value = CTeBO.NoTomador
        Else
            cmd.Parameters("@No_Tomador").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.NoUnidadeMedida) Then
            cmd.Parameters("@No_UnidadeMedida").Value = CTeBO.NoUnidadeMedida
        Else
            cmd.Parameters("@No_UnidadeMedida").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.QtCarga) Then
            cmd.Parameters("@Qt_Carga").Value = CTeBO.QtCarga
        Else
            cmd.Parameters("@Qt_Carga").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.QtPesoCarga) Then
            cmd.Parameters("@Qt_PesoCarga").Value = CTeBO.QtPesoCarga
        Else
            cmd.Parameters("@Qt_PesoCarga").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.QtVolume) Then
            cmd.Parameters("@Qt_Volume").Value = CTeBO.QtVolume
        Else
            cmd.Parameters("@Qt_Volume").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.TxIcms) Then
            cmd.Parameters("@Tx_Icms").Value = CTeBO.TxIcms
        Else
            cmd.Parameters("@Tx_Icms").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.TxReducaoBaseCalculo) Then
            cmd.Parameters("@Tx_ReducaoBaseCalculo").Value = CTeBO.TxReducaoBaseCalculo
        Else
            cmd.Parameters("@Tx_ReducaoBaseCalculo").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.VlBaseCalculoICMS) Then
            cmd.Parameters("@Vl_BaseCalculoICMS").Value = CTeBO.VlBaseCalculoICMS
        Else
            cmd.Parameters("@Vl_BaseCalculoICMS").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.VlCredito) Then
            cmd.Parameters("@Vl_Credito").Value = CTeBO.VlCredito
        Else
            cmd.Parameters("@Vl_Credito").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.VlFrete) Then
            cmd.Parameters("@Vl_Frete").Value = CTeBO.VlFrete
        Else
            cmd.Parameters("@Vl_Frete").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.VlIcms) Then
            cmd.Parameters("@Vl_Icms").Value = CTeBO.VlIcms
        Else
            cmd.Parameters("@Vl_Icms").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.VlReceber) Then
            cmd.Parameters("@Vl_Receber").Value = CTeBO.VlReceber
        Else
            cmd.Parameters("@Vl_Receber").Value = Convert.DBNull
        End If

        If Not IsDBNull(CTeBO.VlTotalCarga) Then
            cmd.Parameters("@Vl_TotalCarga").Value = CTeBO.VlTotalCarga
        Else
            cmd.Parameters("@Vl_TotalCarga").Value = Convert.DBNull
        End If

        If CTeBO.DsXML IsNot Nothing Then
            cmd.Parameters("@Ds_XML").Value = CTeBO.DsXML
        Else
            cmd.Parameters("@Ds_XML").Value = Convert.DBNull
        End If

        If CTeBO.NocCT <> Nothing Then
            cmd.Parameters("@No_cCT").Value = CTeBO.NocCT
        Else
            cmd.Parameters("@No_cCT").Value = Convert.DBNull
        End If

        If CTeBO.CdContaAReceber <> Nothing Then
            cmd.Parameters("@Cd_ContaAReceber").Value = CTeBO.CdContaAReceber
        Else
            cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
        End If

        If CTeBO.CdPessoaTomador <> Nothing Then
            cmd.Parameters("@Cd_PessoaTomador").Value = CTeBO.CdPessoaTomador
        Else
            cmd.Parameters("@Cd_PessoaTomador").Value = Convert.DBNull
        End If

        Try
            ' grava o CTeBO
            cmd.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Dim msg = MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the CTe with the given four-part key. Unlike the query methods, this one binds every
    ''' key part even when it is 0, so a zero is sent as the value 0 and is never dropped. The ByRef
    ''' arguments are never assigned, so the caller's values are untouched.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) Implements ICTeDAL._excluir

        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe)
        ' These names use the underscore form declared by the factory, such as @Cd_PessoaEmitente.
        ' They differ from the @CdPessoaEmitente form the query methods bind, and they must match
        ' the builder's delete text.
        cmd.Parameters("@Cd_PessoaEmitente").Value = CdPessoaEmitente
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@Cd_TipoCTe").Value = CdTipoCTe
        cmd.Parameters("@No_CTe").Value = NoCTe

        Try
            ' The affected-row count is ignored, so deleting a key that has no row completes
            ' without error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Dim msg = MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Tells whether a CTe with the given key exists. It runs the builder's existence query and
    ''' reads the first column of the first row. A key part left at 0 is not bound, just as in
    ''' _obter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As Boolean Implements ICTeDAL._existe
        Dim sSql As String
        sSql = CTeDALSQL._existeSQLSelect(CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe)
        Dim cmd As New SqlClient.SqlCommand(sSql, BDados.Conexao)
        Dim sCampo As String
        If CdPessoaEmitente <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCTe <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If

        If NoCTe <> 0 Then
            With cmd
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters("@NoCTe").Value = NoCTe
            End With
        End If

        Try
            ' ExecuteScalar returns Nothing when no row comes back, and VB compares a Nothing
            ' string as equal to String.Empty, so that case gives False. Any non-empty first value
            ' gives True: a returned code 7, for example, becomes "7".
            sCampo = cmd.ExecuteScalar
            If sCampo <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Dim msg = MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a single integer from the builder's identifier query. The builder takes no
    ''' arguments, and the query is narrowed by the user account and CTe type when these are
    ''' non-zero. The Object from ExecuteScalar is converted to Integer on return, and an empty
    ''' result (Nothing) converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCTe As Integer) As Integer Implements ICTeDAL._consultarIdentificador
        Dim sSql As String
        sSql = CTeDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlClient.SqlCommand(sSql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCTe <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If

        ' A NULL scalar (DBNull) cannot convert to Integer. It raises an InvalidCastException,
        ' which the general handler rethrows.
        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Dim msg = MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one integer for the CTe with the given key and returns 0 when the query yields NULL,
    ''' as an aggregate over no rows would. Key parts left at 0 are not bound, as in _obter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As Integer Implements ICTeDAL._obterNoCheckSum
        Dim sSql As String
        sSql = CTeDALSQL._obterNoCheckSumSQLSelect(CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe)
        Dim cmd As New SqlClient.SqlCommand(sSql, BDados.Conexao)

        If CdPessoaEmitente <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCTe <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If

        If NoCTe <> 0 Then
            With cmd
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters("@NoCTe").Value = NoCTe
            End With
        End If

        ' IsDBNull only catches a NULL scalar. When no row comes back, ExecuteScalar gives
        ' Nothing, which is not DBNull, and the Integer return converts that Nothing to 0 as well.
        Try
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If
        Catch ex As SqlClient.SqlException
            Dim msg = MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _atualizarAndamentoCTe(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCTe As Integer, ByVal CdPessoaEmitente As Integer, ByVal NoCTe As Integer, ByVal DsMotivoRejeicao As String, Optional ByVal DsChaveCTe As String = "", Optional ByVal DsProtocoloCTe As String = "", Optional ByVal NoStatusCTe As Enumerador.StatusNFE = Nothing) Implements ICTeDAL._atualizarAndamentoCTe
        Dim sSql As String = CTeDALSQL._atualizarAndamentoCTeSQL(CdPessoaUsuaria, NoCTe, DsMotivoRejeicao, DsChaveCTe, DsProtocoloCTe, NoStatusCTe)
        Dim cmd As New SqlClient.SqlCommand(sSql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCTe <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If

        If CdPessoaEmitente <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If

        If NoCTe <> 0 Then
            With cmd
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters("@NoCTe").Value = NoCTe
            End With
        End If

        ' Both an omitted key and a Nothing key compare equal to String.Empty here, so neither is
        ' bound. The builder receives the same value and has to leave the key out of the text in
        ' those cases.
        If DsChaveCTe <> String.Empty Then
            With cmd
                .Parameters.Add("@DsChaveCTe", SqlDbType.VarChar)
                .Parameters("@DsChaveCTe").Value = DsChaveCTe
            End With
        End If

        If DsProtocoloCTe <> String.Empty Then
            With cmd
                .Parameters.Add("@DsProtocoloCTe", SqlDbType.VarChar)
                .Parameters("@DsProtocoloCTe").Value = DsProtocoloCTe
            End With
        End If

        ' Nothing for an enum is its zero value, so a status whose numeric value is 0 is never
        ' bound. To stay in step, the builder, which receives the same NoStatusCTe, has to treat 0
        ' as no status.
        If NoStatusCTe <> Nothing Then
            With cmd
                .Parameters.Add("@NoStatusCTe", SqlDbType.Int)
                .Parameters("@NoStatusCTe").Value = NoStatusCTe
            End With
        End If

        With cmd
            .Parameters.Add("@DsMotivoRejeicao", SqlDbType.VarChar)
            .Parameters("@DsMotivoRejeicao").Value = DsMotivoRejeicao
        End With

        ' The affected-row count is ignored: if no row matches, nothing changes and no error is
        ' raised.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Dim msg = MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the builder's faturado update for one CTe, identified by user account, emitter, type
    ''' and number, and passes the receivable account code. The SQL text is built without arguments,
    ''' so its placeholders are fixed. A key part of 0 therefore leaves its placeholder unbound, and
    ''' SQL Server rejects the statement if the text references it.
    ''' </summary>
    Private Sub _alterarCTeParaFaturado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdPessoaEmitente As Integer, ByVal CdTipoCTe As Integer, ByVal NoCTe As Integer, ByVal CdContaAReceber As Integer) Implements ICTeDAL._alterarCTeParaFaturado
        Dim sSql As String = CTeDALSQL._alterarCTeParaFaturadoSQL()
        Dim cmd As New SqlClient.SqlCommand(sSql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdPessoaEmitente <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If

        If CdTipoCTe <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If

        If NoCTe <> 0 Then
            With cmd
                .Parameters.Add("@NoCTe", SqlDbType.Int)
                .Parameters("@NoCTe").Value = NoCTe
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        ' The affected-row count is discarded, so a key that matches no CTe completes silently.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Dim msg = MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the builder's fixed nao-faturado update. It receives no CTe key, only the user account
    ''' and the receivable account, so the rows it affects are whatever that text selects with those
    ''' two values.
    ''' </summary>
    Private Sub _alterarCTeParaNaoFaturado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer) Implements ICTeDAL._alterarCTeParaNaoFaturado
        Dim sSql As String = CTeDALSQL._alterarCTeParaNaoFaturadoSQL()
        Dim cmd As New SqlClient.SqlCommand(sSql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        ' As with the other updates, a call that matches no row raises no error. Only a SQL
        ' failure is reported, as an ExecuteSqlException.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Dim msg = MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _consultarCTeAFaturar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdPessoaEmitente As Integer, ByVal CdTipoCTe As Integer, ByVal DtEmisssaoInicial As Date, ByVal DtEmisssaoFinal As Date, ByVal CdCliente As Integer, ByVal NoCTe As Integer) As DbDataReader Implements ICTeDAL._consultarCTeAFaturar
        Dim sSql As String = CTeDALSQL._consultarCTeAFaturarSQL(DtEmisssaoInicial, DtEmisssaoFinal, NoCTe)

        Dim cmd As New SqlClient.SqlCommand(sSql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdPessoaEmitente <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
                .Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
            End With
        End If

        If CdCliente <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaTomador", SqlDbType.Int)
                .Parameters("@CdPessoaTomador").Value = CdCliente
            End With
        End If

        If CdTipoCTe <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoCTe", SqlDbType.Int)
                .Parameters("@CdTipoCTe").Value = CdTipoCTe
            End With
        End If
        ' The caller owns the returned reader and must close it, as in _consultar.
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Dim msg = MergeSqlEParametro(cmd, ex)
            Throw New ExecuteSqlException(msg, ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with all 48 parameters declared and no values set, and _incluir
    ''' then fills each one by name. The names here, in _incluir and in the builder's insert text
    ''' must therefore match exactly, and a new column needs an entry in all three places. The
    ''' fourth argument of Add is the source column, which is used only when a DataAdapter drives
    ''' the command; this class assigns the values directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sSql As String = CTeDALSQL._consultarSQLInsert()
        Dim cmd As New SqlClient.SqlCommand(sSql, conexao)

        cmd.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        cmd.Parameters.Add("@Cd_CidadeFim", SqlDbType.Int, 10, "Cd_CidadeFim")
        cmd.Parameters.Add("@Cd_CidadeInicio", SqlDbType.Int, 10, "Cd_CidadeInicio")
        cmd.Parameters.Add("@Cd_PessoaDestinatario", SqlDbType.Int, 10, "Cd_PessoaDestinatario")
        cmd.Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
        cmd.Parameters.Add("@Cd_PessoaExpedidor", SqlDbType.Int, 10, "Cd_PessoaExpedidor")
        cmd.Parameters.Add("@Cd_PessoaRecebedor", SqlDbType.Int, 10, "Cd_PessoaRecebedor")
        cmd.Parameters.Add("@Cd_PessoaRemetente", SqlDbType.Int, 10, "Cd_PessoaRemetente")
        cmd.Parameters.Add("@Cd_PessoaSeguradora", SqlDbType.Int, 10, "Cd_PessoaSeguradora")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
        ' For variable-length types the size is the maximum amount sent, and longer strings are
        ' cut to it. For example, a 50-character key goes out as its first 44 characters, and a
        ' rejection reason is cut at 500.
        cmd.Parameters.Add("@Ds_ChaveCTe", SqlDbType.VarChar, 44, "Ds_ChaveCTe")
        cmd.Parameters.Add("@Ds_ClienteRetira", SqlDbType.VarChar, 160, "Ds_ClienteRetira")
        cmd.Parameters.Add("@Ds_Cst", SqlDbType.VarChar, 4, "Ds_Cst")
        cmd.Parameters.Add("@Ds_InformacoesComplmentares", SqlDbType.VarChar, 255, "Ds_InformacoesComplmentares")
        cmd.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        cmd.Parameters.Add("@Ds_OutrasCaracteristicasDaCarga", SqlDbType.VarChar, 30, "Ds_OutrasCaracteristicasDaCarga")
        cmd.Parameters.Add("@Ds_ProdutoPredominante", SqlDbType.VarChar, 60, "Ds_ProdutoPredominante")
        ' For fixed-size types such as DateTime, Int and Bit, the size argument has no effect on
        ' what is sent.
        cmd.Parameters.Add("@Dt_PrevistaEntrega", SqlDbType.DateTime, 10, "Dt_PrevistaEntrega")
        cmd.Parameters.Add("@Hr_Emissao", SqlDbType.DateTime, 10, "Hr_Emissao")
        cmd.Parameters.Add("@Ic_ClienteRetira", SqlDbType.Bit, 6, "Ic_ClienteRetira")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
        cmd.Parameters.Add("@No_Modal", SqlDbType.Int, 10, "No_Modal")
        cmd.Parameters.Add("@No_Modelo", SqlDbType.Int, 10, "No_Modelo")
        cmd.Parameters.Add("@No_Serie", SqlDbType.Int, 10, "No_Serie")
        cmd.Parameters.Add("@No_StatusCTe", SqlDbType.Int, 10, "No_StatusCTe")
        cmd.Parameters.Add("@No_TipoCTe", SqlDbType.Int, 10, "No_TipoCTe")
        cmd.Parameters.Add("@No_TipoEmissao", SqlDbType.Int, 10, "No_TipoEmissao")
        cmd.Parameters.Add("@No_TipoMedida", SqlDbType.Int, 10, "No_TipoMedida")
        cmd.Parameters.Add("@No_TipoMedida1", SqlDbType.Int, 10, "No_TipoMedida1")
        cmd.Parameters.Add("@No_Tomador", SqlDbType.Int, 10, "No_Tomador")
        cmd.Parameters.Add("@No_UnidadeMedida", SqlDbType.Int, 10, "No_UnidadeMedida")
        cmd.Parameters.Add("@Qt_Carga", SqlDbType.Decimal, 15, "Qt_Carga")
        cmd.Parameters.Add("@Qt_PesoCarga", SqlDbType.Decimal, 15, "Qt_PesoCarga")
        cmd.Parameters.Add("@Qt_Volume", SqlDbType.Int, 10, "Qt_Volume")
        cmd.Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")
        cmd.Parameters.Add("@Tx_ReducaoBaseCalculo", SqlDbType.Decimal, 15, "Tx_ReducaoBaseCalculo")
        cmd.Parameters.Add("@Vl_BaseCalculoICMS", SqlDbType.Decimal, 15, "Vl_BaseCalculoICMS")
        cmd.Parameters.Add("@Vl_Credito", SqlDbType.Decimal, 15, "Vl_Credito")
        cmd.Parameters.Add("@Vl_Frete", SqlDbType.Decimal, 15, "Vl_Frete")
        cmd.Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
        cmd.Parameters.Add("@Vl_Receber", SqlDbType.Decimal, 15, "Vl_Receber")
        cmd.Parameters.Add("@Vl_TotalCarga", SqlDbType.Decimal, 15, "Vl_TotalCarga")
        ' Integer.MaxValue as the size puts no practical limit on the binary XML content.
        cmd.Parameters.Add("@Ds_XML", SqlDbType.VarBinary, Integer.MaxValue, "Ds_XML")
        cmd.Parameters.Add("@No_cCT", SqlDbType.Int, 8, "No_cCT")
        cmd.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        cmd.Parameters.Add("@Cd_PessoaTomador", SqlDbType.Int, 10, "Cd_PessoaTomador")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same 48 parameters as the insert factory, and differs from it only in using the
    ''' builder's update text. The two lists must stay identical, because _alterar fills them with
    ''' the same names. Any parameter the update text uses to pick the row must be one of these,
    ''' since _alterar binds nothing else.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sSql As String = CTeDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlClient.SqlCommand(sSql, conexao)
        cmd.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        cmd.Parameters.Add("@Cd_CidadeFim", SqlDbType.Int, 10, "Cd_CidadeFim")
        cmd.Parameters.Add("@Cd_CidadeInicio", SqlDbType.Int, 10, "Cd_CidadeInicio")
        cmd.Parameters.Add("@Cd_PessoaDestinatario", SqlDbType.Int, 10, "Cd_PessoaDestinatario")
        cmd.Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
        cmd.Parameters.Add("@Cd_PessoaExpedidor", SqlDbType.Int, 10, "Cd_PessoaExpedidor")
        cmd.Parameters.Add("@Cd_PessoaRecebedor", SqlDbType.Int, 10, "Cd_PessoaRecebedor")
        cmd.Parameters.Add("@Cd_PessoaRemetente", SqlDbType.Int, 10, "Cd_PessoaRemetente")
        cmd.Parameters.Add("@Cd_PessoaSeguradora", SqlDbType.Int, 10, "Cd_PessoaSeguradora")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
        cmd.Parameters.Add("@Ds_ChaveCTe", SqlDbType.VarChar, 44, "Ds_ChaveCTe")
        cmd.Parameters.Add("@Ds_ClienteRetira", SqlDbType.VarChar, 160, "Ds_ClienteRetira")
        cmd.Parameters.Add("@Ds_Cst", SqlDbType.VarChar, 4, "Ds_Cst")
        cmd.Parameters.Add("@Ds_InformacoesComplmentares", SqlDbType.VarChar, 255, "Ds_InformacoesComplmentares")
        cmd.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        cmd.Parameters.Add("@Ds_OutrasCaracteristicasDaCarga", SqlDbType.VarChar, 30, "Ds_OutrasCaracteristicasDaCarga")
        cmd.Parameters.Add("@Ds_ProdutoPredominante", SqlDbType.VarChar, 60, "Ds_ProdutoPredominante")
        cmd.Parameters.Add("@Dt_PrevistaEntrega", SqlDbType.DateTime, 10, "Dt_PrevistaEntrega")
        cmd.Parameters.Add("@Hr_Emissao", SqlDbType.DateTime, 10, "Hr_Emissao")
        cmd.Parameters.Add("@Ic_ClienteRetira", SqlDbType.Bit, 6, "Ic_ClienteRetira")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
        cmd.Parameters.Add("@No_Modal", SqlDbType.Int, 10, "No_Modal")
        cmd.Parameters.Add("@No_Modelo", SqlDbType.Int, 10, "No_Modelo")
        cmd.Parameters.Add("@No_Serie", SqlDbType.Int, 10, "No_Serie")
        cmd.Parameters.Add("@No_StatusCTe", SqlDbType.Int, 10, "No_StatusCTe")
        cmd.Parameters.Add("@No_TipoCTe", SqlDbType.Int, 10, "No_TipoCTe")
        cmd.Parameters.Add("@No_TipoEmissao", SqlDbType.Int, 10, "No_TipoEmissao")
        cmd.Parameters.Add("@No_TipoMedida", SqlDbType.Int, 10, "No_TipoMedida")
        cmd.Parameters.Add("@No_TipoMedida1", SqlDbType.Int, 10, "No_TipoMedida1")
        cmd.Parameters.Add("@No_Tomador", SqlDbType.Int, 10, "No_Tomador")
        cmd.Parameters.Add("@No_UnidadeMedida", SqlDbType.Int, 10, "No_UnidadeMedida")
        cmd.Parameters.Add("@Qt_Carga", SqlDbType.Decimal, 15, "Qt_Carga")
        cmd.Parameters.Add("@Qt_PesoCarga", SqlDbType.Decimal, 15, "Qt_PesoCarga")
        cmd.Parameters.Add("@Qt_Volume", SqlDbType.Int, 10, "Qt_Volume")
        cmd.Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")
        cmd.Parameters.Add("@Tx_ReducaoBaseCalculo", SqlDbType.Decimal, 15, "Tx_ReducaoBaseCalculo")
        cmd.Parameters.Add("@Vl_BaseCalculoICMS", SqlDbType.Decimal, 15, "Vl_BaseCalculoICMS")
        cmd.Parameters.Add("@Vl_Credito", SqlDbType.Decimal, 15, "Vl_Credito")
        cmd.Parameters.Add("@Vl_Frete", SqlDbType.Decimal, 15, "Vl_Frete")
        cmd.Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
        cmd.Parameters.Add("@Vl_Receber", SqlDbType.Decimal, 15, "Vl_Receber")
        cmd.Parameters.Add("@Vl_TotalCarga", SqlDbType.Decimal, 15, "Vl_TotalCarga")
        cmd.Parameters.Add("@Ds_XML", SqlDbType.VarBinary, Integer.MaxValue, "Ds_XML")
        cmd.Parameters.Add("@No_cCT", SqlDbType.Int, 8, "No_cCT")
        cmd.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        cmd.Parameters.Add("@Cd_PessoaTomador", SqlDbType.Int, 10, "Cd_PessoaTomador")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the four key parameters of the builder's delete text with no values set. _excluir
    ''' assigns their values right after calling this method.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As DbCommand

        Dim sSql As String = CTeDALSQL._consultarSQLDelete()
        Dim cmd As New SqlClient.SqlCommand(sSql, conexao)
        cmd.Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
        cmd.Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
        Return cmd
    End Function

End Class
