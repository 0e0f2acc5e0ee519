' Declares data access for imported OFX bank-statement lines, keyed by a statement-line code and a
' user. Its existence check does not use that key; instead it matches a line by bank, agency,
' account, amount, transaction date and document number. A further query returns the unreconciled
' lines of one account within a date window. The existence region is left empty, and those two
' members sit outside every region.
Imports System
Imports System.Data.Common

Public Interface IExtratoOFXDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' NoDocumento is a Long while the other codes are Integer. All filters default to 0, to an
    ''' empty string, or to the Date type's default value.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdAgencia As Integer = 0, _
                        Optional CdBanco As Integer = 0, _
                        Optional CdConta As Integer = 0, _
                        Optional CdExtratoOFX As Integer = 0, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional DsTipoTransacao As String = "", _
                        Optional DtTransacao As Date = Nothing, _
                        Optional NoDocumento As Long = 0) As DbDataReader

    ''' <summary>
    ''' Addresses one line by its code and user, in that order, which is also the order used by
    ''' _excluir and _obterNoCheckSum.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdExtratoOFX As Integer, _
                    ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ExtratoOFXBO As ExtratoOFXBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ExtratoOFXBO As ExtratoOFXBO)

    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdExtratoOFX As Integer, _
                 ByRef CdPessoaUsuaria As Integer)

#End Region

#Region " Métodos de verificação de existência de um registro "

#End Region

#Region " PAF "

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                      ByRef CdExtratoOFX As Integer, _
                      ByRef CdPessoaUsuaria As Integer) As Integer

#End Region

    ''' <summary>
    ''' Has no CdExtratoOFX parameter, so a caller can test whether a statement line is already
    ''' stored before it has been given a code. All of its arguments are passed by value.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBanco As Integer, CdAgencia As Integer, CdConta As Integer, VlTransacao As Decimal, DtTransacao As Date, NoDocumento As Long) As Boolean

    ''' <summary>
    ''' Combines one account's identity with a date window given by DtInicial and DtFinal, and
    ''' returns a reader over the lines that match.
    ''' </summary>
    Function _consultarExtratoOfxNaoConciliado(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBanco As Integer, CdAgencia As Integer, CdConta As Integer,
                                               DtInicial As Date, DtFinal As Date) As DbDataReader

End Interface
