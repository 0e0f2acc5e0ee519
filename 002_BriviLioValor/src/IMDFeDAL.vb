' Declares data access for MDFe rows keyed by CdPessoaUsuaria and NoMDFe, plus members that record
' progress fields, store XML and attach a protocol. The NFe alias points at
' BriviLio.Valor.Comum.Enumerador, so NFe.StatusNFE names the enum held there.
Imports NFe = BriviLio.Valor.Comum.Enumerador

''' <summary>
''' MDFe
''' </summary>
Public Interface IMDFeDAL

#Region " USUAL "

    ' Baseado na tabela: MDFe 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef MDFeBO As MDFeBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' NoStatusMDFe defaults to -1 rather than 0, so status 0 can be asked for explicitly; the two
    ''' dates default to #1/1/0001#.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoMDFe As Integer = 0, Optional ByVal DtInicial As Date = Nothing, Optional ByVal DtFinal As Date = Nothing, Optional ByVal NoStatusMDFe As Integer = -1, Optional ByVal DsChave As String = "") As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Unlike the other tables here, this takes CdPessoaUsuaria, so the result can depend on the
    ''' owner.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef MDFeBO As MDFeBO)

#End Region

#Region " COMPLEMENTAR "

    ''' <summary>
    ''' Atualiza o andamento da MDFe
    ''' </summary>
    Sub _atualizarAndamentoMDFe(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoMDFe As Integer, DsMotivoRejeicao As String, Optional ByVal DsChave As String = "", Optional ByVal DsLoteAbertura As String = "", Optional ByVal DsLoteFechamento As String = "", Optional ByVal DsProtocoloAbertura As String = "", Optional ByVal DsProtocoloFechamento As String = "", Optional ByVal DsProtocoloCancelamento As String = "", Optional ByVal DsProtocoloEncerramento As String = "", Optional NoStatus As NFe.StatusNFE = 0)

    ''' <summary>
    ''' Receives the XML as a string together with NmPasta, alongside both the numeric key and
    ''' DsChave.
    ''' </summary>
    Sub _salvarXML(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, NoMDFe As Integer, DsChave As String, DsXML As String, NmPasta As String)

    ''' <summary>
    ''' The only row identifier it receives is DsChaveMDFe, not CdPessoaUsuaria or NoMDFe.
    ''' </summary>
    Sub _atualizarMDFeComProtocolo(ByRef BDados As BancoDeDados, DsChaveMDFe As String, DsProtocoloAbertura As String)

#End Region

End Interface
