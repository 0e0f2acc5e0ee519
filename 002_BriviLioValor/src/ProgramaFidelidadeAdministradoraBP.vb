' Reads and writes ProgramaFidelidadeAdministradoraBO records for one user through one
' BancoDeDados. SQL work goes to an IProgramaFidelidadeAdministradoraDAL obtained from
' FabricaDeDados, and persistence goes to each BO's own _salvar, _incluir, _alterar and _excluir.
' Query results arrive as a DbDataReader whose named columns are copied into new BOs, each bound
' to the shared BancoDeDados. Each public method opens the connection, runs _acessoPermitido, does
' its work and closes the connection in Finally, except VerificarSeAcumulaBeblue, which skips the
' check. The Friend _consultar and _obter never open or close it and rely on the caller's open
' connection. Both Salvar and both Excluir overloads write inside a RequiresNew TransactionScope,
' while Incluir and Alterar do not.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' An instance keeps one BancoDeDados and one UsuarioVO for its whole life, and every method below
''' works through those two fields. An instance built with the Friend constructor therefore shares
''' connection state with whoever supplied the BancoDeDados. Opening or closing the connection in
''' one method also changes what the other methods and the caller see.
''' </summary>
Public Class ProgramaFidelidadeAdministradoraBP

#Region "Atributos"
    ''' <summary>
    ''' This BancoDeDados is handed to every BO this class reads, creates, saves or deletes, so they
    ''' all work through the same database object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' This is used by _acessoPermitido to load the user before each checked operation.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#End Region

#Region "Propriedades"

    ''' <summary>
    ''' This property is read-only because the BancoDeDados is fixed at construction. Every DAL call
    ''' and every BO created or saved here receives this same object. Opening or closing it through
    ''' one path therefore affects all the others, including BOs handed back to callers earlier.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' This is the value passed to Contexto._obterUsuario on each permission check. It is stored
    ''' once by a constructor and never reassigned by any method of this class.
    ''' </summary>
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Construtores"
    ''' <summary>
    ''' A BP must always be tied to a system module, so this constructor always throws.
    ''' </summary>
    Public Sub New()
        ' Because this overload always throws, no instance can exist with both fields left unset
        ' by it. Every usable instance comes from one of the two parameterised constructors.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProgramaFidelidadeAdministradoraBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets a BancoDeDados built for that module. The user is kept for the
    ''' permission checks made by the query and write methods.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each Case passes the module value it matched straight to BancoDeDados, so each listed
        ' module gets a BancoDeDados of its own kind. A module value that matches no Case falls
        ' through with no Case Else. _BDados then stays Nothing, and the first AbrirConexao call
        ' on it raises a NullReferenceException.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ValorPosSitef
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorPosSitef)
            Case Enumerador.ModuloSistema.CRMOBILE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CRMOBILE)
            Case Enumerador.ModuloSistema.INFRA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.INFRA)
            Case Enumerador.ModuloSistema.FINANCEIRO
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FINANCEIRO)
            Case Enumerador.ModuloSistema.MOB_SEGURANCA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MOB_SEGURANCA)
            Case Enumerador.ModuloSistema.OFFICE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.OFFICE)
            Case Enumerador.ModuloSistema.AUTOSSERVICO_ANDROID
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AUTOSSERVICO_ANDROID)
            Case Enumerador.ModuloSistema.PDV_Varejo
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PDV_Varejo)
            Case Enumerador.ModuloSistema.ECONTADOR
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ECONTADOR)
            Case Enumerador.ModuloSistema.SMARTDEVICE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SMARTDEVICE)
            Case Enumerador.ModuloSistema.BRIVILIO_GO
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BRIVILIO_GO)
        End Select
        ' UsuarioVO is declared ByRef, but only the reference it holds at this moment is stored.
        ' Assigning a different object to the caller's variable afterwards does not change
        ' _usuarioVO.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' This constructor shares the caller's BancoDeDados, so the lifetime of the connection and
    ''' transaction stays with the caller. It fits the Friend _consultar and _obter, which never
    ''' open or close the connection themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Metodo Geral"
    ''' <summary>
    ''' This lists the programs matching the given filters and opens and closes its own connection.
    ''' All filter values are passed unchanged to the DAL; their defaults are 0 and empty strings.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAdministradoraFidelidade As Integer = 0, Optional ByVal CdConPag As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0, Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal DsSenhaEmpresaUsuariaCripto As String = "", Optional ByVal NmProgramaFidelidadeAdministradora As String = "", Optional ByVal NoProtocoloAutorizacao As Integer = 0) As System.Collections.Generic.List(Of BriviLio.Valor.ProgramaFidelidadeAdministradoraBO)
        ' The DAL is obtained from FabricaDeDados at each call and held only in this local
        ' variable, so no DAL instance is kept in a field or shared between calls.
        Dim ProgramaFidelidadeAdministradoraDAL As IProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProgramaFidelidadeAdministradoraDAL
        Dim _drProgramaFidelidadeAdministradora As DbDataReader = Nothing
        ' The list exists before Try, so the method can return it whether or not any row arrives.
        ' With zero rows, the caller gets this empty list.
        Dim retorno As New System.Collections.Generic.List(Of BriviLio.Valor.ProgramaFidelidadeAdministradoraBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            _BDados.AbrirConexao()
            ' The literal "Consultar" must match a Case label in _acessoPermitido exactly. A name
            ' it does not list makes it throw, so the query would not run at all.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' CdTipoRecebimento is a Byte, so a caller can pass only values from 0 to 255 for that
            ' filter. The other numeric filters are Integer. The reader is obtained on BDados,
            ' which was opened a few lines above and is still open here.
            _drProgramaFidelidadeAdministradora = ProgramaFidelidadeAdministradoraDAL._consultar(BDados, CdAdministradoraFidelidade, CdConPag, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora, CdTipoRecebimento, DsSenhaEmpresaUsuariaCripto, NmProgramaFidelidadeAdministradora, NoProtocoloAutorizacao)
            ' Every returned row is mapped. An empty result gives an empty list, never Nothing.
            Do While _drProgramaFidelidadeAdministradora.Read()
                ' Each object gets this BP's BancoDeDados, so a later save through it uses the
                ' same database.
                Dim objBO As New BriviLio.Valor.ProgramaFidelidadeAdministradoraBO(BDados)
                ' Item(name) looks up each column by name on every row. A name absent from the
                ' DAL's result set raises IndexOutOfRangeException, so the DAL query must return
                ' all twenty-three columns read below. Every column is read twice per row, once
                ' for the DBNull test and once for the value.
                With objBO
                    ' A NULL column becomes 0, String.Empty or False. A caller therefore cannot
                    ' tell a stored zero, empty text or False from a missing value.
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_AdministradoraFidelidade") Is DBNull.Value Then
                        ' The reader returns an Object, which is assigned directly to the
                        ' property. Any conversion to the property's type happens at this
                        ' assignment. A stored value that cannot be converted throws here, and
                        ' that aborts the whole query, not just this row.
                        .CdAdministradoraFidelidade = _drProgramaFidelidadeAdministradora.Item("Cd_AdministradoraFidelidade")
                    Else
                        .CdAdministradoraFidelidade = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_ConPag") Is DBNull.Value Then
                        .CdConPag = _drProgramaFidelidadeAdministradora.Item("Cd_ConPag")
                    Else
                        .CdConPag = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _drProgramaFidelidadeAdministradora.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Cd_ProgramaFidelidadeAdministradora")
                    Else
                        .CdProgramaFidelidadeAdministradora = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                        ' Worked example: a row whose Cd_TipoRecebimento is NULL and a row storing
                        ' 0 both give .CdTipoRecebimento = 0. That is also the same value as the
                        ' default for the CdTipoRecebimento filter parameter.
                        .CdTipoRecebimento = _drProgramaFidelidadeAdministradora.Item("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_ChaveLoja") Is DBNull.Value Then
                        .DsChaveLoja = _drProgramaFidelidadeAdministradora.Item("Ds_ChaveLoja")
                    Else
                        .DsChaveLoja = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_IP") Is DBNull.Value Then
                        .DsIP = _drProgramaFidelidadeAdministradora.Item("Ds_IP")
                    Else
                        .DsIP = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_SenhaEmpresaUsuariaCripto") Is DBNull.Value Then
                        ' The stored text is copied into the BO exactly as read. Nothing in this
                        ' class encrypts, decrypts or otherwise transforms this column.
                        .DsSenhaEmpresaUsuariaCripto = _drProgramaFidelidadeAdministradora.Item("Ds_SenhaEmpresaUsuariaCripto")
                    Else
                        .DsSenhaEmpresaUsuariaCripto = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_Url") Is DBNull.Value Then
                        .DsUrl = _drProgramaFidelidadeAdministradora.Item("Ds_Url")
                    Else
                        .DsUrl = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ic_Sincronizado") Is DBNull.Value Then
                        ' The three Ic_ columns default to False on NULL. For example, a row with
                        ' Ic_Sincronizado NULL and Ic_UtilizaAcumulo 1 yields IcSincronizado
                        ' False, with IcUtilizaAcumulo taking whatever the stored value converts
                        ' to.
                        .IcSincronizado = _drProgramaFidelidadeAdministradora.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaAcumulo") Is DBNull.Value Then
                        .IcUtilizaAcumulo = _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaAcumulo")
                    Else
                        .IcUtilizaAcumulo = False
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaResgateComoRecebimento") Is DBNull.Value Then
                        .IcUtilizaResgateComoRecebimento = _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaResgateComoRecebimento")
                    Else
                        .IcUtilizaResgateComoRecebimento = False
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Nm_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
                        .NmProgramaFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Nm_ProgramaFidelidadeAdministradora")
                    Else
                        .NmProgramaFidelidadeAdministradora = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = _drProgramaFidelidadeAdministradora.Item("No_Atualizacao")
                    Else
                        .NoAtualizacao = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = _drProgramaFidelidadeAdministradora.Item("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_Porta") Is DBNull.Value Then
                        ' No_Porta and the other No_ columns default to 0 on NULL. This method
                        ' applies no range check of its own to the number read.
                        .NoPorta = _drProgramaFidelidadeAdministradora.Item("No_Porta")
                    Else
                        .NoPorta = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_ProtocoloAutorizacao") Is DBNull.Value Then
                        .NoProtocoloAutorizacao = _drProgramaFidelidadeAdministradora.Item("No_ProtocoloAutorizacao")
                    Else
                        .NoProtocoloAutorizacao = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Tx_CustoAcumuloFidelidadeAdministradora") Is DBNull.Value Then
                        .TxCustoAcumuloFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Tx_CustoAcumuloFidelidadeAdministradora")
                    Else
                        .TxCustoAcumuloFidelidadeAdministradora = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Tx_CustoResgateFidelidadeAdministradora") Is DBNull.Value Then
                        .TxCustoResgateFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Tx_CustoResgateFidelidadeAdministradora")
                    Else
                        .TxCustoResgateFidelidadeAdministradora = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorDia") Is DBNull.Value Then
                        .QtAcumuloPermitidoPorDia = _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorDia")
                    Else
                        .QtAcumuloPermitidoPorDia = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorMes") Is DBNull.Value Then
                        .QtAcumuloPermitidoPorMes = _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorMes")
                    Else
                        .QtAcumuloPermitidoPorMes = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Qt_MaximaDeItemPermitido") Is DBNull.Value Then
                        .QtMaximaDeItemPermitido = _drProgramaFidelidadeAdministradora.Item("Qt_MaximaDeItemPermitido")
                    Else
                        .QtMaximaDeItemPermitido = 0
                    End If
                    ' No_CheckSum is copied as stored. This class never computes it or compares it
                    ' with anything.
                    If Not _drProgramaFidelidadeAdministradora.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _drProgramaFidelidadeAdministradora.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Each BO is added only after all of its fields are set, so the list holds only
                ' fully mapped objects. If a row fails part way through, the exception leaves the
                ' loop and the partly built list is never returned.
                retorno.Add(objBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed on every path, including when the permission check or the
            ' DAL call throws, so this method never leaves the shared BancoDeDados open.
            _BDados.FecharConexao()
            ' The reader is closed only if the DAL call returned one. When the permission check
            ' throws, this variable is still Nothing and the Close call is skipped.
            If Not _drProgramaFidelidadeAdministradora Is Nothing Then
                _drProgramaFidelidadeAdministradora.Close()
            End If
        End Try

        ' The Return sits after the Try, so it is reached only when no exception escaped. By then
        ' the connection and the reader are closed, and every BO in the list refers to a
        ' BancoDeDados whose connection is closed.
        Return retorno
    End Function

    ''' <summary>
    ''' This fetches one program by user code and program code, opening and closing its own
    ''' connection. Returns Nothing when no row matches.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As BriviLio.Valor.ProgramaFidelidadeAdministradoraBO
        Dim retorno As BriviLio.Valor.ProgramaFidelidadeAdministradoraBO = Nothing

        ' The check rejects only the case where both codes are 0; one non-zero code is enough. For
        ' example, CdPessoaUsuaria = 5 with CdProgramaFidelidadeAdministradora = 0 passes. The
        ' check runs before any connection is opened.
        If CdPessoaUsuaria = 0 And CdProgramaFidelidadeAdministradora = 0 Then
            ' This throws a plain Exception, not ErroGenericoException. A caller that catches only
            ' ErroGenericoException will not catch this argument failure. The check sits before
            ' Try, so no connection is opened or closed on this path.
            Throw New Exception("Erro na consulta da ProgramaFidelidadeAdministradora, não foi informado o código para pesquisa")
        End If

        Dim ProgramaFidelidadeAdministradoraDAL As IProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProgramaFidelidadeAdministradoraDAL
        Dim _drProgramaFidelidadeAdministradora As DbDataReader = Nothing

        Try
            _BDados.AbrirConexao()
            ' This uses the same "Consultar" check as Consultar, _consultar and _obter. All four
            ' read paths therefore depend on the same Case label in _acessoPermitido.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Both codes go to the DAL exactly as given, including a 0 for one of them when the
            ' other is non-zero. For example, (5, 0) reaches the DAL as 5 and 0. Which rows that 0
            ' matches is decided by the DAL's query, not here.
            _drProgramaFidelidadeAdministradora = ProgramaFidelidadeAdministradoraDAL._obter(BDados, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)
            ' Read is called once, so at most the first row is mapped. When no row comes back,
            ' retorno stays Nothing.
            If _drProgramaFidelidadeAdministradora.Read() Then
                ' The mapping below is the same column-by-column copy as in Consultar, with the
                ' same NULL defaults. A column added or renamed must be changed in Consultar,
                ' Obter, _consultar and _obter alike.
                Dim objBO As New BriviLio.Valor.ProgramaFidelidadeAdministradoraBO(BDados)
                With objBO
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_AdministradoraFidelidade") Is DBNull.Value Then
                        .CdAdministradoraFidelidade = _drProgramaFidelidadeAdministradora.Item("Cd_AdministradoraFidelidade")
                    Else
                        .CdAdministradoraFidelidade = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_ConPag") Is DBNull.Value Then
                        .CdConPag = _drProgramaFidelidadeAdministradora.Item("Cd_ConPag")
                    Else
                        .CdConPag = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _drProgramaFidelidadeAdministradora.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Cd_ProgramaFidelidadeAdministradora")
                    Else
                        .CdProgramaFidelidadeAdministradora = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                        .CdTipoRecebimento = _drProgramaFidelidadeAdministradora.Item("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_ChaveLoja") Is DBNull.Value Then
                        .DsChaveLoja = _drProgramaFidelidadeAdministradora.Item("Ds_ChaveLoja")
                    Else
                        .DsChaveLoja = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_IP") Is DBNull.Value Then
                        .DsIP = _drProgramaFidelidadeAdministradora.Item("Ds_IP")
                    Else
                        .DsIP = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_SenhaEmpresaUsuariaCripto") Is DBNull.Value Then
                        .DsSenhaEmpresaUsuariaCripto = _drProgramaFidelidadeAdministradora.Item("Ds_SenhaEmpresaUsuariaCripto")
                    Else
                        .DsSenhaEmpresaUsuariaCripto = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_Url") Is DBNull.Value Then
                        .DsUrl = _drProgramaFidelidadeAdministradora.Item("Ds_Url")
                    Else
                        .DsUrl = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _drProgramaFidelidadeAdministradora.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaAcumulo") Is DBNull.Value Then
                        .IcUtilizaAcumulo = _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaAcumulo")
                    Else
                        .IcUtilizaAcumulo = False
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaResgateComoRecebimento") Is DBNull.Value Then
                        .IcUtilizaResgateComoRecebimento = _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaResgateComoRecebimento")
                    Else
                        .IcUtilizaResgateComoRecebimento = False
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Nm_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
                        .NmProgramaFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Nm_ProgramaFidelidadeAdministradora")
                    Else
                        .NmProgramaFidelidadeAdministradora = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = _drProgramaFidelidadeAdministradora.Item("No_Atualizacao")
                    Else
                        .NoAtualizacao = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = _drProgramaFidelidadeAdministradora.Item("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_Porta") Is DBNull.Value Then
                        .NoPorta = _drProgramaFidelidadeAdministradora.Item("No_Porta")
                    Else
                        .NoPorta = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_ProtocoloAutorizacao") Is DBNull.Value Then
                        .NoProtocoloAutorizacao = _drProgramaFidelidadeAdministradora.Item("No_ProtocoloAutorizacao")
                    Else
                        .NoProtocoloAutorizacao = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Tx_CustoAcumuloFidelidadeAdministradora") Is DBNull.Value Then
                        .TxCustoAcumuloFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Tx_CustoAcumuloFidelidadeAdministradora")
                    Else
                        .TxCustoAcumuloFidelidadeAdministradora = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Tx_CustoResgateFidelidadeAdministradora") Is DBNull.Value Then
                        .TxCustoResgateFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Tx_CustoResgateFidelidadeAdministradora")
                    Else
                        .TxCustoResgateFidelidadeAdministradora = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorDia") Is DBNull.Value Then
                        .QtAcumuloPermitidoPorDia = _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorDia")
                    Else
                        .QtAcumuloPermitidoPorDia = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorMes") Is DBNull.Value Then
                        .QtAcumuloPermitidoPorMes = _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorMes")
                    Else
                        .QtAcumuloPermitidoPorMes = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Qt_MaximaDeItemPermitido") Is DBNull.Value Then
                        .QtMaximaDeItemPermitido = _drProgramaFidelidadeAdministradora.Item("Qt_MaximaDeItemPermitido")
                    Else
                        .QtMaximaDeItemPermitido = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _drProgramaFidelidadeAdministradora.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' retorno is assigned only after every field has been copied. A mapping failure
                ' therefore leaves it Nothing, and the caller gets the exception instead of a
                ' partly filled BO.
                retorno = objBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' This close runs when the permission check, the DAL call or the mapping throws, as
            ' well as on success. The zero-code check earlier throws before Try, so on that path
            ' nothing was opened and nothing needs closing.
            _BDados.FecharConexao()
            If Not _drProgramaFidelidadeAdministradora Is Nothing Then
                _drProgramaFidelidadeAdministradora.Close()
            End If
        End Try

        ' When a row matched, the BO returned holds BDados, whose connection has just been closed
        ' in Finally.
        Return retorno
    End Function

    ''' <summary>
    ''' This Friend variant is for callers that already hold an open connection, possibly inside
    ''' their own transaction. It neither opens nor closes the BancoDeDados, only the reader, so the
    ''' caller's connection is still open when it returns.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAdministradoraFidelidade As Integer = 0, Optional ByVal CdConPag As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0, Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal DsSenhaEmpresaUsuariaCripto As String = "", Optional ByVal NmProgramaFidelidadeAdministradora As String = "", Optional ByVal NoProtocoloAutorizacao As Integer = 0) As System.Collections.Generic.List(Of BriviLio.Valor.ProgramaFidelidadeAdministradoraBO)
        Dim ProgramaFidelidadeAdministradoraDAL As IProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProgramaFidelidadeAdministradoraDAL
        Dim _drProgramaFidelidadeAdministradora As DbDataReader = Nothing
        Dim retorno As New System.Collections.Generic.List(Of BriviLio.Valor.ProgramaFidelidadeAdministradoraBO)

        Try
            ' _acessoPermitido loads the user through BDados, and no AbrirConexao call is made
            ' anywhere in this method. The caller must therefore have the connection open before
            ' calling, or the permission check itself is the first step to fail.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL receives BDados, which for an instance built with the Friend constructor is
            ' the caller's own BancoDeDados. The query therefore runs on the caller's connection.
            _drProgramaFidelidadeAdministradora = ProgramaFidelidadeAdministradoraDAL._consultar(BDados, CdAdministradoraFidelidade, CdConPag, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora, CdTipoRecebimento, DsSenhaEmpresaUsuariaCripto, NmProgramaFidelidadeAdministradora, NoProtocoloAutorizacao)
            ' The row mapping matches Consultar column for column, so a change to one mapping must
            ' be repeated in the other three methods.
            Do While _drProgramaFidelidadeAdministradora.Read()
                Dim objBO As New BriviLio.Valor.ProgramaFidelidadeAdministradoraBO(BDados)
                With objBO
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_AdministradoraFidelidade") Is DBNull.Value Then
                        .CdAdministradoraFidelidade = _drProgramaFidelidadeAdministradora.Item("Cd_AdministradoraFidelidade")
                    Else
                        .CdAdministradoraFidelidade = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_ConPag") Is DBNull.Value Then
                        .CdConPag = _drProgramaFidelidadeAdministradora.Item("Cd_ConPag")
                    Else
                        .CdConPag = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _drProgramaFidelidadeAdministradora.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Cd_ProgramaFidelidadeAdministradora")
                    Else
                        .CdProgramaFidelidadeAdministradora = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                        .CdTipoRecebimento = _drProgramaFidelidadeAdministradora.Item("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_ChaveLoja") Is DBNull.Value Then
                        .DsChaveLoja = _drProgramaFidelidadeAdministradora.Item("Ds_ChaveLoja")
                    Else
                        .DsChaveLoja = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_IP") Is DBNull.Value Then
                        .DsIP = _drProgramaFidelidadeAdministradora.Item("Ds_IP")
                    Else
                        .DsIP = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_SenhaEmpresaUsuariaCripto") Is DBNull.Value Then
                        .DsSenhaEmpresaUsuariaCripto = _drProgramaFidelidadeAdministradora.Item("Ds_SenhaEmpresaUsuariaCripto")
                    Else
                        .DsSenhaEmpresaUsuariaCripto = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_Url") Is DBNull.Value Then
                        .DsUrl = _drProgramaFidelidadeAdministradora.Item("Ds_Url")
                    Else
                        .DsUrl = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _drProgramaFidelidadeAdministradora.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaAcumulo") Is DBNull.Value Then
                        .IcUtilizaAcumulo = _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaAcumulo")
                    Else
                        .IcUtilizaAcumulo = False
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaResgateComoRecebimento") Is DBNull.Value Then
                        .IcUtilizaResgateComoRecebimento = _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaResgateComoRecebimento")
                    Else
                        .IcUtilizaResgateComoRecebimento = False
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Nm_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
                        .NmProgramaFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Nm_ProgramaFidelidadeAdministradora")
                    Else
                        .NmProgramaFidelidadeAdministradora = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = _drProgramaFidelidadeAdministradora.Item("No_Atualizacao")
                    Else
                        .NoAtualizacao = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = _drProgramaFidelidadeAdministradora.Item("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_Porta") Is DBNull.Value Then
                        .NoPorta = _drProgramaFidelidadeAdministradora.Item("No_Porta")
                    Else
                        .NoPorta = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_ProtocoloAutorizacao") Is DBNull.Value Then
                        .NoProtocoloAutorizacao = _drProgramaFidelidadeAdministradora.Item("No_ProtocoloAutorizacao")
                    Else
                        .NoProtocoloAutorizacao = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Tx_CustoAcumuloFidelidadeAdministradora") Is DBNull.Value Then
                        .TxCustoAcumuloFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Tx_CustoAcumuloFidelidadeAdministradora")
                    Else
                        .TxCustoAcumuloFidelidadeAdministradora = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Tx_CustoResgateFidelidadeAdministradora") Is DBNull.Value Then
                        .TxCustoResgateFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Tx_CustoResgateFidelidadeAdministradora")
                    Else
                        .TxCustoResgateFidelidadeAdministradora = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorDia") Is DBNull.Value Then
                        .QtAcumuloPermitidoPorDia = _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorDia")
                    Else
                        .QtAcumuloPermitidoPorDia = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorMes") Is DBNull.Value Then
                        .QtAcumuloPermitidoPorMes = _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorMes")
                    Else
                        .QtAcumuloPermitidoPorMes = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Qt_MaximaDeItemPermitido") Is DBNull.Value Then
                        .QtMaximaDeItemPermitido = _drProgramaFidelidadeAdministradora.Item("Qt_MaximaDeItemPermitido")
                    Else
                        .QtMaximaDeItemPermitido = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _drProgramaFidelidadeAdministradora.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                retorno.Add(objBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays with the caller.
            If Not _drProgramaFidelidadeAdministradora Is Nothing Then
                _drProgramaFidelidadeAdministradora.Close()
            End If
        End Try

        ' The connection is still open when the list is returned, because only the reader was
        ' closed. Each BO in the list refers to that same open BancoDeDados.
        Return retorno
    End Function

    ''' <summary>
    ''' This is the Friend counterpart of Obter. The caller must have opened the connection, and it
    ''' is left open afterwards. The same rule applies: at least one code must be non-zero, and
    ''' Nothing is returned when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As BriviLio.Valor.ProgramaFidelidadeAdministradoraBO
        Dim retorno As BriviLio.Valor.ProgramaFidelidadeAdministradoraBO = Nothing

        ' This is the same guard as Obter. It runs before the permission check, so a call with
        ' both codes 0 fails without touching the caller's connection.
        If CdPessoaUsuaria = 0 And CdProgramaFidelidadeAdministradora = 0 Then
            Throw New Exception("Erro na consulta da ProgramaFidelidadeAdministradora, não foi informado o código para pesquisa")
        End If

        Dim ProgramaFidelidadeAdministradoraDAL As IProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProgramaFidelidadeAdministradoraDAL
        Dim _drProgramaFidelidadeAdministradora As DbDataReader = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _drProgramaFidelidadeAdministradora = ProgramaFidelidadeAdministradoraDAL._obter(BDados, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)
            ' Read is called once, so at most the first row is mapped. When no row comes back,
            ' retorno stays Nothing and Nothing is returned.
            If _drProgramaFidelidadeAdministradora.Read() Then
                Dim objBO As New BriviLio.Valor.ProgramaFidelidadeAdministradoraBO(BDados)
                With objBO
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_AdministradoraFidelidade") Is DBNull.Value Then
                        .CdAdministradoraFidelidade = _drProgramaFidelidadeAdministradora.Item("Cd_AdministradoraFidelidade")
                    Else
                        .CdAdministradoraFidelidade = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_ConPag") Is DBNull.Value Then
                        .CdConPag = _drProgramaFidelidadeAdministradora.Item("Cd_ConPag")
                    Else
                        .CdConPag = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _drProgramaFidelidadeAdministradora.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Cd_ProgramaFidelidadeAdministradora")
                    Else
                        .CdProgramaFidelidadeAdministradora = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                        .CdTipoRecebimento = _drProgramaFidelidadeAdministradora.Item("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_ChaveLoja") Is DBNull.Value Then
                        .DsChaveLoja = _drProgramaFidelidadeAdministradora.Item("Ds_ChaveLoja")
                    Else
                        .DsChaveLoja = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_IP") Is DBNull.Value Then
                        .DsIP = _drProgramaFidelidadeAdministradora.Item("Ds_IP")
                    Else
                        .DsIP = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_SenhaEmpresaUsuariaCripto") Is DBNull.Value Then
                        .DsSenhaEmpresaUsuariaCripto = _drProgramaFidelidadeAdministradora.Item("Ds_SenhaEmpresaUsuariaCripto")
                    Else
                        .DsSenhaEmpresaUsuariaCripto = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ds_Url") Is DBNull.Value Then
                        .DsUrl = _drProgramaFidelidadeAdministradora.Item("Ds_Url")
                    Else
                        .DsUrl = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _drProgramaFidelidadeAdministradora.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaAcumulo") Is DBNull.Value Then
                        .IcUtilizaAcumulo = _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaAcumulo")
                    Else
                        .IcUtilizaAcumulo = False
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaResgateComoRecebimento") Is DBNull.Value Then
                        .IcUtilizaResgateComoRecebimento = _drProgramaFidelidadeAdministradora.Item("Ic_UtilizaResgateComoRecebimento")
                    Else
                        .IcUtilizaResgateComoRecebimento = False
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Nm_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
                        .NmProgramaFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Nm_ProgramaFidelidadeAdministradora")
                    Else
                        .NmProgramaFidelidadeAdministradora = String.Empty
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = _drProgramaFidelidadeAdministradora.Item("No_Atualizacao")
                    Else
                        .NoAtualizacao = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = _drProgramaFidelidadeAdministradora.Item("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_Porta") Is DBNull.Value Then
                        .NoPorta = _drProgramaFidelidadeAdministradora.Item("No_Porta")
                    Else
                        .NoPorta = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_ProtocoloAutorizacao") Is DBNull.Value Then
                        .NoProtocoloAutorizacao = _drProgramaFidelidadeAdministradora.Item("No_ProtocoloAutorizacao")
                    Else
                        .NoProtocoloAutorizacao = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Tx_CustoAcumuloFidelidadeAdministradora") Is DBNull.Value Then
                        .TxCustoAcumuloFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Tx_CustoAcumuloFidelidadeAdministradora")
                    Else
                        .TxCustoAcumuloFidelidadeAdministradora = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Tx_CustoResgateFidelidadeAdministradora") Is DBNull.Value Then
                        .TxCustoResgateFidelidadeAdministradora = _drProgramaFidelidadeAdministradora.Item("Tx_CustoResgateFidelidadeAdministradora")
                    Else
                        .TxCustoResgateFidelidadeAdministradora = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorDia") Is DBNull.Value Then
                        .QtAcumuloPermitidoPorDia = _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorDia")
                    Else
                        .QtAcumuloPermitidoPorDia = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorMes") Is DBNull.Value Then
                        .QtAcumuloPermitidoPorMes = _drProgramaFidelidadeAdministradora.Item("Qt_AcumuloPermitidoPorMes")
                    Else
                        .QtAcumuloPermitidoPorMes = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Qt_MaximaDeItemPermitido") Is DBNull.Value Then
                        .QtMaximaDeItemPermitido = _drProgramaFidelidadeAdministradora.Item("Qt_MaximaDeItemPermitido")
                    Else
                        .QtMaximaDeItemPermitido = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("Qt_MaximaDeItemPermitido") Is DBNull.Value Then
                        .QtMaximaDeItemPermitido = _drProgramaFidelidadeAdministradora.Item("Qt_MaximaDeItemPermitido")
                    Else
                        .QtMaximaDeItemPermitido = 0
                    End If
                    If Not _drProgramaFidelidadeAdministradora.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _drProgramaFidelidadeAdministradora.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                retorno = objBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. If anything above threw, the caller's connection is
            ' left open, and closing it stays the caller's job.
            If Not _drProgramaFidelidadeAdministradora Is Nothing Then
                _drProgramaFidelidadeAdministradora.Close()
            End If
        End Try

        Return retorno
    End Function

    Public Event AndamentoProgramaFidelidadeAdministradora(ByVal DsAndamento As String)

    ''' <summary>
    ''' This saves a list of programs as one unit, after checking the "Alterar" permission.
    ''' </summary>
    Public Sub Salvar(ByRef ProgramaFidelidadeAdministradoraBO As System.Collections.Generic.List(Of BriviLio.Valor.ProgramaFidelidadeAdministradoraBO))
        Try
            _BDados.AbrirConexao()
            ' Saving is checked under the name "Alterar"; _acessoPermitido has no "Salvar" label.
            ' Passing "Salvar" here would make it throw instead of granting access.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The permission check needs an open connection, but that connection was opened
            ' outside any transaction. It is closed here and opened again inside the scope below,
            ' so the writes run on a connection opened under the new transaction.
            _BDados.FecharConexao()
            ' RequiresNew always starts a fresh transaction, even when the caller is already
            ' inside one. These saves therefore commit or roll back on their own, and a failure in
            ' an enclosing scope does not undo them.
            Using Trans As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' This connection is opened inside the new scope, so it is created while that
                ' scope's transaction is the ambient one. The provider can then enlist the
                ' connection in that transaction.
                _BDados.AbrirConexao()
                ' An item that is Nothing raises NullReferenceException at FoiAtualizado and
                ' leaves the scope uncompleted. For example, with three items where only the
                ' second reports a change, exactly one _salvar runs. If that _salvar throws,
                ' nothing from the list is committed.
                For Each Obj As BriviLio.Valor.ProgramaFidelidadeAdministradoraBO In ProgramaFidelidadeAdministradoraBO
                    ' Only items that report a change are written. Unchanged items are skipped and
                    ' are not given this BP's database.
                    If Obj.FoiAtualizado() Then
                        ' DefinirBDados is called before _salvar so the item writes through the
                        ' connection just opened inside the scope. It does this whatever
                        ' BancoDeDados the item held before, such as the closed one a query gave
                        ' it.
                        Obj.DefinirBDados(BDados)
                        Obj._salvar()
                    End If
                Next
                ' Complete is reached only after every changed item has been saved. If any _salvar
                ' throws, the scope is disposed without Complete and none of the list's changes
                ' are committed. An empty list completes a transaction that wrote nothing.
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' This runs after the scope has been disposed, so the connection is closed whether the
            ' transaction was completed or rolled back. It also runs when the permission check
            ' throws before the scope is created.
            _BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' This saves one program, after checking the "Alterar" permission.
    ''' </summary>
    Public Sub Salvar(ByRef ProgramaFidelidadeAdministradoraBO As BriviLio.Valor.ProgramaFidelidadeAdministradoraBO)
        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            _BDados.FecharConexao()
            ' Even a single save gets its own RequiresNew transaction, so it commits independently
            ' of any scope the caller holds.
            Using Trans As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Unlike the list overload, this one makes no FoiAtualizado test. The object is
                ' always saved, whether or not it reports a change.
                _BDados.AbrirConexao()
                ' A Nothing argument fails at this call inside the scope, after the permission
                ' check has already passed. The scope is then disposed without Complete.
                ProgramaFidelidadeAdministradoraBO.DefinirBDados(BDados)
                ProgramaFidelidadeAdministradoraBO._salvar()
                ' Complete follows _salvar, so the write is committed only if _salvar returns
                ' normally.
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The connection is opened only for the permission check and is closed again on return. The
    ''' new object holds BDados, but that connection is closed when the caller receives it.
    ''' </summary>
    Public Function Novo() As BriviLio.Valor.ProgramaFidelidadeAdministradoraBO
        Try
            _BDados.AbrirConexao()
            ' Creating a new object is checked under "Alterar", not "Incluir". A user must
            ' therefore pass the same check that Salvar and Alterar use.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The Return value is evaluated before Finally runs. The new BO is built while the
            ' connection is open and is handed back only after FecharConexao has run.
            Return New BriviLio.Valor.ProgramaFidelidadeAdministradoraBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever _incluir returns. Unlike Salvar and Excluir, no TransactionScope is created
    ''' here. The insert runs on the same connection that was opened for the permission check.
    ''' </summary>
    Public Function Incluir(ByRef ProgramaFidelidadeAdministradora As BriviLio.Valor.ProgramaFidelidadeAdministradoraBO) As Integer
        Try
            _BDados.AbrirConexao()
            ' This is the only method in the class that checks under the name "Incluir".
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ProgramaFidelidadeAdministradora.DefinirBDados(BDados)
            ' _incluir is called without parentheses, which VB allows. Its Integer result is
            ' evaluated first, then Finally closes the connection, and only then is the value
            ' returned to the caller.
            Return ProgramaFidelidadeAdministradora._incluir
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' As in Incluir, no TransactionScope is created. The update runs on the connection opened for
    ''' the permission check, which is closed in Finally.
    ''' </summary>
    Public Sub Alterar(ByRef ProgramaFidelidadeAdministradora As BriviLio.Valor.ProgramaFidelidadeAdministradoraBO)
        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ProgramaFidelidadeAdministradora.DefinirBDados(BDados)
            ' No scope of its own is created, so the update runs on whatever transaction is
            ' ambient when the connection was opened above, if there is one. No FoiAtualizado test
            ' is made here either.
            ProgramaFidelidadeAdministradora._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' This deletes a list of programs as one unit, after checking the "Excluir" permission.
    ''' </summary>
    Public Sub Excluir(ByRef ProgramaFidelidadeAdministradoraBO As System.Collections.Generic.List(Of BriviLio.Valor.ProgramaFidelidadeAdministradoraBO), Optional IcSincronizando As Boolean = False)
        Try
            _BDados.AbrirConexao()
            ' Deletion is checked under "Excluir". The IcSincronizando argument plays no part in
            ' this check.
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            _BDados.FecharConexao()
            ' This follows the same pattern as Salvar: a new independent transaction, with the
            ' connection reopened inside it. Every item in the list is deleted, with no change
            ' check. One failing delete leaves the scope uncompleted, so none of the deletions are
            ' committed.
            Using Trans As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                For Each Obj As BriviLio.Valor.ProgramaFidelidadeAdministradoraBO In ProgramaFidelidadeAdministradoraBO
                    ' Each item gets BDados before _excluir, so every delete runs on the
                    ' connection opened inside the scope. An item that is Nothing raises
                    ' NullReferenceException at this line and leaves the scope uncompleted.
                    Obj.DefinirBDados(BDados)
                    Obj._excluir()
                Next
                ' With an empty list, the loop body never runs and Complete commits a transaction
                ' that deleted nothing.
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' This deletes one program, after checking the "Excluir" permission.
    ''' </summary>
    Public Sub Excluir(ByRef ProgramaFidelidadeAdministradoraBO As BriviLio.Valor.ProgramaFidelidadeAdministradoraBO, Optional IcSincronizando As Boolean = False)
        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            _BDados.FecharConexao()
            ' A single delete also runs in its own new transaction, on a connection reopened
            ' inside the scope.
            Using Trans As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                ' A Nothing argument fails at this call inside the scope, after the permission
                ' check has passed. The scope is then disposed without Complete, so nothing is
                ' deleted.
                ProgramaFidelidadeAdministradoraBO.DefinirBDados(BDados)
                ProgramaFidelidadeAdministradoraBO._excluir()
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub


#Region "Acesso a Usuario"
    ''' <summary>
    ''' This loads the user through BDados, so every caller must have the connection open before
    ''' calling it. Every known method name yields True. An unknown name throws instead of returning
    ''' False, so a misspelt name shows up as an error rather than as a silent denial.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False
        ' The user is loaded on every check, through BDados, before the method name is examined.
        ' An error while loading it propagates to the caller even when the name is one of the
        ' listed ones.
        Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)
        ' Names are compared as ordinary strings. Under Option Compare Binary, the VB default,
        ' "consultar" in lower case would not match "Consultar" and would fall to Case Else.
        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Imprimir"
                _acessoPermitido = True
            Case Else
                ' The message embeds dsMetodo, so the rejected name shows in the error text. For
                ' example, _acessoPermitido("Salvar") throws an ErroGenericoException whose
                ' message contains Salvar.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function
#End Region

#End Region

#Region "Métodos Específicos"

    ''' <summary>
    ''' This opens and closes its own connection around the DAL check. Unlike the methods above, it
    ''' does not call _acessoPermitido.
    ''' </summary>
    Public Function VerificarSeAcumulaBeblue(ByVal CdPessoaUsuaria As Int32) As Boolean
        Try
            ' Me.BDados is the same object as _BDados, so this opens the connection shared with
            ' every other method of this instance.
            Me.BDados.AbrirConexao()
            ' The Return expression is evaluated while the connection is open. Finally then closes
            ' it before the Boolean reaches the caller.
            Return Me._verificarSeAcumulaBeblue(Me.BDados, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' This takes the database explicitly and does not open it, so the BancoDeDados passed in must
    ''' already be open.
    ''' </summary>
    Private Function _verificarSeAcumulaBeblue(ByRef BDados As Comum.BancoDeDados, ByVal CdPessoaUsuaria As Int32) As Boolean

        Dim ProgramaFidelidadeAdministradoraDAL As IProgramaFidelidadeAdministradoraDAL
        ProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProgramaFidelidadeAdministradoraDAL
        ' Inside this method, the BancoDeDados parameter shadows the BDados property. The only
        ' caller passes Me.BDados, so both names refer to the same object. The DAL receives it
        ' already opened by VerificarSeAcumulaBeblue.
        Return ProgramaFidelidadeAdministradoraDAL._verificarSeAcumulaBeblue(BDados, CdPessoaUsuaria)

    End Function

#End Region

End Class
