' Business layer for fidelity-discount records. Most public methods open the shared BancoDeDados,
' pass the _acessoPermitido gate, hand the database work to the DAL built by FabricaDeDados or to
' the record objects' own _incluir, _alterar, _salvar, _excluir and _consultar methods, and close
' the connection in Finally. Readers returned by the DAL become DescontoFidelidadeAdministradoraBO
' objects through one column-by-column mapping that replaces DBNull with defaults. The list saves,
' the deletes and the PostoAki save and cancel flows run inside a TransactionScope with
' RequiresNew, so their steps commit together only when Complete is reached. The Friend methods
' _consultar, _obter and _obterDescontoPorMesOuDiaPorCPF skip opening and closing, so a caller
' that already holds the connection can reuse them.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class DescontoFidelidadeAdministradoraBP

    ''' <summary>
    ''' Connection wrapper shared by every method here, by each BO created here (passed to their
    ''' constructors or through DefinirBDados) and by the RecebimentoBP from _recebimentoBP. Opening
    ''' and closing it is the caller's job in the Friend methods.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Logged-in user, used only to look up the UsuarioBO inside _acessoPermitido and to build
    ''' RecebimentoBP.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Without a module the BP would have no BancoDeDados, so the parameterless constructor refuses
    ''' to build an instance and always throws.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe DescontoFidelidadeAdministradoraBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor da BP, tem como parametro um enumerador do Módulo do Sistema que irá começar as transações
    ''' </summary>
    ''' <param name="NoModuloSistema"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each Case passes the same module it matched, with an empty second argument. Only the
        ' listed modules set _BDados, and with any other value it stays Nothing. The methods below
        ' all call BDados, so a new module needs its own Case here.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Desenvolvimento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Desenvolvimento, "")
            Case Enumerador.ModuloSistema.Producao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Producao, "")
            Case Enumerador.ModuloSistema.CML
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CML, "")
            Case Enumerador.ModuloSistema.Administrador
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Administrador, "")
            Case Enumerador.ModuloSistema.MovelAdm
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MovelAdm, "")
            Case Enumerador.ModuloSistema.Malharia
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Malharia, "")
            Case Enumerador.ModuloSistema.ImportadorXML
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ImportadorXML, "")
            Case Enumerador.ModuloSistema.PostoNordeste
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PostoNordeste, "")
            Case Enumerador.ModuloSistema.PostoNordesteHemelton
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PostoNordesteHemelton, "")
            Case Enumerador.ModuloSistema.PostoNordesteMarcoEAmay
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PostoNordesteMarcoEAmay, "")
        End Select
        ' Kept by reference for the permission lookup. It is not checked for Nothing here.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets another BP or BO share its existing BancoDeDados, so work done through this instance
    ''' goes through the caller's connection object rather than a new one.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Read-only, so the connection wrapper chosen at construction cannot be swapped later. The
    ''' record objects receive this same instance.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


    ''' <summary>
    ''' Propriedade para salvar o usuário que está logado no sistema para evento ou qualquer coisa relacionada
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property


    ''' <summary>
    ''' Evento com o andamento das inclusões das nota
    ''' </summary>
    ''' <param name="DsAndamento">Está em todos os metodos tanto de Inclusão como de Pesquisa</param>
    ''' <remarks></remarks>
    Public Event AndamentoDescontoFidelidadeAdministradora(ByVal DsAndamento As String)

    ''' <summary>
    ''' Consulta dados no banco, sem filtros retorna todos os registros
    ''' </summary>
    ''' <returns>Retorna uma classe/entidade cheia</returns>
    ''' <remarks></remarks>
    Public Function Consultar(Optional ByVal CdDescontoFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0, Optional ByVal DsCPFCliente As String = "", Optional ByVal DsIdentificacaoVenda As String = "", Optional ByVal DtDescontoFidelidadeAdministradora As Date = #12:00:00 AM#, Optional ByVal NoStatus As Integer = 0, Optional ByVal CdTipoNF As Integer = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal CdAbastecimento As Integer = 0, Optional DtInicial As DateTime = Nothing, Optional DtFinal As DateTime = Nothing) As List(Of DescontoFidelidadeAdministradoraBO)
        ' A new DAL instance per call. It holds nothing between calls, and every argument it
        ' needs, BDados included, is passed in explicitly.
        Dim oDAL As IDescontoFidelidadeAdministradoraDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraDAL()
        Dim oReader As Common.DbDataReader = Nothing

        Dim oDescontoFidelidadeAdministradoraBO As New List(Of DescontoFidelidadeAdministradoraBO)

        Try
            ' Opened before the permission check because _acessoPermitido reads the user through
            ' BDados.
            BDados.AbrirConexao()

            ' A denied or unknown method name aborts before any query runs. The Finally block
            ' still closes the connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Every filter is forwarded unchanged. Zero, empty string and the default date are the
            ' "not given" values, so a call with no arguments asks the DAL for all rows.
            oReader = oDAL._consultar(BDados, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora, DsCPFCliente, DsIdentificacaoVenda, DtDescontoFidelidadeAdministradora, NoStatus, CdTipoNF, NoNota, CdAbastecimento, DtInicial, DtFinal)


            '
            ' Enquanto tiver linhas, pega todos os valores e adiciona na coleção
            '
            Do While oReader.Read()
                ' Each row gets its own BO bound to the same BDados, so later saves on those
                ' objects go through this BP's connection wrapper.
                Dim obj As New DescontoFidelidadeAdministradoraBO(BDados)

                With obj
                    ' The same column mapping appears in Obter, _consultar and _obter, so a
                    ' new column must be added to all four.
                    ' ConsultarDescontoFidelidadeAdministradoraEmAndamento has its own copy.
                    If oReader("Cd_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = oReader("Cd_DescontoFidelidadeAdministradora")
                    Else
                        .CdDescontoFidelidadeAdministradora = 0
                    End If

                    If oReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = oReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If oReader("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = oReader("Cd_ProgramaFidelidadeAdministradora")
                    Else
                        .CdProgramaFidelidadeAdministradora = 0
                    End If

                    If oReader("Ds_CPFCliente") IsNot DBNull.Value Then
                        .DsCPFCliente = oReader("Ds_CPFCliente")
                    Else
                        .DsCPFCliente = String.Empty
                    End If

                    If oReader("Ds_IdentificacaoVenda") IsNot DBNull.Value Then
                        .DsIdentificacaoVenda = oReader("Ds_IdentificacaoVenda")
                    Else
                        .DsIdentificacaoVenda = String.Empty
                    End If

                    If oReader("Ds_JSon") IsNot DBNull.Value Then
                        .DsJSon = oReader("Ds_JSon")
                    Else
                        .DsJSon = String.Empty
                    End If

                    ' A NULL date becomes New Date (the DateTime minimum) rather than Nothing, so
                    ' callers test for that value instead of Nothing.
                    If oReader("Dt_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .DtDescontoFidelidadeAdministradora = oReader("Dt_DescontoFidelidadeAdministradora")
                    Else
                        .DtDescontoFidelidadeAdministradora = New Date
                    End If

                    ' A NULL flag reads as not synchronized.
                    If oReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = oReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    ' A NULL No_BDFezAtualizacao maps to -1, not 0, so a stored 0 stays
                    ' distinguishable from "no value". Keep -1 in every copy of this mapping.
                    If oReader("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = oReader("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If

                    If oReader("No_Status") IsNot DBNull.Value Then
                        .NoStatus = oReader("No_Status")
                    Else
                        .NoStatus = 0
                    End If

                    If oReader("Vl_Compra") IsNot DBNull.Value Then
                        .VlCompra = oReader("Vl_Compra")
                    Else
                        .VlCompra = 0
                    End If

                    If oReader("Vl_Desconto") IsNot DBNull.Value Then
                        .VlDesconto = oReader("Vl_Desconto")
                    Else
                        .VlDesconto = 0
                    End If

                    If oReader("Ds_JSonConfirmacao") IsNot DBNull.Value Then
                        .DsJSonConfirmacao = oReader("Ds_JSonConfirmacao")
                    Else
                        .DsJSonConfirmacao = String.Empty
                    End If

                    If oReader("Ds_IdentificacaoVendaConfirmacao") IsNot DBNull.Value Then
                        .DsIdentificacaoVendaConfirmacao = oReader("Ds_IdentificacaoVendaConfirmacao")
                    Else
                        .DsIdentificacaoVendaConfirmacao = String.Empty
                    End If

                    If oReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = oReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Rows are added in the order the reader returns them. No sorting or
                ' de-duplication is done here.
                oDescontoFidelidadeAdministradoraBO.Add(obj)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed first, then the reader. Both run even when the permission
            ' check or the query throws, and the reader is closed only when the DAL actually
            ' returned one.
            BDados.FecharConexao()
            If oReader IsNot Nothing Then
                oReader.Close()
            End If
        End Try

        ' An empty list, never Nothing, when no row matches.
        Return oDescontoFidelidadeAdministradoraBO

    End Function

    ''' <summary>
    ''' Obtem uma unica DescontoFidelidadeAdministradora 
    ''' </summary>
    ''' <returns>Retorna uma classe/entidade DescontoFidelidadeAdministradoraBO </returns>
    ''' <remarks></remarks>
    Public Function Obter(ByRef CdDescontoFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As DescontoFidelidadeAdministradoraBO

        ' Both keys zero is rejected. One zero key is enough to proceed: (0, 5) queries by user
        ' only, (0, 0) throws before any connection is opened.
        If CdDescontoFidelidadeAdministradora = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da DescontoFidelidadeAdministradora, não foi informado o código para pesquisa")
        End If

        Dim oDAL As IDescontoFidelidadeAdministradoraDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraDAL()

        Dim oReader As Common.DbDataReader = Nothing
        Dim oDescontoFidelidadeAdministradoraBO As DescontoFidelidadeAdministradoraBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Both keys are passed by reference, as received by Obter.
            oReader = oDAL._obter(BDados, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria)

            ' Only the first row is read. Any further rows from the DAL are ignored.
            If oReader.Read() Then
                Dim obj As New DescontoFidelidadeAdministradoraBO(BDados)
                With obj
                    If oReader("Cd_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = oReader("Cd_DescontoFidelidadeAdministradora")
                    Else
                        .CdDescontoFidelidadeAdministradora = 0
                    End If

                    If oReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = oReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If oReader("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = oReader("Cd_ProgramaFidelidadeAdministradora")
                    Else
                        .CdProgramaFidelidadeAdministradora = 0
                    End If

                    If oReader("Ds_CPFCliente") IsNot DBNull.Value Then
                        .DsCPFCliente = oReader("Ds_CPFCliente")
                    Else
                        .DsCPFCliente = String.Empty
                    End If

                    If oReader("Ds_IdentificacaoVenda") IsNot DBNull.Value Then
                        .DsIdentificacaoVenda = oReader("Ds_IdentificacaoVenda")
                    Else
                        .DsIdentificacaoVenda = String.Empty
                    End If

                    If oReader("Ds_JSon") IsNot DBNull.Value Then
                        .DsJSon = oReader("Ds_JSon")
                    Else
                        .DsJSon = String.Empty
                    End If

                    If oReader("Dt_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .DtDescontoFidelidadeAdministradora = oReader("Dt_DescontoFidelidadeAdministradora")
                    Else
                        .DtDescontoFidelidadeAdministradora = New Date
                    End If

                    If oReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = oReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    ' Same -1 default as in Consultar. A record read here and one read by
                    ' Consultar must agree on this value.
                    If oReader("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = oReader("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If

                    If oReader("No_Status") IsNot DBNull.Value Then
                        .NoStatus = oReader("No_Status")
                    Else
                        .NoStatus = 0
                    End If

                    If oReader("Vl_Compra") IsNot DBNull.Value Then
                        .VlCompra = oReader("Vl_Compra")
                    Else
                        .VlCompra = 0
                    End If

                    If oReader("Vl_Desconto") IsNot DBNull.Value Then
                        .VlDesconto = oReader("Vl_Desconto")
                    Else
                        .VlDesconto = 0
                    End If

                    If oReader("Ds_JSonConfirmacao") IsNot DBNull.Value Then
                        .DsJSonConfirmacao = oReader("Ds_JSonConfirmacao")
                    Else
                        .DsJSonConfirmacao = String.Empty
                    End If

                    If oReader("Ds_IdentificacaoVendaConfirmacao") IsNot DBNull.Value Then
                        .DsIdentificacaoVendaConfirmacao = oReader("Ds_IdentificacaoVendaConfirmacao")
                    Else
                        .DsIdentificacaoVendaConfirmacao = String.Empty
                    End If

                    If oReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = oReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Set only when a row was read. Otherwise the Nothing from the declaration is
                ' returned.
                oDescontoFidelidadeAdministradoraBO = obj
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If oReader IsNot Nothing Then
                oReader.Close()
            End If
        End Try

        ' Nothing when no row matched the keys, so callers must test for it before use.
        Return oDescontoFidelidadeAdministradoraBO

    End Function

    ''' <summary>
    ''' Same mapping and filters as Consultar, without opening or closing BDados. The caller must
    ''' already have the connection open, for example inside one of the TransactionScope blocks.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdDescontoFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0, Optional ByVal DsCPFCliente As String = "", Optional ByVal DsIdentificacaoVenda As String = "", Optional ByVal DtDescontoFidelidadeAdministradora As Date = #12:00:00 AM#, Optional ByVal NoStatus As Integer = 0, Optional ByVal CdTipoNF As Integer = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal CdAbastecimento As Integer = 0, Optional DtInicial As DateTime = Nothing, Optional DtFinal As DateTime = Nothing) As List(Of DescontoFidelidadeAdministradoraBO)
        Dim oDAL As IDescontoFidelidadeAdministradoraDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraDAL()
        Dim oReader As Common.DbDataReader = Nothing

        Dim oDescontoFidelidadeAdministradoraBO As New List(Of DescontoFidelidadeAdministradoraBO)

        Try
            ' _acessoPermitido looks the user up through BDados, so it also depends on the
            ' connection opened by the caller.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Same argument list and defaults as the DAL call in Consultar.
            oReader = oDAL._consultar(BDados, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora, DsCPFCliente, DsIdentificacaoVenda, DtDescontoFidelidadeAdministradora, NoStatus, CdTipoNF, NoNota, CdAbastecimento, DtInicial, DtFinal)


            '
            ' Enquanto tiver linhas, pega todos os valores e adiciona na coleção
            '
            Do While oReader.Read()
                Dim obj As New DescontoFidelidadeAdministradoraBO(BDados)

                With obj
                    If oReader("Cd_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = oReader("Cd_DescontoFidelidadeAdministradora")
                    Else
                        .CdDescontoFidelidadeAdministradora = 0
                    End If

                    If oReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = oReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If oReader("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = oReader("Cd_ProgramaFidelidadeAdministradora")
                    Else
                        .CdProgramaFidelidadeAdministradora = 0
                    End If

                    If oReader("Ds_CPFCliente") IsNot DBNull.Value Then
                        .DsCPFCliente = oReader("Ds_CPFCliente")
                    Else
                        .DsCPFCliente = String.Empty
                    End If

                    If oReader("Ds_IdentificacaoVenda") IsNot DBNull.Value Then
                        .DsIdentificacaoVenda = oReader("Ds_IdentificacaoVenda")
                    Else
                        .DsIdentificacaoVenda = String.Empty
                    End If

                    If oReader("Ds_JSon") IsNot DBNull.Value Then
                        .DsJSon = oReader("Ds_JSon")
                    Else
                        .DsJSon = String.Empty
                    End If

                    If oReader("Dt_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .DtDescontoFidelidadeAdministradora = oReader("Dt_DescontoFidelidadeAdministradora")
                    Else
                        .DtDescontoFidelidadeAdministradora = New Date
                    End If

                    If oReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = oReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If oReader("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = oReader("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If

                    If oReader("No_Status") IsNot DBNull.Value Then
                        .NoStatus = oReader("No_Status")
                    Else
                        .NoStatus = 0
                    End If

                    If oReader("Vl_Compra") IsNot DBNull.Value Then
                        .VlCompra = oReader("Vl_Compra")
                    Else
                        .VlCompra = 0
                    End If

                    If oReader("Vl_Desconto") IsNot DBNull.Value Then
                        .VlDesconto = oReader("Vl_Desconto")
                    Else
                        .VlDesconto = 0
                    End If

                    If oReader("Ds_JSonConfirmacao") IsNot DBNull.Value Then
                        .DsJSonConfirmacao = oReader("Ds_JSonConfirmacao")
                    Else
                        .DsJSonConfirmacao = String.Empty
                    End If

                    If oReader("Ds_IdentificacaoVendaConfirmacao") IsNot DBNull.Value Then
                        .DsIdentificacaoVendaConfirmacao = oReader("Ds_IdentificacaoVendaConfirmacao")
                    Else
                        .DsIdentificacaoVendaConfirmacao = String.Empty
                    End If

                    If oReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = oReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                oDescontoFidelidadeAdministradoraBO.Add(obj)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released. The connection stays as the caller left it.
            If oReader IsNot Nothing Then
                oReader.Close()
            End If
        End Try

        Return oDescontoFidelidadeAdministradoraBO

    End Function

    ''' <summary>
    ''' Same key rule and single-row behaviour as Obter, with the connection managed by the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdDescontoFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As DescontoFidelidadeAdministradoraBO

        ' Checked before any DAL work. (0, 0) throws, while one non-zero key proceeds.
        If CdDescontoFidelidadeAdministradora = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da DescontoFidelidadeAdministradora, não foi informado o código para pesquisa")
        End If

        Dim oDAL As IDescontoFidelidadeAdministradoraDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraDAL()
        Dim oReader As Common.DbDataReader = Nothing

        Dim oDescontoFidelidadeAdministradoraBO As DescontoFidelidadeAdministradoraBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader is requested on whatever connection state BDados currently has.
            oReader = oDAL._obter(BDados, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria)

            ' Reads at most one row, and the result stays Nothing when the reader is empty.
            If oReader.Read() Then
                Dim obj As New DescontoFidelidadeAdministradoraBO(BDados)
                With obj
                    If oReader("Cd_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = oReader("Cd_DescontoFidelidadeAdministradora")
                    Else
                        .CdDescontoFidelidadeAdministradora = 0
                    End If

                    If oReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = oReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If oReader("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = oReader("Cd_ProgramaFidelidadeAdministradora")
                    Else
                        .CdProgramaFidelidadeAdministradora = 0
                    End If

                    If oReader("Ds_CPFCliente") IsNot DBNull.Value Then
                        .DsCPFCliente = oReader("Ds_CPFCliente")
                    Else
                        .DsCPFCliente = String.Empty
                    End If

                    If oReader("Ds_IdentificacaoVenda") IsNot DBNull.Value Then
                        .DsIdentificacaoVenda = oReader("Ds_IdentificacaoVenda")
                    Else
                        .DsIdentificacaoVenda = String.Empty
                    End If

                    If oReader("Ds_JSon") IsNot DBNull.Value Then
                        .DsJSon = oReader("Ds_JSon")
                    Else
                        .DsJSon = String.Empty
                    End If

                    If oReader("Dt_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .DtDescontoFidelidadeAdministradora = oReader("Dt_DescontoFidelidadeAdministradora")
                    Else
                        .DtDescontoFidelidadeAdministradora = New Date
                    End If

                    If oReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = oReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If oReader("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = oReader("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If

                    If oReader("No_Status") IsNot DBNull.Value Then
                        .NoStatus = oReader("No_Status")
                    Else
                        .NoStatus = 0
                    End If

                    If oReader("Vl_Compra") IsNot DBNull.Value Then
                        .VlCompra = oReader("Vl_Compra")
                    Else
                        .VlCompra = 0
                    End If

                    If oReader("Vl_Desconto") IsNot DBNull.Value Then
                        .VlDesconto = oReader("Vl_Desconto")
                    Else
                        .VlDesconto = 0
                    End If

                    If oReader("Ds_JSonConfirmacao") IsNot DBNull.Value Then
                        .DsJSonConfirmacao = oReader("Ds_JSonConfirmacao")
                    Else
                        .DsJSonConfirmacao = String.Empty
                    End If

                    If oReader("Ds_IdentificacaoVendaConfirmacao") IsNot DBNull.Value Then
                        .DsIdentificacaoVendaConfirmacao = oReader("Ds_IdentificacaoVendaConfirmacao")
                    Else
                        .DsIdentificacaoVendaConfirmacao = String.Empty
                    End If

                    If oReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = oReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The mapped object becomes the return value only on a successful Read.
                oDescontoFidelidadeAdministradoraBO = obj
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If oReader IsNot Nothing Then
                oReader.Close()
            End If
        End Try

        ' Nothing means no record for the given keys.
        Return oDescontoFidelidadeAdministradoraBO

    End Function

    ''' <summary>
    ''' Salva uma coleção de DescontoFidelidadeAdministradoraBO acima.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef DescontoFidelidadeAdministradoraBO As List(Of DescontoFidelidadeAdministradoraBO))
        Try
            BDados.AbrirConexao()

            ' Checked on its own short-lived connection, which is closed again before the
            ' transaction starts.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The permission connection is closed here, so the connection used for the writes is
            ' opened only after the scope below exists.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one the caller may have.
            ' Writes inside it are kept only if Complete is reached.
            Using oTsTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each odescontofidelidadeadministradorabo As DescontoFidelidadeAdministradoraBO In DescontoFidelidadeAdministradoraBO
                    ' Only objects flagged FoiAtualizado are written. Unchanged objects are
                    ' skipped, and an empty list completes the scope without writing anything.
                    If odescontofidelidadeadministradorabo.FoiAtualizado Then
                        odescontofidelidadeadministradorabo.DefinirBDados(BDados)
                        odescontofidelidadeadministradorabo._salvar()
                    End If
                Next

                ' Reached only when every _salvar succeeded. An exception from any item skips
                ' Complete, so disposing the scope rolls back the items already written in this
                ' call.
                oTsTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Salva uma DescontoFidelidadeAdministradoraBO podendo estar ela nova ou sendo atualizada.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef DescontoFidelidadeAdministradoraBO As DescontoFidelidadeAdministradoraBO)
        ' Same sequence as the list version: check the permission on a short connection, close it,
        ' then reopen inside a new transaction.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' RequiresNew keeps this single save out of any transaction the caller has open.
            Using oTsTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                DescontoFidelidadeAdministradoraBO.DefinirBDados(BDados)
                ' The object decides itself, inside _salvar, whether to insert or update. This
                ' method only supplies the connection and the transaction.
                DescontoFidelidadeAdministradoraBO._salvar()

                oTsTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Cria uma nova DescontoFidelidadeAdministradoraBO já devidamente instânciada e com seus valores padrões, caso os tenha.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Novo() As DescontoFidelidadeAdministradoraBO
        Try
            ' Opened only so _acessoPermitido can read the user, since nothing else here touches
            ' the database.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The new object is bound to this BP's BDados, so later saves through it use the same
            ' connection wrapper.
            Return New DescontoFidelidadeAdministradoraBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Return value is built, so the connection is closed before the caller
            ' receives the object.
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Grava uma nova DescontoFidelidadeAdministradoraBO, note que caso o codigo já esteja preenchido a mesma pode sobrepor um registro no sistema
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef DescontoFidelidadeAdministradora As DescontoFidelidadeAdministradoraBO) As Integer
        ' Unlike Salvar and Excluir, no TransactionScope is created here, so _incluir runs on the
        ' plain open connection.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            DescontoFidelidadeAdministradora.DefinirBDados(BDados)
            ' Returns whatever _incluir returns. The PostoAki save methods store the same call's
            ' result as the record's code.
            Return DescontoFidelidadeAdministradora._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Altera uma Nota Fatura já existente, caso ela não exista uma exceção será gerada
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef DescontoFidelidadeAdministradora As DescontoFidelidadeAdministradoraBO)
        ' Like Incluir, runs without a TransactionScope.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            DescontoFidelidadeAdministradora.DefinirBDados(BDados)
            ' The object is rebound to this BP's BDados before _alterar, so the update uses this
            ' BP's connection even if the object was created elsewhere.
            DescontoFidelidadeAdministradora._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Excluir uma lista de DescontoFidelidadeAdministradoraBO acima.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef DescontoFidelidadeAdministradoraBO As List(Of DescontoFidelidadeAdministradoraBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Permission is checked once for the whole list, before the transaction starts.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' All deletions share one new transaction. If any _excluir throws, Complete is skipped
            ' and the deletions already done in this call are rolled back.
            Using oTsTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each detalheitem As DescontoFidelidadeAdministradoraBO In DescontoFidelidadeAdministradoraBO
                    detalheitem.DefinirBDados(BDados)
                    ' Every item in the list is deleted; there is no FoiAtualizado filter as there
                    ' is in Salvar.
                    detalheitem._excluir()
                Next
                oTsTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui definitivamente uma DescontoFidelidadeAdministradoraBO do banco de dados.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef DescontoFidelidadeAdministradoraBO As DescontoFidelidadeAdministradoraBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-record version of the list deletion, with the same check-close-reopen order.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using oTsTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                DescontoFidelidadeAdministradoraBO.DefinirBDados(BDados)
                ' Rebinding before _excluir makes the delete run under this method's transaction
                ' on this BP's connection.
                DescontoFidelidadeAdministradoraBO._excluir()

                oTsTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Each call returns a new RecebimentoBP that shares this BP's BancoDeDados and user through
    ''' the Friend constructor. Work it does therefore goes through the same connection wrapper,
    ''' including inside an open TransactionScope here.
    ''' </summary>
    Public Function _recebimentoBP() As RecebimentoBP
        Return New RecebimentoBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Função que verifica se o usuário tem acesso a determinado método
    ''' </summary>
    ''' <param name="dsMetodo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Starts as denied. Only a matching Case below switches it to True.
        Dim autoriza As Boolean = False

        ' Fetched through BDados, so the connection must be open when this runs. Every caller in
        ' this class opens it first.
        Dim usuariobp As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Matched as exact, case-sensitive strings. "consultar" in lower case would fall into Case
        ' Else.
        Select Case (dsMetodo)

            Case "Consultar"
                autoriza = True

            Case "Incluir"
                autoriza = True

            Case "Alterar"
                autoriza = True

            Case "Excluir"
                autoriza = True

            Case "Imprimir"
                autoriza = True

            ' An unknown method name does not return False: it throws, and the caller's own "no
            ' permission" message is not reached.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return autoriza
    End Function


    ''' <summary>
    ''' Função que verifica se existe algum DescontoFidelidadeAdministradora que está sendo concedido para Nota OU Abastecimento
    ''' Se exisitr é retornado uma mensagem de aviso 
    ''' Se não existir então retorna branco
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdTipoNF"></param>
    ''' <param name="NoNota"></param>
    ''' <param name="CdAbatecimento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VerificarSeExisteValidarCodigoParaNotaOuAbastecimentoEmAndamento(ByVal CdPessoaUsuaria As Integer, Optional ByVal CdTipoNF As Integer = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal CdAbatecimento As Integer = 0) As String
        ' No permission check is made here, unlike Consultar.
        Dim oDAL As IDescontoFidelidadeAdministradoraDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraDAL()
        Dim DsResult As String = String.Empty

        Try
            BDados.AbrirConexao()

            ' The DAL builds the message. Zero for CdTipoNF, NoNota or CdAbatecimento is passed
            ' through as-is, so the DAL decides which of the note or refuelling filters apply.
            DsResult = oDAL._verificarSeExisteValidarCodigoParaNotaOuAbastecimentoEmAndamento(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, CdAbatecimento)


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        ' Returns exactly what the DAL produced. Any connection or DAL failure propagates after
        ' the connection is closed.
        Return DsResult
    End Function

    ''' <summary>
    ''' Função que verifica se a Identificação do Desconto Fidelidade é referência de outro desconto já cadastrado.
    ''' Quando eh retornado algum outor registro, então significa que já fora concedida aquele desconto para outra nota.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdProgramaFidelidadeAdministradora"></param>
    ''' <param name="CPFCliente"></param>
    ''' <param name="CdTipoNF"></param>
    ''' <param name="NoNota"></param>
    ''' <param name="VlTotal"></param>
    ''' <param name="VlDesconto"></param>
    ''' <param name="DsIdentificacaoVenda"></param>
    ''' <param name="DsIdentificacaoVendaConfirmacao"></param>
    ''' <param name="DsJSon"></param>
    ''' <param name="DsJSonConfirmacao"></param>
    ''' <param name="NoAndamentoAcumuloFidelidadeAdministadora"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SalvarDescontoNotaSaidaPostoAki(ByVal CdPessoaUsuaria As Integer, ByVal CdProgramaFidelidadeAdministradora As Integer, ByVal CPFCliente As String, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal VlTotal As Decimal, VlDesconto As Decimal, ByVal DsIdentificacaoVenda As String, ByVal DsIdentificacaoVendaConfirmacao As String, ByVal DsJSon As String, ByVal DsJSonConfirmacao As String, ByVal NoAndamentoAcumuloFidelidadeAdministadora As Integer) As Integer
        ' Stays 0 until an existing link or a new insert supplies a code. This value is both the
        ' key written to the link record and the function's result.
        Dim CdDescontoFidelidadeAdministradora As Integer = 0
        Try
            ' The lookup, the insert or update, and the link save all run in one new transaction
            ' and are kept together only if Complete is reached. No permission check is made.
            Using oTsTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()


                '*** Verifica se existe uma descontofidelidadeadministradora para uma nota ou saída
                Dim oDescontoFidelidadeAdministradoraNotaSaidaBO As DescontoFidelidadeAdministradoraNotaSaidaBO
                Dim oDescontoFidelidadeAdministradoraBO As DescontoFidelidadeAdministradoraBO

                ' First the link table is asked which discount, if any, is already tied to this
                ' user, note type and note number.
                oDescontoFidelidadeAdministradoraNotaSaidaBO = New DescontoFidelidadeAdministradoraNotaSaidaBO(BDados)
                With oDescontoFidelidadeAdministradoraNotaSaidaBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdTipoNF = CdTipoNF
                    .NoNota = NoNota
                    ._consultar()
                    ' A positive code reuses that discount, while 0 or less means a new discount
                    ' will be created below.
                    If .CdDescontoFidelidadeAdministradora > 0 Then
                        CdDescontoFidelidadeAdministradora = .CdDescontoFidelidadeAdministradora
                    End If
                End With

                ' A fresh BO keyed by user and the code found above, or 0 when no link exists.
                oDescontoFidelidadeAdministradoraBO = New DescontoFidelidadeAdministradoraBO(BDados)
                With oDescontoFidelidadeAdministradoraBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdDescontoFidelidadeAdministradora = CdDescontoFidelidadeAdministradora

                    ' Only an existing discount is loaded. Program and date are set just for a new
                    ' one, so an existing record keeps its program even if a different
                    ' CdProgramaFidelidadeAdministradora is passed.
                    If .CdDescontoFidelidadeAdministradora > 0 Then
                        'Se já existe então consulta
                        ._consultar()
                    Else
                        ' Used only when the discount is new.
                        .CdProgramaFidelidadeAdministradora = CdProgramaFidelidadeAdministradora
                        .DtDescontoFidelidadeAdministradora = Now
                    End If


                    ' A new sale identification also moves the record date to Now, even for an
                    ' existing record loaded above.
                    If DsIdentificacaoVenda <> String.Empty Then
                        .DsIdentificacaoVenda = DsIdentificacaoVenda
                        .DtDescontoFidelidadeAdministradora = Now
                    End If
                    If Not DsIdentificacaoVendaConfirmacao = String.Empty Then
                        .DsIdentificacaoVendaConfirmacao = DsIdentificacaoVendaConfirmacao
                    End If


                    ' The following fields follow one rule: empty strings and non-positive amounts
                    ' leave the current value untouched. For example, an existing VlCompra of 50
                    ' stays 50 when VlTotal is 0, and becomes 80 when VlTotal is 80.
                    If Not CPFCliente = String.Empty Then
                        .DsCPFCliente = CPFCliente
                    End If


                    ' Compared with 0D as a Decimal, so any amount above zero, however small,
                    ' replaces VlCompra.
                    If VlTotal > 0D Then
                        .VlCompra = VlTotal
                    End If

                    If VlDesconto > 0D Then
                        .VlDesconto = VlDesconto
                    End If

                    If Not DsJSon = String.Empty Then
                        .DsJSon = DsJSon
                    End If

                    If Not DsJSonConfirmacao = String.Empty Then
                        .DsJSonConfirmacao = DsJSonConfirmacao
                    End If

                    ' The status is the one field always overwritten, whatever the other inputs
                    ' hold.
                    .NoStatus = NoAndamentoAcumuloFidelidadeAdministadora

                    ' Insert when no code was found earlier, storing the returned value as the
                    ' code. Otherwise update the loaded record, and the code stays the one found
                    ' in the link table.
                    If .CdDescontoFidelidadeAdministradora = 0 Then
                        CdDescontoFidelidadeAdministradora = ._incluir()
                    Else
                        ._alterar()
                    End If
                End With

                ' The link object from the first lookup is refilled with the final code and the
                ' same note keys, then saved, so the note points at the discount just inserted or
                ' updated.
                With oDescontoFidelidadeAdministradoraNotaSaidaBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdDescontoFidelidadeAdministradora = CdDescontoFidelidadeAdministradora
                    .CdTipoNF = CdTipoNF
                    .NoNota = NoNota
                    ._salvar()
                End With

                ' Skipped on any exception above, in which case the insert or update and the link
                ' save are rolled back together.
                oTsTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        ' Example: a note already linked to discount 7 returns 7 after an update, while an
        ' unlinked note returns the value _incluir produced.
        Return CdDescontoFidelidadeAdministradora
    End Function

    ''' <summary>
    ''' Função que verifica se a Identificação do Desconto Fidelidade é referência de outro desconto já cadastrado.
    ''' Quando eh retornado algum outor registro, então significa que já fora concedida aquele desconto para outra nota.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdProgramaFidelidadeAdministradora"></param>
    ''' <param name="CPFCliente"></param>
    ''' <param name="CdAbastecimento"></param>
    ''' <param name="VlTotal"></param>
    ''' <param name="VlDesconto"></param>
    ''' <param name="DsIdentificacaoVenda"></param>
    ''' <param name="DsIdentificacaoVendaConfirmacao"></param>
    ''' <param name="DsJSon"></param>
    ''' <param name="DsJSonConfirmacao"></param>
    ''' <param name="NoAndamentoAcumuloFidelidadeAdministadora"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SalvarDescontoAbastecimentoPostoAki(ByVal CdPessoaUsuaria As Integer, ByVal CdProgramaFidelidadeAdministradora As Integer, ByVal CPFCliente As String, ByVal CdAbastecimento As Integer, ByVal VlTotal As Decimal, VlDesconto As Decimal, ByVal DsIdentificacaoVenda As String, ByVal DsIdentificacaoVendaConfirmacao As String, ByVal DsJSon As String, ByVal DsJSonConfirmacao As String, ByVal NoAndamentoAcumuloFidelidadeAdministadora As Integer) As Integer
        ' Same flow as SalvarDescontoNotaSaidaPostoAki, but the link is keyed by refuelling
        ' instead of note type and number.
        Dim CdDescontoFidelidadeAdministradora As Integer = 0
        Try
            Using oTsTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()


                '*** Verifica se existe uma descontofidelidadeadministradora para um abastecimento
                Dim oDescontoFidelidadeAdministradoraAbastecimentoBO As DescontoFidelidadeAdministradoraAbastecimentoBO
                Dim oDescontoFidelidadeAdministradoraBO As DescontoFidelidadeAdministradoraBO

                ' Looks up which discount, if any, is already tied to this user and refuelling.
                oDescontoFidelidadeAdministradoraAbastecimentoBO = New DescontoFidelidadeAdministradoraAbastecimentoBO(BDados)
                With oDescontoFidelidadeAdministradoraAbastecimentoBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdAbastecimento = CdAbastecimento
                    ._consultar()
                    ' A positive code makes the rest of the method update that discount rather
                    ' than insert one.
                    If .CdDescontoFidelidadeAdministradora > 0 Then
                        CdDescontoFidelidadeAdministradora = .CdDescontoFidelidadeAdministradora
                    End If
                End With

                oDescontoFidelidadeAdministradoraBO = New DescontoFidelidadeAdministradoraBO(BDados)
                With oDescontoFidelidadeAdministradoraBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdDescontoFidelidadeAdministradora = CdDescontoFidelidadeAdministradora

                    ' Only an existing discount is loaded from the database. A new one gets the
                    ' program and the current date.
                    If .CdDescontoFidelidadeAdministradora > 0 Then
                        'Se já existe então consulta
                        ._consultar()
                    Else
                        .CdProgramaFidelidadeAdministradora = CdProgramaFidelidadeAdministradora
                        .DtDescontoFidelidadeAdministradora = Now
                    End If


                    ' As in the note version, a non-empty sale identification also resets the
                    ' record date to Now.
                    If DsIdentificacaoVenda <> String.Empty Then
                        .DsIdentificacaoVenda = DsIdentificacaoVenda
                        .DtDescontoFidelidadeAdministradora = Now
                    End If
                    If Not DsIdentificacaoVendaConfirmacao = String.Empty Then
                        .DsIdentificacaoVendaConfirmacao = DsIdentificacaoVendaConfirmacao
                    End If


                    If Not CPFCliente = String.Empty Then
                        .DsCPFCliente = CPFCliente
                    End If


                    If VlTotal > 0D Then
                        .VlCompra = VlTotal
                    End If

                    If VlDesconto > 0D Then
                        .VlDesconto = VlDesconto
                    End If

                    If Not DsJSon = String.Empty Then
                        .DsJSon = DsJSon
                    End If

                    If Not DsJSonConfirmacao = String.Empty Then
                        .DsJSonConfirmacao = DsJSonConfirmacao
                    End If

                    ' Overwritten on every call. The other fields change only when the input is
                    ' non-empty or greater than zero.
                    .NoStatus = NoAndamentoAcumuloFidelidadeAdministadora

                    ' The code from _incluir replaces 0, so the link below receives the new
                    ' discount's code.
                    If .CdDescontoFidelidadeAdministradora = 0 Then
                        CdDescontoFidelidadeAdministradora = ._incluir()
                    Else
                        ._alterar()
                    End If
                End With

                With oDescontoFidelidadeAdministradoraAbastecimentoBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdDescontoFidelidadeAdministradora = CdDescontoFidelidadeAdministradora
                    .CdAbastecimento = CdAbastecimento
                    ' This test is "not zero", whereas the discount record used "greater than
                    ' zero". A VlDesconto of -1 is stored here as VlDescontoPorUnidade but leaves
                    ' the record's VlDesconto unchanged. Zero leaves VlDescontoPorUnidade as the
                    ' link object currently holds it.
                    If VlDesconto <> 0D Then
                        .VlDescontoPorUnidade = VlDesconto
                    End If
                    ' Saved in the same transaction as the discount record, so both are kept or
                    ' both are rolled back.
                    ._salvar()
                End With

                oTsTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        ' The code of the existing or newly inserted discount linked to this refuelling.
        Return CdDescontoFidelidadeAdministradora
    End Function


    ''' <summary>
    ''' Consulta Programa Fidelidade Administradora
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdProgramaFidelidadeAdministradora"></param>
    ''' <param name="CdTipoNF"></param>
    ''' <param name="NoNota"></param>
    ''' <param name="CdAbastecimento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConsultarDescontoFidelidadeAdministradoraEmAndamento(ByVal CdPessoaUsuaria As Integer, ByVal CdProgramaFidelidadeAdministradora As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdAbastecimento As Integer) As List(Of DescontoFidelidadeAdministradoraBO)
        ' The DAL chooses the in-progress rows. This method maps them with the same defaults as
        ' Consultar, -1 for No_BDFezAtualizacao included.
        Dim oDAL As IDescontoFidelidadeAdministradoraDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraDAL()
        Dim oReader As Common.DbDataReader = Nothing

        Dim oDescontoFidelidadeAdministradoraBO As New List(Of DescontoFidelidadeAdministradoraBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' All five filters are passed as given; none of them is optional here.
            oReader = oDAL._consultarDescontoFidelidadeAdministradoraEmAndamento(BDados, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora, CdTipoNF, NoNota, CdAbastecimento)


            '
            ' Enquanto tiver linhas, pega todos os valores e adiciona na coleção
            '
            Do While oReader.Read()
                ' Each in-progress row becomes a BO bound to this BP's BDados.
                Dim obj As New DescontoFidelidadeAdministradoraBO(BDados)

                With obj
                    If oReader("Cd_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = oReader("Cd_DescontoFidelidadeAdministradora")
                    Else
                        .CdDescontoFidelidadeAdministradora = 0
                    End If

                    If oReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = oReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If oReader("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdProgramaFidelidadeAdministradora = oReader("Cd_ProgramaFidelidadeAdministradora")
                    Else
                        .CdProgramaFidelidadeAdministradora = 0
                    End If

                    If oReader("Ds_CPFCliente") IsNot DBNull.Value Then
                        .DsCPFCliente = oReader("Ds_CPFCliente")
                    Else
                        .DsCPFCliente = String.Empty
                    End If

                    If oReader("Ds_IdentificacaoVenda") IsNot DBNull.Value Then
                        .DsIdentificacaoVenda = oReader("Ds_IdentificacaoVenda")
                    Else
                        .DsIdentificacaoVenda = String.Empty
                    End If

                    If oReader("Ds_JSon") IsNot DBNull.Value Then
                        .DsJSon = oReader("Ds_JSon")
                    Else
                        .DsJSon = String.Empty
                    End If

                    If oReader("Dt_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .DtDescontoFidelidadeAdministradora = oReader("Dt_DescontoFidelidadeAdministradora")
                    Else
                        .DtDescontoFidelidadeAdministradora = New Date
                    End If

                    If oReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = oReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If oReader("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = oReader("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If

                    If oReader("No_Status") IsNot DBNull.Value Then
                        .NoStatus = oReader("No_Status")
                    Else
                        .NoStatus = 0
                    End If

                    If oReader("Vl_Compra") IsNot DBNull.Value Then
                        .VlCompra = oReader("Vl_Compra")
                    Else
                        .VlCompra = 0
                    End If

                    If oReader("Vl_Desconto") IsNot DBNull.Value Then
                        .VlDesconto = oReader("Vl_Desconto")
                    Else
                        .VlDesconto = 0
                    End If

                    If oReader("Ds_JSonConfirmacao") IsNot DBNull.Value Then
                        .DsJSonConfirmacao = oReader("Ds_JSonConfirmacao")
                    Else
                        .DsJSonConfirmacao = String.Empty
                    End If

                    If oReader("Ds_IdentificacaoVendaConfirmacao") IsNot DBNull.Value Then
                        .DsIdentificacaoVendaConfirmacao = oReader("Ds_IdentificacaoVendaConfirmacao")
                    Else
                        .DsIdentificacaoVendaConfirmacao = String.Empty
                    End If

                    If oReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = oReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Rows keep the DAL's order, and an empty result gives an empty list.
                oDescontoFidelidadeAdministradoraBO.Add(obj)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader, and both run on success and on failure.
            BDados.FecharConexao()
            If oReader IsNot Nothing Then
                oReader.Close()
            End If
        End Try

        ' Never Nothing: an empty list when nothing is in progress.
        Return oDescontoFidelidadeAdministradoraBO

    End Function

    ''' <summary>
    ''' Salva o cancelamento do desconto fidelidade administradora
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdDescontoFidelidadeAdministradora"></param>
    ''' <param name="NoAndamentoAcumuloFidelidadeAdministadora"></param>
    ''' <remarks></remarks>
    Public Sub SalvarCancelamentoPostoAki(ByVal CdPessoaUsuaria As Integer, ByVal CdDescontoFidelidadeAdministradora As Integer, ByVal NoAndamentoAcumuloFidelidadeAdministadora As Integer)
        ' Marks a discount as cancelled with the status passed, then converts its receipt into
        ' cash. No permission check is made, and one TransactionScope wraps the two steps here.
        Dim oDescontoFidelidadeAdministradoraBO As DescontoFidelidadeAdministradoraBO
        Try
            Using oTsTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
            ' Opened after the scope is created, so both steps below run while the new transaction
            ' exists.
            BDados.AbrirConexao()

            oDescontoFidelidadeAdministradoraBO = New DescontoFidelidadeAdministradoraBO(BDados)
            With oDescontoFidelidadeAdministradoraBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdDescontoFidelidadeAdministradora = CdDescontoFidelidadeAdministradora
                ' Loads the record by user and code. NoStatus is assigned afterwards, so whatever
                ' _consultar fills in cannot replace the status passed to this method.
                ._consultar()
                .NoStatus = NoAndamentoAcumuloFidelidadeAdministadora
                ' The update writes the loaded record back with the new status.
                ._alterar()
            End With

            ' Realiza a tranformação do desconto do recebimento da transação para dinheiro
            ' Para pode lançar o dinheiro no caixa
            Me._recebimentoBP()._transformarRecebimentoDaTransacaoParaDinheiro(CdPessoaUsuaria, CdDescontoFidelidadeAdministradora)

            ' Reached only after the receipt conversion succeeds. If that conversion throws, the
            ' status change is rolled back with it.
            oTsTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs even when the transaction fails, so the connection never stays open after this
            ' method.
            BDados.FecharConexao()
        End Try
    End Sub

#Region "Verifica se o cliente já recebeu um desconto em determinado mês por programa fidelidade do posto aki"
    ''' <summary>
    ''' Public wrapper that opens the connection around the Friend query. No permission check is
    ''' made.
    ''' </summary>
    Public Function ObterDescontoPorMesOuDiaPorCPF(DsCPFCliente As String, ByVal DtConsulta As Date, ByVal IcIncluirDia As Boolean) As Integer
        Try
            BDados.AbrirConexao()
            ' The connection is still open when the Friend method runs, and Finally closes it
            ' after the value is returned.
            Return _obterDescontoPorMesOuDiaPorCPF(DsCPFCliente, DtConsulta, IcIncluirDia)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Needs the connection already open, as ObterDescontoPorMesOuDiaPorCPF does before calling it.
    ''' </summary>
    Friend Function _obterDescontoPorMesOuDiaPorCPF(DsCPFCliente As String, ByVal DtConsulta As Date, ByVal IcIncluirDia As Boolean) As Integer
        Dim oDAL As IDescontoFidelidadeAdministradoraDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraDAL()
        ' CPF, date and the day flag are passed unchanged. The DAL decides whether IcIncluirDia
        ' narrows the count from the month to the single day.
        Return oDAL._obterDescontoPorMesOuDiaPorCPF(BDados, DsCPFCliente, DtConsulta, IcIncluirDia)
    End Function

#End Region

End Class
