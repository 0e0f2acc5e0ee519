' Reads, creates, changes and deletes ConsumoComandaEletronicaBO records through a BancoDeDados
' connection and a DAL obtained from FabricaDeDados. Each public method follows one pattern: open
' the connection, pass the operation name to _acessoPermitido, do the work, then close the
' connection in Finally. Reads map the rows of an IConsumoComandaEletronicaDAL reader field by
' field into BO instances. Writes are carried out by the BO itself, after DefinirBDados hands it
' this instance's connection. Both Salvar and Excluir overloads run their work inside a new
' TransactionScope, and the Friend _consultar and _obter variants leave opening and closing the
' connection to the caller.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class ConsumoComandaEletronicaBP
    ''' <summary>
    ''' Connection wrapper that is passed to every BO this class creates or saves. Only the
    ''' constructors set it, and it stays Nothing when the module given is not one of those listed.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every access check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    'delegates
    Public Delegate Sub AndamentoConsumoComandaEletronicaEventHandler(ByVal DsAndamento As String)


    'Eventos
    Public Event AndamentoConsumoComandaEletronica As AndamentoConsumoComandaEletronicaEventHandler

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ConsumoComandaEletronicaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each Case builds a BancoDeDados with the same DsConexao argument, so the branches differ
    ''' only in the module they pass through.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' There is no Case Else. A module value not listed here leaves _BDados as Nothing, and the
        ' first method that calls BDados.AbrirConexao then fails.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Auditoria
                Me._BDados = New BancoDeDados(NoModuloSistema:=Enumerador.ModuloSistema.Auditoria, DsConexao:="")
            Case Enumerador.ModuloSistema.Estoque
                Me._BDados = New BancoDeDados(NoModuloSistema:=Enumerador.ModuloSistema.Estoque, DsConexao:="")
            Case Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(NoModuloSistema:=Enumerador.ModuloSistema.Financeiro, DsConexao:="")
            Case Enumerador.ModuloSistema.Contabil
                Me._BDados = New BancoDeDados(NoModuloSistema:=Enumerador.ModuloSistema.Contabil, DsConexao:="")
            Case Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(NoModuloSistema:=Enumerador.ModuloSistema.Fiscal, DsConexao:="")
            Case Enumerador.ModuloSistema.Geral
                Me._BDados = New BancoDeDados(NoModuloSistema:=Enumerador.ModuloSistema.Geral, DsConexao:="")
            Case Enumerador.ModuloSistema.DataWarehouser
                Me._BDados = New BancoDeDados(NoModuloSistema:=Enumerador.ModuloSistema.DataWarehouser, DsConexao:="")
            Case Enumerador.ModuloSistema.TI
                Me._BDados = New BancoDeDados(NoModuloSistema:=Enumerador.ModuloSistema.TI, DsConexao:="")
            Case Enumerador.ModuloSistema.PontoDeVenda
                Me._BDados = New BancoDeDados(NoModuloSistema:=Enumerador.ModuloSistema.PontoDeVenda, DsConexao:="")

        End Select
        ' The user is stored whether or not a module branch matched.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados supplied by code in the same assembly, so this instance works on that
    ''' connection instead of creating its own. This fits _consultar and _obter, which expect the
    ''' connection to be open already.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            usuarioVO = Me._usuarioVO
        End Get
    End Property


 
    ''' <summary>
    ''' Returns one BO per reader row, in reader order, each bound to this instance's BancoDeDados.
    ''' When no row comes back the result is an empty list, not Nothing. The three filters default
    ''' to 0 and reach the DAL unchanged, so the DAL decides how a 0 is treated.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                     Optional ByVal NoComandaEletronica As Int32 = 0, _
                     Optional ByVal NoConsumoComandaEletronica As Int32 = 0) As List(Of ConsumoComandaEletronicaBO)        
        ' The DAL is requested from FabricaDeDados on each call rather than kept in a field.
        Dim ConsumoComandaEletronicaDAL As IConsumoComandaEletronicaDAL = FabricaDeDados.FabricarConsumoComandaEletronicaDAL
        Dim DReader As System.Data.Common.DbDataReader = Nothing
        Dim ConsumoComandaEletronicaBO As New List(Of ConsumoComandaEletronicaBO)
        Try

            ' The connection is opened before the access check because _acessoPermitido loads the
            ' user through Contexto._obterUsuario with this same BancoDeDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DReader = ConsumoComandaEletronicaDAL._consultar(Me.BDados, CdPessoaUsuaria, NoComandaEletronica, NoConsumoComandaEletronica)
            While DReader.Read()
                ' Each new BO is given this instance's BancoDeDados at construction.
                Dim ConsumoComandaEletronicaBOTmp As New ConsumoComandaEletronicaBO(Me.BDados)
                With ConsumoComandaEletronicaBOTmp
                    ' A DBNull column gets a fixed default, so callers never see DBNull: 0 for
                    ' numbers, False for Ic_Sincronizado, Nothing for Dt_Emissao and String.Empty
                    ' for text. For example, a row with Cd_Produto 12 and a NULL No_CupomFiscal
                    ' gives CdProduto 12 and NoCupomFiscal 0.
                    If Not DReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = DReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not DReader("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = DReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    ' Assigning Nothing gives DtEmissao the default value of whatever type that
                    ' property has.
                    If Not DReader("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = DReader("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not DReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DReader("No_Andamento") Is DBNull.Value Then
                        .NoAndamento = DReader("No_Andamento")
                    Else
                        .NoAndamento = 0
                    End If
                    If Not DReader("No_ComandaEletronica") Is DBNull.Value Then
                        .NoComandaEletronica = DReader("No_ComandaEletronica")
                    Else
                        .NoComandaEletronica = 0
                    End If
                    If Not DReader("No_ConsumoComandaEletronica") Is DBNull.Value Then
                        .NoConsumoComandaEletronica = DReader("No_ConsumoComandaEletronica")
                    Else
                        .NoConsumoComandaEletronica = 0
                    End If
                    If Not DReader("No_CupomFiscal") Is DBNull.Value Then
                        .NoCupomFiscal = DReader("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If
                    If Not DReader("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = DReader("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If Not DReader("No_Item") Is DBNull.Value Then
                        .NoItem = DReader("No_Item")
                    Else
                        .NoItem = 0
                    End If
                    If Not DReader("Qt_Unidade") Is DBNull.Value Then
                        .QtUnidade = DReader("Qt_Unidade")
                    Else
                        .QtUnidade = 0.00
                    End If

                    If Not DReader("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = DReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not DReader("Ds_Andamento") Is DBNull.Value Then
                        .DsAndamento = DReader("Ds_Andamento")
                    Else
                        .DsAndamento = String.Empty
                    End If

                    If Not DReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' The BO is added only after every field has been filled, so a failing column
                ' conversion leaves that row out and ends the whole call with the exception.
                ConsumoComandaEletronicaBO.Add(ConsumoComandaEletronicaBOTmp)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure. The connection is closed first, then the reader.
            ' DReader is still Nothing when the failure comes before the DAL call, for example
            ' when the access check throws, and in that case only the connection is closed.
            Me.BDados.FecharConexao()
            If DReader IsNot Nothing Then DReader.Close()

        End Try

        Return ConsumoComandaEletronicaBO

    End Function

    ''' <summary>
    ''' Uses the same column mapping as Consultar. It returns a BO for the first row only, or
    ''' Nothing when the reader yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef NoComandaEletronica As Int32, ByRef NoConsumoComandaEletronica As Int32) As ConsumoComandaEletronicaBO             
        ' At least one key must be non-zero. Obter(0, 0, 0) throws before any connection is
        ' opened, while Obter(0, 5, 0) passes this guard.
        If CdPessoaUsuaria = 0 And NoComandaEletronica = 0 And NoConsumoComandaEletronica = 0  Then Throw New Exception("Erro na consulta da ConsumoComandaEletronica, não foi informado o código para pesquisa")

        Dim ConsumoComandaEletronicaDAL As IConsumoComandaEletronicaDAL = FabricaDeDados.FabricarConsumoComandaEletronicaDAL
        Dim DReader As System.Data.Common.DbDataReader
        Dim ConsumoComandaEletronicaBO As ConsumoComandaEletronicaBO = Nothing
        Try
            ' Opened before the access check for the same reason as in Consultar.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DReader = ConsumoComandaEletronicaDAL._obter(Me.BDados, CdPessoaUsuaria, NoComandaEletronica, NoConsumoComandaEletronica)

            ' Only one Read is made, so any rows after the first are ignored.
            If DReader.Read Then
                Dim ConsumoComandaEletronicaBOTmp As New ConsumoComandaEletronicaBO(Me.BDados)
                With ConsumoComandaEletronicaBOTmp
                    If Not DReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = DReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not DReader("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = DReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If Not DReader("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = DReader("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not DReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DReader("No_Andamento") Is DBNull.Value Then
                        .NoAndamento = DReader("No_Andamento")
                    Else
                        .NoAndamento = 0
                    End If
                    If Not DReader("No_ComandaEletronica") Is DBNull.Value Then
                        .NoComandaEletronica = DReader("No_ComandaEletronica")
                    Else
                        .NoComandaEletronica = 0
                    End If
                    If Not DReader("No_ConsumoComandaEletronica") Is DBNull.Value Then
                        .NoConsumoComandaEletronica = DReader("No_ConsumoComandaEletronica")
                    Else
                        .NoConsumoComandaEletronica = 0
                    End If
                    If Not DReader("No_CupomFiscal") Is DBNull.Value Then
                        .NoCupomFiscal = DReader("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If
                    If Not DReader("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = DReader("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If Not DReader("No_Item") Is DBNull.Value Then
                        .NoItem = DReader("No_Item")
                    Else
                        .NoItem = 0
                    End If
                    If Not DReader("Qt_Unidade") Is DBNull.Value Then
                        .QtUnidade = DReader("Qt_Unidade")
                    Else
                        .QtUnidade = 0.00
                    End If

                    If Not DReader("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = DReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not DReader("Ds_Andamento") Is DBNull.Value Then
                        .DsAndamento = DReader("Ds_Andamento")
                    Else
                        .DsAndamento = String.Empty
                    End If

                    If Not DReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ConsumoComandaEletronicaBO = ConsumoComandaEletronicaBOTmp
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader, as in Consultar.
            Me.BDados.FecharConexao()
            If DReader IsNot Nothing Then DReader.Close()
        End Try

        ' Nothing here means the keys matched no row. It is not an error.
        Return ConsumoComandaEletronicaBO
    End Function
 
    ''' <summary>
    ''' Same access check and mapping as Consultar, but it neither opens nor closes the connection.
    ''' The caller must have BDados open before calling and stays responsible for closing it, which
    ''' lets several reads share one open connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                     Optional ByVal NoComandaEletronica As Int32 = 0, _
                     Optional ByVal NoConsumoComandaEletronica As Int32 = 0) As List(Of ConsumoComandaEletronicaBO)
        Dim ConsumoComandaEletronicaDAL As IConsumoComandaEletronicaDAL = FabricaDeDados.FabricarConsumoComandaEletronicaDAL
        Dim DReader As System.Data.Common.DbDataReader = Nothing
        Dim ConsumoComandaEletronicaBO As New List(Of ConsumoComandaEletronicaBO)
        Try

            ' Contexto._obterUsuario inside the check also uses BDados, so it too depends on the
            ' connection the caller opened.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            ' Runs on whatever connection state the caller left, including any TransactionScope
            ' the caller has active.
            DReader = ConsumoComandaEletronicaDAL._consultar(Me.BDados, CdPessoaUsuaria, NoComandaEletronica, NoConsumoComandaEletronica)
            While DReader.Read()
                Dim ConsumoComandaEletronicaBOTmp As New ConsumoComandaEletronicaBO(Me.BDados)
                With ConsumoComandaEletronicaBOTmp
                    If Not DReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = DReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not DReader("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = DReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If Not DReader("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = DReader("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not DReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DReader("No_Andamento") Is DBNull.Value Then
                        .NoAndamento = DReader("No_Andamento")
                    Else
                        .NoAndamento = 0
                    End If
                    If Not DReader("No_ComandaEletronica") Is DBNull.Value Then
                        .NoComandaEletronica = DReader("No_ComandaEletronica")
                    Else
                        .NoComandaEletronica = 0
                    End If
                    If Not DReader("No_ConsumoComandaEletronica") Is DBNull.Value Then
                        .NoConsumoComandaEletronica = DReader("No_ConsumoComandaEletronica")
                    Else
                        .NoConsumoComandaEletronica = 0
                    End If
                    If Not DReader("No_CupomFiscal") Is DBNull.Value Then
                        .NoCupomFiscal = DReader("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If
                    If Not DReader("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = DReader("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If Not DReader("No_Item") Is DBNull.Value Then
                        .NoItem = DReader("No_Item")
                    Else
                        .NoItem = 0
                    End If
                    If Not DReader("Qt_Unidade") Is DBNull.Value Then
                        .QtUnidade = DReader("Qt_Unidade")
                    Else
                        .QtUnidade = 0.00
                    End If

                    If Not DReader("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = DReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not DReader("Ds_Andamento") Is DBNull.Value Then
                        .DsAndamento = DReader("Ds_Andamento")
                    Else
                        .DsAndamento = String.Empty
                    End If

                    If Not DReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ConsumoComandaEletronicaBO.Add(ConsumoComandaEletronicaBOTmp)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection is left as the caller had it.
            If DReader IsNot Nothing Then DReader.Close()

        End Try

        Return ConsumoComandaEletronicaBO

    End Function

    ''' <summary>
    ''' Friend counterpart of Obter. It has the same zero-key guard and the same
    ''' first-row-or-Nothing result, and it relies on the caller for opening and closing the
    ''' connection.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef NoComandaEletronica As Int32, ByRef NoConsumoComandaEletronica As Int32) As ConsumoComandaEletronicaBO        
        ' The guard runs before the access check, so an all-zero call throws without touching the
        ' database.
        If CdPessoaUsuaria = 0 And NoComandaEletronica = 0 And NoConsumoComandaEletronica = 0 Then Throw New Exception("Erro na consulta da ConsumoComandaEletronica, não foi informado o código para pesquisa")

        Dim ConsumoComandaEletronicaDAL As IConsumoComandaEletronicaDAL = FabricaDeDados.FabricarConsumoComandaEletronicaDAL
        Dim DReader As System.Data.Common.DbDataReader
        Dim ConsumoComandaEletronicaBO As ConsumoComandaEletronicaBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Executes on the caller's open connection.
            DReader = ConsumoComandaEletronicaDAL._obter(Me.BDados, CdPessoaUsuaria, NoComandaEletronica, NoConsumoComandaEletronica)

            If DReader.Read Then
                Dim ConsumoComandaEletronicaBOTmp As New ConsumoComandaEletronicaBO(Me.BDados)
                With ConsumoComandaEletronicaBOTmp
                    If Not DReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = DReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not DReader("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = DReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If Not DReader("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = DReader("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not DReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DReader("No_Andamento") Is DBNull.Value Then
                        .NoAndamento = DReader("No_Andamento")
                    Else
                        .NoAndamento = 0
                    End If
                    If Not DReader("No_ComandaEletronica") Is DBNull.Value Then
                        .NoComandaEletronica = DReader("No_ComandaEletronica")
                    Else
                        .NoComandaEletronica = 0
                    End If
                    If Not DReader("No_ConsumoComandaEletronica") Is DBNull.Value Then
                        .NoConsumoComandaEletronica = DReader("No_ConsumoComandaEletronica")
                    Else
                        .NoConsumoComandaEletronica = 0
                    End If
                    If Not DReader("No_CupomFiscal") Is DBNull.Value Then
                        .NoCupomFiscal = DReader("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If
                    If Not DReader("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = DReader("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If Not DReader("No_Item") Is DBNull.Value Then
                        .NoItem = DReader("No_Item")
                    Else
                        .NoItem = 0
                    End If
                    If Not DReader("Qt_Unidade") Is DBNull.Value Then
                        .QtUnidade = DReader("Qt_Unidade")
                    Else
                        .QtUnidade = 0.00
                    End If

                    If Not DReader("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = DReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not DReader("Ds_Andamento") Is DBNull.Value Then
                        .DsAndamento = DReader("Ds_Andamento")
                    Else
                        .DsAndamento = String.Empty
                    End If

                    If Not DReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ConsumoComandaEletronicaBO = ConsumoComandaEletronicaBOTmp
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection stays open for the caller.
            If DReader IsNot Nothing Then DReader.Close()

        End Try

        Return ConsumoComandaEletronicaBO
    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all in one new transaction. With three
    ''' items of which one was changed, _salvar runs once. Unchanged items are neither given the
    ''' connection nor saved.
    ''' </summary>
    Public Sub Salvar(ByRef ConsumoComandaEletronicaBO As List(Of ConsumoComandaEletronicaBO))
        Dim ConsumoComandaEletronica As ConsumoComandaEletronicaBO
        Try
            ' The permission check runs on its own short-lived connection outside the transaction.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closing here makes the connection opened inside the scope a fresh one, opened while
            ' the new transaction is ambient.
            Me.BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even if the caller already has one, so
            ' this save commits or aborts regardless of the caller's transaction.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each ConsumoComandaEletronica In ConsumoComandaEletronicaBO
                    
                    If ConsumoComandaEletronica.FoiAtualizado Then
                        ' The BO gets this instance's connection just before saving, so _salvar
                        ' works on the connection opened inside the scope.
                        ConsumoComandaEletronica.DefinirBDados(Me.BDados)
                        ConsumoComandaEletronica._salvar()
                    End If
                    
                Next

                ' Complete is reached only after every loop iteration has succeeded. Leaving the
                ' Using block through an exception disposes the scope without Complete, which
                ' aborts the transaction.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on every path, including when the permission check throws before the scope
            ' exists.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the list overload, but for one BO. It calls _salvar without looking at
    ''' FoiAtualizado, so an unchanged BO is still saved.
    ''' </summary>
    Public Sub Salvar(ByRef ConsumoComandaEletronicaBO As ConsumoComandaEletronicaBO) 
        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                ' The connection is attached after it has been opened inside the scope, so the
                ' save runs on the transactional connection.
                ConsumoComandaEletronicaBO.DefinirBDados(Me.BDados)

                ConsumoComandaEletronicaBO._salvar()
                ' If _salvar throws, Complete is skipped and the transaction is aborted when the
                ' scope is disposed.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty BO bound to BDados after the Incluir permission check. Finally closes the
    ''' connection before the caller receives the object, so the BO refers to a closed BancoDeDados
    ''' until Incluir, Alterar or Salvar hands it the connection again through DefinirBDados.
    ''' </summary>
    Public Function Novo() As ConsumoComandaEletronicaBO

        Try

            Me.BDados.AbrirConexao()

            ' The connection is opened only so that the user lookup inside the check can run.
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ConsumoComandaEletronicaBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever the BO's _incluir returns, as Int32. Unlike Salvar it opens no
    ''' TransactionScope: the insert runs directly on the connection opened here, which Finally
    ''' closes whether the insert succeeds or throws.
    ''' </summary>
    Public Function Incluir(ByRef ConsumoComandaEletronica As ConsumoComandaEletronicaBO) As Int32
        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Rebinding is needed because a BO from Novo or from a read still refers to the
            ' connection state of that earlier call.
            ConsumoComandaEletronica.DefinirBDados(Me.BDados)
            ' The connection stays open while _incluir runs, because Finally runs only after the
            ' Return value has been computed.
            Return ConsumoComandaEletronica._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Incluir, but it checks the Alterar permission and calls _alterar, with no
    ''' result and no TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef ConsumoComandaEletronica As ConsumoComandaEletronicaBO) 
        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The BO is rebound to the connection opened just above before it updates itself.
            ConsumoComandaEletronica.DefinirBDados(Me.BDados)
            ConsumoComandaEletronica._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list in one new transaction, with no FoiAtualizado filter. If the
    ''' third of five deletions throws, Complete is never reached and the transaction covering the
    ''' earlier two is aborted. IcSincronizando has a default so existing callers may omit it.
    ''' </summary>
    Public Sub Excluir(ByRef ConsumoComandaEletronicaBO As List(Of ConsumoComandaEletronicaBO), Optional ByVal IcSincronizando As Boolean = False)
        Dim ConsumoComandaEletronica As ConsumoComandaEletronicaBO
        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' As in Salvar, the check connection is closed so that a fresh connection can be
            ' opened once the new transaction is ambient.
            Me.BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each ConsumoComandaEletronica In ConsumoComandaEletronicaBO

                    ' Each item gets the same connection, so all deletions run inside the one
                    ' scope.
                    ConsumoComandaEletronica.DefinirBDados(Me.BDados)
                    ConsumoComandaEletronica._excluir()

                Next

                ' Reached only when every _excluir has succeeded.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item version of the list overload. It uses the same permission check, the same
    ''' RequiresNew transaction and one _excluir call.
    ''' </summary>
    Public Sub Excluir(ByRef ConsumoComandaEletronicaBO As ConsumoComandaEletronicaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ConsumoComandaEletronicaBO.DefinirBDados(Me.BDados)
                ' If _excluir throws, the scope is disposed without Complete and the transaction
                ' is aborted.
                ConsumoComandaEletronicaBO._excluir()
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for each of the five operation names it knows and throws ErroGenericoException
    ''' for any other name, so it never returns False. The If Not checks in the callers therefore
    ''' throw only when this method itself throws. Callers open BDados before calling.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False

        ' The user is loaded through Contexto before the name is examined. Any failure in that
        ' lookup therefore surfaces even for a known operation name.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Imprimir"
                AcessoPermitido = True
            Case Else
                ' An operation name outside the five listed, such as a misspelled one passed by a
                ' new caller, ends here as an exception rather than as a False result.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return AcessoPermitido

    End Function

End Class
