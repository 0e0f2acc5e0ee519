' Reads, writes and deletes LogSitefPos records on behalf of the user given at construction. It
' also keeps a separate progress row for each pair of CdPessoaUsuaria and DsIdentificacao. All
' database work goes through the one BancoDeDados held in _BDados, together with an
' ILogSitefPosDAL taken from FabricaDeDados on each call. The public record methods open the
' connection, pass _acessoPermitido, do their work and close the connection in Finally, while the
' Friend methods with a leading underscore expect the caller to have opened it already. Reader
' rows become LogSitefPosBO or PosSitefVO objects, with DBNull replaced by defaults, and Salvar
' and Excluir run their writes inside a RequiresNew TransactionScope.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.VO


''' <summary>
''' Classe de gerenciamento do cadastro de LogSitefPos
''' </summary>
Public Class LogSitefPosBP
    ''' <summary>
    ''' Assigned only in the constructors and never replaced afterwards. Every query, write and
    ''' permission lookup of an instance therefore goes through this one BancoDeDados, and each
    ''' LogSitefPosBO created, saved, added, changed or deleted here is given this same object,
    ''' either through its constructor or through DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user that _acessoPermitido hands to Contexto._obterUsuario on every permission check. It
    ''' is stored exactly as the caller passed it and is not replaced after construction.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#Region "Construtores"
    ''' <summary>
    ''' The parameterless constructor always throws. An instance must be built with a module, or
    ''' with an existing BancoDeDados through the Friend constructor.
    ''' </summary>
    Public Sub New()
        ' Throwing here, instead of building an empty instance, means an instance can only come
        ' from the module constructor or from the Friend constructor that reuses an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LogSitefPosBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Both parameters are ByRef, but this constructor only reads them. Neither the caller's module
    ''' value nor the caller's user reference is reassigned, so passing a variable has the same
    ''' effect as passing a value.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets a BancoDeDados for that module. For a module not listed here,
        ' _BDados stays unset, so callers must pass one of these values.
        Select Case NoModuloSistema
            Case ModuloSistema.ValorPosSitef
                ' Each branch builds its BancoDeDados from the same module value it matched, with
                ' String.Empty as the second argument. The branches differ only in the module
                ' passed, so adding a module means adding one more matching pair of lines.
                _BDados = New BancoDeDados(ModuloSistema.ValorPosSitef, String.Empty)
            Case ModuloSistema.AdmBriviLio
                _BDados = New BancoDeDados(ModuloSistema.AdmBriviLio, String.Empty)
            Case ModuloSistema.IntegradorContabil
                _BDados = New BancoDeDados(ModuloSistema.IntegradorContabil, String.Empty)
            Case ModuloSistema.Simulador
                _BDados = New BancoDeDados(ModuloSistema.Simulador, String.Empty)
            Case ModuloSistema.cloudsefaz
                _BDados = New BancoDeDados(ModuloSistema.cloudsefaz, String.Empty)
            Case ModuloSistema.SincronizadorWin
                _BDados = New BancoDeDados(ModuloSistema.SincronizadorWin, String.Empty)
            Case ModuloSistema.API
                _BDados = New BancoDeDados(ModuloSistema.API, String.Empty)
            Case ModuloSistema.SincronizadorAndroid
                _BDados = New BancoDeDados(ModuloSistema.SincronizadorAndroid, String.Empty)
            Case ModuloSistema.Checklist
                _BDados = New BancoDeDados(ModuloSistema.Checklist, String.Empty)
            Case ModuloSistema.RedeAbastecimentoValor
                _BDados = New BancoDeDados(ModuloSistema.RedeAbastecimentoValor, String.Empty)
            Case ModuloSistema.MobileLoja
                _BDados = New BancoDeDados(ModuloSistema.MobileLoja, String.Empty)

        End Select
        ' The user is stored after the Select, so it is set even when the module matched none of
        ' the cases and _BDados was left unset.
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Shares the caller's BancoDeDados instead of creating one. Operations on this instance
    ''' therefore use the same connection object as the caller.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados,
                   ByRef UsuarioVO As UsuarioVO)
        ' Nothing here opens or checks the connection. Its state is whatever the caller left it
        ' in, and the public methods below open and close it as they run.
        _BDados = BDados
        ' The user reference is kept as passed and is later given to the user lookup in
        ' _acessoPermitido, exactly as in the module constructor.
        _usuarioVO = UsuarioVO
    End Sub

#End Region
#Region "Propriedade"
    ''' <summary>
    ''' The same BancoDeDados instance is handed to every LogSitefPosBO built or saved here.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            ' Every method in this class reaches the database through this property rather than
            ' the field, so both always refer to the same object.
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' _acessoPermitido reads the user through this property. It returns whatever was stored at
    ''' construction, including Nothing if that was passed.
    ''' </summary>
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region
#Region "PublicMethods"
    Public Shadows Event AndamentoLogSitefPos(ByVal DsAndamento As String)

    ''' <summary>
    ''' Opens and closes its own connection. Both filters default to 0 and are passed unchanged to
    ''' the data layer. The result is an empty list, never Nothing, when no row matches.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0,
                              Optional NoLogSitefPos As Integer = 0) As List(Of LogSitefPosBO)

        ' A fresh data-access object is obtained from the factory on every call rather than kept
        ' in a field, so no DAL state is carried between calls of this class.
        Dim _ILogSitefPosDAL As ILogSitefPosDAL = FabricaDeDados.FabricarLogSitefPosDAL()
        ' Set to Nothing before the Try so the Finally block can tell whether the DAL ever
        ' returned a reader. If the permission check throws first, it is still Nothing and Close
        ' is skipped.
        Dim _drLogSitefPos As Common.DbDataReader = Nothing

        ' Created before the Try, so the Return after Finally has a list to hand back even when
        ' the loop body never runs.
        Dim _LogSitefPosBOs As List(Of LogSitefPosBO) = New List(Of LogSitefPosBO)
        Try
            BDados.AbrirConexao()
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' up the user through BDados.
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The reader is consumed row by row below and stays open until Finally. The connection
            ' opened above must therefore remain usable for the whole loop.
            _drLogSitefPos = _ILogSitefPosDAL._consultar(BDados, CdPessoaUsuaria, NoLogSitefPos)
            ' Read advances to the next row and returns False once the rows are exhausted. With
            ' zero matching rows the body never runs and the empty list is returned.
            While _drLogSitefPos.Read()

                ' This column mapping is repeated identically in Obter, _consultar and _obter. A
                ' column added, renamed or retyped here must be changed in all four places. Every
                ' DBNull becomes a neutral default: empty string, 0 or False, except
                ' No_BDFezAtualizacao, which becomes -1.
                Dim _LogSitefPos As LogSitefPosBO = New LogSitefPosBO(BDados)
                With _LogSitefPos
                    ' CInt, CDec and CBool throw when a stored value cannot be converted to the
                    ' target type. A single such row makes the whole query fail rather than being
                    ' skipped.
                    If _drLogSitefPos("BANDEIRA") IsNot DBNull.Value Then
                        ' CStr also turns a non-text column value into its text form. A numeric
                        ' BANDEIRA such as 3 would be stored as "3" rather than throwing.
                        .BANDEIRA = CStr(_drLogSitefPos("BANDEIRA"))
                    Else
                        .BANDEIRA = String.Empty
                    End If
                    If _drLogSitefPos("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        ' A stored 42 maps to 42 and a NULL maps to 0, which is also the default
                        ' value of the CdPessoaUsuaria parameter of Consultar.
                        .CdPessoaUsuaria = CInt(_drLogSitefPos("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If _drLogSitefPos("COD_AUTORIZACAO") IsNot DBNull.Value Then
                        .CODAUTORIZACAO = CStr(_drLogSitefPos("COD_AUTORIZACAO"))
                    Else
                        .CODAUTORIZACAO = String.Empty
                    End If
                    If _drLogSitefPos("COD_CLIENTE") IsNot DBNull.Value Then
                        .CODCLIENTE = CStr(_drLogSitefPos("COD_CLIENTE"))
                    Else
                        .CODCLIENTE = String.Empty
                    End If
                    If _drLogSitefPos("CODRESP") IsNot DBNull.Value Then
                        .CODRESP = CStr(_drLogSitefPos("CODRESP"))
                    Else
                        .CODRESP = String.Empty
                    End If
                    If _drLogSitefPos("CODTRANS") IsNot DBNull.Value Then
                        .CODTRANS = CStr(_drLogSitefPos("CODTRANS"))
                    Else
                        .CODTRANS = String.Empty
                    End If
                    If _drLogSitefPos("COMP_CUPOM_FISCAL") IsNot DBNull.Value Then
                        .COMPCUPOMFISCAL = CStr(_drLogSitefPos("COMP_CUPOM_FISCAL"))
                    Else
                        .COMPCUPOMFISCAL = String.Empty
                    End If
                    If _drLogSitefPos("COMP_DATA_FISCAL") IsNot DBNull.Value Then
                        .COMPDATAFISCAL = CStr(_drLogSitefPos("COMP_DATA_FISCAL"))
                    Else
                        .COMPDATAFISCAL = String.Empty
                    End If
                    If _drLogSitefPos("COMP_HORA_FISCAL") IsNot DBNull.Value Then
                        .COMPHORAFISCAL = CStr(_drLogSitefPos("COMP_HORA_FISCAL"))
                    Else
                        .COMPHORAFISCAL = String.Empty
                    End If
                    If _drLogSitefPos("DATAHORA_SITEF") IsNot DBNull.Value Then
                        .DATAHORASITEF = CStr(_drLogSitefPos("DATAHORA_SITEF"))
                    Else
                        .DATAHORASITEF = String.Empty
                    End If
                    If _drLogSitefPos("EMPRESA") IsNot DBNull.Value Then
                        .EMPRESA = CStr(_drLogSitefPos("EMPRESA"))
                    Else
                        .EMPRESA = String.Empty
                    End If
                    If _drLogSitefPos("Ic_Sincronizado") IsNot DBNull.Value Then
                        ' CBool turns a numeric 0 into False and any other number, for example 1
                        ' or -1, into True.
                        .IcSincronizado = CBool(_drLogSitefPos("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If _drLogSitefPos("MOD_TRN") IsNot DBNull.Value Then
                        ' CInt rounds a fractional value to the nearest even integer, so 2.5
                        ' becomes 2 and 3.5 becomes 4. A value such as 3000000000 lies outside the
                        ' Int32 range and makes the conversion throw.
                        .MODTRN = CInt(_drLogSitefPos("MOD_TRN"))
                    Else
                        .MODTRN = 0
                    End If
                    If _drLogSitefPos("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = CInt(_drLogSitefPos("No_BDFezAtualizacao"))
                    Else
                        ' A null here becomes -1 rather than 0, unlike the other integer columns.
                        ' This keeps a stored 0 distinguishable from a missing value.
                        .NoBDFezAtualizacao = -1
                    End If
                    If _drLogSitefPos("No_LogSitefPos") IsNot DBNull.Value Then
                        ' A null key becomes 0. For Obter and _obter, 0 together with a
                        ' CdPessoaUsuaria of 0 is exactly the input they refuse before querying.
                        .NoLogSitefPos = CInt(_drLogSitefPos("No_LogSitefPos"))
                    Else
                        .NoLogSitefPos = 0
                    End If
                    If _drLogSitefPos("No_TransacaoTEF") IsNot DBNull.Value Then
                        .NoTransacaoTEF = CInt(_drLogSitefPos("No_TransacaoTEF"))
                    Else
                        .NoTransacaoTEF = 0
                    End If
                    If _drLogSitefPos("NOME_PORTADOR") IsNot DBNull.Value Then
                        .NOMEPORTADOR = CStr(_drLogSitefPos("NOME_PORTADOR"))
                    Else
                        .NOMEPORTADOR = String.Empty
                    End If
                    If _drLogSitefPos("NSU_HOST") IsNot DBNull.Value Then
                        .NSUHOST = CStr(_drLogSitefPos("NSU_HOST"))
                    Else
                        .NSUHOST = String.Empty
                    End If
                    If _drLogSitefPos("NSU_HOST_DIGITADO") IsNot DBNull.Value Then
                        .NSUHOSTDIGITADO = CStr(_drLogSitefPos("NSU_HOST_DIGITADO"))
                    Else
                        .NSUHOSTDIGITADO = String.Empty
                    End If
                    If _drLogSitefPos("NSU_HOST_RECARGA") IsNot DBNull.Value Then
                        .NSUHOSTRECARGA = CStr(_drLogSitefPos("NSU_HOST_RECARGA"))
                    Else
                        .NSUHOSTRECARGA = String.Empty
                    End If
                    If _drLogSitefPos("NSU_SITEF") IsNot DBNull.Value Then
                        .NSUSITEF = CStr(_drLogSitefPos("NSU_SITEF"))
                    Else
                        .NSUSITEF = String.Empty
                    End If
                    If _drLogSitefPos("NSU_SITEF_RECARGA") IsNot DBNull.Value Then
                        .NSUSITEFRECARGA = CStr(_drLogSitefPos("NSU_SITEF_RECARGA"))
                    Else
                        .NSUSITEFRECARGA = String.Empty
                    End If
                    If _drLogSitefPos("NUM_PARC") IsNot DBNull.Value Then
                        ' NUM_PARC uses the same CInt rule as MOD_TRN, so a stored 2.5 would
                        ' arrive as 2 rather than keeping its fraction.
                        .NUMPARC = CInt(_drLogSitefPos("NUM_PARC"))
                    Else
                        .NUMPARC = 0
                    End If
                    If _drLogSitefPos("PAN_CARTAO_MASCARADO") IsNot DBNull.Value Then
                        .PANCARTAOMASCARADO = CStr(_drLogSitefPos("PAN_CARTAO_MASCARADO"))
                    Else
                        .PANCARTAOMASCARADO = String.Empty
                    End If
                    If _drLogSitefPos("REDE_AUT") IsNot DBNull.Value Then
                        .REDEAUT = CStr(_drLogSitefPos("REDE_AUT"))
                    Else
                        .REDEAUT = String.Empty
                    End If
                    If _drLogSitefPos("REENVIO") IsNot DBNull.Value Then
                        .REENVIO = CInt(_drLogSitefPos("REENVIO"))
                    Else
                        .REENVIO = 0
                    End If
                    If _drLogSitefPos("SUB_NOME_FANTASIA") IsNot DBNull.Value Then
                        .SUBNOMEFANTASIA = CStr(_drLogSitefPos("SUB_NOME_FANTASIA"))
                    Else
                        .SUBNOMEFANTASIA = String.Empty
                    End If
                    If _drLogSitefPos("TERMINAL") IsNot DBNull.Value Then
                        .TERMINAL = CStr(_drLogSitefPos("TERMINAL"))
                    Else
                        .TERMINAL = String.Empty
                    End If
                    If _drLogSitefPos("TIPO_PARC") IsNot DBNull.Value Then
                        .TIPOPARC = CStr(_drLogSitefPos("TIPO_PARC"))
                    Else
                        .TIPOPARC = String.Empty
                    End If
                    If _drLogSitefPos("TIPO_TRN") IsNot DBNull.Value Then
                        .TIPOTRN = CInt(_drLogSitefPos("TIPO_TRN"))
                    Else
                        .TIPOTRN = 0
                    End If
                    If _drLogSitefPos("VALOR") IsNot DBNull.Value Then
                        ' CDec keeps the fractional part, so a stored 12.50 reaches VALOR as
                        ' 12.50. The CInt columns would round the same value.
                        .VALOR = CDec(_drLogSitefPos("VALOR"))
                    Else
                        .VALOR = 0
                    End If
                    If _drLogSitefPos("VENCIMENTO_CARTAO") IsNot DBNull.Value Then
                        .VENCIMENTOCARTAO = CStr(_drLogSitefPos("VENCIMENTO_CARTAO"))
                    Else
                        .VENCIMENTOCARTAO = String.Empty
                    End If
                    If _drLogSitefPos("VLTROCO") IsNot DBNull.Value Then
                        ' VLTROCO follows the same CDec rule as VALOR. A null becomes 0, so a
                        ' missing amount and a stored zero look the same after mapping.
                        .VLTROCO = CDec(_drLogSitefPos("VLTROCO"))
                    Else
                        .VLTROCO = 0
                    End If
                    If _drLogSitefPos("No_CheckSum") IsNot DBNull.Value Then
                        ' The checksum is only copied from the row. Nothing in this class computes
                        ' it or compares it against the other columns.
                        .NoCheckSum = CInt(_drLogSitefPos("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Rows are appended in the order the reader returns them, so the list order is
                ' whatever order the DAL query produces.
                _LogSitefPosBOs.Add(_LogSitefPos)
            End While
        Catch ex As Exception
            ' Permission, data-layer and conversion errors all leave through this rethrow. The
            ' Finally block still runs before the exception reaches the caller.
            Throw ex
        Finally
            ' The connection is closed whether the loop finished or threw. Callers of Consultar
            ' must not expect it to stay open afterwards.
            BDados.FecharConexao()
            If _drLogSitefPos IsNot Nothing Then _drLogSitefPos.Close()
        End Try
        ' Reached only when nothing was thrown. The list then holds one BO per row read, or none.
        Return _LogSitefPosBOs
    End Function


    ''' <summary>
    ''' Opens and closes its own connection. Throws before touching the database when both keys are
    ''' 0. Returns Nothing when no row matches.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefPos As Integer) As LogSitefPosBO
        ' Example: keys (0, 5) and (7, 0) both pass to the query, and only (0, 0) throws. With two
        ' Integer comparisons, And gives the same result as AndAlso here.
        If (CdPessoaUsuaria = 0 And NoLogSitefPos = 0) Then
            Throw New Exception("Erro na consulta da LogSitefPos, não foi informado o código para pesquisa")
        End If
        ' The key check above runs before the factory call, so a refused (0, 0) request creates no
        ' DAL object and opens no connection.
        Dim _ILogSitefPosDAL As ILogSitefPosDAL = FabricaDeDados.FabricarLogSitefPosDAL()
        Dim _drLogSitefPos As Common.DbDataReader
        ' Stays Nothing unless Read finds a row. This is how a missing record turns into a Nothing
        ' result instead of an exception.
        Dim _LogSitefPosBO As LogSitefPosBO = Nothing
        Try
            ' Opened before the permission check, as in Consultar, because the user lookup inside
            ' _acessoPermitido is given BDados.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The mapping that follows matches Consultar column by column, including the -1
            ' default for a null No_BDFezAtualizacao.
            _drLogSitefPos = _ILogSitefPosDAL._obter(BDados, CdPessoaUsuaria, NoLogSitefPos)
            ' Only the first row is mapped. Any further rows returned for these keys are ignored.
            If _drLogSitefPos.Read() Then

                ' The BO is constructed with BDados, so it is already bound to this instance's
                ' database without a DefinirBDados call.
                Dim _LogSitefPos As LogSitefPosBO = New LogSitefPosBO(BDados)
                With _LogSitefPos
                    If _drLogSitefPos("BANDEIRA") IsNot DBNull.Value Then
                        .BANDEIRA = CStr(_drLogSitefPos("BANDEIRA"))
                    Else
                        .BANDEIRA = String.Empty
                    End If
                    If _drLogSitefPos("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(_drLogSitefPos("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If _drLogSitefPos("COD_AUTORIZACAO") IsNot DBNull.Value Then
                        .CODAUTORIZACAO = CStr(_drLogSitefPos("COD_AUTORIZACAO"))
                    Else
                        .CODAUTORIZACAO = String.Empty
                    End If
                    If _drLogSitefPos("COD_CLIENTE") IsNot DBNull.Value Then
                        .CODCLIENTE = CStr(_drLogSitefPos("COD_CLIENTE"))
                    Else
                        .CODCLIENTE = String.Empty
                    End If
                    If _drLogSitefPos("CODRESP") IsNot DBNull.Value Then
                        .CODRESP = CStr(_drLogSitefPos("CODRESP"))
                    Else
                        .CODRESP = String.Empty
                    End If
                    If _drLogSitefPos("CODTRANS") IsNot DBNull.Value Then
                        .CODTRANS = CStr(_drLogSitefPos("CODTRANS"))
                    Else
                        .CODTRANS = String.Empty
                    End If
                    If _drLogSitefPos("COMP_CUPOM_FISCAL") IsNot DBNull.Value Then
                        .COMPCUPOMFISCAL = CStr(_drLogSitefPos("COMP_CUPOM_FISCAL"))
                    Else
                        .COMPCUPOMFISCAL = String.Empty
                    End If
                    If _drLogSitefPos("COMP_DATA_FISCAL") IsNot DBNull.Value Then
                        .COMPDATAFISCAL = CStr(_drLogSitefPos("COMP_DATA_FISCAL"))
                    Else
                        .COMPDATAFISCAL = String.Empty
                    End If
                    If _drLogSitefPos("COMP_HORA_FISCAL") IsNot DBNull.Value Then
                        .COMPHORAFISCAL = CStr(_drLogSitefPos("COMP_HORA_FISCAL"))
                    Else
                        .COMPHORAFISCAL = String.Empty
                    End If
                    If _drLogSitefPos("DATAHORA_SITEF") IsNot DBNull.Value Then
                        .DATAHORASITEF = CStr(_drLogSitefPos("DATAHORA_SITEF"))
                    Else
                        .DATAHORASITEF = String.Empty
                    End If
                    If _drLogSitefPos("EMPRESA") IsNot DBNull.Value Then
                        .EMPRESA = CStr(_drLogSitefPos("EMPRESA"))
                    Else
                        .EMPRESA = String.Empty
                    End If
                    If _drLogSitefPos("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(_drLogSitefPos("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If _drLogSitefPos("MOD_TRN") IsNot DBNull.Value Then
                        .MODTRN = CInt(_drLogSitefPos("MOD_TRN"))
                    Else
                        .MODTRN = 0
                    End If
                    If _drLogSitefPos("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        ' Same rule as in Consultar: only a null gives -1, and a stored 0 stays 0.
                        .NoBDFezAtualizacao = CInt(_drLogSitefPos("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If _drLogSitefPos("No_LogSitefPos") IsNot DBNull.Value Then
                        .NoLogSitefPos = CInt(_drLogSitefPos("No_LogSitefPos"))
                    Else
                        .NoLogSitefPos = 0
                    End If
                    If _drLogSitefPos("No_TransacaoTEF") IsNot DBNull.Value Then
                        .NoTransacaoTEF = CInt(_drLogSitefPos("No_TransacaoTEF"))
                    Else
                        .NoTransacaoTEF = 0
                    End If
                    If _drLogSitefPos("NOME_PORTADOR") IsNot DBNull.Value Then
                        .NOMEPORTADOR = CStr(_drLogSitefPos("NOME_PORTADOR"))
                    Else
                        .NOMEPORTADOR = String.Empty
                    End If
                    If _drLogSitefPos("NSU_HOST") IsNot DBNull.Value Then
                        .NSUHOST = CStr(_drLogSitefPos("NSU_HOST"))
                    Else
                        .NSUHOST = String.Empty
                    End If
                    If _drLogSitefPos("NSU_HOST_DIGITADO") IsNot DBNull.Value Then
                        .NSUHOSTDIGITADO = CStr(_drLogSitefPos("NSU_HOST_DIGITADO"))
                    Else
                        .NSUHOSTDIGITADO = String.Empty
                    End If
                    If _drLogSitefPos("NSU_HOST_RECARGA") IsNot DBNull.Value Then
                        .NSUHOSTRECARGA = CStr(_drLogSitefPos("NSU_HOST_RECARGA"))
                    Else
                        .NSUHOSTRECARGA = String.Empty
                    End If
                    If _drLogSitefPos("NSU_SITEF") IsNot DBNull.Value Then
                        .NSUSITEF = CStr(_drLogSitefPos("NSU_SITEF"))
                    Else
                        .NSUSITEF = String.Empty
                    End If
                    If _drLogSitefPos("NSU_SITEF_RECARGA") IsNot DBNull.Value Then
                        .NSUSITEFRECARGA = CStr(_drLogSitefPos("NSU_SITEF_RECARGA"))
                    Else
                        .NSUSITEFRECARGA = String.Empty
                    End If
                    If _drLogSitefPos("NUM_PARC") IsNot DBNull.Value Then
                        .NUMPARC = CInt(_drLogSitefPos("NUM_PARC"))
                    Else
                        .NUMPARC = 0
                    End If
                    If _drLogSitefPos("PAN_CARTAO_MASCARADO") IsNot DBNull.Value Then
                        .PANCARTAOMASCARADO = CStr(_drLogSitefPos("PAN_CARTAO_MASCARADO"))
                    Else
                        .PANCARTAOMASCARADO = String.Empty
                    End If
                    If _drLogSitefPos("REDE_AUT") IsNot DBNull.Value Then
                        .REDEAUT = CStr(_drLogSitefPos("REDE_AUT"))
                    Else
                        .REDEAUT = String.Empty
                    End If
                    If _drLogSitefPos("REENVIO") IsNot DBNull.Value Then
                        .REENVIO = CInt(_drLogSitefPos("REENVIO"))
                    Else
                        .REENVIO = 0
                    End If
                    If _drLogSitefPos("SUB_NOME_FANTASIA") IsNot DBNull.Value Then
                        .SUBNOMEFANTASIA = CStr(_drLogSitefPos("SUB_NOME_FANTASIA"))
                    Else
                        .SUBNOMEFANTASIA = String.Empty
                    End If
                    If _drLogSitefPos("TERMINAL") IsNot DBNull.Value Then
                        .TERMINAL = CStr(_drLogSitefPos("TERMINAL"))
                    Else
                        .TERMINAL = String.Empty
                    End If
                    If _drLogSitefPos("TIPO_PARC") IsNot DBNull.Value Then
                        .TIPOPARC = CStr(_drLogSitefPos("TIPO_PARC"))
                    Else
                        .TIPOPARC = String.Empty
                    End If
                    If _drLogSitefPos("TIPO_TRN") IsNot DBNull.Value Then
                        .TIPOTRN = CInt(_drLogSitefPos("TIPO_TRN"))
                    Else
                        .TIPOTRN = 0
                    End If
                    If _drLogSitefPos("VALOR") IsNot DBNull.Value Then
                        .VALOR = CDec(_drLogSitefPos("VALOR"))
                    Else
                        .VALOR = 0
                    End If
                    If _drLogSitefPos("VENCIMENTO_CARTAO") IsNot DBNull.Value Then
                        .VENCIMENTOCARTAO = CStr(_drLogSitefPos("VENCIMENTO_CARTAO"))
                    Else
                        .VENCIMENTOCARTAO = String.Empty
                    End If
                    If _drLogSitefPos("VLTROCO") IsNot DBNull.Value Then
                        ' A stored change of 0.75 arrives as 0.75. A null arrives as 0, so a
                        ' missing value cannot be told apart from a real zero.
                        .VLTROCO = CDec(_drLogSitefPos("VLTROCO"))
                    Else
                        .VLTROCO = 0
                    End If
                    If _drLogSitefPos("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(_drLogSitefPos("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Assigned only after every column has mapped. If a conversion throws partway
                ' through, the method throws and returns no partly filled object.
                _LogSitefPosBO = _LogSitefPos
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closed on every path, including the refused-permission path where no reader was
            ' created.
            BDados.FecharConexao()
            If _drLogSitefPos IsNot Nothing Then _drLogSitefPos.Close()
        End Try
        ' Nothing here means no row matched the pair of keys, not that an error occurred.
        Return _LogSitefPosBO
    End Function
#End Region
#Region "Classes C/A/E Transacionais"
    ''' <summary>
    ''' Método de consulta das LogSitefPos sem utilizar BDados
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="NoLogSitefPos"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' BDados.AbrirConexao
    ''' utilizar finally
    ''' BDados.FecharConexao
    ''' </remarks>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0,
                               Optional NoLogSitefPos As Integer = 0) As List(Of LogSitefPosBO)

        ' Precondition: the caller has already opened BDados and will close it. This method closes
        ' only the reader, so it can run on a connection or transaction the caller already holds.
        Dim _ILogSitefPosDAL As ILogSitefPosDAL = FabricaDeDados.FabricarLogSitefPosDAL()
        ' Nothing until the DAL returns, so the Finally block skips Close when the permission
        ' check throws first.
        Dim _drLogSitefPos As Common.DbDataReader = Nothing

        ' Built before the Try so the result can be an empty list when no row matches, as in
        ' Consultar.
        Dim _LogSitefPosBOs As List(Of LogSitefPosBO) = New List(Of LogSitefPosBO)
        Try

            ' The permission check still applies here, even though connection handling is left to
            ' the caller.
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The reader is created on the caller's open BDados. This method opens nothing itself
            ' and relies on the caller's own Finally for closing.
            _drLogSitefPos = _ILogSitefPosDAL._consultar(BDados, CdPessoaUsuaria, NoLogSitefPos)
            ' Each row maps exactly as in Consultar, so a row that maps there maps identically
            ' here.
            While _drLogSitefPos.Read()
                Dim _LogSitefPos As LogSitefPosBO = New LogSitefPosBO(BDados)
                With _LogSitefPos

                    If _drLogSitefPos("BANDEIRA") IsNot DBNull.Value Then
                        .BANDEIRA = CStr(_drLogSitefPos("BANDEIRA"))
                    Else
                        .BANDEIRA = String.Empty
                    End If
                    If _drLogSitefPos("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(_drLogSitefPos("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If _drLogSitefPos("COD_AUTORIZACAO") IsNot DBNull.Value Then
                        .CODAUTORIZACAO = CStr(_drLogSitefPos("COD_AUTORIZACAO"))
                    Else
                        .CODAUTORIZACAO = String.Empty
                    End If
                    If _drLogSitefPos("COD_CLIENTE") IsNot DBNull.Value Then
                        .CODCLIENTE = CStr(_drLogSitefPos("COD_CLIENTE"))
                    Else
                        .CODCLIENTE = String.Empty
                    End If
                    If _drLogSitefPos("CODRESP") IsNot DBNull.Value Then
                        .CODRESP = CStr(_drLogSitefPos("CODRESP"))
                    Else
                        .CODRESP = String.Empty
                    End If
                    If _drLogSitefPos("CODTRANS") IsNot DBNull.Value Then
                        .CODTRANS = CStr(_drLogSitefPos("CODTRANS"))
                    Else
                        .CODTRANS = String.Empty
                    End If
                    If _drLogSitefPos("COMP_CUPOM_FISCAL") IsNot DBNull.Value Then
                        .COMPCUPOMFISCAL = CStr(_drLogSitefPos("COMP_CUPOM_FISCAL"))
                    Else
                        .COMPCUPOMFISCAL = String.Empty
                    End If
                    If _drLogSitefPos("COMP_DATA_FISCAL") IsNot DBNull.Value Then
                        .COMPDATAFISCAL = CStr(_drLogSitefPos("COMP_DATA_FISCAL"))
                    Else
                        .COMPDATAFISCAL = String.Empty
                    End If
                    If _drLogSitefPos("COMP_HORA_FISCAL") IsNot DBNull.Value Then
                        .COMPHORAFISCAL = CStr(_drLogSitefPos("COMP_HORA_FISCAL"))
                    Else
                        .COMPHORAFISCAL = String.Empty
                    End If
                    If _drLogSitefPos("DATAHORA_SITEF") IsNot DBNull.Value Then
                        .DATAHORASITEF = CStr(_drLogSitefPos("DATAHORA_SITEF"))
                    Else
                        .DATAHORASITEF = String.Empty
                    End If
                    If _drLogSitefPos("EMPRESA") IsNot DBNull.Value Then
                        .EMPRESA = CStr(_drLogSitefPos("EMPRESA"))
                    Else
                        .EMPRESA = String.Empty
                    End If
                    If _drLogSitefPos("Ic_Sincronizado") IsNot DBNull.Value Then
                        ' Same CBool rule as in Consultar: 0 gives False and any other number
                        ' gives True.
                        .IcSincronizado = CBool(_drLogSitefPos("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If _drLogSitefPos("MOD_TRN") IsNot DBNull.Value Then
                        .MODTRN = CInt(_drLogSitefPos("MOD_TRN"))
                    Else
                        .MODTRN = 0
                    End If
                    If _drLogSitefPos("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = CInt(_drLogSitefPos("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If _drLogSitefPos("No_LogSitefPos") IsNot DBNull.Value Then
                        .NoLogSitefPos = CInt(_drLogSitefPos("No_LogSitefPos"))
                    Else
                        .NoLogSitefPos = 0
                    End If
                    If _drLogSitefPos("No_TransacaoTEF") IsNot DBNull.Value Then
                        .NoTransacaoTEF = CInt(_drLogSitefPos("No_TransacaoTEF"))
                    Else
                        .NoTransacaoTEF = 0
                    End If
                    If _drLogSitefPos("NOME_PORTADOR") IsNot DBNull.Value Then
                        .NOMEPORTADOR = CStr(_drLogSitefPos("NOME_PORTADOR"))
                    Else
                        .NOMEPORTADOR = String.Empty
                    End If
                    If _drLogSitefPos("NSU_HOST") IsNot DBNull.Value Then
                        .NSUHOST = CStr(_drLogSitefPos("NSU_HOST"))
                    Else
                        .NSUHOST = String.Empty
                    End If
                    If _drLogSitefPos("NSU_HOST_DIGITADO") IsNot DBNull.Value Then
                        .NSUHOSTDIGITADO = CStr(_drLogSitefPos("NSU_HOST_DIGITADO"))
                    Else
                        .NSUHOSTDIGITADO = String.Empty
                    End If
                    If _drLogSitefPos("NSU_HOST_RECARGA") IsNot DBNull.Value Then
                        .NSUHOSTRECARGA = CStr(_drLogSitefPos("NSU_HOST_RECARGA"))
                    Else
                        .NSUHOSTRECARGA = String.Empty
                    End If
                    If _drLogSitefPos("NSU_SITEF") IsNot DBNull.Value Then
                        .NSUSITEF = CStr(_drLogSitefPos("NSU_SITEF"))
                    Else
                        .NSUSITEF = String.Empty
                    End If
                    If _drLogSitefPos("NSU_SITEF_RECARGA") IsNot DBNull.Value Then
                        .NSUSITEFRECARGA = CStr(_drLogSitefPos("NSU_SITEF_RECARGA"))
                    Else
                        .NSUSITEFRECARGA = String.Empty
                    End If
                    If _drLogSitefPos("NUM_PARC") IsNot DBNull.Value Then
                        ' A null instalment count becomes 0, the same value that a stored zero
                        ' produces.
                        .NUMPARC = CInt(_drLogSitefPos("NUM_PARC"))
                    Else
                        .NUMPARC = 0
                    End If
                    If _drLogSitefPos("PAN_CARTAO_MASCARADO") IsNot DBNull.Value Then
                        .PANCARTAOMASCARADO = CStr(_drLogSitefPos("PAN_CARTAO_MASCARADO"))
                    Else
                        .PANCARTAOMASCARADO = String.Empty
                    End If
                    If _drLogSitefPos("REDE_AUT") IsNot DBNull.Value Then
                        .REDEAUT = CStr(_drLogSitefPos("REDE_AUT"))
                    Else
                        .REDEAUT = String.Empty
                    End If
                    If _drLogSitefPos("REENVIO") IsNot DBNull.Value Then
                        .REENVIO = CInt(_drLogSitefPos("REENVIO"))
                    Else
                        .REENVIO = 0
                    End If
                    If _drLogSitefPos("SUB_NOME_FANTASIA") IsNot DBNull.Value Then
                        .SUBNOMEFANTASIA = CStr(_drLogSitefPos("SUB_NOME_FANTASIA"))
                    Else
                        .SUBNOMEFANTASIA = String.Empty
                    End If
                    If _drLogSitefPos("TERMINAL") IsNot DBNull.Value Then
                        .TERMINAL = CStr(_drLogSitefPos("TERMINAL"))
                    Else
                        .TERMINAL = String.Empty
                    End If
                    If _drLogSitefPos("TIPO_PARC") IsNot DBNull.Value Then
                        .TIPOPARC = CStr(_drLogSitefPos("TIPO_PARC"))
                    Else
                        .TIPOPARC = String.Empty
                    End If
                    If _drLogSitefPos("TIPO_TRN") IsNot DBNull.Value Then
                        .TIPOTRN = CInt(_drLogSitefPos("TIPO_TRN"))
                    Else
                        .TIPOTRN = 0
                    End If
                    If _drLogSitefPos("VALOR") IsNot DBNull.Value Then
                        .VALOR = CDec(_drLogSitefPos("VALOR"))
                    Else
                        .VALOR = 0
                    End If
                    If _drLogSitefPos("VENCIMENTO_CARTAO") IsNot DBNull.Value Then
                        .VENCIMENTOCARTAO = CStr(_drLogSitefPos("VENCIMENTO_CARTAO"))
                    Else
                        .VENCIMENTOCARTAO = String.Empty
                    End If
                    If _drLogSitefPos("VLTROCO") IsNot DBNull.Value Then
                        .VLTROCO = CDec(_drLogSitefPos("VLTROCO"))
                    Else
                        .VLTROCO = 0
                    End If
                    If _drLogSitefPos("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(_drLogSitefPos("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' List order follows the reader, as in the public Consultar.
                _LogSitefPosBOs.Add(_LogSitefPos)
            End While
        Catch ex As Exception
            ' The caller receives the exception and still owns the open connection, which it is
            ' expected to close in its own Finally.
            Throw ex
        Finally
            If _drLogSitefPos IsNot Nothing Then _drLogSitefPos.Close()
        End Try
        ' The connection is still open at this point, so the caller can keep using it or the
        ' transaction it belongs to.
        Return _LogSitefPosBOs
    End Function
    ''' <summary>
    ''' Método de obter o objeto 
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="NoLogSitefPos"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefPos As Integer) As LogSitefPosBO
        ' Rejected only when both keys are 0. Either one alone may be 0.
        If (CdPessoaUsuaria = 0 And NoLogSitefPos = 0) Then
            Throw New Exception("Erro na consulta da LogSitefPos, não foi informado o código para pesquisa")
        End If
        ' Same lookup and mapping as Obter, but on the caller's already open connection. The
        ' caller also closes that connection.
        Dim _ILogSitefPosDAL As ILogSitefPosDAL = FabricaDeDados.FabricarLogSitefPosDAL()
        ' Assigned only by the DAL call below. If the permission check throws first, the Finally
        ' block finds it unset and does not call Close.
        Dim _drLogSitefPos As Common.DbDataReader
        Dim _LogSitefPosBO As LogSitefPosBO = Nothing
        Try
            ' The permission check runs on the caller's connection, so the caller must have opened
            ' BDados before calling this method.
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            _drLogSitefPos = _ILogSitefPosDAL._obter(BDados, CdPessoaUsuaria, NoLogSitefPos)
            ' At most one row becomes an object, as in Obter. A pair of keys that returns several
            ' rows gives only the first.
            If _drLogSitefPos.Read() Then

                ' Bound to BDados through the constructor, so the returned BO already shares the
                ' caller's connection.
                Dim _LogSitefPos As LogSitefPosBO = New LogSitefPosBO(BDados)
                With _LogSitefPos
                    If _drLogSitefPos("BANDEIRA") IsNot DBNull.Value Then
                        .BANDEIRA = CStr(_drLogSitefPos("BANDEIRA"))
                    Else
                        .BANDEIRA = String.Empty
                    End If
                    If _drLogSitefPos("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(_drLogSitefPos("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If _drLogSitefPos("COD_AUTORIZACAO") IsNot DBNull.Value Then
                        .CODAUTORIZACAO = CStr(_drLogSitefPos("COD_AUTORIZACAO"))
                    Else
                        .CODAUTORIZACAO = String.Empty
                    End If
                    If _drLogSitefPos("COD_CLIENTE") IsNot DBNull.Value Then
                        .CODCLIENTE = CStr(_drLogSitefPos("COD_CLIENTE"))
                    Else
                        .CODCLIENTE = String.Empty
                    End If
                    If _drLogSitefPos("CODRESP") IsNot DBNull.Value Then
                        .CODRESP = CStr(_drLogSitefPos("CODRESP"))
                    Else
                        .CODRESP = String.Empty
                    End If
                    If _drLogSitefPos("CODTRANS") IsNot DBNull.Value Then
                        .CODTRANS = CStr(_drLogSitefPos("CODTRANS"))
                    Else
                        .CODTRANS = String.Empty
                    End If
                    If _drLogSitefPos("COMP_CUPOM_FISCAL") IsNot DBNull.Value Then
                        .COMPCUPOMFISCAL = CStr(_drLogSitefPos("COMP_CUPOM_FISCAL"))
                    Else
                        .COMPCUPOMFISCAL = String.Empty
                    End If
                    If _drLogSitefPos("COMP_DATA_FISCAL") IsNot DBNull.Value Then
                        .COMPDATAFISCAL = CStr(_drLogSitefPos("COMP_DATA_FISCAL"))
                    Else
                        .COMPDATAFISCAL = String.Empty
                    End If
                    If _drLogSitefPos("COMP_HORA_FISCAL") IsNot DBNull.Value Then
                        .COMPHORAFISCAL = CStr(_drLogSitefPos("COMP_HORA_FISCAL"))
                    Else
                        .COMPHORAFISCAL = String.Empty
                    End If
                    If _drLogSitefPos("DATAHORA_SITEF") IsNot DBNull.Value Then
                        .DATAHORASITEF = CStr(_drLogSitefPos("DATAHORA_SITEF"))
                    Else
                        .DATAHORASITEF = String.Empty
                    End If
                    If _drLogSitefPos("EMPRESA") IsNot DBNull.Value Then
                        .EMPRESA = CStr(_drLogSitefPos("EMPRESA"))
                    Else
                        .EMPRESA = String.Empty
                    End If
                    If _drLogSitefPos("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(_drLogSitefPos("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If _drLogSitefPos("MOD_TRN") IsNot DBNull.Value Then
                        .MODTRN = CInt(_drLogSitefPos("MOD_TRN"))
                    Else
                        .MODTRN = 0
                    End If
                    If _drLogSitefPos("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = CInt(_drLogSitefPos("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If _drLogSitefPos("No_LogSitefPos") IsNot DBNull.Value Then
                        .NoLogSitefPos = CInt(_drLogSitefPos("No_LogSitefPos"))
                    Else
                        .NoLogSitefPos = 0
                    End If
                    If _drLogSitefPos("No_TransacaoTEF") IsNot DBNull.Value Then
                        .NoTransacaoTEF = CInt(_drLogSitefPos("No_TransacaoTEF"))
                    Else
                        .NoTransacaoTEF = 0
                    End If
                    If _drLogSitefPos("NOME_PORTADOR") IsNot DBNull.Value Then
                        .NOMEPORTADOR = CStr(_drLogSitefPos("NOME_PORTADOR"))
                    Else
                        .NOMEPORTADOR = String.Empty
                    End If
                    If _drLogSitefPos("NSU_HOST") IsNot DBNull.Value Then
                        .NSUHOST = CStr(_drLogSitefPos("NSU_HOST"))
                    Else
                        .NSUHOST = String.Empty
                    End If
                    If _drLogSitefPos("NSU_HOST_DIGITADO") IsNot DBNull.Value Then
                        .NSUHOSTDIGITADO = CStr(_drLogSitefPos("NSU_HOST_DIGITADO"))
                    Else
                        .NSUHOSTDIGITADO = String.Empty
                    End If
                    If _drLogSitefPos("NSU_HOST_RECARGA") IsNot DBNull.Value Then
                        .NSUHOSTRECARGA = CStr(_drLogSitefPos("NSU_HOST_RECARGA"))
                    Else
                        .NSUHOSTRECARGA = String.Empty
                    End If
                    If _drLogSitefPos("NSU_SITEF") IsNot DBNull.Value Then
                        .NSUSITEF = CStr(_drLogSitefPos("NSU_SITEF"))
                    Else
                        .NSUSITEF = String.Empty
                    End If
                    If _drLogSitefPos("NSU_SITEF_RECARGA") IsNot DBNull.Value Then
                        .NSUSITEFRECARGA = CStr(_drLogSitefPos("NSU_SITEF_RECARGA"))
                    Else
                        .NSUSITEFRECARGA = String.Empty
                    End If
                    If _drLogSitefPos("NUM_PARC") IsNot DBNull.Value Then
                        .NUMPARC = CInt(_drLogSitefPos("NUM_PARC"))
                    Else
                        .NUMPARC = 0
                    End If
                    If _drLogSitefPos("PAN_CARTAO_MASCARADO") IsNot DBNull.Value Then
                        .PANCARTAOMASCARADO = CStr(_drLogSitefPos("PAN_CARTAO_MASCARADO"))
                    Else
                        .PANCARTAOMASCARADO = String.Empty
                    End If
                    If _drLogSitefPos("REDE_AUT") IsNot DBNull.Value Then
                        .REDEAUT = CStr(_drLogSitefPos("REDE_AUT"))
                    Else
                        .REDEAUT = String.Empty
                    End If
                    If _drLogSitefPos("REENVIO") IsNot DBNull.Value Then
                        .REENVIO = CInt(_drLogSitefPos("REENVIO"))
                    Else
                        .REENVIO = 0
                    End If
                    If _drLogSitefPos("SUB_NOME_FANTASIA") IsNot DBNull.Value Then
                        .SUBNOMEFANTASIA = CStr(_drLogSitefPos("SUB_NOME_FANTASIA"))
                    Else
                        .SUBNOMEFANTASIA = String.Empty
                    End If
                    If _drLogSitefPos("TERMINAL") IsNot DBNull.Value Then
                        .TERMINAL = CStr(_drLogSitefPos("TERMINAL"))
                    Else
                        .TERMINAL = String.Empty
                    End If
                    If _drLogSitefPos("TIPO_PARC") IsNot DBNull.Value Then
                        .TIPOPARC = CStr(_drLogSitefPos("TIPO_PARC"))
                    Else
                        .TIPOPARC = String.Empty
                    End If
                    If _drLogSitefPos("TIPO_TRN") IsNot DBNull.Value Then
                        .TIPOTRN = CInt(_drLogSitefPos("TIPO_TRN"))
                    Else
                        .TIPOTRN = 0
                    End If
                    If _drLogSitefPos("VALOR") IsNot DBNull.Value Then
                        .VALOR = CDec(_drLogSitefPos("VALOR"))
                    Else
                        .VALOR = 0
                    End If
                    If _drLogSitefPos("VENCIMENTO_CARTAO") IsNot DBNull.Value Then
                        .VENCIMENTOCARTAO = CStr(_drLogSitefPos("VENCIMENTO_CARTAO"))
                    Else
                        .VENCIMENTOCARTAO = String.Empty
                    End If
                    If _drLogSitefPos("VLTROCO") IsNot DBNull.Value Then
                        .VLTROCO = CDec(_drLogSitefPos("VLTROCO"))
                    Else
                        .VLTROCO = 0
                    End If
                    If _drLogSitefPos("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(_drLogSitefPos("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Assigned only after all columns have mapped successfully.
                _LogSitefPosBO = _LogSitefPos
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The caller's open connection is left as it was.
            If _drLogSitefPos IsNot Nothing Then _drLogSitefPos.Close()

        End Try
        ' Nothing when Read found no row for the keys given.
        Return _LogSitefPosBO
    End Function
#End Region
#Region "Salvar/Alterar/Excluir"
    ''' <summary>
    ''' Método Salvar da Classe de Gerenciamento para salvar uma lista de objetos
    ''' </summary>
    ''' <param name="LogSitefPosBO"></param>
    ''' <remarks>
    ''' Se o Id=0 então Incluir
    ''' </remarks>
    Public Sub Salvar(ByRef LogSitefPosBO As List(Of LogSitefPosBO))
        Try
            ' This first open serves only the permission lookup. It is closed again before the
            ' scope begins.
            BDados.AbrirConexao()
            ' Saving checks the "Alterar" permission for every object in the list, whatever
            ' _salvar then does with it.
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            ' The permission check above opened and closed its own connection. The connection is
            ' opened again inside the scope so that it enlists in this transaction. RequiresNew
            ' makes the scope independent of any transaction the caller already holds, so these
            ' saves commit or roll back on their own.
            Using _TransactionScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' An empty list runs no saves and still reaches Complete, so the scope finishes
                ' without writing anything.
                For Each _LogSitefPos As LogSitefPosBO In LogSitefPosBO
                    ' Only objects flagged as changed are written. Unchanged items in the list are
                    ' skipped without touching the database.
                    If _LogSitefPos.FoiAtualizado = True Then
                        ' Each object is bound to this instance's BDados so that its save runs on
                        ' the connection enlisted in the scope.
                        _LogSitefPos.DefinirBDados(BDados)
                        ' If this throws, the loop stops at once, so later items are not attempted
                        ' either.
                        _LogSitefPos._salvar()
                    End If
                Next
                ' Complete is reached only when every save in the loop succeeded. If any _salvar
                ' throws, the scope is disposed without Complete and the saves already made in
                ' this loop are rolled back.
                _TransactionScope.Complete()
            End Using
        Catch ex As Exception
            ' Permission errors and save errors both leave through here after the scope has been
            ' disposed.
            Throw ex
        Finally
            ' Also closes the connection on the path where the permission check threw before the
            ' first FecharConexao was reached.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Método Salvar da Classe de Gerenciamento para salvar um objeto
    ''' </summary>
    ''' <param name="LogSitefPosBO"></param>
    ''' <remarks>
    ''' Se o Id=0 então Incluir
    ''' </remarks>
    Public Sub Salvar(ByRef LogSitefPosBO As LogSitefPosBO)
        Try
            ' Opened only for the permission lookup, then closed before the transaction begins.
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            ' Same order as the list overload: close after the permission check, then reopen
            ' inside the scope so the connection enlists. This overload saves the object whether
            ' or not FoiAtualizado is set.
            Using _TransactionScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Rebinding to this instance's BDados means the save runs on the connection opened
                ' inside the scope, not on one the object may have held before.
                LogSitefPosBO.DefinirBDados(BDados)
                LogSitefPosBO._salvar()
                ' Complete comes straight after the single save, so a throwing _salvar leaves the
                ' scope uncompleted and the save is rolled back.
                _TransactionScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on every path, after the Using block has disposed the scope.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Novo checks the "Alterar" permission, not "Incluir". The returned object is bound to BDados,
    ''' and the connection is closed again before the object is returned.
    ''' </summary>
    Public Function Novo() As LogSitefPosBO
        Try
            BDados.AbrirConexao()
            ' The permission lookup needs the open connection, which is why it is opened even
            ' though no record is read or written here.
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ' No DAL call is made in this method. Only the LogSitefPosBO constructor runs, with
            ' BDados passed in.
            Return New LogSitefPosBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Incluir runs without a TransactionScope and returns whatever _incluir returns. The
    ''' connection is closed in Finally whether or not the insert succeeds.
    ''' </summary>
    Public Function Incluir(ByRef LogSitefPos As LogSitefPosBO) As Integer
        Try
            BDados.AbrirConexao()
            ' The Incluir permission is checked here, unlike Novo and Salvar, which check Alterar.
            If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ' Binds the object to this instance's open connection so that _incluir runs on it.
            LogSitefPos.DefinirBDados(BDados)
            ' The integer from _incluir is returned unchanged. Its meaning is decided inside
            ' LogSitefPosBO.
            Return LogSitefPos._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closed on every path, so a failed insert leaves no open connection behind.
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Like Incluir, this runs without a TransactionScope, so the change stands or fails on its
    ''' own.
    ''' </summary>
    Public Sub Alterar(ByRef LogSitefPos As LogSitefPosBO)
        Try
            BDados.AbrirConexao()
            ' Alterar checks the same permission name as Salvar and Novo.
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            LogSitefPos.DefinirBDados(BDados)
            ' Runs on the connection opened above, not inside a TransactionScope.
            LogSitefPos._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub Excluir(ByRef LogSitefPosBO As List(Of LogSitefPosBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            ' The Excluir permission is checked once for the whole list, not once per item.
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            ' Every item in the list is deleted, with no FoiAtualizado filter. Because Complete
            ' follows the loop, either all deletes commit or none do.
            Using _TransactionScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' An empty list deletes nothing and still completes the scope.
                For Each _LogSitefPos As LogSitefPosBO In LogSitefPosBO
                    _LogSitefPos.DefinirBDados(BDados)
                    ' A throwing _excluir stops the loop, so Complete is never reached and the
                    ' deletes already made in this loop are rolled back.
                    _LogSitefPos._excluir()
                Next
                _TransactionScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Also covers the path where the permission check threw while the first connection was
            ' still open.
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub Excluir(ByRef LogSitefPosBO As LogSitefPosBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            ' The permission is checked on a connection that is closed again before the scope, as
            ' in the list overload.
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            ' The connection is reopened inside the scope so the delete enlists in it. Without
            ' Complete, for example when _excluir throws, the delete is rolled back.
            Using _TransactionScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LogSitefPosBO.DefinirBDados(BDados)
                ' Runs on the connection reopened inside the scope, which is why the object is
                ' rebound just before.
                LogSitefPosBO._excluir()
                _TransactionScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed, whether or not Complete was reached.
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "PrivateMethods"

    ''' <summary>
    ''' Access rule: each of the five names below returns True. Any other name throws instead of
    ''' returning False, so a mistyped method name fails with an error rather than a silent denial.
    ''' Public callers open BDados before calling this because the user lookup is given BDados.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        'Verificar se usuário tem permissão de acesso
        Dim _Retorno As Boolean = False
        ' The user lookup runs before the name is examined, so a failing lookup throws even for
        ' one of the accepted names.
        Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' Each Case compares the whole string, so a name with extra spaces, such as "Consultar ",
        ' never matches and reaches Case Else.
        Select Case dsMetodo
            Case Is = "Consultar"
                _Retorno = True
            Case Is = "Incluir"
                _Retorno = True
            Case Is = "Alterar"
                _Retorno = True
            Case Is = "Excluir"
                _Retorno = True
            Case Is = "Imprimir"
                _Retorno = True
            Case Else
                ' dsMetodo is joined to the suffix before formatting. For example, "Gravar" gives
                ' a message ending in "Gravar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        ' Whenever this line is reached the value is True, because each named case sets it and
        ' Case Else throws instead.
        Return _Retorno
    End Function
#End Region
    ''' <summary>
    ''' Upsert keyed by the pair CdPessoaUsuaria and DsIdentificacao: the existing progress row for
    ''' the pair is updated, otherwise a new one is inserted.
    ''' </summary>
    Public Sub IncluirOuAlterarTransacaoPosSitef(CdPessoaUsuaria As Integer,
                                                DsIdentificacao As String,
                                                NoAndamento As Integer,
                                                Optional CdAbastecimento As Integer = 0,
                                                Optional CdCaixa As Integer = 0,
                                                Optional CdFuncionario As Integer = 0,
                                                Optional CdTipoRecebimento As Integer = 0,
                                                Optional NmTipoRecebimento As String = "",
                                                Optional TERMINAL As String = "",
                                                Optional NUMEROSERIE As String = "",
                                                Optional VERSAOAPL As String = "",
                                                Optional MODALIDADEAPL As String = "",
                                                Optional NoTransacaoTEF As Integer = 0,
                                                Optional CdResgateFidelidadeAdministradora As Integer = 0)

        ' Like the other progress-row methods, this makes no _acessoPermitido call, so the upsert
        ' runs for whatever user the instance holds.
        Dim _ILogSitefPosDAL As ILogSitefPosDAL = FabricaDeDados.FabricarLogSitefPosDAL()
        Try
            ' One open covers both the existence check and the chosen write, and the Finally below
            ' closes it.
            BDados.AbrirConexao()

            ' The existence check and the chosen write run on the same open connection. Both
            ' branches receive the same full argument list, including the optional defaults.
            If _ILogSitefPosDAL._existeTransacaoPosSitef(BDados, CdPessoaUsuaria, DsIdentificacao) Then
                ' Every optional argument is passed on, so calling with only the three required
                ' values writes their defaults: 0 for the integers and "" for the strings.
                _ILogSitefPosDAL._updateTransacaoPosSitef(BDados, CdPessoaUsuaria, DsIdentificacao, NoAndamento, CdAbastecimento, CdCaixa, CdFuncionario, CdTipoRecebimento, NmTipoRecebimento, TERMINAL, NUMEROSERIE, VERSAOAPL, MODALIDADEAPL, NoTransacaoTEF, CdResgateFidelidadeAdministradora)
            Else
                _ILogSitefPosDAL._incluirTransacaoPosSitef(BDados, CdPessoaUsuaria, DsIdentificacao, NoAndamento, CdAbastecimento, CdCaixa, CdFuncionario, CdTipoRecebimento, NmTipoRecebimento, TERMINAL, NUMEROSERIE, VERSAOAPL, MODALIDADEAPL, NoTransacaoTEF, CdResgateFidelidadeAdministradora)
            End If

        Catch ex As Exception
            ' Errors from either the existence check or the write reach the caller after Finally
            ' has closed the connection.
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Wraps _obterTransacaoPosSitef with its own open and close. Returns Nothing when no progress
    ''' row exists for the pair.
    ''' </summary>
    Public Function ObterTransacaoPosSitef(CdPessoaUsuaria As Integer,
                                               DsIdentificacao As String) As PosSitefVO
        Try
            ' This open is what the Friend method below requires, since that method never opens
            ' the connection itself.
            BDados.AbrirConexao()
            ' Return inside Try still runs Finally. The Friend method has already closed its
            ' reader, and then the connection is closed here.
            Return _obterTransacaoPosSitef(CdPessoaUsuaria, DsIdentificacao)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Takes the same key pair as the upsert and lookup above and, like them, makes no permission
    ''' check before calling the DAL.
    ''' </summary>
    Public Sub ExcluirTransacaoPosSitef(CdPessoaUsuaria As Integer,
                                        DsIdentificacao As String)

        ' Obtained fresh from the factory, as in the other methods, before the connection is
        ' opened.
        Dim _ILogSitefPosDAL As ILogSitefPosDAL = FabricaDeDados.FabricarLogSitefPosDAL()
        Try
            BDados.AbrirConexao()

            ' Removes the progress row for the pair given, on a connection opened and closed by
            ' this method.
            _ILogSitefPosDAL._excluirTransacaoPosSitef(BDados, CdPessoaUsuaria, DsIdentificacao)

        Catch ex As Exception
            ' A failure in the DAL delete is passed to the caller after Finally has closed the
            ' connection.
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Precondition: BDados is already open. Returns Nothing when no row matches. The Finally block
    ''' closes the reader even when the Return inside Try runs.
    ''' </summary>
    Friend Function _obterTransacaoPosSitef(CdPessoaUsuaria As Integer,
                                            DsIdentificacao As String) As PosSitefVO

        Dim _ILogSitefPosDAL As ILogSitefPosDAL = FabricaDeDados.FabricarLogSitefPosDAL()
        ' Nothing until the DAL call returns, so Close is skipped in Finally if that call throws.
        Dim _DbReader As Common.DbDataReader = Nothing
        Try
            ' Runs on the caller's open connection. Unlike the record lookups, no permission check
            ' comes first.
            _DbReader = _ILogSitefPosDAL._obterTransacaoPosSitef(BDados, CdPessoaUsuaria, DsIdentificacao)
            ' Only the first row is read. Any further rows for the same pair are ignored.
            If _DbReader.Read() Then
                ' A new VO is created only when a row exists, so callers receive either a filled
                ' object or Nothing.
                Dim _PosSitefVO As New PosSitefVO
                With _PosSitefVO
                    If _DbReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(_DbReader("Cd_PessoaUsuaria"))
                    Else : .CdPessoaUsuaria = 0
                    End If
                    If _DbReader("Ds_Identificacao") IsNot DBNull.Value Then
                        .DsIdentificacao = CStr(_DbReader("Ds_Identificacao"))
                    Else : .DsIdentificacao = String.Empty
                    End If
                    If _DbReader("No_Andamento") IsNot DBNull.Value Then
                        ' A null progress value becomes 0, so a caller cannot tell a stored 0 from
                        ' a missing value.
                        .NoAndamento = CInt(_DbReader("No_Andamento"))
                    Else : .NoAndamento = 0
                    End If
                    If _DbReader("Cd_Abastecimento") IsNot DBNull.Value Then
                        .CdAbastecimento = CInt(_DbReader("Cd_Abastecimento"))
                    Else : .CdAbastecimento = 0
                    End If
                    If _DbReader("Cd_Caixa") IsNot DBNull.Value Then
                        .CdCaixa = CInt(_DbReader("Cd_Caixa"))
                    Else : .CdCaixa = 0
                    End If
                    If _DbReader("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = CInt(_DbReader("Cd_Funcionario"))
                    Else : .CdFuncionario = 0
                    End If
                    If _DbReader("Cd_TipoRecebimento") IsNot DBNull.Value Then
                        .CdTipoRecebimento = CInt(_DbReader("Cd_TipoRecebimento"))
                    Else : .CdTipoRecebimento = 0
                    End If
                    If _DbReader("Nm_TipoRecebimento") IsNot DBNull.Value Then
                        .NmTipoRecebimento = CStr(_DbReader("Nm_TipoRecebimento"))
                    Else : .NmTipoRecebimento = String.Empty
                    End If
                    If _DbReader("Terminal") IsNot DBNull.Value Then
                        ' A null Terminal becomes the text "0", produced by CStr(0), and not
                        ' String.Empty as for the other text columns.
                        .Terminal = CStr(_DbReader("Terminal"))
                    Else : .Terminal = CStr(0)
                    End If
                    If _DbReader("NUMERO_SERIE") IsNot DBNull.Value Then
                        .NumeroSerie = CStr(_DbReader("NUMERO_SERIE"))
                    Else : .NumeroSerie = String.Empty
                    End If
                    If _DbReader("VERSAO_APL") IsNot DBNull.Value Then
                        .VersaoAPL = CStr(_DbReader("VERSAO_APL"))
                    Else : .VersaoAPL = String.Empty
                    End If
                    If _DbReader("MODALIDADE_APL") IsNot DBNull.Value Then
                        .ModalidadeAPL = CStr(_DbReader("MODALIDADE_APL"))
                    Else : .ModalidadeAPL = String.Empty
                    End If
                    If _DbReader("No_TransacaoTEF") IsNot DBNull.Value Then
                        .NoTransacaoTEF = CInt(_DbReader("No_TransacaoTEF"))
                    Else : .NoTransacaoTEF = 0
                    End If
                    If _DbReader("Cd_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        ' The last column read. A null here becomes 0, like the other integer
                        ' columns of this row.
                        .CdResgateFidelidadeAdministradora = CInt(_DbReader("Cd_ResgateFidelidadeAdministradora"))
                    Else : .CdResgateFidelidadeAdministradora = 0
                    End If
                End With
                ' Returning from inside Try still runs Finally, so the reader is closed before the
                ' caller receives the VO.
                Return _PosSitefVO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on every path where the DAL returned one, whether the method
            ' returned a VO or threw.
            If Not _DbReader Is Nothing Then _DbReader.Close()
        End Try
        ' Reached only when Read found no row for the pair.
        Return Nothing
    End Function
End Class
