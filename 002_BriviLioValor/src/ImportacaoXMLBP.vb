' Turns electronic invoice XML into business records and keeps the table of imported invoice rows.
' The record operations (query, get, save, new, include, change, delete) each open the shared
' BancoDeDados, pass _acessoPermitido, and close the connection in a Finally block. Multi-row
' writes run inside a TransactionScope with RequiresNew, so an exception before Complete leaves
' none of those rows committed. SalvarGerarEntrada builds an incoming note, its items, payables
' and discharges from an already parsed import, while SalvarNotaSaida and SalvarNotaSaidaJetOil
' check each file's model code, walk the XML tree into a NotaSaidaBO and its items, and save them.
' Helper business objects are created lazily, cached on the instance and reused between calls.
Imports System.Xml
Imports System.IO
Imports BriviLio.Valor.Comum
Imports System.Transactions


''' <summary>
''' Holds one BancoDeDados and one UsuarioVO for its whole life. Every business object and process
''' object it creates receives this same BancoDeDados, so their reads and writes go through the
''' database object that this class opens and closes.
''' </summary>
Public Class ImportacaoXMLBP
    ''' <summary>
    ''' Set only by a constructor and never replaced afterwards. Each business object built here,
    ''' and each one passed in for saving, is bound to this instance through DefinirBDados or its
    ''' constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to the permission lookup in _acessoPermitido and to every process object made by the
    ''' factory methods near the end of the class.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#Region " Construtor "
    ''' <summary>
    ''' Always throws, so the only ways to build an instance are the module constructor or the
    ''' Friend constructor that shares an existing BancoDeDados.
    ''' </summary>
    Sub New() 'Sobrecarga para evitar padrão
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ImportacaoXMLBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Creates a BancoDeDados for the chosen module, always with an empty second argument. Every
    ''' listed module maps to itself. A module value not listed in the Select leaves _BDados as
    ''' Nothing, and the first method that then calls BDados.AbrirConexao throws
    ''' NullReferenceException.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Varejo
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Varejo, "")
            Case Enumerador.ModuloSistema.Administrativo
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Administrativo, "")
            Case Enumerador.ModuloSistema.SMP
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SMP, "")
            Case Enumerador.ModuloSistema.FrenteCaixa
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FrenteCaixa, "")
            Case Enumerador.ModuloSistema.Posto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Posto, "")
            Case Enumerador.ModuloSistema.Clinica
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Clinica, "")
            Case Enumerador.ModuloSistema.Default
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Default, "")
            Case Enumerador.ModuloSistema.ControleRabbit
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleRabbit, "")
            Case Enumerador.ModuloSistema.ControleGas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleGas, "")
            Case Enumerador.ModuloSistema.Saude
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Saude, "")
            Case Enumerador.ModuloSistema.Servicos
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Servicos, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares the caller's BancoDeDados instead of creating a new one, so this class works through
    ''' the same database object as the code that made it. ByRef is used only for reading here;
    ''' neither argument is reassigned.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub


#End Region

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoImportacaoXML(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns one ImportacaoXMLBO per row from the data layer, or an empty list when no rows
    ''' match. The filter defaults (0, empty string, Nothing dates) are passed through unchanged,
    ''' and the data layer decides how they narrow the query. The method opens and closes the
    ''' connection itself, unlike _consultar.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaRemetente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsChaveNfe As String = "",
                        Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoNota As Integer = 0) As List(Of ImportacaoXMLBO)

        Dim ImportacaoXMLDAL As IImportacaoXMLDAL = FabricaDeDados.FabricarImportacaoXMLDAL
        Dim drImportacaoXML As System.Data.Common.DbDataReader = Nothing
        Dim ImportacaoXMLBOList As New List(Of ImportacaoXMLBO)
        Try
            BDados.AbrirConexao()
            ' The permission check runs after AbrirConexao because _acessoPermitido loads the user
            ' through BDados, which needs the open connection.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drImportacaoXML = ImportacaoXMLDAL._consultar(BDados, CdPessoaRemetente, CdPessoaUsuaria, DsChaveNfe, DtEmissaoInicial, DtEmissaoFinal, NoNota)
            While drImportacaoXML.Read()
                ' Each row gets its own business object bound to BDados, so a later _salvar on it
                ' goes through this instance's database object.
                Dim ImportacaoXMLBO As New ImportacaoXMLBO(BDados)
                With ImportacaoXMLBO
                    ' Every nullable column follows the same rule. DBNull becomes Nothing, which
                    ' VB turns into the property type's default: 0 for numbers and Date.MinValue
                    ' for dates. Ds_ChaveNfe becomes String.Empty instead, so callers can compare
                    ' the key to an empty string without a null check.
                    If Not drImportacaoXML("Cd_PessoaRemetente") Is DBNull.Value Then
                        .CdPessoaRemetente = drImportacaoXML("Cd_PessoaRemetente")
                    Else
                        .CdPessoaRemetente = Nothing
                    End If
                    If Not drImportacaoXML("Cd_PessoaTransportador") Is DBNull.Value Then
                        .CdPessoaTransportador = drImportacaoXML("Cd_PessoaTransportador")
                    Else
                        .CdPessoaTransportador = Nothing
                    End If
                    If Not drImportacaoXML("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = drImportacaoXML("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not drImportacaoXML("Ds_ChaveNfe") Is DBNull.Value Then
                        .DsChaveNfe = drImportacaoXML("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If Not drImportacaoXML("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = drImportacaoXML("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not drImportacaoXML("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drImportacaoXML("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not drImportacaoXML("No_Nota") Is DBNull.Value Then
                        .NoNota = drImportacaoXML("No_Nota")
                    Else
                        .NoNota = Nothing
                    End If
                    If Not drImportacaoXML("Vl_Total") Is DBNull.Value Then
                        .VlTotal = drImportacaoXML("Vl_Total")
                    Else
                        .VlTotal = Nothing
                    End If
                    If Not drImportacaoXML("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drImportacaoXML("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ' Rows are appended in the order the reader returns them, so the list keeps the
                ' data layer's ordering.
                ImportacaoXMLBOList.Add(ImportacaoXMLBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether the loop finished or threw. The connection and the reader are released
            ' before the list is returned, so callers receive detached objects.
            BDados.FecharConexao()
            If Not drImportacaoXML Is Nothing Then drImportacaoXML.Close()
        End Try

        Return ImportacaoXMLBOList
    End Function

    ''' <summary>
    ''' Finds a single import row by user code and/or invoice key. It returns the first row read, or
    ''' Nothing when the data layer returns no rows.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String) As ImportacaoXMLBO
        ' For an Integer, comparing to Nothing is the same as comparing to 0, and And evaluates
        ' both sides. The call throws only when both are missing. For example, (0, "") throws,
        ' while (0, "some key") and (7, "") both go on to query.
        If CdPessoaUsuaria = Nothing And DsChaveNfe = String.Empty Then
            Throw New Exception("Erro na consulta da ImportacaoXML, não foi informado o código para pesquisa")
        End If

        Dim ImportacaoXMLDAL As IImportacaoXMLDAL = FabricaDeDados.FabricarImportacaoXMLDAL
        Dim drImportacaoXML As System.Data.Common.DbDataReader
        Dim ImportacaoXMLEncontradoBO As ImportacaoXMLBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drImportacaoXML = ImportacaoXMLDAL._obter(BDados, CdPessoaUsuaria, DsChaveNfe)
            ' Only the first row is mapped. Any further rows the reader might return are ignored.
            If drImportacaoXML.Read Then
                Dim ImportacaoXMLBO As New ImportacaoXMLBO(BDados)
                With ImportacaoXMLBO
                    If Not drImportacaoXML("Cd_PessoaRemetente") Is DBNull.Value Then
                        .CdPessoaRemetente = drImportacaoXML("Cd_PessoaRemetente")
                    Else
                        .CdPessoaRemetente = Nothing
                    End If
                    If Not drImportacaoXML("Cd_PessoaTransportador") Is DBNull.Value Then
                        .CdPessoaTransportador = drImportacaoXML("Cd_PessoaTransportador")
                    Else
                        .CdPessoaTransportador = Nothing
                    End If
                    If Not drImportacaoXML("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = drImportacaoXML("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not drImportacaoXML("Ds_ChaveNfe") Is DBNull.Value Then
                        .DsChaveNfe = drImportacaoXML("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If Not drImportacaoXML("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = drImportacaoXML("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not drImportacaoXML("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drImportacaoXML("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not drImportacaoXML("No_Nota") Is DBNull.Value Then
                        .NoNota = drImportacaoXML("No_Nota")
                    Else
                        .NoNota = Nothing
                    End If
                    If Not drImportacaoXML("Vl_Total") Is DBNull.Value Then
                        .VlTotal = drImportacaoXML("Vl_Total")
                    Else
                        .VlTotal = Nothing
                    End If
                    If Not drImportacaoXML("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drImportacaoXML("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ImportacaoXMLEncontradoBO = ImportacaoXMLBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drImportacaoXML Is Nothing Then drImportacaoXML.Close()
        End Try

        ' Nothing here means no row matched. Callers must check for it before using the result.
        Return ImportacaoXMLEncontradoBO

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. The caller must
    ''' already hold BDados open, for example inside its own transaction scope. Only the reader is
    ''' closed in the Finally block.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaRemetente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsChaveNfe As String = "", 
                         Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoNota As Integer = 0) As List(Of ImportacaoXMLBO)

        Dim ImportacaoXMLDAL As IImportacaoXMLDAL = FabricaDeDados.FabricarImportacaoXMLDAL
        Dim drImportacaoXML As System.Data.Common.DbDataReader = Nothing
        Dim ImportacaoXMLBOList As New List(Of ImportacaoXMLBO)
        Try
            ' The permission lookup uses the caller's open connection, because this variant never
            ' calls AbrirConexao.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drImportacaoXML = ImportacaoXMLDAL._consultar(BDados, CdPessoaRemetente, CdPessoaUsuaria, DsChaveNfe, DtEmissaoInicial, DtEmissaoFinal, NoNota)
            While drImportacaoXML.Read()
                Dim ImportacaoXMLBO As New ImportacaoXMLBO(BDados)
                With ImportacaoXMLBO
                    If Not drImportacaoXML("Cd_PessoaRemetente") Is DBNull.Value Then
                        .CdPessoaRemetente = drImportacaoXML("Cd_PessoaRemetente")
                    Else
                        .CdPessoaRemetente = Nothing
                    End If
                    If Not drImportacaoXML("Cd_PessoaTransportador") Is DBNull.Value Then
                        .CdPessoaTransportador = drImportacaoXML("Cd_PessoaTransportador")
                    Else
                        .CdPessoaTransportador = Nothing
                    End If
                    If Not drImportacaoXML("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = drImportacaoXML("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not drImportacaoXML("Ds_ChaveNfe") Is DBNull.Value Then
                        .DsChaveNfe = drImportacaoXML("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If Not drImportacaoXML("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = drImportacaoXML("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not drImportacaoXML("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drImportacaoXML("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not drImportacaoXML("No_Nota") Is DBNull.Value Then
                        .NoNota = drImportacaoXML("No_Nota")
                    Else
                        .NoNota = Nothing
                    End If
                    If Not drImportacaoXML("Vl_Total") Is DBNull.Value Then
                        .VlTotal = drImportacaoXML("Vl_Total")
                    Else
                        .VlTotal = Nothing
                    End If
                    If Not drImportacaoXML("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drImportacaoXML("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ImportacaoXMLBOList.Add(ImportacaoXMLBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not drImportacaoXML Is Nothing Then drImportacaoXML.Close()
        End Try

        Return ImportacaoXMLBOList
    End Function

    ''' <summary>
    ''' Friend twin of Obter. It applies the same rule that at least one of user code or key must be
    ''' given, but it relies on a connection the caller already opened and leaves it open
    ''' afterwards.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String) As ImportacaoXMLBO
        If CdPessoaUsuaria = Nothing And DsChaveNfe = String.Empty Then
            Throw New Exception("Erro na consulta da ImportacaoXML, não foi informado o código para pesquisa")
        End If

        Dim ImportacaoXMLDAL As IImportacaoXMLDAL = FabricaDeDados.FabricarImportacaoXMLDAL
        Dim drImportacaoXML As System.Data.Common.DbDataReader
        Dim ImportacaoXMLEncontradoBO As ImportacaoXMLBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The reader comes from the caller's connection. Closing it in the Finally block frees
            ' that connection for the caller's next command.
            drImportacaoXML = ImportacaoXMLDAL._obter(BDados, CdPessoaUsuaria, DsChaveNfe)
            If drImportacaoXML.Read Then
                Dim ImportacaoXMLBO As New ImportacaoXMLBO(BDados)
                With ImportacaoXMLBO
                    If Not drImportacaoXML("Cd_PessoaRemetente") Is DBNull.Value Then
                        .CdPessoaRemetente = drImportacaoXML("Cd_PessoaRemetente")
                    Else
                        .CdPessoaRemetente = Nothing
                    End If
                    If Not drImportacaoXML("Cd_PessoaTransportador") Is DBNull.Value Then
                        .CdPessoaTransportador = drImportacaoXML("Cd_PessoaTransportador")
                    Else
                        .CdPessoaTransportador = Nothing
                    End If
                    If Not drImportacaoXML("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = drImportacaoXML("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not drImportacaoXML("Ds_ChaveNfe") Is DBNull.Value Then
                        .DsChaveNfe = drImportacaoXML("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If Not drImportacaoXML("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = drImportacaoXML("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not drImportacaoXML("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drImportacaoXML("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not drImportacaoXML("No_Nota") Is DBNull.Value Then
                        .NoNota = drImportacaoXML("No_Nota")
                    Else
                        .NoNota = Nothing
                    End If
                    If Not drImportacaoXML("Vl_Total") Is DBNull.Value Then
                        .VlTotal = drImportacaoXML("Vl_Total")
                    Else
                        .VlTotal = Nothing
                    End If
                    If Not drImportacaoXML("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drImportacaoXML("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ImportacaoXMLEncontradoBO = ImportacaoXMLBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not drImportacaoXML Is Nothing Then drImportacaoXML.Close()
        End Try

        Return ImportacaoXMLEncontradoBO

    End Function

    ''' <summary>
    ''' Saves only the objects whose FoiAtualizado flag is set, all inside one new transaction. If
    ''' any _salvar throws, Complete is never reached and disposing the scope rolls back the saves
    ''' already made in this call. An empty list, or one with no changed objects, commits nothing.
    ''' </summary>
    Public Sub Salvar(ByRef ImportacaoXMLBO As List(Of ImportacaoXMLBO))
        Try
            BDados.AbrirConexao()
            ' The "Alterar" right is checked on a short-lived connection opened before the
            ' transaction exists.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The connection is closed before the scope is created and reopened inside it, so the
            ' writes below run under the scope's transaction rather than on a connection opened
            ' outside it.
            BDados.FecharConexao()

            ' RequiresNew always starts an independent transaction, even if the caller already has
            ' an ambient one. Committing or rolling back here does not depend on the caller's
            ' scope.
            Using TSImportacaoXML As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _importacaoXMLBO As ImportacaoXMLBO In ImportacaoXMLBO
                    If _importacaoXMLBO.FoiAtualizado Then
                        ' Rebinds each object to this instance's BancoDeDados before saving,
                        ' because objects in the list may have been created with a different one.
                        _importacaoXMLBO.DefinirBDados(BDados)
                        _importacaoXMLBO._salvar()
                    End If
                Next
                TSImportacaoXML.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes whichever connection is open at this point: the one from the permission check
            ' if it failed, or the one reopened inside the scope.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object version. It saves without checking FoiAtualizado, so the object is always
    ''' written, inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ImportacaoXMLBO As ImportacaoXMLBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ImportacaoXMLBO.DefinirBDados(BDados)
                ImportacaoXMLBO._salvar()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" right and returns a blank ImportacaoXMLBO bound to BDados. The
    ''' connection opened for the check is closed in the Finally block before the caller receives
    ''' the object.
    ''' </summary>
    Public Function Novo() As ImportacaoXMLBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New ImportacaoXMLBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row without a TransactionScope and returns whatever integer _incluir produces.
    ''' The connection stays open only for the duration of the call.
    ''' </summary>
    Public Function Incluir(ByRef ImportacaoXML As ImportacaoXMLBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ImportacaoXML.DefinirBDados(BDados)
            Return ImportacaoXML._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one row without a TransactionScope, after binding the object to this instance's
    ''' BancoDeDados.
    ''' </summary>
    Public Sub Alterar(ByRef ImportacaoXML As ImportacaoXMLBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ImportacaoXML.DefinirBDados(BDados)
            ImportacaoXML._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list, with no change-flag filter, in one new transaction. A
    ''' failure on any item rolls back the deletes already made in this call.
    ''' </summary>
    Public Sub Excluir(ByRef ImportacaoXMLBO As List(Of ImportacaoXMLBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using TSImportacaoXML As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _importacaoXMLBO As ImportacaoXMLBO In ImportacaoXMLBO
                    _importacaoXMLBO.DefinirBDados(BDados)
                    _importacaoXMLBO._excluir()
                Next
                TSImportacaoXML.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one object in its own new transaction, using the same check, close, and reopen
    ''' sequence as the list version.
    ''' </summary>
    Public Sub Excluir(ByRef ImportacaoXMLBO As ImportacaoXMLBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using TSImportacaoXML As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ImportacaoXMLBO.DefinirBDados(BDados)
                ImportacaoXMLBO._excluir()
                TSImportacaoXML.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Event AndamentoDaImportacao(ByVal QtRegistroFeito As Integer, ByVal QtRegistroTotal As Integer)


    ''' <summary>
    ''' Lazily creates and caches one NotaEntradaBO for this instance. SalvarGerarEntrada reuses the
    ''' same object on every call, which is why it calls Limpar before filling it.
    ''' </summary>
    Friend Function _notaEntrada() As NotaEntradaBO
        If _NotaEntradaBO Is Nothing Then
            _NotaEntradaBO = New NotaEntradaBO(BDados)
        End If
        Return _NotaEntradaBO
    End Function

    ''' <summary>
    ''' Lazily creates and caches one ItemNotaEntradaBO bound to BDados. The same instance is
    ''' returned on every later call.
    ''' </summary>
    Friend Function _notaEntradaItemBO() As ItemNotaEntradaBO
        If _ItemNotaEntradaBO Is Nothing Then
            _ItemNotaEntradaBO = New ItemNotaEntradaBO(BDados)
        End If
        Return _ItemNotaEntradaBO
    End Function

    ''' <summary>
    ''' Lazily creates and caches one NotaSaidaBO bound to BDados.
    ''' </summary>
    Friend Function _NotaSaida() As NotaSaidaBO
        If _NotaSaidaBO Is Nothing Then
            _NotaSaidaBO = New NotaSaidaBO(BDados)
        End If
        Return _NotaSaidaBO
    End Function

    ''' <summary>
    ''' Lazily creates and caches one ItemNotaSaidaBO bound to BDados.
    ''' </summary>
    Friend Function _NotaSaidaItemBO() As ItemNotaSaidaBO
        If _ItemNotaSaidaBO Is Nothing Then
            _ItemNotaSaidaBO = New ItemNotaSaidaBO(BDados)
        End If
        Return _ItemNotaSaidaBO
    End Function

    ''' <summary>
    ''' These backing fields start as Nothing and are filled on first use by their accessors. They
    ''' are Friend, so code elsewhere in the assembly can also read or replace the cached objects.
    ''' </summary>
    Friend _NotaEntradaBO As NotaEntradaBO
    Friend _ItemNotaEntradaBO As ItemNotaEntradaBO
    Friend _NotaSaidaBO As NotaSaidaBO
    Friend _ItemNotaSaidaBO As ItemNotaSaidaBO
    Friend _DescargaBO As DescargaBO
    ''' <summary>
    ''' Lazily creates and caches one DescargaBO bound to BDados.
    ''' </summary>
    Friend Function Descarga() As DescargaBO
        If _DescargaBO Is Nothing Then
            _DescargaBO = New DescargaBO(BDados)
        End If
        Return _DescargaBO
    End Function

    ''' <summary>
    ''' Unlike the cached business objects above, each process-object factory returns a new instance
    ''' on every call. Each one shares this instance's BancoDeDados and user, so it works on the
    ''' same connection state.
    ''' </summary>
    Friend Function _notaSaidaBP() As NotaSaidaBP
        Return New NotaSaidaBP(BDados, usuarioVO)
    End Function

    Friend Function _ItemNotaEntradaBP() As ItemNotaEntradaBP
        Return New ItemNotaEntradaBP(BDados, usuarioVO)
    End Function
    Friend Function _ClienteBP() As ClienteBP
        Return New ClienteBP(BDados, usuarioVO)
    End Function

    Friend Function _AbastecimentoBP() As AbastecimentoBP
        Return New AbastecimentoBP(BDados, usuarioVO)
    End Function
    Friend Function _DescargaBP() As DescargaBP
        Return New DescargaBP(BDados, usuarioVO)
    End Function


    ''' <summary>
    ''' Loads the current user through Contexto, which needs BDados open, then accepts the five
    ''' known operation names. For any of them it returns True. Any other name throws
    ''' ErroGenericoException whose message includes the name, so a misspelled operation fails
    ''' loudly instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim Acessopermitido As Boolean = False

        Dim oUsuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar" : Acessopermitido = True
            Case "Incluir" : Acessopermitido = True
            Case "Alterar" : Acessopermitido = True
            Case "Excluir" : Acessopermitido = True
            Case "Imprimir" : Acessopermitido = True
            ' Reached for any name outside the five cases, including differences in letter case,
            ' because Select Case compares strings exactly here.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return Acessopermitido

    End Function

    ''' <summary>
    ''' Turns a parsed incoming invoice into a stored entry note. It fills the cached NotaEntradaBO
    ''' header, builds one ItemNotaEntradaBO per XML item, and decides the payables from
    ''' FaturamentoList or from the summed resale value. It then saves the note with its items, the
    ''' payables and the discharges in one new transaction. ImportacaoXMLItemListBO must hold at
    ''' least one item, because the header CFOP is read from the first one.
    ''' </summary>
    Public Sub SalvarGerarEntrada(ByRef ImportacaoXMLBO As ImportacaoXMLBO, ImportacaoXMLItemListBO As List(Of ImportacaoXMLItemBO), FaturamentoList As List(Of FaturamentoVO), ListDescargaBO As List(Of DescargaBO))
        Dim CdUsuarioImportadoXML As Integer
        Dim NoNotaImportadoXML As Integer
        Dim CdPessoaRemetenteNotaXML As Integer
        Dim CdTipoNotaXML As Integer
        ' Running total of what the supplier invoiced for resale items. Only items whose operation
        ' is CompraParaRevenda add to it, and whether it ends above zero decides which payable
        ' branch runs below.
        Dim VlFaturadoNotaXML As Decimal = 0.0
        Dim ListItemNotaEntradaBO As List(Of ItemNotaEntradaBO)
        Dim ListContaAPagarDeNotaEntradaBO As List(Of ContaAPagarDeNotaEntradaBO)

        Dim ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO
        Try
            ' Opened for the build phase, because _consultar, the CFOP lookup and the product tax
            ' lookups all read the database before anything is written.
            BDados.AbrirConexao()
            With _notaEntrada()
                ' The cached header outlives each call, so it is cleared before the key fields of
                ' this invoice are set and looked up.
                .Limpar()
                .CdPessoaUsuaria = ImportacaoXMLBO.CdPessoaUsuaria
                .NoNota = ImportacaoXMLBO.NoNota
                .CdFornecedor = ImportacaoXMLBO.CdPessoaRemetente
                .CdTipoNF = Enumerador.TipoNF.NFeEmissaoTerceiro
                ' Looks up an existing entry using the four key fields just set. The fields
                ' assigned after this line overwrite anything loaded, so XML values win, while
                ' NoEntrada keeps what the lookup found.
                .[_consultar]()
                .DsChaveNfe = ImportacaoXMLBO.DsChaveNfe
                .DtEmissao = ImportacaoXMLBO.DtEmissao
                ' When the exit/entry date equals that literal, the emission date is also used as
                ' the exit date. Otherwise the XML's own exit/entry date is kept.
                If ImportacaoXMLBO.DtSaiEnt = "#12:00:00 AM#" Then
                    .DtSaida = ImportacaoXMLBO.DtEmissao
                Else
                    .DtSaida = ImportacaoXMLBO.DtSaiEnt
                End If

                ' A NoEntrada of zero after the lookup means a new entry, which gets today's date
                ' as delivery date. An existing entry keeps its loaded delivery date.
                If .NoEntrada = 0 Then .DtEntrega = Now.Date()
                .VlBasCalIcms = Math.Round(ImportacaoXMLBO.VlBC, 3)
                .VlIcms = ImportacaoXMLBO.VlICMS
                ' Products net of discount, rounded to three places. For example, VlProd 1000.00
                ' and VlDesc 50.00 give 950.000.
                .VlTotProd = Math.Round(ImportacaoXMLBO.VlProd - ImportacaoXMLBO.VlDesc, 3)
                .VlOutrasDespesas = Math.Round(ImportacaoXMLBO.VlOutro, 3)

                .VlTotal = Math.Round(ImportacaoXMLBO.VlNF, 3)

                ' CType to Byte accepts only 0 to 255. A freight-mode value outside that range
                ' throws OverflowException and the whole import stops before anything is saved.
                .NoTipoFrete = CType(ImportacaoXMLBO.NoModFrete, Byte)
                ' The three FCP amounts are rounded to two places, while the other header amounts
                ' here use three.
                .VlFCP = Math.Round(ImportacaoXMLBO.VlFCP, 2)
                .VlFCPST = Math.Round(ImportacaoXMLBO.VlFCPST, 2)
                .VlFCPSTRet = Math.Round(ImportacaoXMLBO.VlFCPSTRet, 2)
                ' A transporter code of zero means the XML named no transporter, so the freight
                ' supplier falls back to the sender.
                If ImportacaoXMLBO.CdPessoaTransportador <> 0 Then
                    .CdForFrete = ImportacaoXMLBO.CdPessoaTransportador
                Else
                    .CdForFrete = ImportacaoXMLBO.CdPessoaRemetente
                End If
                .VlFrete = Math.Round(ImportacaoXMLBO.VlFrete, 3)
                .NoConhFrete = 0
                .VlDescontoGeral = 0
                .VlAcrescimoGeral = 0
                .VlBasCalIcmsST = Math.Round(ImportacaoXMLBO.VlBCST, 3)
                .VlIcmsST = Math.Round(ImportacaoXMLBO.VlST, 3)

                .VlSeguro = Math.Round(ImportacaoXMLBO.VlSeg, 3)
                .VlIPI = Math.Round(ImportacaoXMLBO.VlIPI, 3)
                .CdVeiculo2 = ImportacaoXMLBO.DsPlaca2
                .CdVeiculo1 = ImportacaoXMLBO.DsPlaca1
                .VlFreteCTRC = Math.Round(ImportacaoXMLBO.VlFrete, 3)
                .VlBCPis = Math.Round(ImportacaoXMLBO.VlBC, 3)
                .VlBCCofins = Math.Round(ImportacaoXMLBO.VlCOFINS, 3)
                .NoDespesa = _notaEntrada().NoDespesa
                .DsSerie = ImportacaoXMLBO.NoSerie
                .IcNotaAvulsa = ImportacaoXMLBO.IcNotaAvulsa
                ' Takes the header CFOP from the first item. An empty item list throws
                ' ArgumentOutOfRangeException at this point, before any write.
                .CdCfop = ImportacaoXMLItemListBO(0).CdCfop
                .IcConcluido = 0
                CdUsuarioImportadoXML = ImportacaoXMLBO.CdPessoaUsuaria
                NoNotaImportadoXML = ImportacaoXMLBO.NoNota
                CdPessoaRemetenteNotaXML = ImportacaoXMLBO.CdPessoaRemetente
                CdTipoNotaXML = Enumerador.TipoNF.NFeEmissaoTerceiro
            End With

            ' Builds the items in memory. They are written only later, through _salvar on the
            ' header inside the transaction.
            ListItemNotaEntradaBO = New List(Of ItemNotaEntradaBO)()
            For Each _ImportacaoItemXMLBO As ImportacaoXMLItemBO In ImportacaoXMLItemListBO
                Dim itemNotaEntradaBO As New ItemNotaEntradaBO(BDados)
                With itemNotaEntradaBO
                    .Limpar()
                    ' User and entry number are copied from the cached header. For a new entry
                    ' NoEntrada is still zero here, the same value tested above.
                    .CdPessoaUsuaria = _notaEntrada().CdPessoaUsuaria
                    .NoEntrada = _notaEntrada().NoEntrada
                    .NoItem = _ImportacaoItemXMLBO.NoItem
                    .CdProdutoItem = _ImportacaoItemXMLBO.CdProduto
                    .NoSitTributaria = _ImportacaoItemXMLBO.DsCST
                    ' Stock quantity is the commercial quantity times the item's conversion rate,
                    ' rounded to three places. For example, qCom 2 with TxConversao 12 gives
                    ' 24.000 units.
                    .QtUnidadeItem = Math.Round(_ImportacaoItemXMLBO.qCom * _ImportacaoItemXMLBO.TxConversao, 3)
                    .TxIcms = Math.Round(_ImportacaoItemXMLBO.pICMS, 3)
                    ' The same unit price is kept twice at different precisions. For example,
                    ' vUnCom 1.2345678 gives VlUnitNota 1.234568 and VlUnitFinal 1.235.
                    .VlUnitNota = Math.Round(_ImportacaoItemXMLBO.vUnCom, 6)
                    .VlFrete = Math.Round(_ImportacaoItemXMLBO.vFrete, 3)
                    .VlCredIcms = Math.Round(_ImportacaoItemXMLBO.vICMS, 3)
                    .VlUnitFinal = Math.Round(_ImportacaoItemXMLBO.vUnCom, 3)
                    .CdCfopItem = _ImportacaoItemXMLBO.CdCfop
                    .CdKardex = Nothing
                    .VlIpiItem = Math.Round(_ImportacaoItemXMLBO.vIPI, 3)
                    .TxIPI = Math.Round(_ImportacaoItemXMLBO.pIPI, 3)
                    .VlIcmsSTItem = Math.Round(_ImportacaoItemXMLBO.vICMSST, 3)
                    .VlDescontoItem = Math.Round(_ImportacaoItemXMLBO.vDesc, 3)
                    .TxDescontoItem = 0
                    .VlTotalItem = Math.Round(_ImportacaoItemXMLBO.vProd, 3)
                    .VlRateioAcrescimoGeral = 0.0
                    .VlRateioDescontoGeral = 0.0
                    ' Previously withheld ST is the sum of the substitute ICMS and the retained
                    ' ST, rounded to three places.
                    .VlIcmsStAnterior = Math.Round((_ImportacaoItemXMLBO.vICMSSubstituto + _ImportacaoItemXMLBO.vICMSSTRet), 3)
                    ' Per-unit expenses: other costs plus freight divided by the stock quantity
                    ' set above, computed as Double and rounded to six places. For example, vOutro
                    ' 4 and vFrete 6 over 24 units give 0.416667. The quantity must be assigned
                    ' before this line.
                    .VlDespesas = Math.Round((Convert.ToDouble((_ImportacaoItemXMLBO.vOutro + _ImportacaoItemXMLBO.vFrete)) / .QtUnidadeItem), 6)
                    .VlBaseCalculoIcmsStAnterior = Math.Round(_ImportacaoItemXMLBO.vBCSTRet, 3)
                    .VlBaseCalculoIcmsSt = Math.Round(_ImportacaoItemXMLBO.vBCST, 3)
                    .VlBaseCalculoIcms = Math.Round(_ImportacaoItemXMLBO.vBC, 3)
                    .VlBCPis = Math.Round(_ImportacaoItemXMLBO.vPIS, 3)
                    .VlBCCofins = Math.Round(_ImportacaoItemXMLBO.vCOFINS, 3)
                    .VlBCFCPSTItem = Math.Round(_ImportacaoItemXMLBO.vBCFCPST, 2)
                    .TxFCPSTItem = Math.Round(_ImportacaoItemXMLBO.pFCPST, 2)
                    .VlFCPSTItem = Math.Round(_ImportacaoItemXMLBO.vFCPST, 2)
                    .CdOperacao = _ImportacaoItemXMLBO.CdOperacao
                    .NoSitTributaria = _ImportacaoItemXMLBO.DsCST
                    ' Total expenses are rebuilt from the per-unit figure. Using the example
                    ' above, 24 × 0.416667 = 10.000008, which rounds to 10.00.
                    .VlDespesaTotal = Math.Round(.QtUnidadeItem * .VlDespesas, 2)
                    ' The PIS/COFINS tax code comes from the entry CST of the product's PIS tax
                    ' group. That lookup depends on CdProdutoItem having been set earlier in this
                    ' block.
                    .NoCstPisCofins = itemNotaEntradaBO._obterProdutoBO(False)._obterGrupoTributacaoPis(False).NoCstEntrada
                    ' Must run before the next four lines, because it writes the four private
                    ' fields they copy. Those fields hold only the latest call's result and are
                    ' overwritten for every item.
                    _sugerirValoresRegistroDeEntrada(.CdCfopItem, .NoSitTributaria, .TxIcms, .VlBaseCalculoIcms, .VlDescontoItem, .VlIpiItem, .VlIcmsSTItem, .VlTotalItem, .VlDespesas, .VlFCPSTItem, .QtUnidadeItem)
                    .VlBaseCalculoICMSRegistroEntrada = VlBaseCalculoICMSRegistroEntrada
                    .TxIcmsRegistroEntrada = TxIcmsRegistroEntrada
                    .VlIsentasOuNaoTributadaRegistroEntrada = VlIsentasOuNaoTributadaRegistroEntrada
                    .VlOutrasRegistroEntrada = VlOutrasRegistroEntrada
                    ' Adds a resale item's invoiced value. For example, VlTotalItem 100, vDesc 5,
                    ' vFrete 6, vOutro 4, vIPI 2, vFCPST 0 and ST 3 add 100 − 5 + 6 + 4 + 2 + 0 +
                    ' 3 = 110.
                    If _ImportacaoItemXMLBO.CdOperacao = Enumerador.OperacaoNotaItemEntrada.CompraParaRevenda Then VlFaturadoNotaXML += .VlTotalItem - _ImportacaoItemXMLBO.vDesc + _ImportacaoItemXMLBO.vFrete + _ImportacaoItemXMLBO.vOutro + _ImportacaoItemXMLBO.vIPI + _ImportacaoItemXMLBO.vFCPST + .VlIcmsSTItem

                End With
                ListItemNotaEntradaBO.Add(itemNotaEntradaBO)
            Next

            ListContaAPagarDeNotaEntradaBO = New List(Of ContaAPagarDeNotaEntradaBO)()
            ' A placeholder payable is created up front so the single-payable branch and the check
            ' in the transaction can use it even when the list branch runs.
            ContaAPagarDeNotaEntradaBO = New ContaAPagarDeNotaEntradaBO(BDados)
            ' First case: the XML listed duplicates and something was invoiced for resale. One
            ' payable is built per duplicate, with its own document id, due date and amount,
            ' independent of the summed total.
            If FaturamentoList.Count > 0 AndAlso VlFaturadoNotaXML > 0 Then
                For Each Faturado As FaturamentoVO In FaturamentoList
                    ContaAPagarDeNotaEntradaBO = New ContaAPagarDeNotaEntradaBO(BDados)
                    With ContaAPagarDeNotaEntradaBO
                        .NoContasAPagar = 0
                        .CdPessoaUsuaria = ImportacaoXMLBO.CdPessoaUsuaria
                        .CdFornecedor = ImportacaoXMLBO.CdPessoaRemetente
                        .CdTipoNF = Enumerador.TipoNF.NFeEmissaoTerceiro
                        .NoNota = ImportacaoXMLBO.NoNota
                        ' The duplicate number becomes the supplier document id, which is part of
                        ' the key used later to find an existing payable.
                        .IdDocumentoFornecedor = Faturado.DsDuplicata
                        .DtVencimento = Faturado.DtVencimento
                        .VlDebito = Faturado.VlDuplicata
                    End With
                    ListContaAPagarDeNotaEntradaBO.Add(ContaAPagarDeNotaEntradaBO)
                Next
            ElseIf VlFaturadoNotaXML > 0 Then
                With ContaAPagarDeNotaEntradaBO
                    .NoContasAPagar = 0
                    .CdPessoaUsuaria = ImportacaoXMLBO.CdPessoaUsuaria
                    .CdFornecedor = ImportacaoXMLBO.CdPessoaRemetente
                    .CdTipoNF = Enumerador.TipoNF.NFeEmissaoTerceiro
                    .NoNota = ImportacaoXMLBO.NoNota
                    .IdDocumentoFornecedor = ImportacaoXMLBO.NoNota
                    .DtVencimento = Now.Date
                    .VlDebito = VlFaturadoNotaXML
                    .NoEdicaoObjeto = Enumerador.TipoEdicao.nova
                End With
            Else
                ' Third case: nothing invoiced for resale. The placeholder is only marked as
                ' deleted, and since no debit is set here it is skipped by the positive-debit
                ' check below.
                ContaAPagarDeNotaEntradaBO.NoEdicaoObjeto = Enumerador.TipoEdicao.excluido
            End If

            ' Closed before the scope and reopened inside it, so every write below belongs to the
            ' new transaction.
            BDados.FecharConexao()
            Using TSSalvarEntrada As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                Dim NoEntradaGerado As Integer
                With _notaEntrada()
                    .DefinirBDados(BDados)
                    ' Saves the header together with its items and returns the entry number that
                    ' the discharges below are linked to.
                    NoEntradaGerado = ._salvar(ListItemNotaEntradaBO)
                End With
                ' Each listed payable is looked up by user, supplier, note type, note number and
                ' document id. When the lookup finds one, only its amount is updated. Otherwise
                ' the payable built above is inserted.
                If ListContaAPagarDeNotaEntradaBO.Count > 0 Then
                    For Each _contaAPagar As ContaAPagarDeNotaEntradaBO In ListContaAPagarDeNotaEntradaBO
                        Dim _contaAPagarDeNotaEntradaBO As New ContaAPagarDeNotaEntradaBO(BDados)
                        With _contaAPagarDeNotaEntradaBO
                            .CdPessoaUsuaria = _contaAPagar.CdPessoaUsuaria
                            .CdFornecedor = _contaAPagar.CdFornecedor
                            .CdTipoNF = _contaAPagar.CdTipoNF
                            .NoNota = _contaAPagar.NoNota
                            .IdDocumentoFornecedor = _contaAPagar.IdDocumentoFornecedor
                            ._consultarContaAPagarDeEntrada()
                        End With
                        ' A positive NoContasAPagar after the lookup means a matching payable
                        ' already exists.
                        If _contaAPagarDeNotaEntradaBO.NoContasAPagar > 0 Then
                            _contaAPagarDeNotaEntradaBO.DefinirBDados(BDados)
                            _contaAPagarDeNotaEntradaBO.VlDebito = _contaAPagar.VlDebito
                            _contaAPagarDeNotaEntradaBO._alterar()
                        Else
                            _contaAPagar.DefinirBDados(BDados)
                            _contaAPagar._incluir()
                        End If
                    Next
                ElseIf ContaAPagarDeNotaEntradaBO.VlDebito > 0 Then
                    With ContaAPagarDeNotaEntradaBO
                        .DefinirBDados(BDados)
                        ._salvar()
                    End With
                End If
                ' Every discharge is tied to the entry number just generated and saved inside the
                ' same transaction.
                If ListDescargaBO.Count > 0 Then
                    For Each _descarga As DescargaBO In ListDescargaBO
                        With _descarga
                            .NoEntrada = NoEntradaGerado
                            ._salvar()
                        End With
                    Next
                End If
                ' Commits the entry, items, payables and discharges together. Any exception above
                ' skips this line, and disposing the scope rolls all of them back.
                TSSalvarEntrada.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Results of the latest _sugerirValoresRegistroDeEntrada call. They are instance state that
    ''' each call resets and overwrites.
    ''' </summary>
    Private VlBaseCalculoICMSRegistroEntrada As Decimal
    Private TxIcmsRegistroEntrada As Decimal
    Private VlIsentasOuNaoTributadaRegistroEntrada As Decimal
    Private VlOutrasRegistroEntrada As Decimal

    ''' <summary>
    ''' Splits one entry item into four register values: ICMS base, ICMS rate, exempt/untaxed amount
    ''' and other amounts. The split depends on whether the item's CFOP grants ICMS credit and on
    ''' the situation code.
    ''' </summary>
    Private Sub _sugerirValoresRegistroDeEntrada(ByVal CdCFOP As Integer, ByVal DsSitTributaria As String, ByVal TxIcms As Decimal, ByVal VlBaseCalculoIcms As Decimal, ByVal VlDescontoItem As Decimal, ByVal VlIPIItem As Decimal, ByVal VlIcmsSTItem As Decimal, ByVal VlTotalItem As Decimal, ByVal VlDespesas As Decimal, ByVal VlFCPST As Decimal, ByVal QtUnidadeItem As Decimal)
        ' Loads the CFOP record so its IcGeraCreditoIcms flag can decide the first branch.
        Dim CFOPBO As New CFOPBO(BDados)
        With CFOPBO
            .CdCfop = CdCFOP
            ._consultar()
        End With

        'CREDITADO
        'Base de Calculo do ICMS = Base de Calculo do ICMS da Nota (se permitir credito)
        'ICMS             = ICMS da Nota (se permitir credito)
        'NÃO CREDITADO
        'Base de Calculo do ICMS = Zero(SE 40,41 ou 103)
        'ICMS                    = ZERO (SE 40,41 ou 103)
        'Isenta ou não Tributada = SE 40,41 ou 103( vProd - vDesc )
        VlBaseCalculoICMSRegistroEntrada = 0.0
        ' All four results start at zero for each item, so no value from the previous item carries
        ' over.
        TxIcmsRegistroEntrada = 0.0
        VlIsentasOuNaoTributadaRegistroEntrada = 0.0
        VlOutrasRegistroEntrada = 0.0
        ' The credit branch needs a CFOP that grants credit and both a positive rate and a
        ' positive base. A zero rate or zero base falls through to the situation-code checks.
        If (CFOPBO.IcGeraCreditoIcms = True And TxIcms > 0 And VlBaseCalculoIcms > 0) Then
            ' Passing through a two-decimal text format rounds the value to two places before it
            ' is converted back to Decimal.
            VlBaseCalculoICMSRegistroEntrada = Format(VlBaseCalculoIcms, "###,###,###,##0.00")
            TxIcmsRegistroEntrada = Format(TxIcms, "###,###,###,##0.00")
            VlIsentasOuNaoTributadaRegistroEntrada = "0,00"
            ' Everything outside the ICMS base goes to "other". For example, total 100, base 80,
            ' discount 5, IPI 2, FCP ST 0, ST 3 and expenses 10 × 0.15 give (100 − 80) − 5 + 2 + 0
            ' + 3 + 1.50 = 21.50.
            VlOutrasRegistroEntrada = Format(((VlTotalItem - VlBaseCalculoIcms) - VlDescontoItem) + VlIPIItem + VlFCPST + VlIcmsSTItem + Math.Round(QtUnidadeItem * VlDespesas, 2), "###,###,###,##0.00")
        ElseIf DsSitTributaria = "040" Or DsSitTributaria = "041" Or DsSitTributaria = "103" Then
            VlBaseCalculoICMSRegistroEntrada = "0,00"
            TxIcmsRegistroEntrada = "0,00"
            ' Exempt amount is item total minus discount. For example, 100 − 5 = 95.00, while IPI
            ' 2, ST 3 and expenses 1.50 go to "other" as 6.50.
            VlIsentasOuNaoTributadaRegistroEntrada = Format(VlTotalItem - VlDescontoItem, "###,###,###,##0.00")
            VlOutrasRegistroEntrada = Format(VlIPIItem + VlIcmsSTItem + Math.Round(QtUnidadeItem * VlDespesas, 2), "###,###,###,##0.00")
        Else
            VlBaseCalculoICMSRegistroEntrada = "0,00"
            TxIcmsRegistroEntrada = "0,00"
            VlIsentasOuNaoTributadaRegistroEntrada = "0,00"
            ' Any other item puts its whole value under "other". For example, 100 − 5 + 3 + 2 + 0
            ' + 1.50 = 101.50, with no base, rate or exempt amount.
            VlOutrasRegistroEntrada = Format(VlTotalItem - VlDescontoItem + Math.Round(VlIcmsSTItem, 2) + Math.Round(VlIPIItem, 2) + Math.Round(VlFCPST, 2) + Math.Round(QtUnidadeItem * VlDespesas, 2), "###,###,###,##0.00")
        End If

    End Sub

    ''' <summary>
    ''' Imports every file in a folder as outgoing notes inside one five-minute transaction. It
    ''' returns True when all files succeed and rethrows on the first failure, which rolls back
    ''' every file already processed.
    ''' </summary>
    Public Function SalvarNotaSaida(ByVal NmCaminho As String, ByVal icImportarXmlENotaSaida As Boolean, ByVal CdTipoNF As Integer) As Boolean
        Dim retorno As Boolean = True
        Try
            Dim DirectoryInfo As New IO.DirectoryInfo(NmCaminho)
            ' Takes all files directly in the folder, without subfolders or an extension filter.
            ' Any file that is not a loadable note XML makes XmlDocument.Load throw and aborts the
            ' whole batch.
            Dim myFiles() As IO.FileInfo = DirectoryInfo.GetFiles()
            Dim NotaSaidaBO As NotaSaidaBO = Nothing
            Dim ItemNotaSaidaListBO As New List(Of ItemNotaSaidaBO)
            ' The TimeSpan is 300 seconds. The whole folder must finish within that time or the
            ' transaction aborts.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew, New TimeSpan(0, 0, 300))
                BDados.AbrirConexao()
                ' Oldest creation time first, so notes are saved in the order their files were
                ' produced.
                For Each objectInfo As IO.FileInfo In myFiles.OrderBy(Function(f) f.CreationTime).ToList()
                    ' Rejects a file whose model code does not match CdTipoNF before any of it is
                    ' parsed or saved.
                    _validarModeloDaNotaXML(objectInfo.FullName, CdTipoNF)
                    ' Both ByRef arguments are replaced with new objects for each file, so nothing
                    ' from the previous file carries over.
                    _preencherNotaSaidaComBaseNoXML(NotaSaidaBO, ItemNotaSaidaListBO, objectInfo.FullName, CdTipoNF, icImportarXmlENotaSaida)
                    ' In import mode the note and each parsed item are saved. In the other mode
                    ' only the note is saved, because the parser loaded an existing note and
                    ' changed only its XML, protocol and status fields.
                    If icImportarXmlENotaSaida Then
                        If NotaSaidaBO Is Nothing OrElse ItemNotaSaidaListBO.Count = 0 Then
                            Throw New Exception("Este xml da nota de chave : " & NotaSaidaBO.DsChaveNfe & " não é valido para importação")
                        End If
                        With NotaSaidaBO
                            ._salvar()
                        End With

                        For Each _itemNotaSaidaBO As ItemNotaSaidaBO In ItemNotaSaidaListBO

                            With _itemNotaSaidaBO
                                ._salvar()
                            End With
                        Next

                    Else

                        If NotaSaidaBO Is Nothing Then
                            Throw New Exception("Este xml da nota de chave : " & NotaSaidaBO.DsChaveNfe & " não é valido para importação")
                        End If
                        With NotaSaidaBO
                            ._salvar()
                        End With

                    End If
                Next
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        ' Only reached when no exception occurred. The method never returns False.
        Return retorno
    End Function

    ''' <summary>
    ''' Imports one outgoing-note XML file as a sale awaiting discharge, matching each item to a
    ''' product by barcode. It returns the value of the note's _salvar. An exception anywhere rolls
    ''' back the note and its items together.
    ''' </summary>
    Public Function SalvarNotaSaidaJetOil(ByVal NmCaminho As String, ByVal CdTipoNF As Integer, ByVal DsSerieComputador As String, ByVal NmComputador As String) As Integer
        Dim retorno As Integer = 0
        Try
            Dim DirectoryInfo As New IO.DirectoryInfo(NmCaminho)
            Dim NotaSaidaBO As NotaSaidaBO = Nothing
            Dim ItemNotaSaidaListBO As New List(Of ItemNotaSaidaBO)
            ' The model check reads the file before the transaction starts and before the
            ' connection is opened.
            _validarModeloDaNotaXML(NmCaminho, CdTipoNF)
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew, New TimeSpan(0, 0, 300))
                BDados.AbrirConexao()
                _preencherNotaSaidaComBaseNoXML(NotaSaidaBO, ItemNotaSaidaListBO, NmCaminho, CdTipoNF, True)
                If NotaSaidaBO Is Nothing OrElse ItemNotaSaidaListBO.Count = 0 Then
                    Throw New Exception("Este xml da nota de chave : " & NotaSaidaBO.DsChaveNfe & " não é valido para importação")
                End If
                With NotaSaidaBO
                    ' If the note already exists it is reloaded so its progress state can be
                    ' checked. A note already marked Baixado is refused with an exception.
                    If ._existe Then
                        ._consultar()
                        If .NoAndamentoVenda = Enumerador.NoAndamentoVenda.Baixado Then
                            Throw New Exception("Este xml da nota de chave : " & NotaSaidaBO.DsChaveNfe & " já foi importado")
                        End If
                    End If

                    ' These four fields are set after the optional reload, so every import leaves
                    ' the note as an XML-imported sale awaiting discharge, tagged with the given
                    ' computer.
                    NotaSaidaBO.CdTipoVenda = Enumerador.TipoVenda.ImportadoXML
                    NotaSaidaBO.NoAndamentoVenda = Enumerador.NoAndamentoVenda.AguardandoBaixa
                    NotaSaidaBO.NmComputador = NmComputador
                    NotaSaidaBO.DsSerieComputador = DsSerieComputador
                    retorno = ._salvar()
                End With

                For Each _itemNotaSaidaBO As ItemNotaSaidaBO In ItemNotaSaidaListBO
                    With _itemNotaSaidaBO
                        .CdOperacao = Enumerador.OperacaoNotaSaida.OperacaoVendaComercializacao
                        ' The product code from the XML is replaced by the product found through
                        ' the item's EAN-13 barcode.
                        .CdProduto = .ObterProdutoPeloEAN13(False)
                        ' Quantity is rebuilt from value over unit price, rounded to four places.
                        ' For example, 150.00 / 5.999 = 25.0042.
                        .QtUnidade = Math.Round(.VlTotalItem / .VlUnitTabela, 4)
                        ' A barcode with no matching product stops the import. The exception is
                        ' thrown inside the scope, so the note and any items already saved are
                        ' rolled back.
                        If .CdProduto = 0 Then
                            Throw New Exception("Não foi possivel encontrar o produto com codigo de Barras : " & .cEAN & " do xml da nota de chave : " & NotaSaidaBO.DsChaveNfe & " não foi possivel ")
                        End If
                        ._salvar()
                    End With
                Next
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return retorno
    End Function

    ''' <summary>
    ''' Saves an already built note and its items in a new five-minute transaction. It neither opens
    ''' a connection nor checks permissions. Any exception is logged and turned into False instead
    ''' of being rethrown, and the scope rolls back.
    ''' </summary>
    Public Function SalvarNotaSaida(ByVal NotaSaidaBO As NotaSaidaBO, ByVal ListItemNotaSaida As List(Of ItemNotaSaidaBO), ByVal DsXML As String, ByVal DsChaveNfe As String) As Boolean
        Try
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew, New TimeSpan(0, 0, 300))
                With NotaSaidaBO
                    ._salvar()
                End With
                For Each _itemNotaSaidaBO As ItemNotaSaidaBO In ListItemNotaSaida

                    With _itemNotaSaidaBO
                        ._salvar()
                    End With
                Next
                ts.Complete()
            End Using
            Return True
        Catch ex As Exception
            ' Writes the message and exception to the LogErro file under the common files folder,
            ' then reports failure through the return value.
            LogErrosEmTxt.EscreverLog(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\LogErro", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Parses a note XML into local objects. In import mode it walks the NFe and protNFe trees.
    ''' Otherwise it finds the stored note by number, attaches the XML and updates it directly,
    ''' returning True when a protocol is present and False when none is.
    ''' </summary>
    Private Function _preencherNotaSaida(ByVal DsCaminho As String, ByVal icImportarXmlENotaSaida As Boolean, ByVal CdTipoNF As Integer) As Boolean
        Dim d As New XmlDocument 'Declara um novo Objeto XmlDocument 
        Dim icIdentifcouProtocolo As Boolean = False
        Dim ItemNotaSaidaListBO As New List(Of ItemNotaSaidaBO)
        Dim NotaSaidaBO As New NotaSaidaBO(BDados)
        Try
            d.Load(DsCaminho) 'Carrega o arquivo Xml para o Objeto
            Dim s As String = ""
            Dim e1 As XmlElement, e2 As XmlElement, e3 As XmlElement, e4 As XmlElement, e5 As XmlElement, e6 As XmlElement, e7 As XmlElement
            Dim ItemNotaSaidaBO As ItemNotaSaidaBO
            Dim l3 As XmlNodeList = d.DocumentElement.ChildNodes 'Carga do Nó principal no Objeto

            ' An empty document skips both modes and goes straight to the status and validity
            ' checks.
            If Len(d.OuterXml) > 0 Then 'Se existe xml no retorno então entra no laço
                If icImportarXmlENotaSaida Then

                    For Each e1 In l3
                        If e1.Name = "NFe" Then

                            For Each e2 In e1

                                If e2.Name = "infNFe" Then

                                    NotaSaidaBO.CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                                    NotaSaidaBO.CdTipoNF = CdTipoNF
                                    ' The key is the Id attribute with its first three characters
                                    ' removed.
                                    NotaSaidaBO.DsChaveNfe = e2.GetAttribute("Id").Remove(0, 3)
                                    NotaSaidaBO.CdCaixa = Contexto.CdCaixa
                                    ' The whole document, including any protocol section, is
                                    ' stored as UTF-8 bytes.
                                    NotaSaidaBO.DsXML = Text.Encoding.UTF8.GetBytes(d.OuterXml)
                                    NotaSaidaBO.IcImportacaoXML = True

                                    For Each e3 In e2


                                        If e3.Name = "ide" Then
                                            For Each e4 In e3
                                                If e4.Name = "cUF" Then
                                                ElseIf e4.Name = "nNF" Then
                                                    NotaSaidaBO.NoNota = e4.InnerText
                                                ElseIf e4.Name = "natOp" Then

                                                    ' Any natOp element sets the fixed sale operation.
                                                    ' The text of natOp is not read.
                                                    NotaSaidaBO.CdOperacao = Enumerador.OperacaoNotaSaida.OperacaoVendaComercializacao

                                                ElseIf e4.Name = "indPag" Then
                                                ElseIf e4.Name = "mod" Then
                                                    ' Same model rule as _validarModeloDaNotaXML: "55"
                                                    ' for NFeEmissaoPropria, "65" for both NFC-e types.
                                                    ' Any other note type expects an empty string and
                                                    ' therefore rejects every model.
                                                    Dim DsModeloEsperado As String = String.Empty
                                                    If CdTipoNF = Enumerador.TipoNF.NFeEmissaoPropria Then
                                                        DsModeloEsperado = "55"
                                                    ElseIf CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria OrElse CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropriaJetOil Then
                                                        DsModeloEsperado = "65"
                                                    End If
                                                    If e4.InnerText <> DsModeloEsperado Then
                                                        Throw New Exception("Modelo da nota que está no xml é : " & e4.InnerText & " ,e o medelo escolhido é :" & DsModeloEsperado & " está operação não é permitido")
                                                    End If

                                                ElseIf e4.Name = "serie" Then

                                                ElseIf e4.Name = "nNF" Then
                                                    NotaSaidaBO.NoNota = e4.InnerText

                                                ElseIf e4.Name = "dhEmi" Then
                                                    ' The first ten characters are taken as the date and
                                                    ' the eight characters starting at index 11 as the
                                                    ' time, skipping the separator at index 10. Due date
                                                    ' and exit date default to the emission date.
                                                    NotaSaidaBO.dtEmissao = (Convert.ToDateTime(e4.InnerText.Substring(0, 10)))
                                                    NotaSaidaBO.HrEmissao = e4.InnerText.Substring(11, 8)
                                                    NotaSaidaBO.DtVencimento = Convert.ToDateTime(e4.InnerText.Substring(0, 10))
                                                    NotaSaidaBO.DtSaida = Convert.ToDateTime(e4.InnerText.Substring(0, 10))

                                                ElseIf e4.Name = "dhSaiEnt" Then
                                                    ' A dhSaiEnt element read after dhEmi replaces the
                                                    ' exit date taken from the emission date.
                                                    NotaSaidaBO.DtSaida = Convert.ToDateTime(e4.InnerText.Substring(0, 10))

                                                ElseIf e4.Name = "idDest" Then

                                                ElseIf e4.Name = "cMunFG" Then
                                                ElseIf e4.Name = "tpImp" Then
                                                ElseIf e4.Name = "tpEmis" Then
                                                ElseIf e4.Name = "cDV" Then
                                                ElseIf e4.Name = "tpAmb" Then
                                                ElseIf e4.Name = "finNFe" Then
                                                ElseIf e4.Name = "indFinal" Then
                                                ElseIf e4.Name = "indPres" Then
                                                ElseIf e4.Name = "procEmi" Then
                                                ElseIf e4.Name = "verProc" Then

                                                End If
                                            Next
                                        ElseIf e3.Name = "dest" Then

                                            For Each e4 In e3
                                                If e4.Name = "enderDest" Then

                                                ElseIf e4.Name = "CNPJ" Then
                                                    ' The recipient CNPJ is formatted and used to find
                                                    ' the client, whose code becomes the note's person.
                                                    ' A recipient identified without a CNPJ element
                                                    ' leaves CdPessoa unset.
                                                    Dim ClienteBO As ClienteBO = _ClienteBP._obterClientePeloCgcCpf(Formatar.FormatarCpfCnpj(e4.InnerText))
                                                    NotaSaidaBO.CdPessoa = ClienteBO.CdCliente
                                                End If
                                            Next

                                        ElseIf e3.Name = "det" Then

                                            '### DADOS DO PRODUTO/SERVIÇO ###

                                            ItemNotaSaidaBO = New ItemNotaSaidaBO(BDados)

                                            ' Items copy the note number at the moment det is
                                            ' reached, so they get the number only if the ide
                                            ' element appeared earlier in the document.
                                            ItemNotaSaidaBO.CdPessoaUsuaria = NotaSaidaBO.CdPessoaUsuaria
                                            ItemNotaSaidaBO.CdTipoNF = NotaSaidaBO.CdTipoNF
                                            ItemNotaSaidaBO.NoNota = NotaSaidaBO.NoNota
                                            ' The item number comes from the det element's nItem
                                            ' attribute. A det without that attribute makes
                                            ' GetAttributeNode return Nothing and this line
                                            ' throws.
                                            ItemNotaSaidaBO.NoItem = e3.GetAttributeNode("nItem").Value

                                            For Each e4 In e3
                                                If e4.Name = "prod" Then
                                                    For Each e5 In e4

                                                        If e5.Name = "cProd" Then
                                                            ItemNotaSaidaBO.CdProduto = e5.InnerText
                                                        ElseIf e5.Name = "xProd" Then
                                                            ItemNotaSaidaBO.NmProduto = e5.InnerText
                                                        ElseIf e5.Name = "cEAN" Then
                                                            ItemNotaSaidaBO.cEAN = e5.InnerText

                                                        ElseIf e5.Name = "NCM" Then
                                                        ElseIf e5.Name = "CEST" Then
                                                        ElseIf e5.Name = "CFOP" Then
                                                            ItemNotaSaidaBO.CdCfopItem = e5.InnerText
                                                            NotaSaidaBO.CdCfop = e5.InnerText

                                                        ElseIf e5.Name = "uCom" Then
                                                        ElseIf e5.Name = "qCom" Then

                                                            ' Numbers are cleaned of line feeds and spaces, and
                                                            ' the dot becomes a comma before Double.Parse, which
                                                            ' uses the current culture. The result is then
                                                            ' rounded through a two-decimal format. Under a
                                                            ' comma-decimal culture, "3.456" becomes "3,456",
                                                            ' then 3.456, then "3,46", then 3.46.
                                                            Dim ValorFormatadoQtEstoque As Decimal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                            ItemNotaSaidaBO.QtUnidade = Math.Round(ValorFormatadoQtEstoque, 4)

                                                        ElseIf e5.Name = "vUnCom" Then

                                                            Dim VlUnitTabela As Decimal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                            ItemNotaSaidaBO.VlUnitTabela = Math.Round(VlUnitTabela, 3)
                                                            ItemNotaSaidaBO.VlUnitVenda = Math.Round(VlUnitTabela, 3)
                                                        ElseIf e5.Name = "vProd" Then

                                                            Dim VlTotalItem As Decimal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                            ItemNotaSaidaBO.VlTotalItem = Math.Round(VlTotalItem, 2)
                                                        ElseIf e5.Name = "vDesc" Then
                                                            Dim VlDescontoItem As Decimal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                            ItemNotaSaidaBO.VlDescontoItem = Math.Round(VlDescontoItem, 2)
                                                        ElseIf e5.Name = "vOutro" Then
                                                            Dim VlOutrasDespesasItem As Decimal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                            ItemNotaSaidaBO.VlOutrasDespesasItem = Math.Round(VlOutrasDespesasItem, 2)
                                                        ElseIf e5.Name = "vFrete" Then
                                                            Dim VlFreteItem As Decimal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                            ItemNotaSaidaBO.VlFrete = Math.Round(VlFreteItem, 2)

                                                        ElseIf e5.Name = "cEANTrib" Then
                                                        ElseIf e5.Name = "uTrib" Then
                                                        ElseIf e5.Name = "qTrib" Then
                                                        ElseIf e5.Name = "vUnTrib" Then
                                                        ElseIf e5.Name = "indTot" Then

                                                        ElseIf e5.Name = "comb" Then

                                                            Dim nBico As Integer = 0
                                                            Dim vEncIni As String = String.Empty
                                                            Dim vEncFin As String = String.Empty
                                                            For Each e6 In e5
                                                                If e6.Name = "encerrante" Then
                                                                    ' Collects the nozzle number and the opening and
                                                                    ' closing meter readings from the encerrante
                                                                    ' children in any order.
                                                                    For Each cs In e6
                                                                        If cs.name = "nBico" Then
                                                                            nBico = cs.InnerText
                                                                        End If
                                                                        If cs.name = "vEncIni" Then
                                                                            vEncIni = cs.InnerText
                                                                        End If
                                                                        If cs.name = "vEncFin" Then
                                                                            vEncFin = cs.InnerText
                                                                        End If
                                                                        ' Once all three values are known, the fuelling
                                                                        ' record is looked up and the collectors are reset,
                                                                        ' so a second encerrante group starts empty. A
                                                                        ' nozzle number of 0 never triggers the lookup.
                                                                        If nBico <> 0 AndAlso vEncIni <> String.Empty AndAlso vEncFin <> String.Empty Then
                                                                            ItemNotaSaidaBO.CdAbastecimento = _AbastecimentoBP._obterCodigoAbastecimentoPeloEncerrante(Contexto.CdPessoaUsuaria, nBico, vEncIni, vEncFin)
                                                                            nBico = 0
                                                                            vEncIni = String.Empty
                                                                            vEncFin = String.Empty
                                                                        End If


                                                                    Next

                                                                End If
                                                            Next

                                                        End If

                                                    Next
                                                ElseIf e4.Name = "imposto" Then
                                                    Dim orig As String = String.Empty
                                                    For Each e5 In e4
                                                        If e5.Name = "vTotTrib" Then
                                                        ElseIf e5.Name = "ICMS" Then
                                                            For Each e6 In e5
                                                                For Each e7 In e6
                                                                    If e7.Name = "orig" Then
                                                                        orig = e7.InnerText
                                                                    ElseIf e7.Name = "CST" Then
                                                                        ' The situation code joins the origin digit and the
                                                                        ' CST. For example, orig "0" and CST "60" give
                                                                        ' "060". Clearing orig afterwards keeps a later
                                                                        ' group from reusing it.
                                                                        ItemNotaSaidaBO.NoSitTributaria = orig & e7.InnerText
                                                                        orig = String.Empty

                                                                    ElseIf e7.Name = "CSOSN" Then
                                                                    ElseIf e7.Name = "modBC" Then

                                                                    ElseIf e7.Name = "vBCST" Then
                                                                    ElseIf e7.Name = "vBCSTRet" Then
                                                                    ElseIf e7.Name = "vBCICMS" Then
                                                                    ElseIf e7.Name = "vICMSST" Then
                                                                    ElseIf e7.Name = "vICMSSTRet" Then
                                                                    ElseIf e7.Name = "pICMSST" Then
                                                                    ElseIf e7.Name = "pICMS" Then
                                                                    ElseIf e7.Name = "vICMS" Then
                                                                    ElseIf e7.Name = "vBC" Then
                                                                        Dim VlBasCalIcmsItem As Decimal = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                        ItemNotaSaidaBO.VlBCPis = VlBasCalIcmsItem
                                                                    ElseIf e7.Name = "pRedBC" Then
                                                                    ElseIf e7.Name = "motDesICMS" Then
                                                                    ElseIf e7.Name = "modBCST" Then
                                                                    ElseIf e7.Name = "CSOSN" Then
                                                                    ElseIf e7.Name = "pCredSN" Then
                                                                    ElseIf e7.Name = "vCredICMSSN" Then
                                                                    ElseIf e7.Name = "vBCFCPST" Then
                                                                    ElseIf e7.Name = "pFCPST" Then
                                                                    ElseIf e7.Name = "vFCPST" Then
                                                                    End If
                                                                Next
                                                            Next
                                                        ElseIf e5.Name = "IPI" Then
                                                            For Each e6 In e5
                                                                If e6.Name = "cEnq" Then
                                                                ElseIf e6.Name = "cSelo" Then

                                                                ElseIf e6.Name = "IPINT" Then
                                                                    For Each e7 In e6
                                                                        If e7.Name = "CST" Then
                                                                        ElseIf e7.Name = "vIPI" Then
                                                                        ElseIf e7.Name = "pIPI" Then
                                                                        ElseIf e7.Name = "vBC" Then
                                                                            Dim VlBasCalIpiItem As Decimal = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                            ItemNotaSaidaBO.VlIPIItem = VlBasCalIpiItem
                                                                        End If
                                                                    Next

                                                                ElseIf e6.Name = "IPITrib" Then

                                                                    For Each e7 In e6
                                                                        If e7.Name = "CST" Then
                                                                        ElseIf e7.Name = "vIPI" Then

                                                                        ElseIf e7.Name = "pIPI" Then

                                                                        ElseIf e7.Name = "vBC" Then

                                                                        End If
                                                                    Next
                                                                End If
                                                            Next

                                                        ElseIf e5.Name = "PIS" Then

                                                            For Each e6 In e5
                                                                If e6.Name = "PISNT" Then
                                                                    For Each e7 In e6
                                                                        If e7.Name = "CST" Then
                                                                        ElseIf e7.Name = "vPIS" Then
                                                                            ItemNotaSaidaBO.VlPIS = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                        ElseIf e7.Name = "pPIS" Then
                                                                            ItemNotaSaidaBO.VlBCPis = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                        ElseIf e7.Name = "vBC" Then
                                                                            ItemNotaSaidaBO.VlBCPis = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")

                                                                        End If
                                                                    Next

                                                                ElseIf e6.Name = "PISAliq" Then
                                                                    For Each e7 In e6
                                                                        If e7.Name = "CST" Then
                                                                        ElseIf e7.Name = "vPIS" Then
                                                                            ItemNotaSaidaBO.VlPIS = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                        ElseIf e7.Name = "pPIS" Then
                                                                            ItemNotaSaidaBO.TxAliquotaPIS = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                        ElseIf e7.Name = "vBC" Then
                                                                            ItemNotaSaidaBO.VlBCPis = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                        End If
                                                                    Next

                                                                End If
                                                            Next
                                                        ElseIf e5.Name = "COFINS" Then
                                                            For Each e6 In e5
                                                                If e6.Name = "COFINSNT" Then
                                                                    For Each e7 In e6
                                                                        If e7.Name = "CST" Then
                                                                            ItemNotaSaidaBO.NoCstPisCofins = e7.InnerText
                                                                        ElseIf e7.Name = "vCOFINS" Then
                                                                            ItemNotaSaidaBO.VlCofins = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                        ElseIf e7.Name = "pCOFINS" Then
                                                                            ItemNotaSaidaBO.TxAliquotaCofins = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                        ElseIf e7.Name = "vCOFINS" Then

                                                                        End If
                                                                    Next

                                                                ElseIf e6.Name = "COFINSAliq" Then
                                                                    For Each e7 In e6
                                                                        If e7.Name = "CST" Then
                                                                            ItemNotaSaidaBO.NoCstPisCofins = e7.InnerText
                                                                        ElseIf e7.Name = "vCOFINS" Then
                                                                        ElseIf e7.Name = "pCOFINS" Then
                                                                        ElseIf e7.Name = "vCOFINS" Then
                                                                        ElseIf e7.Name = "vBC" Then
                                                                            ItemNotaSaidaBO.VlBCCofins = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")

                                                                        End If
                                                                    Next
                                                                End If
                                                            Next
                                                        End If
                                                    Next
                                                    ' The item is added once its imposto element has
                                                    ' been read. A det without an imposto element is
                                                    ' never added to the list.
                                                    ItemNotaSaidaListBO.Add(ItemNotaSaidaBO)

                                                End If
                                            Next

                                        ElseIf e3.Name = "total" Then
                                            For Each e4 In e3
                                                If e4.Name = "ICMSTot" Then

                                                    For Each e5 In e4

                                                        If e5.Name = "vBC" Then
                                                            NotaSaidaBO.VlBasCalIcms = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ElseIf e5.Name = "vICMS" Then
                                                            NotaSaidaBO.VlIcms = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ElseIf e5.Name = "vICMSDeson" Then

                                                        ElseIf e5.Name = "vBCST" Then
                                                            NotaSaidaBO.VlBasCalIcmsST = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ElseIf e5.Name = "vST" Then

                                                        ElseIf e5.Name = "vProd" Then
                                                            NotaSaidaBO.VlTotProd = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ElseIf e5.Name = "vFrete" Then
                                                            NotaSaidaBO.VlFrete = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ElseIf e5.Name = "vDesc" Then
                                                            NotaSaidaBO.VlDesconto = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ElseIf e5.Name = "vSeg" Then
                                                            NotaSaidaBO.VlSeguro = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ElseIf e5.Name = "vII" Then
                                                            NotaSaidaBO.VlIss = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ElseIf e5.Name = "vIPI" Then
                                                            NotaSaidaBO.VlIPI = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ElseIf e5.Name = "vPIS" Then
                                                        ElseIf e5.Name = "vCOFINS" Then
                                                        ElseIf e5.Name = "vOutro" Then
                                                            NotaSaidaBO.VlOutrasDespesas = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ElseIf e5.Name = "vFCP" Then
                                                        ElseIf e5.Name = "vFCPST" Then
                                                        ElseIf e5.Name = "vFCPSTRet" Then
                                                        ElseIf e5.Name = "vNF" Then
                                                            ' The note total is written to both the gross and
                                                            ' the net total, so no discount or addition is
                                                            ' applied between them.
                                                            NotaSaidaBO.VlTotal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                            NotaSaidaBO.VlTotalLiquido = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")

                                                        ElseIf e5.Name = "vTotTrib" Then
                                                            NotaSaidaBO.VlSubTrib = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")

                                                        End If
                                                    Next
                                                End If
                                            Next

                                        ElseIf e3.Name = "transp" Then
                                            For Each e4 In e3
                                                If e4.Name = "transporta" Then
                                                    For Each e5 In e4
                                                        If e5.Name = "CNPJ" Then
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        ElseIf e3.Name = "infAdic" Then
                                            For Each e4 In e3
                                                If e4.Name = "infCpl" Then
                                                    ' Free-text additional information becomes the
                                                    ' note's observation.
                                                    NotaSaidaBO.NmObservacao = e4.InnerText
                                                End If
                                            Next
                                        End If
                                    Next

                                End If
                            Next
                        End If
                        ' Finding nProt inside protNFe/infProt is what later marks the note as
                        ' authorised.
                        If e1.Name = "protNFe" Then
                            For Each e2 In e1
                                If e2.Name = "infProt" Then
                                    For Each e3 In e2
                                        If e3.Name = "nProt" Then
                                            NotaSaidaBO.DsProtocoloNfe = e3.InnerText
                                            icIdentifcouProtocolo = True
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                Else
                    ' The non-import mode does not walk the tree. It only checks whether the text
                    ' "nProt" occurs anywhere in the document.
                    If (d.OuterXml.IndexOf("nProt")) <> -1 Then
                        NotaSaidaBO.CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        NotaSaidaBO.CdTipoNF = CdTipoNF
                        ' The note number is the nine characters starting 32 characters after the
                        ' first "Id=" match. For example, with "Id=" at index 100, characters 132
                        ' to 140 are parsed as an integer.
                        NotaSaidaBO.NoNota = Integer.Parse(d.OuterXml.Substring(d.OuterXml.IndexOf("Id=") + 32, 9))
                        NotaSaidaBO._consultar()
                        ' A zero CdSequencialNota after the lookup means no stored note matched,
                        ' so the XML cannot be attached.
                        If NotaSaidaBO.CdSequencialNota = Nothing Then Throw New Exception("Não foi encontrado registro para a nota : " & NotaSaidaBO.NoNota & " ,para importar o XML")
                        ' The key is 44 characters starting 7 after "Id=", and the protocol is 15
                        ' characters starting 6 after the first "nProt".
                        NotaSaidaBO.DsChaveNfe = d.OuterXml.Substring(d.OuterXml.IndexOf("Id=") + 7, 44)
                        NotaSaidaBO.DsProtocoloNfe = d.OuterXml.Substring(d.OuterXml.IndexOf("nProt") + 6, 15)
                        NotaSaidaBO.NoStatusNFe = Enumerador.StatusNFe.Autorizado
                        NotaSaidaBO.DsXML = Text.Encoding.UTF8.GetBytes(d.OuterXml)
                        NotaSaidaBO.DsMotivoRejeicao = String.Empty
                        NotaSaidaBO.IcImportacaoXML = True
                        ' Writes the XML, key, protocol and authorised status onto the stored
                        ' note, and clears any earlier rejection reason.
                        NotaSaidaBO._alterar()
                        Return True
                    Else
                        NotaSaidaBO.CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        NotaSaidaBO.CdTipoNF = CdTipoNF
                        NotaSaidaBO.NoNota = Integer.Parse(d.OuterXml.Substring(d.OuterXml.IndexOf("Id=") + 32, 9))
                        NotaSaidaBO._consultar()
                        If NotaSaidaBO.CdSequencialNota = Nothing Then Throw New Exception("Não foi encontrado registro para a nota : " & NotaSaidaBO.NoNota & " ,para importar o XML")
                        NotaSaidaBO.DsXML = Text.Encoding.UTF8.GetBytes(d.OuterXml)
                        NotaSaidaBO.DsMotivoRejeicao = "Não foi encontrado protocolo para importação do arquivo XML"
                        NotaSaidaBO.IcImportacaoXML = True
                        ' Without a protocol the XML is still attached, but a rejection reason is
                        ' recorded and the method returns False.
                        NotaSaidaBO._alterar()
                        Return False
                    End If

                End If
            End If
            ' Authorised only if a protocol was found while walking the tree. Otherwise the note
            ' is marked with the schema-validation error status.
            If icIdentifcouProtocolo Then
                NotaSaidaBO.NoStatusNFe = Enumerador.StatusNFe.Autorizado
            Else
                NotaSaidaBO.NoStatusNFe = Enumerador.StatusNFe.ErroValidacaoSchema
            End If
            ' An import is accepted only with a non-zero note number and at least one item.
            ' Anything else throws with the key in the message.
            If NotaSaidaBO.NoNota <> 0 AndAlso ItemNotaSaidaListBO.Count > 0 Then
            Else
                Throw New Exception("Este xml da nota de chave : " & NotaSaidaBO.DsChaveNfe & " não é valido para importação")
            End If

        Catch ex As XmlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Fills the caller's note and item list from one XML file. In import mode both are built from
    ''' the NFe tree. In the other mode an existing note is loaded by number and given the XML,
    ''' protocol or rejection reason. The caller decides what to save.
    ''' </summary>
    Private Sub _preencherNotaSaidaComBaseNoXML(ByRef NotaSaidaBO As NotaSaidaBO, _
                                                ByRef ListItemNotaSaida As List(Of ItemNotaSaidaBO), _
                                                ByVal DsCaminho As String, _
                                                ByVal CdTipoNF As Integer, _
                                                ByVal icImportarXmlENotaSaida As Boolean)
        Dim d As New XmlDocument 'Declara um novo Objeto XmlDocument 
        Dim icIdentifcouProtocolo As Boolean = False
        ' Both ByRef arguments are replaced with new objects, so the caller's previous note and
        ' items are dropped rather than extended.
        ListItemNotaSaida = New List(Of ItemNotaSaidaBO)
        With NotaSaidaBO
            ' Assigning a new object inside the With block replaces the caller's reference through
            ' ByRef.
            NotaSaidaBO = New NotaSaidaBO(BDados)
        End With

        d.Load(DsCaminho) 'Carrega o arquivo Xml para o Objeto
        Dim s As String = ""
        Dim e1 As XmlElement, e2 As XmlElement, e3 As XmlElement, e4 As XmlElement, e5 As XmlElement, e6 As XmlElement, e7 As XmlElement
        Dim l3 As XmlNodeList = d.DocumentElement.ChildNodes 'Carga do Nó principal no Objeto

        If Len(d.OuterXml) > 0 Then 'Se existe xml no retorno então entra no laço
            If icImportarXmlENotaSaida Then

                For Each e1 In l3
                    If e1.Name = "NFe" Then

                        For Each e2 In e1

                            If e2.Name = "infNFe" Then
                                NotaSaidaBO.CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                                NotaSaidaBO.CdTipoNF = CdTipoNF
                                ' The stored key is the Id attribute with its first three
                                ' characters removed.
                                NotaSaidaBO.DsChaveNfe = e2.GetAttribute("Id").Remove(0, 3)
                                NotaSaidaBO.CdCaixa = Contexto.CdCaixa
                                NotaSaidaBO.DsXML = Text.Encoding.UTF8.GetBytes(d.OuterXml)
                                NotaSaidaBO.IcImportacaoXML = True

                                For Each e3 In e2


                                    If e3.Name = "ide" Then
                                        For Each e4 In e3
                                            If e4.Name = "cUF" Then
                                            ElseIf e4.Name = "nNF" Then
                                                ' The note number is read from nNF. Items created
                                                ' later copy it, so ide must come before det in the
                                                ' document.
                                                NotaSaidaBO.NoNota = e4.InnerText
                                            ElseIf e4.Name = "natOp" Then


                                                NotaSaidaBO.CdOperacao = Enumerador.OperacaoNotaSaida.OperacaoVendaComercializacao

                                            ElseIf e4.Name = "indPag" Then
                                            ElseIf e4.Name = "mod" Then
                                                Dim DsModeloEsperado As String = String.Empty
                                                If CdTipoNF = Enumerador.TipoNF.NFeEmissaoPropria Then
                                                    DsModeloEsperado = "55"
                                                ElseIf CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria OrElse CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropriaJetOil Then
                                                    DsModeloEsperado = "65"
                                                End If
                                                If e4.InnerText <> DsModeloEsperado Then
                                                    Throw New Exception("Modelo da nota que está no xml é : " & e4.InnerText & " ,e o medelo escolhido é :" & DsModeloEsperado & " está operação não é permitido")
                                                End If

                                            ElseIf e4.Name = "serie" Then

                                            ElseIf e4.Name = "nNF" Then
                                                NotaSaidaBO.NoNota = e4.InnerText

                                            ElseIf e4.Name = "dhEmi" Then
                                                ' The date comes from the first ten characters and
                                                ' the time from the eight characters after index 10.
                                                ' Due date and exit date start equal to the emission
                                                ' date.
                                                NotaSaidaBO.dtEmissao = (Convert.ToDateTime(e4.InnerText.Substring(0, 10)))
                                                NotaSaidaBO.HrEmissao = e4.InnerText.Substring(11, 8)
                                                NotaSaidaBO.DtVencimento = Convert.ToDateTime(e4.InnerText.Substring(0, 10))
                                                NotaSaidaBO.DtSaida = Convert.ToDateTime(e4.InnerText.Substring(0, 10))

                                            ElseIf e4.Name = "dhSaiEnt" Then
                                                NotaSaidaBO.DtSaida = Convert.ToDateTime(e4.InnerText.Substring(0, 10))

                                            ElseIf e4.Name = "idDest" Then

                                            ElseIf e4.Name = "cMunFG" Then
                                            ElseIf e4.Name = "tpImp" Then
                                            ElseIf e4.Name = "tpEmis" Then
                                            ElseIf e4.Name = "cDV" Then
                                            ElseIf e4.Name = "tpAmb" Then
                                            ElseIf e4.Name = "finNFe" Then
                                            ElseIf e4.Name = "indFinal" Then
                                            ElseIf e4.Name = "indPres" Then
                                            ElseIf e4.Name = "procEmi" Then
                                            ElseIf e4.Name = "verProc" Then

                                            End If
                                        Next
                                    ElseIf e3.Name = "dest" Then

                                        For Each e4 In e3
                                            If e4.Name = "enderDest" Then

                                            ElseIf e4.Name = "CNPJ" Then
                                                ' The recipient's CNPJ is formatted and used to find
                                                ' the client, whose code is stored on the note.
                                                Dim ClienteBO As ClienteBO = _ClienteBP._obterClientePeloCgcCpf(Formatar.FormatarCpfCnpj(e4.InnerText))
                                                NotaSaidaBO.CdPessoa = ClienteBO.CdCliente
                                            End If
                                        Next

                                    ElseIf e3.Name = "det" Then

                                        '### DADOS DO PRODUTO/SERVIÇO ###

                                        Dim ItemNotaSaidaBO As New ItemNotaSaidaBO(BDados)

                                        ItemNotaSaidaBO.CdPessoaUsuaria = NotaSaidaBO.CdPessoaUsuaria
                                        ItemNotaSaidaBO.CdTipoNF = NotaSaidaBO.CdTipoNF
                                        ItemNotaSaidaBO.NoNota = NotaSaidaBO.NoNota
                                        ' Each det starts a new item bound to BDados, numbered
                                        ' from its nItem attribute.
                                        ItemNotaSaidaBO.NoItem = e3.GetAttributeNode("nItem").Value

                                        For Each e4 In e3
                                            If e4.Name = "prod" Then
                                                For Each e5 In e4

                                                    If e5.Name = "cProd" Then
                                                        ItemNotaSaidaBO.CdProduto = e5.InnerText
                                                    ElseIf e5.Name = "xProd" Then
                                                        ItemNotaSaidaBO.NmProduto = e5.InnerText
                                                    ElseIf e5.Name = "cEAN" Then
                                                        ItemNotaSaidaBO.cEAN = e5.InnerText

                                                    ElseIf e5.Name = "NCM" Then
                                                        ItemNotaSaidaBO.CdCfopItem = e5.InnerText
                                                    ElseIf e5.Name = "CEST" Then
                                                    ElseIf e5.Name = "CFOP" Then
                                                        ItemNotaSaidaBO.CdCfopItem = e5.InnerText
                                                        NotaSaidaBO.CdCfop = e5.InnerText

                                                    ElseIf e5.Name = "uCom" Then
                                                    ElseIf e5.Name = "qCom" Then

                                                        ' Quantity and unit price keep four decimals in this
                                                        ' parser. For example, "1.23456" becomes "1,23456",
                                                        ' then 1.23456, then "1,2346", then 1.2346 after the
                                                        ' final rounding.
                                                        Dim ValorFormatadoQtEstoque As Decimal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.0000")
                                                        ItemNotaSaidaBO.QtUnidade = Math.Round(ValorFormatadoQtEstoque, 4)

                                                    ElseIf e5.Name = "vUnCom" Then

                                                        Dim VlUnitTabela As Decimal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.0000")
                                                        ItemNotaSaidaBO.VlUnitTabela = Math.Round(VlUnitTabela, 4)
                                                        ItemNotaSaidaBO.VlUnitVenda = Math.Round(VlUnitTabela, 4)
                                                    ElseIf e5.Name = "vProd" Then

                                                        ' Monetary amounts keep two decimals. Under a
                                                        ' comma-decimal culture, "12.345" becomes 12.35.
                                                        Dim VlTotalItem As Decimal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ItemNotaSaidaBO.VlTotalItem = Math.Round(VlTotalItem, 2)
                                                    ElseIf e5.Name = "vDesc" Then
                                                        Dim VlDescontoItem As Decimal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ItemNotaSaidaBO.VlDescontoItem = Math.Round(VlDescontoItem, 2)
                                                    ElseIf e5.Name = "vOutro" Then
                                                        Dim VlOutrasDespesasItem As Decimal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ItemNotaSaidaBO.VlOutrasDespesasItem = Math.Round(VlOutrasDespesasItem, 2)
                                                    ElseIf e5.Name = "vFrete" Then
                                                        Dim vFrete As Decimal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        ItemNotaSaidaBO.VlFrete = Math.Round(vFrete, 2)


                                                    ElseIf e5.Name = "cEANTrib" Then
                                                    ElseIf e5.Name = "uTrib" Then
                                                    ElseIf e5.Name = "qTrib" Then
                                                    ElseIf e5.Name = "vUnTrib" Then
                                                    ElseIf e5.Name = "indTot" Then
                                                    ElseIf e5.Name = "comb" Then
                                                        Dim nBico As Integer = 0
                                                        Dim vEncIni As String = String.Empty
                                                        Dim vEncFin As String = String.Empty
                                                        For Each e6 In e5
                                                            If e6.Name = "encerrante" Then
                                                                For Each cs In e6
                                                                    If cs.name = "nBico" Then
                                                                        nBico = cs.InnerText
                                                                    End If
                                                                    If cs.name = "vEncIni" Then
                                                                        vEncIni = cs.InnerText
                                                                    End If
                                                                    If cs.name = "vEncFin" Then
                                                                        vEncFin = cs.InnerText
                                                                    End If
                                                                    ' A fuelling record is looked up only after nozzle
                                                                    ' number and both meter readings have been read, and
                                                                    ' the collectors are reset for the next encerrante
                                                                    ' group.
                                                                    If nBico <> 0 AndAlso vEncIni <> String.Empty AndAlso vEncFin <> String.Empty Then
                                                                        ItemNotaSaidaBO.CdAbastecimento = _AbastecimentoBP._obterCodigoAbastecimentoPeloEncerrante(Contexto.CdPessoaUsuaria, nBico, vEncIni, vEncFin)
                                                                        nBico = 0
                                                                        vEncIni = String.Empty
                                                                        vEncFin = String.Empty
                                                                    End If


                                                                Next

                                                            End If
                                                        Next
                                                    End If

                                                Next
                                            ElseIf e4.Name = "imposto" Then
                                                Dim orig As String = String.Empty
                                                For Each e5 In e4
                                                    If e5.Name = "vTotTrib" Then
                                                    ElseIf e5.Name = "ICMS" Then
                                                        For Each e6 In e5
                                                            For Each e7 In e6
                                                                If e7.Name = "orig" Then
                                                                    orig = e7.InnerText
                                                                ElseIf e7.Name = "CST" Then
                                                                    ' The situation code is the origin digit followed by
                                                                    ' the CST. For example, "0" and "00" give "000".
                                                                    ItemNotaSaidaBO.NoSitTributaria = orig & e7.InnerText
                                                                    orig = String.Empty

                                                                ElseIf e7.Name = "CSOSN" Then
                                                                ElseIf e7.Name = "modBC" Then

                                                                ElseIf e7.Name = "vBCST" Then
                                                                    ' vBCST and vBCSTRet both feed VlBCIcmsSTItem, so
                                                                    ' the one that appears later in the group decides
                                                                    ' the stored value.
                                                                    Dim VlBCIcmsSTItem As Decimal = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ItemNotaSaidaBO.VlBCIcmsSTItem = VlBCIcmsSTItem
                                                                ElseIf e7.Name = "vBCSTRet" Then
                                                                    Dim VlBCIcmsSTItem As Decimal = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ItemNotaSaidaBO.VlBCIcmsSTItem = VlBCIcmsSTItem
                                                                ElseIf e7.Name = "vBCICMS" Then
                                                                    Dim VlBCIcmsItem As Decimal = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ItemNotaSaidaBO.VlBCIcmsItem = VlBCIcmsItem
                                                                ElseIf e7.Name = "vICMSST" Then
                                                                    ' vICMSST and vICMSSTRet both feed VlIcmsSTItem, and
                                                                    ' the later element in the group wins.
                                                                    Dim VlIcmsSTItem As Decimal = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ItemNotaSaidaBO.VlIcmsSTItem = VlIcmsSTItem
                                                                ElseIf e7.Name = "vICMSSTRet" Then
                                                                    Dim VlIcmsSTItem As Decimal = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ItemNotaSaidaBO.VlIcmsSTItem = VlIcmsSTItem
                                                                ElseIf e7.Name = "pICMSST" Then
                                                                ElseIf e7.Name = "pICMS" Then
                                                                    ' The ICMS rate and value go onto the item with two
                                                                    ' decimals, after the same dot-to-comma parse.
                                                                    Dim TxIcms As Decimal = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ItemNotaSaidaBO.TxIcms = TxIcms
                                                                ElseIf e7.Name = "vICMS" Then
                                                                    Dim VlIcmsItem As Decimal = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ItemNotaSaidaBO.VlIcmsItem = VlIcmsItem
                                                                ElseIf e7.Name = "vBC" Then
                                                                    Dim VlBasCalIcmsItem As Decimal = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ItemNotaSaidaBO.VlBCPis = VlBasCalIcmsItem
                                                                ElseIf e7.Name = "pRedBC" Then
                                                                ElseIf e7.Name = "motDesICMS" Then
                                                                ElseIf e7.Name = "modBCST" Then
                                                                ElseIf e7.Name = "CSOSN" Then
                                                                ElseIf e7.Name = "pCredSN" Then
                                                                ElseIf e7.Name = "vCredICMSSN" Then
                                                                ElseIf e7.Name = "vBCFCPST" Then
                                                                    ItemNotaSaidaBO.VlBaseCalculoCofins = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                ElseIf e7.Name = "pFCPST" Then
                                                                ElseIf e7.Name = "vFCPST" Then
                                                                End If
                                                            Next
                                                        Next
                                                    ElseIf e5.Name = "IPI" Then
                                                        For Each e6 In e5
                                                            If e6.Name = "cEnq" Then
                                                            ElseIf e6.Name = "cSelo" Then

                                                            ElseIf e6.Name = "IPINT" Then
                                                                For Each e7 In e6
                                                                    If e7.Name = "CST" Then
                                                                    ElseIf e7.Name = "vIPI" Then
                                                                        ' Inside IPINT, vIPI and vBC both write VlIPIItem,
                                                                        ' so the later element in the group decides the
                                                                        ' stored value.
                                                                        Dim VlIPI As Decimal = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                        ItemNotaSaidaBO.VlIPIItem = VlIPI
                                                                    ElseIf e7.Name = "pIPI" Then
                                                                        Dim TxIPI As Decimal = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                        ItemNotaSaidaBO.TxIPIItem = TxIPI
                                                                    ElseIf e7.Name = "vBC" Then
                                                                        Dim VlBasCalIpiItem As Decimal = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                        ItemNotaSaidaBO.VlIPIItem = VlBasCalIpiItem
                                                                    End If
                                                                Next

                                                            ElseIf e6.Name = "IPITrib" Then

                                                                For Each e7 In e6
                                                                    If e7.Name = "CST" Then
                                                                    ElseIf e7.Name = "vIPI" Then

                                                                    ElseIf e7.Name = "pIPI" Then

                                                                    ElseIf e7.Name = "vBC" Then

                                                                    End If
                                                                Next
                                                            End If
                                                        Next

                                                    ElseIf e5.Name = "PIS" Then

                                                        For Each e6 In e5
                                                            If e6.Name = "PISNT" Then
                                                                For Each e7 In e6
                                                                    If e7.Name = "CST" Then
                                                                    ElseIf e7.Name = "vPIS" Then
                                                                        ItemNotaSaidaBO.VlPIS = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ElseIf e7.Name = "pPIS" Then
                                                                        ItemNotaSaidaBO.VlBCPis = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ElseIf e7.Name = "vBC" Then
                                                                        ItemNotaSaidaBO.VlBCPis = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")

                                                                    End If
                                                                Next

                                                            ElseIf e6.Name = "PISAliq" Then
                                                                For Each e7 In e6
                                                                    If e7.Name = "CST" Then
                                                                    ElseIf e7.Name = "vPIS" Then
                                                                        ItemNotaSaidaBO.VlPIS = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ElseIf e7.Name = "pPIS" Then
                                                                        ItemNotaSaidaBO.TxAliquotaPIS = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ElseIf e7.Name = "vBC" Then
                                                                        ItemNotaSaidaBO.VlBCPis = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    End If
                                                                Next

                                                            End If
                                                        Next
                                                    ElseIf e5.Name = "COFINS" Then
                                                        For Each e6 In e5
                                                            If e6.Name = "COFINSNT" Then
                                                                For Each e7 In e6
                                                                    If e7.Name = "CST" Then
                                                                        ItemNotaSaidaBO.NoCstPisCofins = e7.InnerText
                                                                    ElseIf e7.Name = "vCOFINS" Then
                                                                        ItemNotaSaidaBO.VlCofins = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ElseIf e7.Name = "pCOFINS" Then
                                                                        ItemNotaSaidaBO.TxAliquotaCofins = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ElseIf e7.Name = "vCOFINS" Then

                                                                    End If
                                                                Next

                                                            ElseIf e6.Name = "COFINSAliq" Then
                                                                For Each e7 In e6
                                                                    If e7.Name = "CST" Then
                                                                        ItemNotaSaidaBO.NoCstPisCofins = e7.InnerText
                                                                    ElseIf e7.Name = "vCOFINS" Then
                                                                        ' In COFINSAliq the CST, value, rate and base are
                                                                        ' all captured. Of the two vCOFINS branches, only
                                                                        ' the first can ever match.
                                                                        ItemNotaSaidaBO.VlCofins = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ElseIf e7.Name = "pCOFINS" Then
                                                                        ItemNotaSaidaBO.TxAliquotaCofins = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ElseIf e7.Name = "vCOFINS" Then
                                                                        ItemNotaSaidaBO.VlCofins = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                                    ElseIf e7.Name = "vBC" Then
                                                                        ItemNotaSaidaBO.VlBCCofins = Format(Double.Parse(e7.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")

                                                                    End If
                                                                Next
                                                            End If
                                                        Next
                                                    End If
                                                Next
                                                ' The item joins the list only after its imposto
                                                ' element is processed. A det without imposto
                                                ' contributes no item.
                                                ListItemNotaSaida.Add(ItemNotaSaidaBO)

                                            End If
                                        Next

                                    ElseIf e3.Name = "total" Then
                                        For Each e4 In e3
                                            If e4.Name = "ICMSTot" Then

                                                For Each e5 In e4

                                                    If e5.Name = "vBC" Then
                                                        NotaSaidaBO.VlBasCalIcms = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                    ElseIf e5.Name = "vICMS" Then
                                                        NotaSaidaBO.VlIcms = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                    ElseIf e5.Name = "vICMSDeson" Then

                                                    ElseIf e5.Name = "vBCST" Then
                                                        NotaSaidaBO.VlBasCalIcmsST = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                    ElseIf e5.Name = "vST" Then

                                                    ElseIf e5.Name = "vProd" Then
                                                        NotaSaidaBO.VlTotProd = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                    ElseIf e5.Name = "vFrete" Then
                                                        NotaSaidaBO.VlFrete = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                    ElseIf e5.Name = "vDesc" Then
                                                        NotaSaidaBO.VlDesconto = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                    ElseIf e5.Name = "vSeg" Then
                                                        NotaSaidaBO.VlSeguro = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                    ElseIf e5.Name = "vII" Then
                                                        NotaSaidaBO.VlIss = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                    ElseIf e5.Name = "vIPI" Then
                                                        NotaSaidaBO.VlIPI = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                    ElseIf e5.Name = "vPIS" Then
                                                    ElseIf e5.Name = "vCOFINS" Then
                                                    ElseIf e5.Name = "vOutro" Then
                                                        NotaSaidaBO.VlOutrasDespesas = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                    ElseIf e5.Name = "vFCP" Then
                                                    ElseIf e5.Name = "vFCPST" Then
                                                    ElseIf e5.Name = "vFCPSTRet" Then
                                                    ElseIf e5.Name = "vNF" Then
                                                        ' The note total fills both the gross and the net
                                                        ' total.
                                                        NotaSaidaBO.VlTotal = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")
                                                        NotaSaidaBO.VlTotalLiquido = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")

                                                    ElseIf e5.Name = "vTotTrib" Then
                                                        NotaSaidaBO.VlSubTrib = Format(Double.Parse(e5.InnerText.Replace(vbLf, "").Replace(" ", "").Replace(".", ",")), "###,###,##0.00")

                                                    End If
                                                Next
                                            End If
                                        Next

                                    ElseIf e3.Name = "transp" Then
                                        For Each e4 In e3
                                            If e4.Name = "transporta" Then
                                                For Each e5 In e4
                                                    If e5.Name = "CNPJ" Then
                                                    End If
                                                Next
                                            End If
                                        Next
                                    ElseIf e3.Name = "infAdic" Then
                                        For Each e4 In e3
                                            If e4.Name = "infCpl" Then
                                                NotaSaidaBO.NmObservacao = e4.InnerText
                                            End If
                                        Next
                                    End If
                                Next

                            End If
                        Next
                    End If
                    ' A protocol number inside protNFe/infProt is stored and sets the flag that
                    ' decides the final status.
                    If e1.Name = "protNFe" Then
                        For Each e2 In e1
                            If e2.Name = "infProt" Then
                                For Each e3 In e2
                                    If e3.Name = "nProt" Then
                                        NotaSaidaBO.DsProtocoloNfe = e3.InnerText
                                        icIdentifcouProtocolo = True
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            Else

                ' The non-import mode only searches the raw text for "nProt" and reads
                ' fixed-length slices around "Id=" and "nProt", instead of walking the tree.
                If (d.OuterXml.IndexOf("nProt")) <> -1 Then
                    icIdentifcouProtocolo = True

                    ' Loads the stored note by user, note type, and the nine characters 32
                    ' positions after "Id=". The parsed NotaSaidaBO created earlier is replaced by
                    ' this loaded one.
                    NotaSaidaBO = _notaSaidaBP._obter(Contexto.CdPessoaUsuaria, CdTipoNF, Integer.Parse(d.OuterXml.Substring(d.OuterXml.IndexOf("Id=") + 32, 9)))
                    ' A zero CdSequencialNota means no stored note matched, so the import stops
                    ' with the note number in the message.
                    If NotaSaidaBO.CdSequencialNota = Nothing Then Throw New Exception("Não foi encontrado registro para a nota : " & NotaSaidaBO.NoNota & " ,para importar o XML")
                    ' The key is 44 characters starting 7 after "Id=", and the protocol is 15
                    ' characters starting 6 after the first "nProt".
                    NotaSaidaBO.DsChaveNfe = d.OuterXml.Substring(d.OuterXml.IndexOf("Id=") + 7, 44)
                    NotaSaidaBO.DsProtocoloNfe = d.OuterXml.Substring(d.OuterXml.IndexOf("nProt") + 6, 15)
                    NotaSaidaBO.NoStatusNFe = Enumerador.StatusNFe.Autorizado
                    NotaSaidaBO.DsXML = Text.Encoding.UTF8.GetBytes(d.OuterXml)
                    NotaSaidaBO.DsMotivoRejeicao = String.Empty
                    NotaSaidaBO.IcImportacaoXML = True
                Else
                    NotaSaidaBO = _notaSaidaBP._obter(Contexto.CdPessoaUsuaria, CdTipoNF, Integer.Parse(d.OuterXml.Substring(d.OuterXml.IndexOf("Id=") + 32, 9)))
                    If NotaSaidaBO.CdSequencialNota = Nothing Then Throw New Exception("Não foi encontrado registro para a nota : " & NotaSaidaBO.NoNota & " ,para importar o XML")
                    NotaSaidaBO.DsXML = Text.Encoding.UTF8.GetBytes(d.OuterXml)
                    ' Without a protocol the stored note still receives the XML, along with a
                    ' rejection reason explaining that no protocol was found.
                    NotaSaidaBO.DsMotivoRejeicao = "Não foi encontrado protocolo para importação do arquivo XML"
                    NotaSaidaBO.IcImportacaoXML = True
                End If

            End If
        End If
        ' The final status is set here for both modes. It is authorised when a protocol was seen
        ' and the schema-validation error status otherwise, overriding any status loaded with the
        ' note.
        If icIdentifcouProtocolo Then
            NotaSaidaBO.NoStatusNFe = Enumerador.StatusNFe.Autorizado
        Else
            NotaSaidaBO.NoStatusNFe = Enumerador.StatusNFe.ErroValidacaoSchema
        End If

    End Sub

    ''' <summary>
    ''' Loads the file and checks only the first ide/mod element against the model expected for
    ''' CdTipoNF, throwing on a mismatch. A file with no mod element passes without error. The file
    ''' is read again later by the parser.
    ''' </summary>
    Private Sub _validarModeloDaNotaXML(ByVal DsCaminho As String, ByVal CdTipoNF As Integer)
        Dim d As New XmlDocument 'Declara um novo Objeto XmlDocument 
        d.Load(DsCaminho) 'Carrega o arquivo Xml para o Objeto
        Dim s As String = ""
        Dim e1 As XmlElement, e2 As XmlElement, e3 As XmlElement, e4 As XmlElement
        Dim l3 As XmlNodeList = d.DocumentElement.ChildNodes 'Carga do Nó principal no Objeto

        If Len(d.OuterXml) > 0 Then
            For Each e1 In l3
                If e1.Name = "NFe" Then
                    For Each e2 In e1
                        If e2.Name = "infNFe" Then
                            For Each e3 In e2
                                If e3.Name = "ide" Then
                                    For Each e4 In e3
                                        If e4.Name = "mod" Then
                                            Dim DsModeloEsperado As String = String.Empty
                                            ' "55" is expected for NFeEmissaoPropria and "65" for
                                            ' the two NFC-e types. For any other note type the
                                            ' expected value is empty, so any non-empty mod fails
                                            ' the check.
                                            If CdTipoNF = Enumerador.TipoNF.NFeEmissaoPropria Then
                                                DsModeloEsperado = "55"
                                            ElseIf CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria OrElse CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropriaJetOil Then
                                                DsModeloEsperado = "65"
                                            End If
                                            If e4.InnerText <> DsModeloEsperado Then
                                                Throw New Exception("Modelo da nota que está no xml é : " & e4.InnerText & " ,e o medelo escolhido é :" & DsModeloEsperado & " está operação não é permitido")
                                            End If
                                            ' Returns as soon as the first mod element has been
                                            ' checked, so any later ones are never examined.
                                            Exit Sub
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End If
    End Sub



End Class
