' Declares data access for warehouse stock rows, each identified by a four-part key: warehouse,
' user, product and movement date. The read members return a DbDataReader. Inclusion and
' alteration take the business object, while exclusion, existence and the checksum-number lookup
' take the four key parts. Its PAF region exposes only that lookup; it has no checksum update or
' validation members, unlike several neighbouring contracts.
Imports System
Imports System.Data.Common
Public Interface IEstoqueAlmoxarifadoDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' Each code filter defaults to 0 and DtMovimento defaults to the Date type's default value. An
    ''' implementation therefore cannot tell an omitted filter from an explicit zero code or an
    ''' explicit default date.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdAlmoxarifado As Integer = 0, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdProduto As Integer = 0, _
                        Optional DtMovimento As Date = Nothing) As DbDataReader

    ''' <summary>
    ''' The date is part of the identity, so two rows for the same warehouse, user and product are
    ''' told apart only by DtMovimento.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdAlmoxarifado As Integer, _
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef CdProduto As Integer, _
                    ByRef DtMovimento As Date) As DbDataReader

    ''' <summary>
    ''' Receives the business object ByRef, so the caller's reference can be replaced or updated by
    ''' the implementation.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO)

    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdAlmoxarifado As Integer, _
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef CdProduto As Integer, _
                 ByRef DtMovimento As Date)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdAlmoxarifado">Id do Registro</param>
    ''' <param name="CdPessoaUsuaria">Id do Registro</param>
    ''' <param name="CdProduto">Id do Registro</param>
    ''' <param name="DtMovimento">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdAlmoxarifado As Integer, _
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef CdProduto As Integer, _
                     ByRef DtMovimento As Date) As Boolean


#End Region

#Region " PAF "

    ''' <summary>
    ''' Takes the same four key parts, in the same order, as _obter, _excluir and _existe.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                      ByRef CdAlmoxarifado As Integer, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef CdProduto As Integer, _
                      ByRef DtMovimento As Date) As Integer

#End Region

End Interface
