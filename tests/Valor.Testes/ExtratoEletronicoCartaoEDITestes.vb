' Checks that the card-statement readers take their data from a separate statement database,
' reached through an encrypted connection setting. The constructor points that setting at the test
' server by writing into the configuration object ConfigurationManager has already loaded, which
' it reaches by reflection. Dispose writes the earlier value back, so the redirect lasts only as
' long as the test instance. Executar seeds rows straight into the statement database. The single
' test then reads administrators, brands, summaries, slips and adjustments back through the
' business classes and compares them as joined strings.
Imports System.Configuration
Imports System.Data.SqlClient
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Seguranca
Imports Xunit

''' <summary>
''' The station's card statements come from the card-statement database (controller
''' "ServidorBriviLio38", 002_BriviLioValor/sql/ExtratoEletronico.sql, which BancoFixture loads into the
''' stand-in as ./start does), found through the setting DSCONEXAOBDEXTRATOELETRONICO, never at the fixed
''' address. The networks' rows are entered here by hand, as the program that fills them would.
''' </summary>
<Collection("Banco")>
Public Class ExtratoEletronicoCartaoEDITestes
    Implements IDisposable

    ''' <summary>
    ''' Stored in the establishment row and passed to each reader, which links it to acquirer code
    ''' 34010001.
    ''' </summary>
    Private Const Cnpj As String = "11222333000181"
    Private ReadOnly Banco As BancoFixture
    ''' <summary>
    ''' Kept so that Dispose changes the same Settings collection the constructor changed.
    ''' </summary>
    Private ReadOnly Lido As Configuration
    ''' <summary>
    ''' Read before the change and written back unchanged in Dispose.
    ''' </summary>
    Private ReadOnly Anterior As String

    ''' <summary>
    ''' The setting points at the stand-in: set in the test's settings, as Mono's ConfigurationManager
    ''' keeps them once read (AppSettings hands out read-only copies); given back in Dispose.
    ''' </summary>
    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
        Anterior = ConfigurationManager.AppSettings("DSCONEXAOBDEXTRATOELETRONICO")
        ' Type.GetField returns Nothing when no such field exists, so a runtime without
        ' configSystem fails here with a NullReferenceException.
        Dim Sistema As Object = GetType(ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Lido = Sistema.GetType().GetField("cfg", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Sistema)
        ' The value is encrypted with the program's own key constant, so the readers decrypt it as
        ' usual; the "Conexao=" prefix is part of the encrypted text. Pooling=false keeps pooled
        ' connections from this test from being reused by later tests.
        Lido.AppSettings.Settings("DSCONEXAOBDEXTRATOELETRONICO").Value = Cripto.Criptografar("Conexao=Data Source=127.0.0.1," & Banco.Porta & ";Initial Catalog=ExtratoEletronico;User ID=sa;Password=x;Pooling=false", Constante.SENHA_CRIPTO)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Settings returns Nothing for a missing key, so a setting absent from the test's config
        ' would already have failed in the constructor.
        Lido.AppSettings.Settings("DSCONEXAOBDEXTRATOELETRONICO").Value = Anterior
    End Sub

    ''' <summary>
    ''' Sends the whole text as one batch with no transaction, so if one statement fails, the rows
    ''' written before it stay.
    ''' </summary>
    Private Sub Executar(ByVal DsComando As String)
        ' The same server and catalog as the encrypted setting, in plain text and without the
        ' prefix.
        Using cnn As New SqlConnection("Data Source=127.0.0.1," & Banco.Porta & ";Initial Catalog=ExtratoEletronico;User ID=sa;Password=x;Pooling=false")
            cnn.Open()
            Call New SqlCommand(DsComando, cnn).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' One file of acquirer 3401 for the station's establishment: a credit summary in two instalments
    ''' and a debit one, a slip each, and an adjustment on the debit one.
    ''' </summary>
    <Fact>
    Public Sub ExtratoDoPostoVemDoBancoDeExtratos()
        ' Summary 3401 (VISA, gross 200) has two instalments of 100, net 97, credited in June and
        ' July. Summary 3402 (MAESTRO, 50) has one instalment of 50, net 49, and a -10.5
        ' adjustment pointing at slip '124'. The group and user rows let the system user sign in
        ' against this database.
        Executar("INSERT INTO GrupoUsuario (IdGrupoUsuario, NmGrupoUsuario) VALUES (3401, 'SISTEMA') " &
                 "INSERT INTO Usuario (IdUsuario, NmUsuario, DsHashSenha, IdGrupoUsuario) VALUES (3401, '" & Constante.USUARIOSISTEMA & "', '" & Constante.SENHAUSUARIOSISTEMA & "', 3401) " &
                 "INSERT INTO adquirente (id_adquirente, nm_adquirente) VALUES (3401, 'REDE 34') " &
                 "INSERT INTO estabelecimento (id_estabelecimento, nm_estabelecimento, no_cnpj_estabelecimento) VALUES (3401, 'POSTO DE TESTE LTDA', '" & Cnpj & "') " &
                 "INSERT INTO identificacao_estabelecimento (id_adquirente, no_codigo_estabelecimento, id_estabelecimento) VALUES (3401, 34010001, 3401) " &
                 "INSERT INTO bandeira (id_bandeira, nm_bandeira) VALUES (3401, 'VISA 34'), (3402, 'MAESTRO 34') " &
                 "INSERT INTO tipo_captura_ee (id_tipo_captura_ee, DsTipoCaptura) VALUES (3401, 'POS') " &
                 "INSERT INTO tipo_ajuste_ee (id_tipo_ajuste_ee, ds_tipo_ajuste_ee) VALUES (3401, 'CANCELAMENTO') " &
                 "INSERT INTO arquivo_ee (id_arquivo_ee, id_adquirente, no_sequencia_arquivo, dt_emissao) VALUES (3401, 3401, 17, '2024-05-10') " &
                 "INSERT INTO resumo_ee (id_resumo_ee, id_arquivo_ee, no_codigo_estabelecimento, id_bandeira, no_resumo_venda, no_tipo_resumo_venda, dt_resumo_ee, no_banco, no_agencia, no_conta, qt_comprovante_aceito, vl_bruto, ic_duplicado) " &
                 "VALUES (3401, 3401, 34010001, 3401, 501, 1, '2024-05-08', 341, 1234, 56789, 1, 200, 0), (3402, 3401, 34010001, 3402, 502, 1, '2024-05-08', 341, 1234, 56789, 1, 50, 0) " &
                 "INSERT INTO parcela_resumo_ee (id_parcela_resumo_ee, id_resumo_ee, no_parcela, dt_credito_parcela, vl_parcela, vl_desconto, vl_liquido) " &
                 "VALUES (3401, 3401, 1, '2024-06-07', 100, 3, 97), (3402, 3401, 2, '2024-07-07', 100, 3, 97), (3403, 3402, 1, '2024-05-09', 50, 1, 49) " &
                 "INSERT INTO comprovante_ee (id_comprovante_ee, id_resumo_ee, ds_comprovante, ds_autorizacao, ds_numero_cartao, ds_terminal, dt_comprovante_ee, id_tipo_captura_ee) " &
                 "VALUES (3401, 3401, '123', 'A1B2C3', '411111******1111', 'T1', '2024-05-08 10:00', 3401), (3402, 3402, '124', 'D4E5F6', '506700******0001', 'T1', '2024-05-08 11:00', 3401) " &
                 "INSERT INTO parcela_comprovante_ee (id_parcela_comprovante_ee, id_comprovante_ee, no_parcela, vl_parcela, vl_desconto, vl_liquido) " &
                 "VALUES (3401, 3401, 1, 100, 3, 97), (3402, 3401, 2, 100, 3, 97), (3403, 3402, 1, 50, 1, 49) " &
                 "INSERT INTO ajuste_ee (id_ajuste_ee, id_resumo_ee, id_tipo_ajuste_ee, ds_numero_documento, vl_ajuste_ee, ds_comprovante_ee_original) VALUES (3401, 3402, 3401, 'DOC3401', -10.5, '124')")
        ' The system user signs in anew (Contexto keeps the last user it read).
        Controlador.Contexto.UsuarioBO = Nothing
        ' Clearing both makes the next Usuario() read the user and group again, from the rows
        ' seeded above.
        Controlador.Contexto.GrupoUsuarioBO = Nothing

        Dim Administradoras As New AdministradoraCartaoEDIBP(Enumerador.ModuloSistema.FINANCEIRO, BancoFixture.Usuario())
        Administradoras.ObterAdministradoraCartaoEDI()
        Assert.Equal("REDE 34", Administradoras.Consultar(3401).Single().NmAdministradoraCartaoEDI)
        Dim Bandeiras As New BandeiraCartaoEDIBP(Enumerador.ModuloSistema.Controladoria, BancoFixture.Usuario())
        Bandeiras.ObterBandeiraCartaoEDI()
        ' Names are compared in id order: 3401, then 3402.
        Assert.Equal({"VISA 34", "MAESTRO 34"}, {3401, 3402}.Select(Function(Cd) Bandeiras.Consultar(Cd).Single().NmBandeiraCartaoEDI))

        Dim Extrato As New ExtratoEletronicoCartaoEDIBP(Enumerador.ModuloSistema.EDI, BancoFixture.Usuario())
        ' One entry comes back per instalment (ids 3401 to 3403), so each string holds an
        ' instalment's 100/97 or 50/49 and its credit date, not the summary's gross 200.
        Dim Resumos As List(Of ResumoEletronicoCartaoEDIVO) = Extrato.ArquivoEDIBP().ObterResumoEletronicoCartaoEDI(Cnpj, 3400)
        ' The "/" in a custom date format is the culture's date separator, and "0.##" drops
        ' trailing zeros, so 97.00 prints as "97".
        Assert.Equal({"3401 VISA 34 100 97 07/06/2024", "3402 VISA 34 100 97 07/07/2024", "3403 MAESTRO 34 50 49 09/05/2024"},
                     Resumos.Select(Function(R) R.IdResumoEletronicoCartaoEDI & " " & R.NmBandeira & " " & R.VlBruto.ToString("0.##") & " " & R.VlLiquido.ToString("0.##") & " " & R.DtCredito.ToString("dd/MM/yyyy")))
        Assert.Equal("REDE 34", Extrato.ArquivoEDIBP().ObterResumoEletronicoCartaoEDIParaIncluirBDLocal(Cnpj, 3402).NmAdministradoraCartao)

        ' 3402 is the id of the second VISA instalment. Exactly one slip comes back: summary
        ' 3401's '123', carrying one instalment's 100 and 97.
        Dim Comprovante As ExtratoEletronicoCartaoEDIBO = Extrato.ObterExtratoEletronicoCartaoEDI(Cnpj, 3402).Single()
        Assert.Equal("123 A1B2C3 POS 100 97", Comprovante.NoTransacao & " " & Comprovante.DsAutorizacao & " " & Comprovante.DsTipoCaptura & " " & Comprovante.VlComprovanteVenda.ToString("0.##") & " " & Comprovante.VlLiquido.ToString("0.##"))
        ' 3403 is the id of the MAESTRO instalment, and its slip '124' carries authorisation
        ' D4E5F6.
        Assert.Equal("D4E5F6", Extrato.ArquivoEDIBP().ObterExtratoEletronicoVendaCartaoEDIDepisDaPequisa(Cnpj, 3403).Single().DsAutorizacao)

        ' The adjustment seeded on summary 3402 comes back. Invariant culture makes -10.5 print
        ' with a dot whatever the machine's culture.
        Dim Ajuste As AjusteEDIVO = Extrato.ArquivoEDIBP().ObterAjusteEDI(3401, 34010001, 3401, 3403).Single()
        Assert.Equal("CANCELAMENTO DOC3401 -10.5", Ajuste.DsTipoAjusteEDI & " " & Ajuste.DsNumeroDocumento & " " & Ajuste.VlAjusteEDI.ToString("0.##", Globalization.CultureInfo.InvariantCulture))
    End Sub

End Class
