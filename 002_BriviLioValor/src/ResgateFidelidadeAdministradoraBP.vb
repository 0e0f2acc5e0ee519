' Business layer for loyalty-program redemption records. It opens and closes the shared
' BancoDeDados connection, checks the requested operation through _acessoPermitido, and passes the
' work to a DAL from FabricaDeDados or to methods on each ResgateFidelidadeAdministradoraBO. Query
' methods turn every reader row into a BO bound to the same BancoDeDados, replacing DBNull with 0,
' empty text, False or Nothing. Public methods open and close the connection themselves. The
' Friend methods with a leading underscore use the connection as they find it, so code that shares
' this BancoDeDados can call them inside its own connection or transaction. Multi-record writes
' and the redemption save run inside a TransactionScope that commits only when Complete is
' reached.
Imports System.Transactions

''' <summary>
''' An instance holds two values, the database object and the user. A constructor sets them once,
''' every method reads them, and no method reassigns them.
''' </summary>
Public Class ResgateFidelidadeAdministradoraBP

#Region "Construtores"

    ''' <summary>
    ''' Always throws. An instance can only be built with a module and a user or, inside the
    ''' assembly, with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ResgateFidelidadeAdministradoraBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a new BancoDeDados for the given module, passing an empty string as the second
    ''' argument in every branch. Each listed enum value maps to itself. A value not listed leaves
    ''' _BDados at Nothing. ByRef on both parameters has no visible effect because neither is
    ''' reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ValorPosSitef
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPosSitef, "")
            Case Comum.Enumerador.ModuloSistema.Compartilhamento
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Compartilhamento, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Faturamento
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Faturamento, "")
            Case Comum.Enumerador.ModuloSistema.Compras
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Compras, "")
            Case Comum.Enumerador.ModuloSistema.Dashboard
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Dashboard, "")
            Case Comum.Enumerador.ModuloSistema.ContaDigital
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContaDigital, "")
            Case Comum.Enumerador.ModuloSistema.MobileFaturamento
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MobileFaturamento, "")
            Case Comum.Enumerador.ModuloSistema.MobileRH
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MobileRH, "")
            Case Comum.Enumerador.ModuloSistema.ControleDeService
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleDeService, "")
            Case Comum.Enumerador.ModuloSistema.DominioSistema
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DominioSistema, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados object instead of creating one. AbrirConexao and
    ''' FecharConexao calls made by this instance therefore act on that same object, and every BO
    ''' created here is bound to it. Being Friend, this constructor is only reachable from code in
    ''' the same assembly.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Delegates e Events"

    ''' <summary>
    ''' Handlers of the event below receive one text describing progress.
    ''' </summary>
    Public Delegate Sub AndamentoResgateFidelidadeAdministradoraEventHandler(ByVal DsAndamento As String)

    Public Event AndamentoResgateFidelidadeAdministradora As AndamentoResgateFidelidadeAdministradoraEventHandler

#End Region

#Region "Properties"

    ''' <summary>
    ''' Database object shared by this instance, by every BO it creates and by every DAL call it
    ''' makes. It is set only in the constructors.
    ''' </summary>
    Private _BDados As BancoDeDados
    ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' User given at construction. _acessoPermitido passes it to Contexto._obterUsuario together
    ''' with BDados.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property


#End Region


    ''' <summary>
    ''' Public list query. It opens the connection, checks the Consultar permission, passes all
    ''' thirteen filters unchanged to the DAL's _consultar and builds one BO per row. The defaults
    ''' are 0 for codes, an empty string for text and Nothing for the two dates; how they narrow the
    ''' search is decided in the DAL. A query with no matching row returns an empty list, not
    ''' Nothing. Any exception is rethrown once Finally has closed the connection and the reader.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdContaAReceber As Int32 = 0,
                              Optional ByVal CdPessoaUsuaria As Int32 = 0,
                              Optional ByVal CdProgramaFidelidadeAdministradora As Int32 = 0,
                              Optional ByVal CdResgateFidelidadeAdministradora As Int32 = 0,
                              Optional ByVal DsCPFCliente As String = "",
                              Optional ByVal CdTipoNF As Int32 = 0,
                              Optional ByVal NoNota As Int32 = 0,
                              Optional ByVal NoRecebimento As Int32 = 0,
                              Optional ByVal NoAndamento As Int32 = 0,
                              Optional ByVal DsIdentificacaoVenda As String = "",
                              Optional ByVal DsIdentificacaoRecebimento As String = "",
                              Optional ByVal DtInicial As Date = Nothing,
                              Optional ByVal DtFinal As Date = Nothing) As List(Of ResgateFidelidadeAdministradoraBO)

        ' The DAL is obtained from the factory on each call and used only through its interface.
        Dim oDP As IResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim List As New List(Of ResgateFidelidadeAdministradoraBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Every filter goes through as received, defaults included. The returned reader must
            ' stay open until the loop below has read all its rows.
            dr = oDP._consultar(Me.BDados, CdContaAReceber, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora, CdResgateFidelidadeAdministradora, DsCPFCliente, CdTipoNF, NoNota, NoRecebimento, NoAndamento, DsIdentificacaoVenda, DsIdentificacaoRecebimento, DtInicial, DtFinal)

            ' Each Read advances one row, and the loop ends when Read returns False. For an empty
            ' result that happens on the first call.
            While dr.Read

                Dim oResgateFidelidadeAdministradoraBO As New ResgateFidelidadeAdministradoraBO(Me.BDados)
                ' Each column is read by name and copied only when it is not DBNull. A null
                ' becomes 0 for integers and decimals, String.Empty for text, False for flags, and
                ' Nothing for dates (for a Date that is Date.MinValue). A column name missing from
                ' the result set makes dr.Item throw, so the DAL query must return every name used
                ' here. CType converts the boxed value, so a numeric column of another width fits
                ' into Int32 or Decimal when in range. A value outside that range throws instead.
                With oResgateFidelidadeAdministradoraBO
                    ' Inicializando as propriedades
                    If dr.Item("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = CType(dr.Item("Cd_ContaAReceber"), Int32)
                    Else : .CdContaAReceber = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Int32)
                    Else : .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = CType(dr.Item("Cd_ProgramaFidelidadeAdministradora"), Int32)
                    Else : .CdProgramaFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Cd_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdResgateFidelidadeAdministradora = CType(dr.Item("Cd_ResgateFidelidadeAdministradora"), Int32)
                    Else : .CdResgateFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Ds_CPFCliente") IsNot DBNull.Value Then
                        .DsCPFCliente = CType(dr.Item("Ds_CPFCliente"), String)
                    Else : .DsCPFCliente = String.Empty
                    End If
                    If dr.Item("Ds_IdentificacaoRecebimento") IsNot DBNull.Value Then
                        .DsIdentificacaoRecebimento = CType(dr.Item("Ds_IdentificacaoRecebimento"), String)
                    Else : .DsIdentificacaoRecebimento = String.Empty
                    End If
                    If dr.Item("Ds_IdentificacaoVenda") IsNot DBNull.Value Then
                        .DsIdentificacaoVenda = CType(dr.Item("Ds_IdentificacaoVenda"), String)
                    Else : .DsIdentificacaoVenda = String.Empty
                    End If
                    If dr.Item("Ds_MensagemRetorno") IsNot DBNull.Value Then
                        .DsMensagemRetorno = CType(dr.Item("Ds_MensagemRetorno"), String)
                    Else : .DsMensagemRetorno = String.Empty
                    End If
                    If dr.Item("Ds_NSU") IsNot DBNull.Value Then
                        .DsNSU = CType(dr.Item("Ds_NSU"), String)
                    Else : .DsNSU = String.Empty
                    End If
                    If dr.Item("Ds_StringEnviada") IsNot DBNull.Value Then
                        .DsStringEnviada = CType(dr.Item("Ds_StringEnviada"), String)
                    Else : .DsStringEnviada = String.Empty
                    End If
                    If dr.Item("Ds_StringRecebida") IsNot DBNull.Value Then
                        .DsStringRecebida = CType(dr.Item("Ds_StringRecebida"), String)
                    Else : .DsStringRecebida = String.Empty
                    End If
                    If dr.Item("Dt_Fechamento") IsNot DBNull.Value Then
                        .DtFechamento = CType(dr.Item("Dt_Fechamento"), Date)
                    Else : .DtFechamento = Nothing
                    End If
                    If dr.Item("Dt_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .DtResgateFidelidadeAdministradora = CType(dr.Item("Dt_ResgateFidelidadeAdministradora"), Date)
                    Else : .DtResgateFidelidadeAdministradora = Nothing
                    End If
                    If dr.Item("Dt_Vencimento") IsNot DBNull.Value Then
                        .DtVencimento = CType(dr.Item("Dt_Vencimento"), Date)
                    Else : .DtVencimento = Nothing
                    End If
                    If dr.Item("Ic_Fechada") IsNot DBNull.Value Then
                        .IcFechada = CType(dr.Item("Ic_Fechada"), Boolean)
                    Else : .IcFechada = False
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean)
                    Else : .IcSincronizado = False
                    End If
                    If dr.Item("No_Andamento") IsNot DBNull.Value Then
                        .NoAndamento = CType(dr.Item("No_Andamento"), Int32)
                    Else : .NoAndamento = 0
                    End If
                    If dr.Item("No_Atualizacao") IsNot DBNull.Value Then
                        .NoAtualizacao = CType(dr.Item("No_Atualizacao"), Int32)
                    Else : .NoAtualizacao = 0
                    End If
                    If dr.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = CType(dr.Item("No_BDFezAtualizacao"), Int32)
                    Else : .NoBDFezAtualizacao = 0
                    End If
                    If dr.Item("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = CType(dr.Item("No_Recebimento"), Int32)
                    Else : .NoRecebimento = 0
                    End If
                    If dr.Item("Vl_Compra") IsNot DBNull.Value Then
                        .VlCompra = CType(dr.Item("Vl_Compra"), Decimal)
                    Else : .VlCompra = 0
                    End If
                    If dr.Item("Vl_Custo") IsNot DBNull.Value Then
                        .VlCusto = CType(dr.Item("Vl_Custo"), Decimal)
                    Else : .VlCusto = 0
                    End If
                    If dr.Item("Vl_PagoPeloCliente") IsNot DBNull.Value Then
                        .VlPagoPeloCliente = CType(dr.Item("Vl_PagoPeloCliente"), Decimal)
                    Else : .VlPagoPeloCliente = 0
                    End If
                    If dr.Item("Vl_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .VlResgateFidelidadeAdministradora = CType(dr.Item("Vl_ResgateFidelidadeAdministradora"), Decimal)
                    Else : .VlResgateFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(dr.Item("Cd_TipoNF"), Int32)
                    Else : .CdTipoNF = 0
                    End If
                    If dr.Item("No_Nota") IsNot DBNull.Value Then
                        .NoNota = CType(dr.Item("No_Nota"), Int32)
                    Else : .NoNota = 0
                    End If
                    If dr.Item("Nm_Usuario") IsNot DBNull.Value Then
                        .NmUsuario = CType(dr.Item("Nm_Usuario"), String)
                    Else : .NmUsuario = String.Empty
                    End If
                    If dr.Item("Ds_Andamento") IsNot DBNull.Value Then
                        .DsAndamento = CType(dr.Item("Ds_Andamento"), String)
                    Else : .DsAndamento = String.Empty
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(dr.Item("No_CheckSum"), Int32)
                    Else : .NoCheckSum = 0
                    End If
                End With
                ' The BO is added only after every field is set. A failed conversion on any column
                ' throws before a half-filled record enters the list. The exception then leaves
                ' the method, so the rows already gathered are not returned.
                List.Add(oResgateFidelidadeAdministradoraBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and failure alike, so the connection is released even when the
            ' permission check or a row conversion throws. The reader is closed only if the DAL
            ' call got far enough to return one.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return List

    End Function
    ''' <summary>
    ''' Fetches one record by user and key through the DAL's _obter. Returns Nothing when no row
    ''' comes back. The parameters are ByRef but are only read, never reassigned.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef CdResgateFidelidadeAdministradora As Int32) As ResgateFidelidadeAdministradoraBO

        ' The call is rejected only when both codes are 0. For example (0, 15) and (7, 0) go on to
        ' the DAL, while (0, 0) throws before any connection is opened.
        If CdPessoaUsuaria = 0 And CdResgateFidelidadeAdministradora = 0 Then
            Throw New Exception("Erro na consulta da ResgateFidelidadeAdministradora, não foi informado o código para pesquisa")
        End If

        Dim oDP As IResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim oResgateFidelidadeAdministradoraBO As ResgateFidelidadeAdministradoraBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL receives both codes as they came in; which of them it filters on is decided
            ' there.
            dr = oDP._obter(Me.BDados, CdPessoaUsuaria, CdResgateFidelidadeAdministradora)

            ' If rather than While: only the first row is read, any further row is ignored, and
            ' the BO stays Nothing when there is no row.
            If dr.Read Then
                oResgateFidelidadeAdministradoraBO = New ResgateFidelidadeAdministradoraBO(Me.BDados)
                With oResgateFidelidadeAdministradoraBO

                    ' Same null-to-default mapping as in Consultar, field for field.
                    If dr.Item("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = CType(dr.Item("Cd_ContaAReceber"), Int32)
                    Else : .CdContaAReceber = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Int32)
                    Else : .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = CType(dr.Item("Cd_ProgramaFidelidadeAdministradora"), Int32)
                    Else : .CdProgramaFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Cd_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdResgateFidelidadeAdministradora = CType(dr.Item("Cd_ResgateFidelidadeAdministradora"), Int32)
                    Else : .CdResgateFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Ds_CPFCliente") IsNot DBNull.Value Then
                        .DsCPFCliente = CType(dr.Item("Ds_CPFCliente"), String)
                    Else : .DsCPFCliente = String.Empty
                    End If
                    If dr.Item("Ds_IdentificacaoRecebimento") IsNot DBNull.Value Then
                        .DsIdentificacaoRecebimento = CType(dr.Item("Ds_IdentificacaoRecebimento"), String)
                    Else : .DsIdentificacaoRecebimento = String.Empty
                    End If
                    If dr.Item("Ds_IdentificacaoVenda") IsNot DBNull.Value Then
                        .DsIdentificacaoVenda = CType(dr.Item("Ds_IdentificacaoVenda"), String)
                    Else : .DsIdentificacaoVenda = String.Empty
                    End If
                    If dr.Item("Ds_MensagemRetorno") IsNot DBNull.Value Then
                        .DsMensagemRetorno = CType(dr.Item("Ds_MensagemRetorno"), String)
                    Else : .DsMensagemRetorno = String.Empty
                    End If
                    If dr.Item("Ds_NSU") IsNot DBNull.Value Then
                        .DsNSU = CType(dr.Item("Ds_NSU"), String)
                    Else : .DsNSU = String.Empty
                    End If
                    If dr.Item("Ds_StringEnviada") IsNot DBNull.Value Then
                        .DsStringEnviada = CType(dr.Item("Ds_StringEnviada"), String)
                    Else : .DsStringEnviada = String.Empty
                    End If
                    If dr.Item("Ds_StringRecebida") IsNot DBNull.Value Then
                        .DsStringRecebida = CType(dr.Item("Ds_StringRecebida"), String)
                    Else : .DsStringRecebida = String.Empty
                    End If
                    If dr.Item("Dt_Fechamento") IsNot DBNull.Value Then
                        .DtFechamento = CType(dr.Item("Dt_Fechamento"), Date)
                    Else : .DtFechamento = Nothing
                    End If
                    If dr.Item("Dt_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .DtResgateFidelidadeAdministradora = CType(dr.Item("Dt_ResgateFidelidadeAdministradora"), Date)
                    Else : .DtResgateFidelidadeAdministradora = Nothing
                    End If
                    If dr.Item("Dt_Vencimento") IsNot DBNull.Value Then
                        .DtVencimento = CType(dr.Item("Dt_Vencimento"), Date)
                    Else : .DtVencimento = Nothing
                    End If
                    If dr.Item("Ic_Fechada") IsNot DBNull.Value Then
                        .IcFechada = CType(dr.Item("Ic_Fechada"), Boolean)
                    Else : .IcFechada = False
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean)
                    Else : .IcSincronizado = False
                    End If
                    If dr.Item("No_Andamento") IsNot DBNull.Value Then
                        .NoAndamento = CType(dr.Item("No_Andamento"), Int32)
                    Else : .NoAndamento = 0
                    End If
                    If dr.Item("No_Atualizacao") IsNot DBNull.Value Then
                        .NoAtualizacao = CType(dr.Item("No_Atualizacao"), Int32)
                    Else : .NoAtualizacao = 0
                    End If
                    If dr.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = CType(dr.Item("No_BDFezAtualizacao"), Int32)
                    Else : .NoBDFezAtualizacao = 0
                    End If
                    If dr.Item("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = CType(dr.Item("No_Recebimento"), Int32)
                    Else : .NoRecebimento = 0
                    End If
                    If dr.Item("Vl_Compra") IsNot DBNull.Value Then
                        .VlCompra = CType(dr.Item("Vl_Compra"), Decimal)
                    Else : .VlCompra = 0
                    End If
                    If dr.Item("Vl_Custo") IsNot DBNull.Value Then
                        .VlCusto = CType(dr.Item("Vl_Custo"), Decimal)
                    Else : .VlCusto = 0
                    End If
                    If dr.Item("Vl_PagoPeloCliente") IsNot DBNull.Value Then
                        .VlPagoPeloCliente = CType(dr.Item("Vl_PagoPeloCliente"), Decimal)
                    Else : .VlPagoPeloCliente = 0
                    End If
                    If dr.Item("Vl_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .VlResgateFidelidadeAdministradora = CType(dr.Item("Vl_ResgateFidelidadeAdministradora"), Decimal)
                    Else : .VlResgateFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(dr.Item("Cd_TipoNF"), Int32)
                    Else : .CdTipoNF = 0
                    End If
                    If dr.Item("No_Nota") IsNot DBNull.Value Then
                        .NoNota = CType(dr.Item("No_Nota"), Int32)
                    Else : .NoNota = 0
                    End If
                    If dr.Item("Nm_Usuario") IsNot DBNull.Value Then
                        .NmUsuario = CType(dr.Item("Nm_Usuario"), String)
                    Else : .NmUsuario = String.Empty
                    End If
                    If dr.Item("Ds_Andamento") IsNot DBNull.Value Then
                        .DsAndamento = CType(dr.Item("Ds_Andamento"), String)
                    Else : .DsAndamento = String.Empty
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(dr.Item("No_CheckSum"), Int32)
                    Else : .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened above whether or not a row was found.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return oResgateFidelidadeAdministradoraBO

    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar but with no AbrirConexao or FecharConexao. The caller
    ''' must already have the BancoDeDados connection open and closes it afterwards. This lets the
    ''' query run on a connection owned by another operation or transaction. Only the reader is
    ''' closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdContaAReceber As Int32 = 0,
                               Optional ByVal CdPessoaUsuaria As Int32 = 0,
                               Optional ByVal CdProgramaFidelidadeAdministradora As Int32 = 0,
                               Optional ByVal CdResgateFidelidadeAdministradora As Int32 = 0,
                               Optional ByVal DsCPFCliente As String = "",
                               Optional ByVal CdTipoNF As Int32 = 0,
                               Optional ByVal NoNota As Int32 = 0,
                               Optional ByVal NoRecebimento As Int32 = 0,
                               Optional ByVal NoAndamento As Int32 = 0,
                               Optional ByVal DsIdentificacaoVenda As String = "",
                               Optional ByVal DsIdentificacaoRecebimento As String = "",
                               Optional ByVal DtInicial As Date = Nothing,
                               Optional ByVal DtFinal As Date = Nothing) As List(Of ResgateFidelidadeAdministradoraBO)

        Dim oDP As IResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim List As New List(Of ResgateFidelidadeAdministradoraBO)

        Try

            ' The permission check still runs, so Contexto._obterUsuario is reached on the
            ' caller's connection.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on whatever connection state BDados already has, since this method never opens
            ' it.
            dr = oDP._consultar(Me.BDados, CdContaAReceber, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora, CdResgateFidelidadeAdministradora, DsCPFCliente, CdTipoNF, NoNota, NoRecebimento, NoAndamento, DsIdentificacaoVenda, DsIdentificacaoRecebimento, DtInicial, DtFinal)

            While dr.Read

                Dim oResgateFidelidadeAdministradoraBO As New ResgateFidelidadeAdministradoraBO(Me.BDados)
                ' Column mapping identical to Consultar. A change to one of these blocks has to be
                ' repeated in every other method that reads the same columns, or the objects they
                ' return will differ.
                With oResgateFidelidadeAdministradoraBO
                    ' Inicializando as propriedades
                    If dr.Item("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = CType(dr.Item("Cd_ContaAReceber"), Int32)
                    Else : .CdContaAReceber = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Int32)
                    Else : .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = CType(dr.Item("Cd_ProgramaFidelidadeAdministradora"), Int32)
                    Else : .CdProgramaFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Cd_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdResgateFidelidadeAdministradora = CType(dr.Item("Cd_ResgateFidelidadeAdministradora"), Int32)
                    Else : .CdResgateFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Ds_CPFCliente") IsNot DBNull.Value Then
                        .DsCPFCliente = CType(dr.Item("Ds_CPFCliente"), String)
                    Else : .DsCPFCliente = String.Empty
                    End If
                    If dr.Item("Ds_IdentificacaoRecebimento") IsNot DBNull.Value Then
                        .DsIdentificacaoRecebimento = CType(dr.Item("Ds_IdentificacaoRecebimento"), String)
                    Else : .DsIdentificacaoRecebimento = String.Empty
                    End If
                    If dr.Item("Ds_IdentificacaoVenda") IsNot DBNull.Value Then
                        .DsIdentificacaoVenda = CType(dr.Item("Ds_IdentificacaoVenda"), String)
                    Else : .DsIdentificacaoVenda = String.Empty
                    End If
                    If dr.Item("Ds_MensagemRetorno") IsNot DBNull.Value Then
                        .DsMensagemRetorno = CType(dr.Item("Ds_MensagemRetorno"), String)
                    Else : .DsMensagemRetorno = String.Empty
                    End If
                    If dr.Item("Ds_NSU") IsNot DBNull.Value Then
                        .DsNSU = CType(dr.Item("Ds_NSU"), String)
                    Else : .DsNSU = String.Empty
                    End If
                    If dr.Item("Ds_StringEnviada") IsNot DBNull.Value Then
                        .DsStringEnviada = CType(dr.Item("Ds_StringEnviada"), String)
                    Else : .DsStringEnviada = String.Empty
                    End If
                    If dr.Item("Ds_StringRecebida") IsNot DBNull.Value Then
                        .DsStringRecebida = CType(dr.Item("Ds_StringRecebida"), String)
                    Else : .DsStringRecebida = String.Empty
                    End If
                    If dr.Item("Dt_Fechamento") IsNot DBNull.Value Then
                        .DtFechamento = CType(dr.Item("Dt_Fechamento"), Date)
                    Else : .DtFechamento = Nothing
                    End If
                    If dr.Item("Dt_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .DtResgateFidelidadeAdministradora = CType(dr.Item("Dt_ResgateFidelidadeAdministradora"), Date)
                    Else : .DtResgateFidelidadeAdministradora = Nothing
                    End If
                    If dr.Item("Dt_Vencimento") IsNot DBNull.Value Then
                        .DtVencimento = CType(dr.Item("Dt_Vencimento"), Date)
                    Else : .DtVencimento = Nothing
                    End If
                    If dr.Item("Ic_Fechada") IsNot DBNull.Value Then
                        .IcFechada = CType(dr.Item("Ic_Fechada"), Boolean)
                    Else : .IcFechada = False
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean)
                    Else : .IcSincronizado = False
                    End If
                    If dr.Item("No_Andamento") IsNot DBNull.Value Then
                        .NoAndamento = CType(dr.Item("No_Andamento"), Int32)
                    Else : .NoAndamento = 0
                    End If
                    If dr.Item("No_Atualizacao") IsNot DBNull.Value Then
                        .NoAtualizacao = CType(dr.Item("No_Atualizacao"), Int32)
                    Else : .NoAtualizacao = 0
                    End If
                    If dr.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = CType(dr.Item("No_BDFezAtualizacao"), Int32)
                    Else : .NoBDFezAtualizacao = 0
                    End If
                    If dr.Item("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = CType(dr.Item("No_Recebimento"), Int32)
                    Else : .NoRecebimento = 0
                    End If
                    If dr.Item("Vl_Compra") IsNot DBNull.Value Then
                        .VlCompra = CType(dr.Item("Vl_Compra"), Decimal)
                    Else : .VlCompra = 0
                    End If
                    If dr.Item("Vl_Custo") IsNot DBNull.Value Then
                        .VlCusto = CType(dr.Item("Vl_Custo"), Decimal)
                    Else : .VlCusto = 0
                    End If
                    If dr.Item("Vl_PagoPeloCliente") IsNot DBNull.Value Then
                        .VlPagoPeloCliente = CType(dr.Item("Vl_PagoPeloCliente"), Decimal)
                    Else : .VlPagoPeloCliente = 0
                    End If
                    If dr.Item("Vl_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .VlResgateFidelidadeAdministradora = CType(dr.Item("Vl_ResgateFidelidadeAdministradora"), Decimal)
                    Else : .VlResgateFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(dr.Item("Cd_TipoNF"), Int32)
                    Else : .CdTipoNF = 0
                    End If
                    If dr.Item("No_Nota") IsNot DBNull.Value Then
                        .NoNota = CType(dr.Item("No_Nota"), Int32)
                    Else : .NoNota = 0
                    End If
                    If dr.Item("Nm_Usuario") IsNot DBNull.Value Then
                        .NmUsuario = CType(dr.Item("Nm_Usuario"), String)
                    Else : .NmUsuario = String.Empty
                    End If
                    If dr.Item("Ds_Andamento") IsNot DBNull.Value Then
                        .DsAndamento = CType(dr.Item("Ds_Andamento"), String)
                    Else : .DsAndamento = String.Empty
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(dr.Item("No_CheckSum"), Int32)
                    Else : .NoCheckSum = 0
                    End If
                End With
                List.Add(oResgateFidelidadeAdministradoraBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released. Leaving the connection open is what lets the caller
            ' keep using it afterwards.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return List

    End Function
    ''' <summary>
    ''' Single-record form of _consultar, for callers that already hold an open connection. It keeps
    ''' the same (0, 0) guard, permission check and mapping as Obter, and returns Nothing when no
    ''' row comes back.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef CdResgateFidelidadeAdministradora As Int32) As ResgateFidelidadeAdministradoraBO

        If CdPessoaUsuaria = 0 And CdResgateFidelidadeAdministradora = 0 Then
            Throw New Exception("Erro na consulta da ResgateFidelidadeAdministradora, não foi informado o código para pesquisa")
        End If

        Dim oDP As IResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim oResgateFidelidadeAdministradoraBO As ResgateFidelidadeAdministradoraBO = Nothing

        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = oDP._obter(Me.BDados, CdPessoaUsuaria, CdResgateFidelidadeAdministradora)

            ' As in Obter, only the first row is used.
            If dr.Read Then
                oResgateFidelidadeAdministradoraBO = New ResgateFidelidadeAdministradoraBO(Me.BDados)
                With oResgateFidelidadeAdministradoraBO

                    If dr.Item("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = CType(dr.Item("Cd_ContaAReceber"), Int32)
                    Else : .CdContaAReceber = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Int32)
                    Else : .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = CType(dr.Item("Cd_ProgramaFidelidadeAdministradora"), Int32)
                    Else : .CdProgramaFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Cd_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdResgateFidelidadeAdministradora = CType(dr.Item("Cd_ResgateFidelidadeAdministradora"), Int32)
                    Else : .CdResgateFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Ds_CPFCliente") IsNot DBNull.Value Then
                        .DsCPFCliente = CType(dr.Item("Ds_CPFCliente"), String)
                    Else : .DsCPFCliente = String.Empty
                    End If
                    If dr.Item("Ds_IdentificacaoRecebimento") IsNot DBNull.Value Then
                        .DsIdentificacaoRecebimento = CType(dr.Item("Ds_IdentificacaoRecebimento"), String)
                    Else : .DsIdentificacaoRecebimento = String.Empty
                    End If
                    If dr.Item("Ds_IdentificacaoVenda") IsNot DBNull.Value Then
                        .DsIdentificacaoVenda = CType(dr.Item("Ds_IdentificacaoVenda"), String)
                    Else : .DsIdentificacaoVenda = String.Empty
                    End If
                    If dr.Item("Ds_MensagemRetorno") IsNot DBNull.Value Then
                        .DsMensagemRetorno = CType(dr.Item("Ds_MensagemRetorno"), String)
                    Else : .DsMensagemRetorno = String.Empty
                    End If
                    If dr.Item("Ds_NSU") IsNot DBNull.Value Then
                        .DsNSU = CType(dr.Item("Ds_NSU"), String)
                    Else : .DsNSU = String.Empty
                    End If
                    If dr.Item("Ds_StringEnviada") IsNot DBNull.Value Then
                        .DsStringEnviada = CType(dr.Item("Ds_StringEnviada"), String)
                    Else : .DsStringEnviada = String.Empty
                    End If
                    If dr.Item("Ds_StringRecebida") IsNot DBNull.Value Then
                        .DsStringRecebida = CType(dr.Item("Ds_StringRecebida"), String)
                    Else : .DsStringRecebida = String.Empty
                    End If
                    If dr.Item("Dt_Fechamento") IsNot DBNull.Value Then
                        .DtFechamento = CType(dr.Item("Dt_Fechamento"), Date)
                    Else : .DtFechamento = Nothing
                    End If
                    If dr.Item("Dt_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .DtResgateFidelidadeAdministradora = CType(dr.Item("Dt_ResgateFidelidadeAdministradora"), Date)
                    Else : .DtResgateFidelidadeAdministradora = Nothing
                    End If
                    If dr.Item("Dt_Vencimento") IsNot DBNull.Value Then
                        .DtVencimento = CType(dr.Item("Dt_Vencimento"), Date)
                    Else : .DtVencimento = Nothing
                    End If
                    If dr.Item("Ic_Fechada") IsNot DBNull.Value Then
                        .IcFechada = CType(dr.Item("Ic_Fechada"), Boolean)
                    Else : .IcFechada = False
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean)
                    Else : .IcSincronizado = False
                    End If
                    If dr.Item("No_Andamento") IsNot DBNull.Value Then
                        .NoAndamento = CType(dr.Item("No_Andamento"), Int32)
                    Else : .NoAndamento = 0
                    End If
                    If dr.Item("No_Atualizacao") IsNot DBNull.Value Then
                        .NoAtualizacao = CType(dr.Item("No_Atualizacao"), Int32)
                    Else : .NoAtualizacao = 0
                    End If
                    If dr.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = CType(dr.Item("No_BDFezAtualizacao"), Int32)
                    Else : .NoBDFezAtualizacao = 0
                    End If
                    If dr.Item("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = CType(dr.Item("No_Recebimento"), Int32)
                    Else : .NoRecebimento = 0
                    End If
                    If dr.Item("Vl_Compra") IsNot DBNull.Value Then
                        .VlCompra = CType(dr.Item("Vl_Compra"), Decimal)
                    Else : .VlCompra = 0
                    End If
                    If dr.Item("Vl_Custo") IsNot DBNull.Value Then
                        .VlCusto = CType(dr.Item("Vl_Custo"), Decimal)
                    Else : .VlCusto = 0
                    End If
                    If dr.Item("Vl_PagoPeloCliente") IsNot DBNull.Value Then
                        .VlPagoPeloCliente = CType(dr.Item("Vl_PagoPeloCliente"), Decimal)
                    Else : .VlPagoPeloCliente = 0
                    End If
                    If dr.Item("Vl_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .VlResgateFidelidadeAdministradora = CType(dr.Item("Vl_ResgateFidelidadeAdministradora"), Decimal)
                    Else : .VlResgateFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(dr.Item("Cd_TipoNF"), Int32)
                    Else : .CdTipoNF = 0
                    End If
                    If dr.Item("No_Nota") IsNot DBNull.Value Then
                        .NoNota = CType(dr.Item("No_Nota"), Int32)
                    Else : .NoNota = 0
                    End If
                    If dr.Item("Nm_Usuario") IsNot DBNull.Value Then
                        .NmUsuario = CType(dr.Item("Nm_Usuario"), String)
                    Else : .NmUsuario = String.Empty
                    End If
                    If dr.Item("Ds_Andamento") IsNot DBNull.Value Then
                        .DsAndamento = CType(dr.Item("Ds_Andamento"), String)
                    Else : .DsAndamento = String.Empty
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(dr.Item("No_CheckSum"), Int32)
                    Else : .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return oResgateFidelidadeAdministradoraBO

    End Function

    ''' <summary>
    ''' Saves every changed record of the list in one new transaction. The permission check runs on
    ''' its own open connection, which is then closed so the saving work starts from a fresh open
    ''' inside the TransactionScope. RequiresNew means the scope does not join any transaction
    ''' already ambient in the caller. A failure on any record skips ts.Complete, so disposing the
    ''' scope rolls back every save made in this call. An empty list completes an empty scope and
    ''' writes nothing.
    ''' </summary>
    Public Sub Salvar(ByRef ResgateFidelidadeAdministradoraBO As List(Of ResgateFidelidadeAdministradoraBO))

        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao() 'Apos a verificação das permissões e antes de começar a transação para tentar o salvamento

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Opened after the scope exists, so the connection is opened while the new
                ' transaction is ambient and the saves below take part in it.
                Me.BDados.AbrirConexao()

                ' A Nothing list throws here before anything is written. The scope is then
                ' disposed without Complete.
                For Each oResgateFidelidadeAdministradoraBO As ResgateFidelidadeAdministradoraBO In ResgateFidelidadeAdministradoraBO
                    ' Only records whose FoiAtualizado is True are written. For example, in a list
                    ' of three where only the second is unchanged, the first and third are rebound
                    ' and saved. The second is neither saved nor rebound to this BancoDeDados.
                    If oResgateFidelidadeAdministradoraBO.FoiAtualizado Then
                        ' Trecho importante para que o método de salvar alcançe resultados necessários que não usem o BDados Inicial
                        ' ja que de outra maneira ele usará o objeto vindo junto ao ResgateFidelidadeAdministradoraBO que é diferente do necessário
                        ' quando se delega ou passa por parâmetros uma referência a um BD diferente do principal, por esse motivo é importante
                        ' apagar o objeto BD Contido no ResgateFidelidadeAdministradoraBO e com isso forçar a utilização do que é passado na hora de salvamento
                        oResgateFidelidadeAdministradoraBO.DefinirBDados(Me.BDados)
                        ' A failing _salvar ends the loop at once. Records after it are never
                        ' attempted, and those saved before it are rolled back when the scope is
                        ' disposed.
                        oResgateFidelidadeAdministradoraBO._salvar()
                    End If
                Next

                ' Marks the scope to commit when the Using block disposes it. Leaving the block
                ' without this call rolls the work back.
                ts.Complete()
            End Using

        Catch ex As Exception
            ' Rethrown after Using has disposed the scope, so the rollback has already happened
            ' when the caller sees the error.
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, on success and on failure.
            Me.BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Single-record form. It follows the same permission, connection and transaction sequence as
    ''' the list form, but saves the record without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ResgateFidelidadeAdministradoraBO As ResgateFidelidadeAdministradoraBO)

        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao() 'Apos a verificação das permissões e antes de começar a transação para tentar o salvamento

            ' RequiresNew: even when called inside another TransactionScope, this save commits or
            ' rolls back on its own.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Trecho importante para que o método de salvar alcançe resultados necessários que não usem o BDados Inicial
                ' ja que de outra maneira ele usará o objeto vindo junto ao ResgateFidelidadeAdministradoraBO que é diferente do necessário
                ' quando se delega ou passa por parâmetros uma referência a um BD diferente do principal, por esse motivo é importante
                ' apagar o objeto BD Contido no ResgateFidelidadeAdministradoraBO e com isso forçar a utilização do que é passado na hora de salvamento
                ResgateFidelidadeAdministradoraBO.DefinirBDados(Me.BDados)
                ' An exception from _salvar skips ts.Complete below, so nothing written here is
                ' committed.
                ResgateFidelidadeAdministradoraBO._salvar()
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty BO bound to this instance's BancoDeDados after checking the Alterar
    ''' permission; nothing is read or written. The returned object is built before Finally closes
    ''' the connection, so the caller receives it with the connection already closed.
    ''' </summary>
    Public Function Novo() As ResgateFidelidadeAdministradoraBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ResgateFidelidadeAdministradoraBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts one record after the Incluir permission check and returns the Int32 that the BO's
    ''' _incluir yields. Unlike Salvar, no TransactionScope is created here, so the insert runs in
    ''' whatever ambient transaction the caller already has, if any.
    ''' </summary>
    Public Function Incluir(ByRef ResgateFidelidadeAdministradora As ResgateFidelidadeAdministradoraBO) As Int32
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Rebinding the record to this instance's BancoDeDados makes _incluir use the
            ' connection opened just above rather than the one the record was created with.
            ResgateFidelidadeAdministradora.DefinirBDados(Me.BDados)
            Return ResgateFidelidadeAdministradora._incluir
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one record through _alterar after the Alterar permission check. It rebinds the
    ''' record as Incluir does and, like Incluir, creates no transaction of its own.
    ''' </summary>
    Public Sub Alterar(ByRef ResgateFidelidadeAdministradora As ResgateFidelidadeAdministradoraBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ResgateFidelidadeAdministradora.DefinirBDados(Me.BDados)
            ResgateFidelidadeAdministradora._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every record of the list in one new transaction, with no FoiAtualizado filter. A
    ''' failure on any item leaves ts.Complete unreached and rolls back the deletions already made.
    ''' The connection handling matches the list form of Salvar.
    ''' </summary>
    Public Sub Excluir(ByRef ResgateFidelidadeAdministradoraBO As List(Of ResgateFidelidadeAdministradoraBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao() 'Apos a verificação das permissões e antes de começar a transação para tentar o salvamento

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope, as in Salvar, so all deletions of the loop share this
                ' one transaction.
                Me.BDados.AbrirConexao()

                For Each oResgateFidelidadeAdministradoraBO As ResgateFidelidadeAdministradoraBO In ResgateFidelidadeAdministradoraBO
                    ' Trecho importante para que o método de Excluir alcançe resultados necessários que não usem o BDados Inicial
                    ' ja que de outra maneira ele usará o objeto vindo junto ao ResgateFidelidadeAdministradoraBO que é diferente do necessário
                    ' quando se delega ou passa por parâmetros uma referência a um BD diferente do principal, por esse motivo é importante
                    ' apagar o objeto BD Contido no ResgateFidelidadeAdministradoraBO e com isso forçar a utilização do que é passado na hora de salvamento
                    oResgateFidelidadeAdministradoraBO.DefinirBDados(Me.BDados)
                    ' An exception from any item's _excluir stops the loop. The deletions done
                    ' before it are then undone when the scope is disposed.
                    oResgateFidelidadeAdministradoraBO._excluir()
                Next

                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Single-record delete with the same permission check, connection reopening and RequiresNew
    ''' scope as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef ResgateFidelidadeAdministradoraBO As ResgateFidelidadeAdministradoraBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao() 'Apos a verificação das permissões e antes de começar a transação para tentar o salvamento

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Trecho importante para que o método de Excluir alcançe resultados necessários que não usem o BDados Inicial
                ' ja que de outra maneira ele usará o objeto vindo junto ao ResgateFidelidadeAdministradoraBO que é diferente do necessário
                ' quando se delega ou passa por parâmetros uma referência a um BD diferente do principal, por esse motivo é importante
                ' apagar o objeto BD Contido no ResgateFidelidadeAdministradoraBO e com isso forçar a utilização do que é passado na hora de salvamento
                ResgateFidelidadeAdministradoraBO.DefinirBDados(Me.BDados)
                ' An exception here skips ts.Complete, so disposing the scope undoes the delete.
                ResgateFidelidadeAdministradoraBO._excluir()
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission result. Each of the five names Consultar, Incluir,
    ''' Alterar, Excluir and Imprimir returns True. Any other name throws ErroGenericoException
    ''' carrying the name in its message. Matching is on the string value, so a misspelled name
    ''' passed by a caller lands in Case Else. Contexto._obterUsuario is called first with the user
    ''' and BDados, so any error it raises surfaces here before the name is examined.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim PermissaoAcesso As Boolean = False
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados())
        Select Case dsMetodo
            Case "Consultar"
                PermissaoAcesso = True
            Case "Incluir"
                PermissaoAcesso = True
            Case "Alterar"
                PermissaoAcesso = True
            Case "Excluir"
                PermissaoAcesso = True
            Case "Imprimir"
                PermissaoAcesso = True
            Case Else
                ' The name and the support hint are concatenated into the single {0} argument of
                ' the format string.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return PermissaoAcesso
    End Function

    ''' <summary>
    ''' Creates or updates the redemption record for one sale in a single new transaction and
    ''' returns its key; no permission check is made. Arguments replace loaded values only when they
    ''' carry data, as each test below shows. The three dates are always set to Now, and
    ''' VlPagoPeloCliente is always set to 0. DsIdentificacaoRecebimento is applied only on the
    ''' update paths, never on insert. The branch chosen at the end depends on the key and on the
    ''' receipt identifier already stored.
    ''' </summary>
    Public Function SalvarResgateBeBlue(ByVal CdPessoaUsuaria As Integer,
                                     ByVal CdTipoNF As Integer,
                                     ByVal NoNota As Integer,
                                     ByVal CPFCliente As String,
                                     ByVal VlTotal As Decimal,
                                     ByVal VlResgateFidelidadeAdministradora As Decimal,
                                     ByVal DsIdentificacaoVenda As String,
                                     ByVal DsNSU As String,
                                     ByVal DsIdentificacaoRecebimento As String,
                                     ByVal CdProgramaFidelidadeAdministradora As Integer,
                                     ByVal CdResgateFidelidadeAdministradora As Int32,
                                     ByVal NoRecebimento As Integer,
                                     ByVal NoAndamento As Integer,
                                     Optional ByVal IcResgateFidelidadeAdministradora As Boolean = False) As Integer

        ' Declared outside the Using so it stays in scope through the whole block. It is created
        ' only after the connection is open.
        Dim ResgateFidelidadeAdministradoraBO As ResgateFidelidadeAdministradoraBO
        Try
            ' Unlike the other writers, the scope is created first and the connection opened
            ' inside it. The lookups as well as the writes below therefore run in this
            ' transaction.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                ' A new BO bound to this BancoDeDados. Its own _consultar, _incluir, _alterar and
                ' _salvar use that connection.
                ResgateFidelidadeAdministradoraBO = New ResgateFidelidadeAdministradoraBO(Me.BDados)

                With ResgateFidelidadeAdministradoraBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdTipoNF = CdTipoNF
                    .NoNota = NoNota

                    ' The record to work on is chosen in one of two ways. A positive key loads
                    ' that record through ._consultar(). A key of 0 or less with a note searches
                    ' instead for an in-progress record. That search takes no arguments, so the
                    ' user, invoice type and note number must already be set, as they are just
                    ' above. If it finds nothing, or there is no note yet (a sale started on the
                    ' POS), CdResgateFidelidadeAdministradora stays 0 and the record is inserted
                    ' further down.
                    If CdResgateFidelidadeAdministradora > 0 Then
                        .CdResgateFidelidadeAdministradora = CdResgateFidelidadeAdministradora
                        ._consultar()
                    ElseIf NoNota <> 0 Then
                        ._consultarResgateFidelidadeAdministradoraEmAndamento()
                    End If

                    ' 0 means no program was given, so the loaded or default program is kept. Any
                    ' other value, negative included, replaces it.
                    If Not CdProgramaFidelidadeAdministradora = 0 Then
                        .CdProgramaFidelidadeAdministradora = CdProgramaFidelidadeAdministradora
                    End If
                    ' VB string comparison treats Nothing like an empty string. Passing Nothing
                    ' here, as with the other text arguments below, therefore also keeps the
                    ' existing value.
                    If CPFCliente <> String.Empty Then
                        .DsCPFCliente = CPFCliente
                    End If
                    ' Only strictly positive amounts and receipt numbers overwrite; 0 or a
                    ' negative value keeps the loaded figure. For example, VlTotal 150.00 with a
                    ' redemption value of 0 updates the purchase value but keeps the redeemed
                    ' amount already stored.
                    If VlTotal > 0 Then
                        .VlCompra = VlTotal
                    End If
                    If VlResgateFidelidadeAdministradora > 0 Then
                        .VlResgateFidelidadeAdministradora = VlResgateFidelidadeAdministradora
                    End If
                    If NoRecebimento > 0 Then
                        .NoRecebimento = NoRecebimento
                    End If
                    ' These two dates, VlPagoPeloCliente and the redemption date set below are
                    ' written on every call, whatever was loaded. Each save therefore stamps the
                    ' current local time from Now.
                    .DtVencimento = Now
                    .DtFechamento = Now
                    .VlPagoPeloCliente = 0
                    ' The two-argument If returns the first value unless it is Nothing. Only a
                    ' Nothing string becomes empty; existing text is kept.
                    .DsMensagemRetorno = If(.DsMensagemRetorno, String.Empty)
                    .DsStringEnviada = If(.DsStringEnviada, String.Empty)
                    .DsStringRecebida = If(.DsStringRecebida, String.Empty)
                    ' NoAndamento is tested with <> 0 rather than > 0, so a negative step number
                    ' is also written.
                    If NoAndamento <> 0 Then
                        .NoAndamento = NoAndamento
                    End If
                    If DsIdentificacaoVenda <> String.Empty Then
                        .DsIdentificacaoVenda = DsIdentificacaoVenda
                    End If
                    If DsNSU <> String.Empty Then
                        .DsNSU = DsNSU
                    End If
                    ' Set after the loaded values, so the redemption date always reflects this
                    ' save rather than the stored one.
                    .DtResgateFidelidadeAdministradora = Now

                    ' A key still 0 here means neither the key argument nor the in-progress search
                    ' supplied a record, so a new one is inserted. The receipt identifier argument
                    ' is not copied on this path.
                    If .CdResgateFidelidadeAdministradora = 0 Then
                        ._incluir()
                    Else
                        ' Second case: an existing record with no receipt identifier yet (Nothing
                        ' also compares equal to String.Empty). It takes the argument when one is
                        ' given and is updated. For example, key 42 with an empty stored receipt
                        ' and argument R1 ends as key 42 holding R1.
                        If .CdResgateFidelidadeAdministradora > 0 AndAlso .DsIdentificacaoRecebimento = String.Empty Then
                            If DsIdentificacaoRecebimento <> String.Empty Then
                                .DsIdentificacaoRecebimento = DsIdentificacaoRecebimento
                            End If
                            ._alterar()
                        Else
                            ' Third case, reached when the stored receipt identifier is already
                            ' filled and the flag is True. The receipt is replaced by the
                            ' argument, or cleared when the argument is empty. The key is then
                            ' swapped for the one the DAL finds for this user, program, invoice
                            ' type and note at step 1, and _salvar runs on the BO carrying that
                            ' key.
                            If ResgateFidelidadeAdministradoraBO.CdResgateFidelidadeAdministradora > 0 AndAlso IcResgateFidelidadeAdministradora Then
                                If DsIdentificacaoRecebimento <> String.Empty Then
                                    .DsIdentificacaoRecebimento = DsIdentificacaoRecebimento
                                Else
                                    .DsIdentificacaoRecebimento = String.Empty
                                End If

                                ' Uses the BO's own user, program, type and note, which may come
                                ' from the arguments or from the loaded record, with 1 as the step
                                ' number.
                                .CdResgateFidelidadeAdministradora = Me._obterCdResgateFidelidadeAdministradoraDaNotaEmAndamentoSeExistir(.CdPessoaUsuaria, .CdProgramaFidelidadeAdministradora,
                                                                                                                                .CdTipoNF, .NoNota, 1)
                                ' _salvar, not _alterar, is used on this path, on the BO whose key
                                ' was just replaced.
                                ._salvar()
                            Else
                                ' Last case: a filled receipt identifier with the flag False. The
                                ' stored receipt is kept unless the argument is non-empty, and the
                                ' record is then updated.
                                If DsIdentificacaoRecebimento <> String.Empty Then
                                    .DsIdentificacaoRecebimento = DsIdentificacaoRecebimento
                                End If
                                ._alterar()
                            End If
                        End If
                    End If
                    ' Copies the final key into the parameter, so it can be returned after the
                    ' scope and connection are closed. After _incluir or the lookup above, this
                    ' key may differ from the one received.
                    CdResgateFidelidadeAdministradora = .CdResgateFidelidadeAdministradora
                End With
                ' Commits only when every step above succeeded. An exception from any lookup or
                ' write leaves the scope uncompleted, so the whole call is rolled back.
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return CdResgateFidelidadeAdministradora
    End Function

    ''' <summary>
    ''' Returns the Decimal that the DAL reports for this user, invoice type and note. The
    ''' connection is opened and closed around that single call, with no permission check and no
    ''' transaction. What comes back when nothing matches is decided by the DAL.
    ''' </summary>
    Public Function ObterRecebimentoCashbackbeblueEmAndamentoSeExistir(ByVal CdPessoaUsuaria As Integer,
                                                                    ByVal CdTipoNF As Integer,
                                                                    ByVal NoNota As Integer) As Decimal

        Dim oDP As IResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL
        Try
            Me.BDados.AbrirConexao()

            ' The Return expression is evaluated before Finally closes the connection.
            Return oDP._obterRecebimentoCashbackbeblueEmAndamentoSeExistir(Me.BDados,
                                                                                     CdPessoaUsuaria,
                                                                                     CdTipoNF,
                                                                                     NoNota)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Public wrapper: opens the connection, delegates to
    ''' _atualizarResgateFidelidadeAdministradora, and closes the connection even if the update
    ''' throws. There is no permission check and no TransactionScope, so the update joins any
    ''' ambient transaction the caller has.
    ''' </summary>
    Public Sub AtualizarResgateFidelidadeAdministradora(ByVal CdPessoaUsuaria As Integer,
                                                  ByVal CdTipoNF As Integer,
                                                  ByVal NoNota As Integer,
                                                  ByVal DsIdentificacaoVenda As String,
                                                  ByVal NoAndamento As Integer,
                                                  ByVal NoRecebimento As Integer,
                                                  ByVal DsMensagemRetorno As String)

        Try

            Me.BDados.AbrirConexao()

            Me._atualizarResgateFidelidadeAdministradora(CdPessoaUsuaria,
                                               CdTipoNF,
                                               NoNota,
                                               DsIdentificacaoVenda,
                                               NoAndamento,
                                               NoRecebimento,
                                               DsMensagemRetorno)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Same wrapper pattern for _finalizarResgateCashBack: open the connection, make one DAL call
    ''' with user, invoice type, note and sale identification, then close the connection in Finally.
    ''' </summary>
    Public Sub FinalizarResgateCashBack(ByVal CdPessoaUsuaria As Integer,
                                        ByVal CdTipoNF As Integer,
                                        ByVal NoNota As Integer,
                                        ByVal DsIdentificacaoVenda As String)
        Try
            Me.BDados.AbrirConexao()

            Me._finalizarResgateCashBack(CdPessoaUsuaria,
                                         CdTipoNF,
                                         NoNota,
                                         DsIdentificacaoVenda)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Lists records for cancellation after the Consultar permission check. Only five columns are
    ''' mapped: user, invoice type, note, purchase value and sale identification. Every other
    ''' property of the returned BOs keeps the value the constructor gives it, so these objects are
    ''' not full copies of the stored rows.
    ''' </summary>
    Public Function ConsultarResgateFidelidadeAdministradoraParaCancelar(Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                                               Optional ByVal DsCPFCliente As String = "",
                                                               Optional ByVal CdTipoNF As Int32 = 0,
                                                               Optional ByVal NoNota As Int32 = 0,
                                                               Optional ByVal NoAndamento As Int32 = 0,
                                                               Optional ByVal DsSaleId As String = "",
                                                               Optional ByVal DtInicial As Date = Nothing,
                                                               Optional ByVal DtFinal As Date = Nothing) As List(Of ResgateFidelidadeAdministradoraBO)

        Dim oDP As IResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim List As New List(Of ResgateFidelidadeAdministradoraBO)

        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Eight filters go to a dedicated DAL query. The defaults 0, empty string and Nothing
            ' are passed on like any other value, and DsSaleId is passed as given.
            dr = oDP._consultarResgateFidelidadeAdministradoraParaCancelar(Me.BDados,
                                                                           CdPessoaUsuaria,
                                                                           DsCPFCliente,
                                                                           CdTipoNF,
                                                                           NoNota,
                                                                           NoAndamento,
                                                                           DsSaleId,
                                                                           DtInicial,
                                                                           DtFinal)

            ' One BO per row, each bound to this BancoDeDados. An empty result gives an empty
            ' list.
            While dr.Read
                Dim ResgateFidelidadeAdministradoraBO As New ResgateFidelidadeAdministradoraBO(Me.BDados)

                With ResgateFidelidadeAdministradoraBO

                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Int32)
                    Else : .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(dr.Item("Cd_TipoNF"), Int32)
                    Else : .CdTipoNF = 0
                    End If
                    If dr.Item("No_Nota") IsNot DBNull.Value Then
                        .NoNota = CType(dr.Item("No_Nota"), Int32)
                    Else : .NoNota = 0
                    End If
                    If dr.Item("Vl_Compra") IsNot DBNull.Value Then
                        .VlCompra = CType(dr.Item("Vl_Compra"), Decimal)
                    Else : .VlCompra = 0
                    End If
                    If dr.Item("Ds_IdentificacaoVenda") IsNot DBNull.Value Then
                        .DsIdentificacaoVenda = CType(dr.Item("Ds_IdentificacaoVenda"), String)
                    Else : .DsIdentificacaoVenda = String.Empty
                    End If

                End With
                List.Add(ResgateFidelidadeAdministradoraBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection and the reader are both released, whether the loop finishes or a
            ' conversion throws.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return List

    End Function
    ''' <summary>
    ''' Opens the connection, runs the Friend in-progress query below and closes the connection in
    ''' Finally. The list is fully built before Finally runs. No permission check is made.
    ''' </summary>
    Public Function ConsultarTransacaoBeBlueEmAndamento(ByVal CdPessoaUsuaria As Integer,
                                                        ByVal CdProgramaFidelidadeAdministradora As Integer,
                                                        ByVal CdTipoNF As Integer,
                                                        ByVal NoNota As Integer) As List(Of ResgateFidelidadeAdministradoraBO)

        Try
            Me.BDados.AbrirConexao()
            Return Me._consultarTransacaoBeBlueEmAndamento(CdPessoaUsuaria,
                                                           CdProgramaFidelidadeAdministradora,
                                                           CdTipoNF,
                                                           NoNota)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Passes its arguments and this instance's BancoDeDados straight to the DAL. It neither opens
    ''' nor closes the connection, so the caller must have it open, as the public wrapper does.
    ''' </summary>
    Friend Sub _atualizarResgateFidelidadeAdministradora(ByVal CdPessoaUsuaria As Integer,
                                                  ByVal CdTipoNF As Integer,
                                                  ByVal NoNota As Integer,
                                                  ByVal DsIdentificacaoVenda As String,
                                                  ByVal NoAndamento As Integer,
                                                  ByVal NoRecebimento As Integer,
                                                  ByVal DsMensagemRetorno As String)

        Dim oDP As IResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL

        oDP._atualizarResgateFidelidadeAdministradora(Me.BDados,
                                                      CdPessoaUsuaria,
                                                      CdTipoNF,
                                                      NoNota,
                                                      DsIdentificacaoVenda,
                                                      NoAndamento,
                                                      NoRecebimento,
                                                      DsMensagemRetorno)
    End Sub
    ''' <summary>
    ''' Same pass-through as the update above, for the finalizing call. The connection state is left
    ''' to the caller.
    ''' </summary>
    Friend Sub _finalizarResgateCashBack(ByVal CdPessoaUsuaria As Integer,
                                         ByVal CdTipoNF As Integer,
                                         ByVal NoNota As Integer,
                                         ByVal DsIdentificacaoVenda As String)

        Dim oDP As IResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL

        oDP._finalizarResgateCashBack(Me.BDados,
                                      CdPessoaUsuaria,
                                      CdTipoNF,
                                      NoNota,
                                      DsIdentificacaoVenda)
    End Sub
    ''' <summary>
    ''' In-progress query for one user, program, invoice type and note. It maps every column as
    ''' Consultar does, closes only the reader and leaves the connection to the caller. Unlike
    ''' _consultar, it makes no permission check.
    ''' </summary>
    Friend Function _consultarTransacaoBeBlueEmAndamento(ByVal CdPessoaUsuaria As Integer,
                                                         ByVal CdProgramaFidelidadeAdministradora As Integer,
                                                         ByVal CdTipoNF As Integer,
                                                         ByVal NoNota As Integer) As List(Of ResgateFidelidadeAdministradoraBO)

        Dim oDP As IResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim List As New List(Of ResgateFidelidadeAdministradoraBO)

        Try
            ' The reader is returned on the connection the caller opened.
            dr = oDP._consultarTransacaoBeBlueEmAndamento(Me.BDados, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora, CdTipoNF, NoNota)

            While dr.Read

                Dim ResgateFidelidadeAdministradoraBO As New ResgateFidelidadeAdministradoraBO(Me.BDados)
                ' Same null-to-default mapping as the other full queries. A column missing from
                ' this DAL query's result makes dr.Item throw.
                With ResgateFidelidadeAdministradoraBO
                    ' Inicializando as propriedades
                    If dr.Item("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = CType(dr.Item("Cd_ContaAReceber"), Int32)
                    Else : .CdContaAReceber = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Int32)
                    Else : .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = CType(dr.Item("Cd_ProgramaFidelidadeAdministradora"), Int32)
                    Else : .CdProgramaFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Cd_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdResgateFidelidadeAdministradora = CType(dr.Item("Cd_ResgateFidelidadeAdministradora"), Int32)
                    Else : .CdResgateFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Ds_CPFCliente") IsNot DBNull.Value Then
                        .DsCPFCliente = CType(dr.Item("Ds_CPFCliente"), String)
                    Else : .DsCPFCliente = String.Empty
                    End If
                    If dr.Item("Ds_IdentificacaoRecebimento") IsNot DBNull.Value Then
                        .DsIdentificacaoRecebimento = CType(dr.Item("Ds_IdentificacaoRecebimento"), String)
                    Else : .DsIdentificacaoRecebimento = String.Empty
                    End If
                    If dr.Item("Ds_IdentificacaoVenda") IsNot DBNull.Value Then
                        .DsIdentificacaoVenda = CType(dr.Item("Ds_IdentificacaoVenda"), String)
                    Else : .DsIdentificacaoVenda = String.Empty
                    End If
                    If dr.Item("Ds_MensagemRetorno") IsNot DBNull.Value Then
                        .DsMensagemRetorno = CType(dr.Item("Ds_MensagemRetorno"), String)
                    Else : .DsMensagemRetorno = String.Empty
                    End If
                    If dr.Item("Ds_NSU") IsNot DBNull.Value Then
                        .DsNSU = CType(dr.Item("Ds_NSU"), String)
                    Else : .DsNSU = String.Empty
                    End If
                    If dr.Item("Ds_StringEnviada") IsNot DBNull.Value Then
                        .DsStringEnviada = CType(dr.Item("Ds_StringEnviada"), String)
                    Else : .DsStringEnviada = String.Empty
                    End If
                    If dr.Item("Ds_StringRecebida") IsNot DBNull.Value Then
                        .DsStringRecebida = CType(dr.Item("Ds_StringRecebida"), String)
                    Else : .DsStringRecebida = String.Empty
                    End If
                    If dr.Item("Dt_Fechamento") IsNot DBNull.Value Then
                        .DtFechamento = CType(dr.Item("Dt_Fechamento"), Date)
                    Else : .DtFechamento = Nothing
                    End If
                    If dr.Item("Dt_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .DtResgateFidelidadeAdministradora = CType(dr.Item("Dt_ResgateFidelidadeAdministradora"), Date)
                    Else : .DtResgateFidelidadeAdministradora = Nothing
                    End If
                    If dr.Item("Dt_Vencimento") IsNot DBNull.Value Then
                        .DtVencimento = CType(dr.Item("Dt_Vencimento"), Date)
                    Else : .DtVencimento = Nothing
                    End If
                    If dr.Item("Ic_Fechada") IsNot DBNull.Value Then
                        .IcFechada = CType(dr.Item("Ic_Fechada"), Boolean)
                    Else : .IcFechada = False
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean)
                    Else : .IcSincronizado = False
                    End If
                    If dr.Item("No_Andamento") IsNot DBNull.Value Then
                        .NoAndamento = CType(dr.Item("No_Andamento"), Int32)
                    Else : .NoAndamento = 0
                    End If
                    If dr.Item("No_Atualizacao") IsNot DBNull.Value Then
                        .NoAtualizacao = CType(dr.Item("No_Atualizacao"), Int32)
                    Else : .NoAtualizacao = 0
                    End If
                    If dr.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = CType(dr.Item("No_BDFezAtualizacao"), Int32)
                    Else : .NoBDFezAtualizacao = 0
                    End If
                    If dr.Item("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = CType(dr.Item("No_Recebimento"), Int32)
                    Else : .NoRecebimento = 0
                    End If
                    If dr.Item("Vl_Compra") IsNot DBNull.Value Then
                        .VlCompra = CType(dr.Item("Vl_Compra"), Decimal)
                    Else : .VlCompra = 0
                    End If
                    If dr.Item("Vl_Custo") IsNot DBNull.Value Then
                        .VlCusto = CType(dr.Item("Vl_Custo"), Decimal)
                    Else : .VlCusto = 0
                    End If
                    If dr.Item("Vl_PagoPeloCliente") IsNot DBNull.Value Then
                        .VlPagoPeloCliente = CType(dr.Item("Vl_PagoPeloCliente"), Decimal)
                    Else : .VlPagoPeloCliente = 0
                    End If
                    If dr.Item("Vl_ResgateFidelidadeAdministradora") IsNot DBNull.Value Then
                        .VlResgateFidelidadeAdministradora = CType(dr.Item("Vl_ResgateFidelidadeAdministradora"), Decimal)
                    Else : .VlResgateFidelidadeAdministradora = 0
                    End If
                    If dr.Item("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(dr.Item("Cd_TipoNF"), Int32)
                    Else : .CdTipoNF = 0
                    End If
                    If dr.Item("No_Nota") IsNot DBNull.Value Then
                        .NoNota = CType(dr.Item("No_Nota"), Int32)
                    Else : .NoNota = 0
                    End If
                    If dr.Item("Nm_Usuario") IsNot DBNull.Value Then
                        .NmUsuario = CType(dr.Item("Nm_Usuario"), String)
                    Else : .NmUsuario = String.Empty
                    End If
                    If dr.Item("Ds_Andamento") IsNot DBNull.Value Then
                        .DsAndamento = CType(dr.Item("Ds_Andamento"), String)
                    Else : .DsAndamento = String.Empty
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(dr.Item("No_CheckSum"), Int32)
                    Else : .NoCheckSum = 0
                    End If

                End With
                List.Add(ResgateFidelidadeAdministradoraBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays as the caller left it.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return List

    End Function
    ''' <summary>
    ''' Returns the key that the DAL finds for the given user, program, invoice type, note and step
    ''' number, using the caller's open connection. The save method above calls it with step 1
    ''' inside its own transaction, so the lookup sees the rows written earlier in that scope.
    ''' </summary>
    Friend Function _obterCdResgateFidelidadeAdministradoraDaNotaEmAndamentoSeExistir(ByVal CdPessoaUsuaria As Integer,
                                                                               ByVal CdProgramaFidelidadeAdministradora As Integer,
                                                                               ByVal CdTipoNF As Integer,
                                                                               ByVal NoNota As Integer,
                                                                               ByVal NoAndamento As Integer) As Integer

        Dim oDP As IResgateFidelidadeAdministradoraDAL = FabricaDeDados.FabricarResgateFidelidadeAdministradoraDAL

        Return oDP._obterCdResgateFidelidadeAdministradoraDaNotaEmAndamentoSeExistir(Me.BDados,
                                                                               CdPessoaUsuaria,
                                                                               CdProgramaFidelidadeAdministradora,
                                                                               CdTipoNF,
                                                                               NoNota,
                                                                               NoAndamento)
    End Function

End Class
