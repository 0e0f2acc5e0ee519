''' <summary>
''' Declares, at Friend scope so only code in the same assembly can use it, data access for loading
''' an EDI statement. It covers the ArquivoEDI record, its ResumoDeVenda, ComprovanteDeVenda and
''' Ajuste rows, ExtratoTEF rows, receipt generation, and the _ExecutaCriticas and _ValidarCriticas
''' checks. Child inserts take their parent BOs ByVal and the new child ByRef. A ResumoDeVenda
''' insert therefore needs the ArquivoEDIBO first, and a ComprovanteDeVenda or Ajuste insert needs
''' both the file and the summary BO.
''' </summary>
Friend Interface IExtratoEDIDAL


    ''' <summary>
    ''' ArquivoEDIBO is ByRef here and in _alterarArquivoEDI, so an implementation that assigns a
    ''' new object to the parameter changes the caller's variable.
    ''' </summary>
    Sub _incluirArquivoEDI(ByRef BDados As BancoDeDados,
                           ByRef ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO)

    Sub _alterarArquivoEDI(ByRef BDados As BancoDeDados,
                           ByRef ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO)

    ''' <summary>
    ''' Without a modifier the parameter is ByVal, so reassigning it inside an implementation does
    ''' not reach the caller, unlike _incluirArquivoEDI and _alterarArquivoEDI.
    ''' </summary>
    Sub _atualizarArquivoEDI(ByRef BDados As BancoDeDados,
                             ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO)

    ''' <summary>
    ''' This call and _obterNoCheckSumArquivoEDI take only BDados, so no argument names a particular
    ''' file.
    ''' </summary>
    Function _consultarIdentificadorArquivoEDI(ByRef BDados As BancoDeDados) As Integer

    Function _obterNoCheckSumArquivoEDI(ByRef BDados As BancoDeDados) As Integer

    Function _GerarComprovantesGeradosDeVendas(ByRef BDados As BancoDeDados,
                                                     ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO) As Integer

    ''' <summary>
    ''' Both this and _GerarComprovantesGeradosDeVendas work from an ArquivoEDIBO passed ByVal. This
    ''' one returns its results as a List(Of ExtratoCriticaArquivoEDIBO), while _ValidarCriticas
    ''' returns a DbDataReader the caller must dispose.
    ''' </summary>
    Function _ExecutaCriticas(ByRef BDados As BancoDeDados,
                              ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO) As List(Of ExtratoCriticaArquivoEDIBO)

    Function _ValidarCriticas(ByRef BDados As BancoDeDados,
                              ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO) As System.Data.Common.DbDataReader

    'Resumo de Venda
    Sub _incluirResumoDeVendaEDI(ByRef BDados As BancoDeDados,
                              ByVal ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO,
                              ByRef ResumoDeVendaEDIBO As ExtratoEDIBOResumoEDIBO)

    ''' <summary>
    ''' An update needs only the summary BO, with no parent ArquivoEDIBO, unlike the insert.
    ''' </summary>
    Sub _alterarResumoDeVendaEDI(ByRef BDados As BancoDeDados,
                              ByRef ResumoDeVendaEDIBO As ExtratoEDIBOResumoEDIBO)

    Function _consultarIdentificadorResumoDeVendaEDI(ByRef BDados As BancoDeDados) As Integer

    Function _obterNoCheckSumResumoDeVendaEDI(ByRef BDados As BancoDeDados) As Integer


    'Comprovante de Venda
    Sub _incluirComprovanteDeVendaEDI(ByRef BDados As BancoDeDados,
                              ByVal ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO,
                              ByVal ResumoDeVendaEDIBO As ExtratoEDIBOResumoEDIBO,
                              ByRef ComprovanteDeVendaEDIBO As ExtratoEDIBOComprovanteEDIBO)

    Sub _alterarComprovanteDeVendaEDI(ByRef BDados As BancoDeDados,
                              ByRef ComprovanteDeVendaEDIBO As ComprovanteDeVendaEDIBO)

    ''' <summary>
    ''' Takes nothing but BDados, so no argument chooses which ComprovanteDeVenda rows it acts on.
    ''' </summary>
    Sub _excluirComprovanteDeVendaEDI(ByRef BDados As BancoDeDados)

    Function _consultarIdentificadorComprovanteDeVendaEDI(ByRef BDados As BancoDeDados) As Integer

    Function _obterNoCheckSumComprovanteDeVendaEDI(ByRef BDados As BancoDeDados) As Integer

    'Ajuste
    Sub _incluirAjusteEDI(ByRef BDados As BancoDeDados,
                          ByVal ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO,
                          ByVal ResumoDeVendaEDIBO As ExtratoEDIBOResumoEDIBO,
                          ByRef AjusteEDIBO As ExtratoEDIBOAjusteEDIBO)

    Sub _alterarAjusteEDI(ByRef BDados As BancoDeDados,
                          ByRef AjusteEDIBO As AjusteEDIBO)

    ''' <summary>
    ''' Takes six ByRef Integers: IdAdministradoraCartao, IdAjusteEDI, IdArquivoEDI,
    ''' IdResumoDeVenda, IdTipoAjusteEDI and NoEstabelecimento. The same six appear, in the same
    ''' order, in the six-Integer _obterNoCheckSum.
    ''' </summary>
    Sub _excluirAjusteEDI(ByRef BDados As BancoDeDados,
                          ByRef IdAdministradoraCartao As Integer,
                          ByRef IdAjusteEDI As Integer,
                          ByRef IdArquivoEDI As Integer,
                          ByRef IdResumoDeVenda As Integer,
                          ByRef IdTipoAjusteEDI As Integer,
                          ByRef NoEstabelecimento As Integer)

    Function _consultarIdentificadorAjusteEDI(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Two _obterNoCheckSum overloads exist: this six-Integer one and a one-Integer one taking
    ''' IdExtratoTEF. VB picks by argument count, so a call with BDados and a single Integer reaches
    ''' the ExtratoTEF version.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                     ByRef IdAdministradoraCartao As Integer,
                     ByRef IdAjusteEDI As Integer,
                     ByRef IdArquivoEDI As Integer,
                     ByRef IdResumoDeVenda As Integer,
                     ByRef IdTipoAjusteEDI As Integer,
                     ByRef NoEstabelecimento As Integer) As Integer

    'Inclusão da tabela de extrato TEF
    Sub _incluirExtratoTEF(ByRef BDados As BancoDeDados,
                         ExtratoTEFBO As ExtratoEDIBOExtratoTEFBO)

    Sub _alterarExtratoTEF(ByRef BDados As BancoDeDados,
                         ByRef ExtratoTEFBO As ExtratoEDIBOExtratoTEFBO)

    Sub _excluirExtratoTEF(ByRef BDados As BancoDeDados,
                          ByRef IdExtratoTEF As Integer)

    Function _consultarIdentificadorExtratoTEF(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Tests for an ExtratoTEF row by DtTransacao, DsLoja and a Long NoTransacaoTefHouse, all
    ''' ByVal, so the check needs no IdExtratoTEF.
    ''' </summary>
    Function _verificaSeRegistroExiste(ByRef BDados As BancoDeDados,
                                      DtTransacao As DateTime,
                                      DsLoja As String,
                                      NoTransacaoTefHouse As Long) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdExtratoTEF As Integer) As Integer


End Interface
