''' <summary>
''' Declares read-only queries for building Sintegra register types 50 through 75; none of its
''' members writes data. Each member takes the BancoDeDados connection ByRef and CdPessoaUsuaria
''' ByVal, and returns an open DbDataReader that the caller must read and close. Three period shapes
''' recur: one DtReferencia, an inclusive-looking DtInicio/DtFinal pair, or DtMovimento with a
''' printer NoImpressora and QtContReducoes. Register 75 also takes a Nullable inventory date and a
''' fuel-only switch.
''' </summary>
Public Interface ISintegraDAL
    'Produtos com subletra e substituição tributária divergentes da tabela
    Function _ObterValorProdutosST(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Register 50 comes in two members, one for emitted and one for received invoices, each taking
    ''' a single DtReferencia rather than a range.
    ''' </summary>
    Function _registroSintegra50NFEmitido(ByRef BDados As BancoDeDados, _
                                      ByVal CdPessoaUsuaria As Integer, _
                                      ByVal DtReferencia As Date) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Received-invoice counterpart of _registroSintegra50NFEmitido, with the same parameters.
    ''' </summary>
    Function _registroSintegra50NFRecebida(ByRef BDados As BancoDeDados, _
                                       ByVal CdPessoaUsuaria As Integer, _
                                       ByVal DtReferencia As Date) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' The only register 53 variant with switches. IcSomenteCombustivel narrows the data to fuel
    ''' products, and IcConsiderarDataEntregaNoFiltro chooses whether the delivery date takes part
    ''' in the date filter. Both must be given, since neither has a default.
    ''' </summary>
    Function _registroSintegra53NFRecebida(ByRef BDados As BancoDeDados, _
                                       ByVal CdPessoaUsuaria As Integer, _
                                       ByVal DtReferencia As Date, _
                                       ByVal IcSomenteCombustivel As Boolean, _
                                       ByVal IcConsiderarDataEntregaNoFiltro As Boolean) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Emitted counterpart of the register 53 query; it has no fuel-only or delivery-date switches.
    ''' </summary>
    Function _registroSintegra53NFEmitida(ByRef BDados As BancoDeDados, _
                                      ByVal CdPessoaUsuaria As Integer, _
                                      ByVal DtReferencia As Date) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Register 54 is split by direction like 50 and 53, with a single DtReferencia.
    ''' </summary>
    Function _registroSintegra54NFRecebida(ByRef BDados As BancoDeDados, _
                                          ByVal CdPessoaUsuaria As Integer, _
                                          ByVal DtReferencia As Date) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Emitted counterpart of _registroSintegra54NFRecebida, with the same parameters.
    ''' </summary>
    Function _registroSintegra54NFEmitida(ByRef BDados As BancoDeDados, _
                                          ByVal CdPessoaUsuaria As Integer, _
                                          ByVal DtReferencia As Date) As System.Data.Common.DbDataReader
    Function _registroSintegra60CF(ByRef BDados As BancoDeDados, _
                                   ByVal CdPessoaUsuaria As Integer, _
                                   ByVal DtInicio As Date, _
                                   ByVal DtFinal As Date) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' NoImpressora is a String here, not a number. QtContReducoes is passed with the date and
    ''' printer, so each call covers one movement day on one printer.
    ''' </summary>
    Function _registroSintegra60CFM(ByRef BDados As BancoDeDados, _
                                    ByVal CdPessoaUsuaria As Integer, _
                                    ByVal DtMovimento As Date, _
                                    ByVal NoImpressora As String, _
                                    ByVal QtContReducoes As Integer) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Same per-day, per-printer parameters as 60M, so callers usually loop the same date, printer
    ''' and count through these four members.
    ''' </summary>
    Function _registroSintegra60CFA(ByRef BDados As BancoDeDados, _
                                    ByVal CdPessoaUsuaria As Integer, _
                                    ByVal DtMovimento As Date, _
                                    ByVal NoImpressora As String, _
                                    ByVal QtContReducoes As Integer) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Same parameter shape as 60M and 60A.
    ''' </summary>
    Function _registroSintegra60CFD(ByRef BDados As BancoDeDados, _
                                    ByVal CdPessoaUsuaria As Integer, _
                                    ByVal DtMovimento As Date, _
                                    ByVal NoImpressora As String, _
                                    ByVal QtContReducoes As Integer) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' The last of the four per-printer register 60 variants, with the same arguments.
    ''' </summary>
    Function _registroSintegra60CFI(ByRef BDados As BancoDeDados, _
                                    ByVal CdPessoaUsuaria As Integer, _
                                    ByVal DtMovimento As Date, _
                                    ByVal NoImpressora As String, _
                                    ByVal QtContReducoes As Integer) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Range-based like _registroSintegra60CF rather than per printer.
    ''' </summary>
    Function _registroSintegra60CFR(ByRef BDados As BancoDeDados, _
                                    ByVal CdPessoaUsuaria As Integer, _
                                    ByVal DtInicio As Date, _
                                    ByVal DtFinal As Date) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Register 61 is split into two members: this one takes a single reference date, and 61R takes
    ''' a range.
    ''' </summary>
    Function _registroSintegra61N(ByRef BDados As BancoDeDados, _
                                 ByVal CdPessoaUsuaria As Integer, _
                                 ByVal DtReferencia As Date) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Range-based variant of register 61.
    ''' </summary>
    Function _registroSintegra61R(ByRef BDados As BancoDeDados, _
                                 ByVal CdPessoaUsuaria As Integer, _
                                 ByVal DtInicio As Date, _
                                 ByVal DtFinal As Date) As System.Data.Common.DbDataReader

    ''' <summary>
    ''' Registers 70 and 71 take the same DtInicio/DtFinal range.
    ''' </summary>
    Function _registroSintegra70(ByRef BDados As BancoDeDados, _
                                 ByVal CdPessoaUsuaria As Integer, _
                                 ByVal DtInicio As Date, _
                                 ByVal DtFinal As Date) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Same signature as _registroSintegra70.
    ''' </summary>
    Function _registroSintegra71(ByRef BDados As BancoDeDados, _
                                 ByVal CdPessoaUsuaria As Integer, _
                                 ByVal DtInicio As Date, _
                                 ByVal DtFinal As Date) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Takes a single inventory date instead of a period, so it yields stock as of that date.
    ''' </summary>
    Function _registroSintegra74(ByRef BDados As BancoDeDados, _
                                 ByVal CdPessoaUsuaria As Integer, _
                                 ByVal DtInventarioEstoque As Date) As System.Data.Common.DbDataReader
    'Somente produto combustivel
    Function _registroSintegra75(ByRef BDados As BancoDeDados, _
                                 ByVal CdPessoaUsuaria As Integer, _
                                 ByVal DtInicio As Date, _
                                 ByVal DtFinal As Date, _
                                 ByVal DtInventarioEstoque As Nullable(Of Date), _
                                 ByVal IcSomenteCombustivel As Boolean) As System.Data.Common.DbDataReader
End Interface
