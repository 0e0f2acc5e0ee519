''' <summary>
''' Declares the operations an automation handler exposes, most of them acting on one BicoBO:
''' reading its encerrante, querying or changing its price, authorizing with or without a
''' VlAbastecimento amount, and releasing, blocking or stopping it. Further members add or remove
''' frentista identifiers and lista negra entries by CartaoRfIdBO, with clear-all variants. Every
''' member taking a BicoBO or CartaoRfIdBO returns a Comum.Resultado*VO wrapper, while AbrirPorta,
''' FecharPorta and FecharSocket return plain Boolean. Only ObterAbastecimento and ObterStatus
''' receive BancoDeDados; the latter returns a list of AutomacaoBombaBP.ResultadoAtualizarStatusBico
''' items.
''' </summary>
Public Interface IAutomacaoHO
    Function AbrirPorta() As Boolean
    Function FecharPorta() As Boolean
    Function ObterAbastecimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Int32, UsuarioVO As Comum.UsuarioVO) As AbastecimentoBO
    Function LerEncerrante(Bico As BicoBO) As Comum.ResultadoDecimalVO
    Function ConsultarPrecoDoBico(Bico As BicoBO) As Comum.ResultadoDecimalVO
    Function AlterarPreco(Bico As BicoBO) As Comum.ResultadoBooleanVO
    Function AutorizarAbastecimento(Bico As BicoBO) As Comum.ResultadoBooleanVO
    Function AutorizarAbastecimento(Bico As BicoBO, VlAbastecimento As Decimal) As Comum.ResultadoBooleanVO
    Function LiberarBico(Bico As BicoBO) As Comum.ResultadoBooleanVO
    Function BloquearBico(Bico As BicoBO) As Comum.ResultadoBooleanVO
    Function PararBico(Bico As BicoBO) As Comum.ResultadoBooleanVO
    Function AlterarDataEHora() As Comum.ResultadoBooleanVO
    Function ObterStatus(ByRef BDados As BancoDeDados) As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico)
    Function IncluirIdentificadorDeFrentista(CartaoRFId As CartaoRfIdBO) As Comum.ResultadoIntegerVO
    Function ExcluirIdentificadorDeFrentista(CartaoRFId As CartaoRfIdBO) As Comum.ResultadoBooleanVO
    Function LimparTodosIdentificadoresDeFrentista() As Comum.ResultadoBooleanVO
    Function IncrementarContadorNaAutomacao() As Comum.ResultadoIntegerVO
    Function HabilitaSensorDeIdentificao(Bico As BicoBO) As Comum.ResultadoBooleanVO
    Function DesabilitaSensorDeIdentificacao(Bico As BicoBO) As Comum.ResultadoBooleanVO
    Function IncluirIdentificadorNaListaNegra(CartaoRfIdBO As CartaoRfIdBO) As Comum.ResultadoBooleanVO
    Function ExcluirIdentificadorDaListaNegra(CartaoRfIdBO As CartaoRfIdBO) As Comum.ResultadoBooleanVO
    Function LimparListaNegra() As Comum.ResultadoBooleanVO
    Function FecharSocket() As Boolean
End Interface
