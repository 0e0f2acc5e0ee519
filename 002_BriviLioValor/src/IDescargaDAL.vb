''' <summary>
''' Declares the data-access calls for records keyed by CdPessoaUsuaria, NoEntrada and NoTanque,
''' each taking the shared BancoDeDados handle first. Lookups return DbDataReader objects, which the
''' caller reads forward-only and disposes. Writes take a whole DescargaBO. Two further readers work
''' per CdProduto, one within a NoEntrada and one at a DtLmc date.
''' </summary>
Public Interface IDescargaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Every filter defaults to 0, so an explicit 0 cannot be told apart from leaving that filter
    ''' out. NoTanque is a Byte, so only 0 to 255 fit.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdFornecedor As Int32 = 0, Optional ByVal NoEntrada As Int32 = 0, Optional ByVal NoTanque As Byte = 0, Optional ByVal NoNota As Int32 = 0) As Data.Common.DbDataReader
    ''' <summary>
    ''' Keys are ByRef, so an implementation may overwrite them, and VB copies such changes back
    ''' into a passed variable or property.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoTanque As Byte) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef DescargaBO As DescargaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef DescargaBO As DescargaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoTanque As Byte)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoEntrada As Int32, ByRef NoTanque As Byte) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoTanque As Byte) As Integer

    Function _consultarIdentificadorSeqDespesa(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Returns a String rather than a Boolean, and is keyed by NoDespesa, not by this record's own
    ''' key.
    ''' </summary>
    Function _validarExclusaoDaDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoDespesa As Int32) As String

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DescargaBO As DescargaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DescargaBO As DescargaBO) As Boolean

    Function _somaDescargaDeUmProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer, ByVal CdProduto As Integer) As Data.Common.DbDataReader

    Function _compras(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As Data.Common.DbDataReader

End Interface
