Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Seguranca

''' <summary>
''' Exemplo de um programa da suíte que usa a biblioteca (002 a 004): faz o que o programa faz ao
''' iniciar e grava uma conta a receber com ContaAReceberBP, que lista de volta. O banco é o SQL
''' Server de 127.0.0.1 na porta dada no primeiro argumento (o substituto de stubs/SqlServerStandIn
''' carregado com Dados.sql, que executar inicia e onde grava as configurações, AppSettings.config).
''' </summary>
Module Programa

    Sub Main(ByVal Argumentos() As String)
        Dim Porta As String = Argumentos(0)

        ' O programa roda em pt-BR, como nas máquinas dos seus usuários.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-BR")
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("pt-BR")

        ' A conexão do banco da retaguarda, que os módulos das telas usam, em ValorWindowns.Config
        ' (procurada depois do Controlador, que executar aponta para o mesmo banco): uma linha cifrada
        ' com IdConexao, NoTipoBD 1 = SQL Server e DsConexao, onde USUARIO e SENHA são as marcas que o
        ' programa troca.
        Directory.CreateDirectory(Constante.CAMIMHO_ARQUIVOS_COMUNS)
        File.WriteAllText(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\ValorWindowns.Config",
            Cripto.Criptografar("IdConexao=1|NoTipoBD=1|DsConexao=Data Source=127.0.0.1," & Porta & ";Initial Catalog=BriviLio;User ID=USUARIO;Password=SENHA", "CHAVE_CRIPTOGRAFIA"))

        ' As fábricas de conexão entregues a BancoDeDados, como no Global.asax.vb do 001.
        BancoDeDados.ObterConexaoDoModulo = Function(Modulo, DsConexao) FabricaDeDados.ObterConexao(Modulo, DsConexao)
        BancoDeDados.ObterConexaoDoControlador = Function(NmControlador, DsConexao) Controlador.FabricaDeDados.ObterConexao(NmControlador, DsConexao)
        ' CreateObject("Scripting.FileSystemObject") acha o seu substituto entre os assemblies carregados.
        AppDomain.CurrentDomain.Load("ScriptingRuntime")

        ' A conexão, a empresa e o usuário desta sessão, e o que o programa carrega no Contexto.
        Contexto.IdConexao = 1
        Contexto.CdPessoaUsuaria = 1
        Dim Usuario As New UsuarioVO With {.NmUsuario = "EXEMPLO", .DsSenha = "ac631a41ec967e68301264df9ed96baf"}
        Contexto.ObterEmpresaUsuariaBO(ModuloSistema.ValorPostoCombustivel, Usuario, Contexto.CdPessoaUsuaria)
        Contexto.ObterParametroBO(ModuloSistema.PDV, Usuario)
        Contexto.ObterCertificadoBO(ModuloSistema.PDV, Usuario, Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))

        ' A conta a receber: uma duplicata de R$ 1.250,40 do cliente 100, emitida em 01/12/2026 e
        ' vencendo em 15/01/2027, lançada hoje pelo funcionário 200.
        Dim ContaAReceberBP As New ContaAReceberBP(ModuloSistema.CONTAS, Usuario)
        Dim Conta As ContaAReceberBO = ContaAReceberBP.Novo()
        With Conta
            .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
            .CdPessoa = 100
            .CdTipoContaAReceber = 1
            .CdOrigem = OrigemContaAReceber.VendaACredito
            .CdFuncionario = 200
            .CdCarCob = 1
            .NmIdDocumento = "DUP 4711/1"
            .DtEmissao = New Date(2026, 12, 1)
            .DtVencimento = New Date(2027, 1, 15)
            .DtLanc = Today
            .VlDebito = 1250.4D
            .VlSaldo = 1250.4D
        End With
        Dim CdContaAReceber As Integer = ContaAReceberBP.Incluir(Conta)

        For Each Lida As ContaAReceberBO In ContaAReceberBP.Consultar(CdContaAReceber, 0, Contexto.CdPessoaUsuaria)
            Console.WriteLine("Conta a receber {0}: {1} ({2}), documento {3}, emissão {4:d}, vencimento {5:d}, valor {6:C}, saldo {7:C}, {8}",
                              Lida.CdContaAReceber, Lida.NmPessoa, Lida.NmContaReceber, Lida.NmIdDocumento,
                              Lida.DtEmissao, Lida.DtVencimento, Lida.VlDebito, Lida.VlSaldo, Lida.DsSituacaoPagamento)
        Next
    End Sub

End Module
