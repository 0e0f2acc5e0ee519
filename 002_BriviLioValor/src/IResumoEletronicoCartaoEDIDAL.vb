''' <summary>
''' Declares the data-access contract for ResumoEletronicoCartaoEDI records, with every member
''' taking the BancoDeDados connection ByRef. Writes receive a whole ResumoEletronicoCartaoEDIBO,
''' while reads return an open DbDataReader that the caller owns and must close. Members that
''' address one record use the key pair CdPessoaUsuaria plus IdResumoEletronicoCartaoEDI.
''' </summary>
Public Interface IResumoEletronicoCartaoEDIDAL
    ''' <summary>
    ''' Takes only the connection, so whatever Integer it yields cannot depend on any record key.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Every filter is optional, with defaults of 0 for numbers and the empty string for names, so
    ''' callers can pass any subset by name.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal IdArquivoEDI As Integer = 0, Optional ByVal IdResumoEletronicoCartaoEDI As Integer = 0, Optional ByVal NmAdministradoraCartao As String = "", Optional ByVal NmBandeira As String = "", Optional ByVal NoEstabelecimento As Integer = 0, Optional ByVal NoLanCcBancaria As Integer = 0, Optional ByVal NoResumoDeVenda As Integer = 0, Optional ByVal NoTipoResumoVenda As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' The key is passed ByRef, so an implementation could overwrite the caller's variables.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' The whole business object is passed ByRef rather than separate field values.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ResumoEletronicoCartaoEDIBO As ResumoEletronicoCartaoEDIBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ResumoEletronicoCartaoEDIBO As ResumoEletronicoCartaoEDIBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer)
    ''' <summary>
    ''' Uses the same key pair, in the same order, as _obter and _excluir, so existence can be
    ''' checked before either call.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As Boolean
    ''' <summary>
    ''' Returns the stored checksum as an Integer for the record with the given key pair.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As Integer

    '****************************************
    'Métodos que não estão na BO. Uso Restrito
    '****************************************
    Function _obterUltimoIdResumoEletronicoCartaoEDI(ByRef BDados As BancoDeDados, _
     ByVal CdPessoaUsuaria As Integer) As Long

End Interface
