''' <summary>
''' Declares persistence for rows keyed by the triple CdCodBarras, CdPessoaUsuaria and CdProduto. It
''' adds lookups in both directions between a barcode string and a product code, and a delete by
''' product.
''' </summary>
Public Interface IEAN13DAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCodBarras As String = "", Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdProduto As Int32 = 0) As Data.Common.DbDataReader
    ''' <summary>
    ''' The barcode key is a String passed ByRef, so an implementation may replace the caller's
    ''' variable.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCodBarras As String, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EAN13BO As EAN13BO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EAN13BO As EAN13BO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCodBarras As String, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCodBarras As String, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCodBarras As String, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer

    ''' <summary>
    ''' Takes no CdProduto and returns an Integer, so it can be asked before any product is chosen.
    ''' </summary>
    Function _verificarSeCodBarrasJaEstaCadastrado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCodBarras As String) As Integer

    ''' <summary>
    ''' Takes no CdCodBarras, unlike _excluir, so it is addressed by CdPessoaUsuaria and CdProduto
    ''' only.
    ''' </summary>
    Sub _excluirTodosCodBarrasDoProduto(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer)

    Function _obterGTIN(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer) As String

    ''' <summary>
    ''' The reverse of _obterGTIN: a barcode string goes in and an Integer product code comes out.
    ''' </summary>
    Function _obterProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCodBarras As String) As Integer
End Interface
