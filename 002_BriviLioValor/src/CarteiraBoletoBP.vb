' Maps database rows to CarteiraBoletoBO objects and passes saves, inserts, updates and deletes on
' to the BO's own _salvar, _incluir, _alterar and _excluir methods. Reads go through an
' ICarteiraBoletoDAL obtained from FabricaDeDados, which returns a DbDataReader that is copied
' column by column into new BOs. Every public operation except ObterNoProximoNossoNumero opens the
' shared BancoDeDados connection, runs _acessoPermitido and closes the connection in a Finally
' block. Batch saves and all deletes close the connection after the permission check and reopen it
' inside a new TransactionScope. The Friend _consultar and _obter never open or close the
' connection, so their caller must already have opened it on the same BancoDeDados.
Imports System.Data.Common
Imports System.Transactions

''' <summary>
''' Keeps one BancoDeDados and one UsuarioVO for the life of the instance. Every method works
''' through that single BancoDeDados, and each BO it creates or persists is bound to the same object
''' through its constructor or DefinirBDados.
''' </summary>
Public Class CarteiraBoletoBP
    ''' <summary>
    ''' Assigned only by a constructor and never replaced afterwards. It stays Nothing when the
    ''' public constructor receives a module value that none of its cases lists.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed, through the usuarioVO property, to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built by a constructor that supplies a module or
    ''' an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CarteiraBoletoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module value builds a BancoDeDados for that same value, always with an empty
    ''' string as the second argument. Any value not listed skips every case and leaves _BDados as
    ''' Nothing. The ByRef arguments are only read here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema,
                            ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.BabyBook
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BabyBook, "")
            Case Comum.Enumerador.ModuloSistema.Consignado
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Consignado, "")
            Case Comum.Enumerador.ModuloSistema.Digital
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Digital, "")
            Case Comum.Enumerador.ModuloSistema.Farma
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Farma, "")
            Case Comum.Enumerador.ModuloSistema.Credario
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Credario, "")

            Case Comum.Enumerador.ModuloSistema.Pesquisa
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Pesquisa, "")

            Case Comum.Enumerador.ModuloSistema.Portaria_Web
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Portaria_Web, "")
            Case Comum.Enumerador.ModuloSistema.BarcodeIT_WebStation
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BarcodeIT_WebStation, "")
            Case Comum.Enumerador.ModuloSistema.RHit
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RHit, "")
            Case Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.CONTAS
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CONTAS, "")
        End Select
        ' The user is stored whatever module was chosen, including when no case matched.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend, so only code in the same assembly can call it. It shares the caller's BancoDeDados
    ''' object rather than creating a new one, which is what _consultar and _obter need because they
    ''' never open the connection themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Read-only view of the BancoDeDados used by every method here; it is also the object handed
    ''' to each BO.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read-only view of the user that _acessoPermitido passes to Contexto._obterUsuario.
    ''' </summary>
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    'Evento para utilizar na Exibição do Andamento do Processo na Janela
    Public Event AndamentoCarteiraBoleto(DsAndamento As String)


    ''' <summary>
    ''' Every filter goes to MyDAL._consultar unchanged: 0 for codes, an empty string for texts, and
    ''' -1 for IcAtiva. The DAL alone decides what those defaults mean. A default of Nothing on an
    ''' Integer parameter is simply 0. The method returns one BO per row read, or an empty list when
    ''' no row matches. Example: Consultar(CdBanco:=1) passes 1 as the bank, 0 for the other codes
    ''' and -1 for IcAtiva.
    ''' </summary>
    Public Overloads Function Consultar(Optional CdAgencia As Integer = 0,
                              Optional CdBanco As Integer = 0,
                              Optional CdCarteiraBoleto As Integer = 0,
                              Optional CdConta As Integer = 0,
                              Optional CdPessoaUsuaria As Integer = 0,
                              Optional DsNumeroConvenio As String = "",
                              Optional IcAtiva As Integer = -1,
                              Optional NmCarteiraBoleto As String = "",
                              Optional NoProximoNossoNumero As Integer = Nothing,
                              Optional NoTipoArquivoRemessaERetorno As Integer = Nothing
                              ) As Generic.List(Of CarteiraBoletoBO)

        ' A new DAL instance comes from the factory on every call; no DAL is kept between calls.
        Dim MyDAL As ICarteiraBoletoDAL = FabricaDeDados.FabricarCarteiraBoletoDAL()
        ' Starts as Nothing so that Finally can tell whether the DAL ever returned a reader before
        ' an exception.
        Dim MyDataReader As DbDataReader = Nothing
        Dim logObjetos As New Generic.List(Of CarteiraBoletoBO)
        Try
            ' The connection opens before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()
            'Avalia a permissão de acessoa 
            If Not _acessoPermitido("Consultar") Then
                ' Thrown inside Try, so Finally still closes the connection that was just opened.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Needs the connection opened above. The reader it returns is read row by row below
            ' and closed in Finally.
            MyDataReader = MyDAL._consultar(BDados, CdAgencia,
                                   CdBanco,
                                   CdCarteiraBoleto,
                                   CdConta,
                                   CdPessoaUsuaria,
                                   DsNumeroConvenio,
                                   IcAtiva,
                                   NmCarteiraBoleto,
                                   NoProximoNossoNumero,
                                   NoTipoArquivoRemessaERetorno)
            ' Each Read moves to the next row and returns False once the rows run out, so an empty
            ' result skips the loop.
            While MyDataReader.Read()
                ' Each BO is built around this BP's BDados, so it can later persist itself through
                ' the same database object.
                Dim NovoObjeto As New CarteiraBoletoBO(BDados)
                With NovoObjeto
                    ' Every column is handled the same way: DBNull is checked before the
                    ' assignment because DBNull.Value cannot convert to the property's type. For
                    ' code columns the fallback is Nothing, which becomes the default value of
                    ' that property's type.
                    If Not MyDataReader("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = MyDataReader("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If Not MyDataReader("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = MyDataReader("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If Not MyDataReader("Cd_CarteiraBoleto") Is DBNull.Value Then
                        .CdCarteiraBoleto = MyDataReader("Cd_CarteiraBoleto")
                    Else
                        .CdCarteiraBoleto = Nothing
                    End If
                    If Not MyDataReader("Cd_Conta") Is DBNull.Value Then
                        .CdConta = MyDataReader("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If Not MyDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = MyDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    ' Text columns fall back to String.Empty rather than Nothing, so a NULL column
                    ' reaches the BO as an empty string.
                    If Not MyDataReader("Ds_NumeroConvenio") Is DBNull.Value Then
                        .DsNumeroConvenio = MyDataReader("Ds_NumeroConvenio")
                    Else
                        .DsNumeroConvenio = String.Empty
                    End If
                    If Not MyDataReader("Ds_PrimeiraInstrucaoBoleto") Is DBNull.Value Then
                        .DsPrimeiraInstrucaoBoleto = MyDataReader("Ds_PrimeiraInstrucaoBoleto")
                    Else
                        .DsPrimeiraInstrucaoBoleto = String.Empty
                    End If
                    If Not MyDataReader("Ds_SegundaInstrucaoBoleto") Is DBNull.Value Then
                        .DsSegundaInstrucaoBoleto = MyDataReader("Ds_SegundaInstrucaoBoleto")
                    Else
                        .DsSegundaInstrucaoBoleto = String.Empty
                    End If
                    If Not MyDataReader("Ds_LocalPagamento") Is DBNull.Value Then
                        .DsLocalPagamento = MyDataReader("Ds_LocalPagamento")
                    Else
                        .DsLocalPagamento = String.Empty
                    End If
                    ' Indicator columns such as Ic_Ativa and Ic_Sincronizado fall back to Nothing,
                    ' the default of the property's type.
                    If Not MyDataReader("Ic_Ativa") Is DBNull.Value Then
                        .IcAtiva = MyDataReader("Ic_Ativa")
                    Else
                        .IcAtiva = Nothing
                    End If
                    If Not MyDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = MyDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not MyDataReader("Ic_UtilizarNoBdEmNossoNumero") Is DBNull.Value Then
                        .IcUtilizarNoBdEmNossoNumero = MyDataReader("Ic_UtilizarNoBdEmNossoNumero")
                    Else
                        .IcUtilizarNoBdEmNossoNumero = Nothing
                    End If
                    If Not MyDataReader("Nm_CarteiraBoleto") Is DBNull.Value Then
                        .NmCarteiraBoleto = MyDataReader("Nm_CarteiraBoleto")
                    Else
                        .NmCarteiraBoleto = String.Empty
                    End If
                    ' A NULL No_BDFezAtualizacao becomes -1 rather than Nothing, so it stays
                    ' distinguishable from a stored 0.
                    If Not MyDataReader("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = MyDataReader("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    ' The two NossoNumero columns and the remessa/retorno type fall back to
                    ' Nothing like the code columns.
                    If Not MyDataReader("No_MaximoNossoNumero") Is DBNull.Value Then
                        .NoMaximoNossoNumero = MyDataReader("No_MaximoNossoNumero")
                    Else
                        .NoMaximoNossoNumero = Nothing
                    End If
                    If Not MyDataReader("No_ProximoNossoNumero") Is DBNull.Value Then
                        .NoProximoNossoNumero = MyDataReader("No_ProximoNossoNumero")
                    Else
                        .NoProximoNossoNumero = Nothing
                    End If
                    If Not MyDataReader("No_TipoArquivoRemessaERetorno") Is DBNull.Value Then
                        .NoTipoArquivoRemessaERetorno = MyDataReader("No_TipoArquivoRemessaERetorno")
                    Else
                        .NoTipoArquivoRemessaERetorno = Nothing
                    End If

                    ' Dv_Agencia, Dv_Conta and Nm_Correntista are text columns and use the
                    ' String.Empty fallback.
                    If Not MyDataReader("Dv_Agencia") Is DBNull.Value Then
                        .DvAgencia = MyDataReader("Dv_Agencia")
                    Else
                        .DvAgencia = String.Empty
                    End If

                    If Not MyDataReader("Dv_Conta") Is DBNull.Value Then
                        .DvConta = MyDataReader("Dv_Conta")
                    Else
                        .DvConta = String.Empty
                    End If

                    If Not MyDataReader("Nm_Correntista") Is DBNull.Value Then
                        .NmCorrentista = MyDataReader("Nm_Correntista")
                    Else
                        .NmCorrentista = String.Empty
                    End If

                    If Not MyDataReader("Ic_GerarMensagemVariavelRemessa") Is DBNull.Value Then
                        .IcGerarMensagemVariavelRemessa = MyDataReader("Ic_GerarMensagemVariavelRemessa")
                    Else
                        .IcGerarMensagemVariavelRemessa = Nothing
                    End If

                    ' A NULL Tx_DeJurosAposVencimento or Tx_DeMultaAposVencimento becomes Nothing,
                    ' the default of the property's type.
                    If Not MyDataReader("Tx_DeJurosAposVencimento") Is DBNull.Value Then
                        .TxDeJurosAposVencimento = MyDataReader("Tx_DeJurosAposVencimento")
                    Else
                        .TxDeJurosAposVencimento = Nothing
                    End If
                    If Not MyDataReader("Tx_DeMultaAposVencimento") Is DBNull.Value Then
                        .TxDeMultaAposVencimento = MyDataReader("Tx_DeMultaAposVencimento")
                    Else
                        .TxDeMultaAposVencimento = Nothing
                    End If
                    ' A NULL No_CheckSum is set to 0 explicitly.
                    If Not MyDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = MyDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' BOs are appended in the order the reader returns rows, so the list keeps
                ' whatever ordering the DAL query produces.
                logObjetos.Add(NovoObjeto)
            End While
        Catch ex As Exception
            ' Any failure, including a permission denial or a failed column conversion, is
            ' rethrown to the caller after Finally has run.
            Throw ex
        Finally
            ' Runs on success and on failure alike. It closes the connection first and then the
            ' reader, if one was returned.
            BDados.FecharConexao()
            If Not MyDataReader Is Nothing Then
                MyDataReader.Close()
            End If
        End Try
        ' An empty list, never Nothing, when no row matched.
        Return logObjetos
    End Function
    ''' <summary>
    ''' Looks up at most one BO by its five key parts. The ByRef arguments are only read here and
    ''' passed to MyDAL._obter.
    ''' </summary>
    Public Overloads Function Obter(ByRef CdAgencia As Integer,
                                    ByRef CdBanco As Integer,
                                    ByRef CdCarteiraBoleto As Integer,
                                    ByRef CdConta As Integer,
                                    ByRef CdPessoaUsuaria As Integer) As CarteiraBoletoBO
        ' An Integer compared with Nothing is compared with 0, so this throws only when all five
        ' keys are 0. Example: Obter(0, 0, 7, 0, 0) passes the check, while Obter(0, 0, 0, 0, 0)
        ' throws before any connection is opened.
        If CdAgencia = Nothing And CdBanco = Nothing And CdCarteiraBoleto = Nothing And CdConta = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da CarteiraBoleto, não foi informado o código para pesquisa")
        End If
        Dim MyDAL As ICarteiraBoletoDAL = FabricaDeDados.FabricarCarteiraBoletoDAL()
        ' A reference local starts as Nothing in VB, so the Is Nothing test in Finally works even
        ' if the permission check throws first.
        Dim MyDataReader As DbDataReader
        Dim logObjeto As CarteiraBoletoBO = Nothing
        Try
            ' Opened before the permission check because _acessoPermitido hands BDados to
            ' Contexto._obterUsuario.
            BDados.AbrirConexao()
            'Avalia a permissão de acessoa 
            If Not _acessoPermitido("Consultar") Then
                ' Raised inside Try, so Finally still closes the connection.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL receives all five keys as given, including zeros.
            MyDataReader = MyDAL._obter(BDados, CdAgencia,
                                    CdBanco,
                                    CdCarteiraBoleto,
                                    CdConta,
                                    CdPessoaUsuaria)
            ' Only the first row is read. Any further rows are ignored, and with no row logObjeto
            ' stays Nothing.
            If MyDataReader.Read Then
                ' Bound to BDados like the BOs Consultar creates.
                Dim NovoObjeto As New CarteiraBoletoBO(BDados)
                With NovoObjeto
                    ' The same column-to-property mapping as Consultar, with the same NULL
                    ' fallbacks.
                    If Not MyDataReader("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = MyDataReader("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If Not MyDataReader("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = MyDataReader("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If Not MyDataReader("Cd_CarteiraBoleto") Is DBNull.Value Then
                        .CdCarteiraBoleto = MyDataReader("Cd_CarteiraBoleto")
                    Else
                        .CdCarteiraBoleto = Nothing
                    End If
                    If Not MyDataReader("Cd_Conta") Is DBNull.Value Then
                        .CdConta = MyDataReader("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If Not MyDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = MyDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not MyDataReader("Ds_NumeroConvenio") Is DBNull.Value Then
                        .DsNumeroConvenio = MyDataReader("Ds_NumeroConvenio")
                    Else
                        .DsNumeroConvenio = String.Empty
                    End If
                    If Not MyDataReader("Ds_PrimeiraInstrucaoBoleto") Is DBNull.Value Then
                        .DsPrimeiraInstrucaoBoleto = MyDataReader("Ds_PrimeiraInstrucaoBoleto")
                    Else
                        .DsPrimeiraInstrucaoBoleto = String.Empty
                    End If
                    If Not MyDataReader("Ds_SegundaInstrucaoBoleto") Is DBNull.Value Then
                        .DsSegundaInstrucaoBoleto = MyDataReader("Ds_SegundaInstrucaoBoleto")
                    Else
                        .DsSegundaInstrucaoBoleto = String.Empty
                    End If
                    If Not MyDataReader("Ds_LocalPagamento") Is DBNull.Value Then
                        .DsLocalPagamento = MyDataReader("Ds_LocalPagamento")
                    Else
                        .DsLocalPagamento = String.Empty
                    End If
                    If Not MyDataReader("Ic_Ativa") Is DBNull.Value Then
                        .IcAtiva = MyDataReader("Ic_Ativa")
                    Else
                        .IcAtiva = Nothing
                    End If
                    If Not MyDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = MyDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not MyDataReader("Ic_UtilizarNoBdEmNossoNumero") Is DBNull.Value Then
                        .IcUtilizarNoBdEmNossoNumero = MyDataReader("Ic_UtilizarNoBdEmNossoNumero")
                    Else
                        .IcUtilizarNoBdEmNossoNumero = Nothing
                    End If
                    If Not MyDataReader("Nm_CarteiraBoleto") Is DBNull.Value Then
                        .NmCarteiraBoleto = MyDataReader("Nm_CarteiraBoleto")
                    Else
                        .NmCarteiraBoleto = String.Empty
                    End If
                    ' The same -1 fallback for No_BDFezAtualizacao as in Consultar.
                    If Not MyDataReader("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = MyDataReader("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not MyDataReader("No_MaximoNossoNumero") Is DBNull.Value Then
                        .NoMaximoNossoNumero = MyDataReader("No_MaximoNossoNumero")
                    Else
                        .NoMaximoNossoNumero = Nothing
                    End If
                    If Not MyDataReader("No_ProximoNossoNumero") Is DBNull.Value Then
                        .NoProximoNossoNumero = MyDataReader("No_ProximoNossoNumero")
                    Else
                        .NoProximoNossoNumero = Nothing
                    End If
                    If Not MyDataReader("No_TipoArquivoRemessaERetorno") Is DBNull.Value Then
                        .NoTipoArquivoRemessaERetorno = MyDataReader("No_TipoArquivoRemessaERetorno")
                    Else
                        .NoTipoArquivoRemessaERetorno = Nothing
                    End If

                    If Not MyDataReader("Dv_Agencia") Is DBNull.Value Then
                        .DvAgencia = MyDataReader("Dv_Agencia")
                    Else
                        .DvAgencia = String.Empty
                    End If

                    If Not MyDataReader("Dv_Conta") Is DBNull.Value Then
                        .DvConta = MyDataReader("Dv_Conta")
                    Else
                        .DvConta = String.Empty
                    End If

                    If Not MyDataReader("Nm_Correntista") Is DBNull.Value Then
                        .NmCorrentista = MyDataReader("Nm_Correntista")
                    Else
                        .NmCorrentista = String.Empty
                    End If

                    If Not MyDataReader("Ic_GerarMensagemVariavelRemessa") Is DBNull.Value Then
                        .IcGerarMensagemVariavelRemessa = MyDataReader("Ic_GerarMensagemVariavelRemessa")
                    Else
                        .IcGerarMensagemVariavelRemessa = Nothing
                    End If

                    If Not MyDataReader("Tx_DeJurosAposVencimento") Is DBNull.Value Then
                        .TxDeJurosAposVencimento = MyDataReader("Tx_DeJurosAposVencimento")
                    Else
                        .TxDeJurosAposVencimento = Nothing
                    End If
                    If Not MyDataReader("Tx_DeMultaAposVencimento") Is DBNull.Value Then
                        .TxDeMultaAposVencimento = MyDataReader("Tx_DeMultaAposVencimento")
                    Else
                        .TxDeMultaAposVencimento = Nothing
                    End If
                    ' The same explicit 0 for a NULL checksum as in Consultar.
                    If Not MyDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = MyDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Assigned only after every column has mapped, so a conversion failure never
                ' returns a half-filled BO.
                logObjeto = NovoObjeto
            End If
        Catch ex As Exception

            ' Rethrown after Finally has closed the connection and the reader.
            Throw ex
        Finally
            ' Closes the connection and then the reader, on both success and failure.
            BDados.FecharConexao()
            If Not MyDataReader Is Nothing Then
                MyDataReader.Close()
            End If
        End Try
        ' Nothing when the reader had no row.
        Return logObjeto
    End Function
    ''' <summary>
    ''' Same contract and mapping as Consultar, except that the connection is neither opened nor
    ''' closed here. The caller must already have opened BDados and must close it afterwards; this
    ''' assumes the permission check runs on that already-open connection.
    ''' </summary>
    Friend Overloads Function _consultar(Optional CdAgencia As Integer = 0,
                              Optional CdBanco As Integer = 0,
                              Optional CdCarteiraBoleto As Integer = 0,
                              Optional CdConta As Integer = 0,
                              Optional CdPessoaUsuaria As Integer = 0,
                              Optional DsNumeroConvenio As String = "",
                              Optional IcAtiva As Integer = -1,
                              Optional NmCarteiraBoleto As String = "",
                              Optional NoProximoNossoNumero As Integer = Nothing,
                              Optional NoTipoArquivoRemessaERetorno As Integer = Nothing
                              ) As Generic.List(Of CarteiraBoletoBO)

        ' A fresh DAL per call, as in Consultar.
        Dim MyDAL As ICarteiraBoletoDAL = FabricaDeDados.FabricarCarteiraBoletoDAL()
        ' Nothing until the DAL returns a reader, which Finally relies on.
        Dim MyDataReader As DbDataReader = Nothing
        Dim logObjetos As New Generic.List(Of CarteiraBoletoBO)
        Try
            'Avalia a permissão de acessoa 
            If Not _acessoPermitido("Consultar") Then
                ' Thrown without any connection handling, which leaves the caller's connection
                ' state unchanged.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Runs on whatever connection state the caller left on BDados.
            MyDataReader = MyDAL._consultar(BDados, CdAgencia,
                                   CdBanco,
                                   CdCarteiraBoleto,
                                   CdConta,
                                   CdPessoaUsuaria,
                                   DsNumeroConvenio,
                                   IcAtiva,
                                   NmCarteiraBoleto,
                                   NoProximoNossoNumero,
                                   NoTipoArquivoRemessaERetorno)
            ' One BO per row; no rows gives an empty list.
            While MyDataReader.Read()
                Dim NovoObjeto As New CarteiraBoletoBO(BDados)
                With NovoObjeto
                    ' The mapping matches Consultar, Obter and _obter line for line, so any change
                    ' to a column or its fallback must be repeated in all four methods.
                    If Not MyDataReader("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = MyDataReader("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If Not MyDataReader("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = MyDataReader("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If Not MyDataReader("Cd_CarteiraBoleto") Is DBNull.Value Then
                        .CdCarteiraBoleto = MyDataReader("Cd_CarteiraBoleto")
                    Else
                        .CdCarteiraBoleto = Nothing
                    End If
                    If Not MyDataReader("Cd_Conta") Is DBNull.Value Then
                        .CdConta = MyDataReader("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If Not MyDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = MyDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not MyDataReader("Ds_NumeroConvenio") Is DBNull.Value Then
                        .DsNumeroConvenio = MyDataReader("Ds_NumeroConvenio")
                    Else
                        .DsNumeroConvenio = String.Empty
                    End If
                    If Not MyDataReader("Ds_PrimeiraInstrucaoBoleto") Is DBNull.Value Then
                        .DsPrimeiraInstrucaoBoleto = MyDataReader("Ds_PrimeiraInstrucaoBoleto")
                    Else
                        .DsPrimeiraInstrucaoBoleto = String.Empty
                    End If
                    If Not MyDataReader("Ds_SegundaInstrucaoBoleto") Is DBNull.Value Then
                        .DsSegundaInstrucaoBoleto = MyDataReader("Ds_SegundaInstrucaoBoleto")
                    Else
                        .DsSegundaInstrucaoBoleto = String.Empty
                    End If
                    If Not MyDataReader("Ds_LocalPagamento") Is DBNull.Value Then
                        .DsLocalPagamento = MyDataReader("Ds_LocalPagamento")
                    Else
                        .DsLocalPagamento = String.Empty
                    End If
                    If Not MyDataReader("Ic_Ativa") Is DBNull.Value Then
                        .IcAtiva = MyDataReader("Ic_Ativa")
                    Else
                        .IcAtiva = Nothing
                    End If
                    If Not MyDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = MyDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not MyDataReader("Ic_UtilizarNoBdEmNossoNumero") Is DBNull.Value Then
                        .IcUtilizarNoBdEmNossoNumero = MyDataReader("Ic_UtilizarNoBdEmNossoNumero")
                    Else
                        .IcUtilizarNoBdEmNossoNumero = Nothing
                    End If
                    If Not MyDataReader("Nm_CarteiraBoleto") Is DBNull.Value Then
                        .NmCarteiraBoleto = MyDataReader("Nm_CarteiraBoleto")
                    Else
                        .NmCarteiraBoleto = String.Empty
                    End If
                    ' -1 when No_BDFezAtualizacao is NULL, as in the public methods.
                    If Not MyDataReader("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = MyDataReader("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not MyDataReader("No_MaximoNossoNumero") Is DBNull.Value Then
                        .NoMaximoNossoNumero = MyDataReader("No_MaximoNossoNumero")
                    Else
                        .NoMaximoNossoNumero = Nothing
                    End If
                    If Not MyDataReader("No_ProximoNossoNumero") Is DBNull.Value Then
                        .NoProximoNossoNumero = MyDataReader("No_ProximoNossoNumero")
                    Else
                        .NoProximoNossoNumero = Nothing
                    End If
                    If Not MyDataReader("No_TipoArquivoRemessaERetorno") Is DBNull.Value Then
                        .NoTipoArquivoRemessaERetorno = MyDataReader("No_TipoArquivoRemessaERetorno")
                    Else
                        .NoTipoArquivoRemessaERetorno = Nothing
                    End If

                    If Not MyDataReader("Dv_Agencia") Is DBNull.Value Then
                        .DvAgencia = MyDataReader("Dv_Agencia")
                    Else
                        .DvAgencia = String.Empty
                    End If

                    If Not MyDataReader("Dv_Conta") Is DBNull.Value Then
                        .DvConta = MyDataReader("Dv_Conta")
                    Else
                        .DvConta = String.Empty
                    End If

                    If Not MyDataReader("Nm_Correntista") Is DBNull.Value Then
                        .NmCorrentista = MyDataReader("Nm_Correntista")
                    Else
                        .NmCorrentista = String.Empty
                    End If

                    If Not MyDataReader("Ic_GerarMensagemVariavelRemessa") Is DBNull.Value Then
                        .IcGerarMensagemVariavelRemessa = MyDataReader("Ic_GerarMensagemVariavelRemessa")
                    Else
                        .IcGerarMensagemVariavelRemessa = Nothing
                    End If

                    If Not MyDataReader("Tx_DeJurosAposVencimento") Is DBNull.Value Then
                        .TxDeJurosAposVencimento = MyDataReader("Tx_DeJurosAposVencimento")
                    Else
                        .TxDeJurosAposVencimento = Nothing
                    End If
                    If Not MyDataReader("Tx_DeMultaAposVencimento") Is DBNull.Value Then
                        .TxDeMultaAposVencimento = MyDataReader("Tx_DeMultaAposVencimento")
                    Else
                        .TxDeMultaAposVencimento = Nothing
                    End If
                    ' 0 when No_CheckSum is NULL.
                    If Not MyDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = MyDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Rows are kept in reader order.
                logObjetos.Add(NovoObjeto)
            End While
        Catch ex As Exception
            ' Rethrown after the reader has been closed.
            Throw ex
        Finally
            ' Only the reader is closed, so the connection stays open for the caller's remaining
            ' work.
            If Not MyDataReader Is Nothing Then
                MyDataReader.Close()
            End If
        End Try
        ' An empty list when nothing matched.
        Return logObjetos
    End Function
    ''' <summary>
    ''' Same lookup as Obter without opening or closing the connection. The caller must already have
    ''' an open connection on BDados.
    ''' </summary>
    Friend Overloads Function _obter(ByRef CdAgencia As Integer,
                                    ByRef CdBanco As Integer,
                                    ByRef CdCarteiraBoleto As Integer,
                                    ByRef CdConta As Integer,
                                    ByRef CdPessoaUsuaria As Integer) As CarteiraBoletoBO
        ' Throws only when all five keys are 0, before any DAL call is made.
        If CdAgencia = Nothing And CdBanco = Nothing And CdCarteiraBoleto = Nothing And CdConta = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da CarteiraBoleto, não foi informado o código para pesquisa")
        End If
        Dim MyDAL As ICarteiraBoletoDAL = FabricaDeDados.FabricarCarteiraBoletoDAL()
        ' Defaults to Nothing, which the Finally test depends on if the permission check throws.
        Dim MyDataReader As DbDataReader
        Dim logObjeto As CarteiraBoletoBO = Nothing
        Try
            'Avalia a permissão de acessoa 
            If Not _acessoPermitido("Consultar") Then
                ' Raised before the DAL is called, so no reader exists to close.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Uses the caller's open connection.
            MyDataReader = MyDAL._obter(BDados, CdAgencia,
                                    CdBanco,
                                    CdCarteiraBoleto,
                                    CdConta,
                                    CdPessoaUsuaria)
            ' The first row only; none means Nothing is returned.
            If MyDataReader.Read Then
                Dim NovoObjeto As New CarteiraBoletoBO(BDados)
                With NovoObjeto
                    ' The same mapping and fallbacks as the other three readers.
                    If Not MyDataReader("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = MyDataReader("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If Not MyDataReader("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = MyDataReader("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If Not MyDataReader("Cd_CarteiraBoleto") Is DBNull.Value Then
                        .CdCarteiraBoleto = MyDataReader("Cd_CarteiraBoleto")
                    Else
                        .CdCarteiraBoleto = Nothing
                    End If
                    If Not MyDataReader("Cd_Conta") Is DBNull.Value Then
                        .CdConta = MyDataReader("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If Not MyDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = MyDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not MyDataReader("Ds_NumeroConvenio") Is DBNull.Value Then
                        .DsNumeroConvenio = MyDataReader("Ds_NumeroConvenio")
                    Else
                        .DsNumeroConvenio = String.Empty
                    End If
                    If Not MyDataReader("Ds_PrimeiraInstrucaoBoleto") Is DBNull.Value Then
                        .DsPrimeiraInstrucaoBoleto = MyDataReader("Ds_PrimeiraInstrucaoBoleto")
                    Else
                        .DsPrimeiraInstrucaoBoleto = String.Empty
                    End If
                    If Not MyDataReader("Ds_SegundaInstrucaoBoleto") Is DBNull.Value Then
                        .DsSegundaInstrucaoBoleto = MyDataReader("Ds_SegundaInstrucaoBoleto")
                    Else
                        .DsSegundaInstrucaoBoleto = String.Empty
                    End If
                    If Not MyDataReader("Ds_LocalPagamento") Is DBNull.Value Then
                        .DsLocalPagamento = MyDataReader("Ds_LocalPagamento")
                    Else
                        .DsLocalPagamento = String.Empty
                    End If
                    If Not MyDataReader("Ic_Ativa") Is DBNull.Value Then
                        .IcAtiva = MyDataReader("Ic_Ativa")
                    Else
                        .IcAtiva = Nothing
                    End If
                    If Not MyDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = MyDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not MyDataReader("Ic_UtilizarNoBdEmNossoNumero") Is DBNull.Value Then
                        .IcUtilizarNoBdEmNossoNumero = MyDataReader("Ic_UtilizarNoBdEmNossoNumero")
                    Else
                        .IcUtilizarNoBdEmNossoNumero = Nothing
                    End If
                    If Not MyDataReader("Nm_CarteiraBoleto") Is DBNull.Value Then
                        .NmCarteiraBoleto = MyDataReader("Nm_CarteiraBoleto")
                    Else
                        .NmCarteiraBoleto = String.Empty
                    End If
                    If Not MyDataReader("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = MyDataReader("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not MyDataReader("No_MaximoNossoNumero") Is DBNull.Value Then
                        .NoMaximoNossoNumero = MyDataReader("No_MaximoNossoNumero")
                    Else
                        .NoMaximoNossoNumero = Nothing
                    End If
                    If Not MyDataReader("No_ProximoNossoNumero") Is DBNull.Value Then
                        .NoProximoNossoNumero = MyDataReader("No_ProximoNossoNumero")
                    Else
                        .NoProximoNossoNumero = Nothing
                    End If
                    If Not MyDataReader("No_TipoArquivoRemessaERetorno") Is DBNull.Value Then
                        .NoTipoArquivoRemessaERetorno = MyDataReader("No_TipoArquivoRemessaERetorno")
                    Else
                        .NoTipoArquivoRemessaERetorno = Nothing
                    End If

                    If Not MyDataReader("Dv_Agencia") Is DBNull.Value Then
                        .DvAgencia = MyDataReader("Dv_Agencia")
                    Else
                        .DvAgencia = String.Empty
                    End If

                    If Not MyDataReader("Dv_Conta") Is DBNull.Value Then
                        .DvConta = MyDataReader("Dv_Conta")
                    Else
                        .DvConta = String.Empty
                    End If

                    If Not MyDataReader("Nm_Correntista") Is DBNull.Value Then
                        .NmCorrentista = MyDataReader("Nm_Correntista")
                    Else
                        .NmCorrentista = String.Empty
                    End If

                    If Not MyDataReader("Ic_GerarMensagemVariavelRemessa") Is DBNull.Value Then
                        .IcGerarMensagemVariavelRemessa = MyDataReader("Ic_GerarMensagemVariavelRemessa")
                    Else
                        .IcGerarMensagemVariavelRemessa = Nothing
                    End If

                    If Not MyDataReader("Tx_DeJurosAposVencimento") Is DBNull.Value Then
                        .TxDeJurosAposVencimento = MyDataReader("Tx_DeJurosAposVencimento")
                    Else
                        .TxDeJurosAposVencimento = Nothing
                    End If
                    If Not MyDataReader("Tx_DeMultaAposVencimento") Is DBNull.Value Then
                        .TxDeMultaAposVencimento = MyDataReader("Tx_DeMultaAposVencimento")
                    Else
                        .TxDeMultaAposVencimento = Nothing
                    End If
                    ' A NULL checksum becomes 0.
                    If Not MyDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = MyDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Set only when every column mapped without error.
                logObjeto = NovoObjeto
            End If
        Catch ex As Exception

            ' Rethrown after the reader is closed; the connection stays as the caller left it.
            Throw ex
        Finally
            ' Closes only the reader; the caller still owns the connection.
            If Not MyDataReader Is Nothing Then
                MyDataReader.Close()
            End If
        End Try
        ' Nothing when no row was found.
        Return logObjeto
    End Function

    ''' <summary>
    ''' Saves every BO in the list flagged FoiAtualizado inside one new transaction, so either all
    ''' of those saves take effect or, if one fails, none do.
    ''' </summary>
    Public Overloads Sub Salvar(ByRef CarteiraBoletoBO As System.Collections.Generic.List(Of CarteiraBoletoBO))
        Try
            ' This first connection exists only to run the permission check.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed before the scope exists, so the reopen at the start of the Using block
            ' happens inside the new transaction scope.
            BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even when the caller is already inside
            ' one, so this batch commits or rolls back on its own.
            Using MyScope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Iterates the caller's list in order. An empty list saves nothing and still
                ' completes the scope.
                For Each NovoObjeto In CarteiraBoletoBO
                    ' BOs not flagged FoiAtualizado are skipped and cause no database call.
                    If NovoObjeto.FoiAtualizado Then
                        ' Rebinds the BO to this BP's BDados, so even a BO loaded through another
                        ' instance saves on this connection.
                        NovoObjeto.DefinirBDados(BDados)
                        NovoObjeto._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeded. An exception skips Complete, and
                ' disposing the scope at End Using then rolls the transaction back.
                MyScope.Complete()
            End Using
        Catch ex As Exception
            ' Rethrown after the scope has been disposed and Finally has run.
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, or the one opened for the
            ' permission check if that check threw.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Saves one BO in its own new transaction. Unlike the list overload, it does not check
    ''' FoiAtualizado.
    ''' </summary>
    Public Overloads Sub Salvar(ByRef CarteiraBoletoBO As CarteiraBoletoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed so the reopen below happens inside the scope.
            BDados.FecharConexao()
            Using MyScope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Binds the BO to this BP's BDados before it saves.
                CarteiraBoletoBO.DefinirBDados(BDados)
                CarteiraBoletoBO._salvar()
                ' Skipped if _salvar throws, in which case the save is rolled back when the scope
                ' is disposed.
                MyScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Needs "Alterar" permission and returns a new, unsaved BO bound to BDados. The Return
    ''' expression is evaluated before Finally runs, so the connection is already closed when the
    ''' caller receives the BO.
    ''' </summary>
    Public Function Novo() As CarteiraBoletoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New CarteiraBoletoBO(BDados)
        Catch ex As Exception
            ' A permission or lookup failure reaches the caller after the connection is closed.
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Checks "Incluir" permission, binds the BO to BDados and returns the Integer produced by its
    ''' _incluir. No TransactionScope is created here.
    ''' </summary>
    Public Function Incluir(ByRef CarteiraBoleto As CarteiraBoletoBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Rebinding means the insert runs on the connection opened just above.
            CarteiraBoleto.DefinirBDados(BDados)
            ' The value is computed before Finally closes the connection.
            Return CarteiraBoleto._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Checks "Alterar" permission and calls the BO's _alterar on this BP's connection, outside any
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef CarteiraBoleto As CarteiraBoletoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Binds the BO so _alterar uses the open connection.
            CarteiraBoleto.DefinirBDados(BDados)
            CarteiraBoleto._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            ' Always closes the connection, whether _alterar succeeds or throws.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every BO in the list inside one new transaction. There is no FoiAtualizado filter,
    ''' and a failure on any item rolls back all the deletes.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef CarteiraBoletoBO As Generic.List(Of CarteiraBoletoBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed so the connection is reopened inside the scope below.
            BDados.FecharConexao()
            Using MyScope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each BO is rebound to this BP's BDados before its _excluir runs.
                For Each NovoObjeto In CarteiraBoletoBO
                    NovoObjeto.DefinirBDados(BDados)
                    NovoObjeto._excluir()
                Next
                ' Reached only if every delete succeeded; otherwise disposing the scope rolls the
                ' deletes back.
                MyScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether the transaction completed or not.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes a single BO in its own RequiresNew transaction, following the same close-then-reopen
    ''' sequence as the list overload.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef CarteiraBoletoBO As CarteiraBoletoBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed before the scope so the reopen happens inside it.
            BDados.FecharConexao()
            Using MyScope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CarteiraBoletoBO.DefinirBDados(BDados)
                ' If this throws, Complete is skipped and the delete is rolled back.
                CarteiraBoletoBO._excluir()
                MyScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every caller shown either opens BDados just before calling this or, for _consultar and
    ''' _obter, relies on its own caller to have opened it. It passes BDados to
    ''' Contexto._obterUsuario together with the stored user.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim RetornaPermissao As Boolean = False
        Dim MyUsuarioBO As UsuarioBO
        ' Any exception from the user lookup propagates out of the calling method's Try and is
        ' rethrown there.
        MyUsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' The decision depends only on the operation name passed in.
        Select Case dsMetodo
            Case "Consultar"
                ' Each of the five recognised names (Consultar, Incluir, Alterar, Excluir,
                ' Imprimir) yields True. Example: "Excluir" returns True.
                RetornaPermissao = True
            Case "Incluir"
                RetornaPermissao = True
            Case "Alterar"
                RetornaPermissao = True
            Case "Excluir"
                RetornaPermissao = True
            Case "Imprimir"
                RetornaPermissao = True
            Case Else
                ' An unrecognised name, for example "Exportar", throws instead of returning False,
                ' and the message includes that name.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        ' Reached only for one of the five recognised names.
        Return RetornaPermissao
    End Function

    ''' <summary>
    ''' Runs no permission check. It opens the connection, returns whatever
    ''' MyDAL._consultarIdentificador gives for the carteira code, and closes the connection in
    ''' Finally.
    ''' </summary>
    Public Function ObterNoProximoNossoNumero(CdCarteiraBoleto As Integer) As Integer
        Dim MyDAL As ICarteiraBoletoDAL = FabricaDeDados.FabricarCarteiraBoletoDAL()
        Try
            BDados.AbrirConexao()
            ' The value is computed before Finally closes the connection.
            Return MyDAL._consultarIdentificador(BDados, CdCarteiraBoleto)
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on both success and failure, so the connection never stays open after this
            ' call.
            BDados.FecharConexao()
        End Try
    End Function

End Class
