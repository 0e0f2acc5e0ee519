' Reads and writes ECFRegistro60AnaliticoBO records for a caller, through one BancoDeDados and one
' UsuarioVO held for the object's lifetime. The public methods open the connection, run the
' _acessoPermitido check and then query or write, closing the connection in Finally. The Friend
' _consultar and _obter methods do the same reading but leave opening and closing to a caller that
' already owns the connection, such as one that built this object with the Friend constructor.
' Reads turn each DAL reader row into a BO through the same null-to-default mapping. Writes bind
' each BO to this object's BDados with DefinirBDados and call the BO's own persistence method, and
' the Salvar and Excluir methods run inside a new TransactionScope.
Imports System.Transactions
Imports BriviLio.Valor.Comum

#Region "BP"

''' <summary>
''' Each BO this class creates or receives is given this class's BDados, so the BO's later database
''' work uses the same connection.
''' </summary>
Public Class ECFRegistro60AnaliticoBP

#Region "Construtores da Classe"
    ''' <summary>
    ''' Connection wrapper shared with every BO built or saved here. The Module constructor sets it
    ''' only for the listed modules; the Friend constructor sets it to whatever the caller passes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every access check, so it must be set before any public
    ''' method is called.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Construtor sem o módulo do Sistema, sempre lança ContrutorBPSemModuloException
    ''' </summary>
    Public Sub New()
        ' Always throws, so a usable instance can come only from one of the two constructors
        ' below.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ECFRegistro60AnaliticoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor da Classe de Acesso Aos Dados
    ''' </summary>
    ''' <param name="NoModuloSistema">
    ''' Qual o Modulo que está chamando a Classe?
    ''' </param>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module gets its own BancoDeDados built for that same module. A module not
        ' matched by any Case leaves _BDados as Nothing, while _usuarioVO is still stored.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.BoletoBoleto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BoletoBoleto, "")
            Case Comum.Enumerador.ModuloSistema.BoletoContaBancaria
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BoletoContaBancaria, "")
            Case Comum.Enumerador.ModuloSistema.BoletoTitulo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BoletoTitulo, "")
            Case Comum.Enumerador.ModuloSistema.CTeCTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTeCTe, "")
            Case Comum.Enumerador.ModuloSistema.CTeParametro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTeParametro, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscalDeProduto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscalDeProduto, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscalDeServico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscalDeServico, "")
            Case Comum.Enumerador.ModuloSistema.ManifestoDocumentoDados
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ManifestoDocumentoDados, "")
            Case Comum.Enumerador.ModuloSistema.DadosMDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DadosMDFe, "")
            Case Comum.Enumerador.ModuloSistema.ECFParametro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ECFParametro, "")
            Case Comum.Enumerador.ModuloSistema.OFXBanco
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OFXBanco, "")
        End Select
        ' Assigned after the Select, whichever branch ran.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Construtor da Classe de Acesso Aos Dados
    ''' </summary>
    ''' <param name="BDados">
    ''' Objeto de Acesso a Dados para quando tenho uma transação já iniciada e passo para o objeto usar ela
    ''' </param>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Holds the caller's BancoDeDados as it is, so this object opens nothing of its own. It
        ' pairs with _consultar and _obter, which expect the caller's connection to be open
        ' already.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Conexão Local com o Banco de Dados
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            ' Same instance as _BDados. BOs created here receive it through their constructor or
            ' DefinirBDados.
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Objeto de Usuario cedido pela camada de Controle, ele já contem seus devidos direitos
    ''' </summary>
    ''' <returns>Retorna um UsuarioVO</returns>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            ' Read by _acessoPermitido on each check.
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Declaração de Eventos Publicos"
    Public Event AndamentoECFRegistro60Analitico(ByVal DsAndamento As String)
#End Region

#Region "Consultar"
    ''' <summary>
    ''' Consultar a coleção de objetos ECFRegistro60AnaliticoBO. Este método abre e fecha conexões com o banco de dados.
    ''' </summary>
    ''' <returns>Retorna uma coleção de objetos ECFRegistro60AnaliticoBO.</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoRegistro As String = "", Optional ByVal DtMovimento As Date = Nothing, Optional ByVal NoImpressora As Byte = 0) As List(Of ECFRegistro60AnaliticoBO)
        ' A fresh DAL instance comes from the factory on each call. The reader it returns is tied
        ' to the connection opened just below.
        Dim dados As IECFRegistro60AnaliticoDAL = FabricaDeDados.FabricarECFRegistro60AnaliticoDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim lista As New List(Of ECFRegistro60AnaliticoBO)
  
        Try
            ' The connection is opened before the permission check because _acessoPermitido reads
            ' the user through _BDados.
            _BDados.AbrirConexao() 'Abre e fecha conexão aqui pois não irei alterar o banco
            ' Runs inside the Try, so a failed check still reaches the Finally that closes the
            ' connection.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Every filter is optional, and its defaults (0, "", Nothing, 0) are passed to the DAL
            ' unchanged; which of them the DAL treats as "no filter" is decided there.
            dr = dados._consultar(BDados, CdPessoaUsuaria, DsTipoRegistro, DtMovimento, NoImpressora)
            While dr.Read
                ' Each row becomes a BO bound to this object's BDados, so the returned objects can
                ' later be saved or deleted through the same connection wrapper.
                Dim ECFRegistro60Analitico As New ECFRegistro60AnaliticoBO(Me.BDados)
                With ECFRegistro60Analitico
                    ' Each column is checked for DBNull before assignment. A null column becomes
                    ' 0, String.Empty, False or Nothing, so a BO never holds DBNull.
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                         .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                       Else
                         .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Ds_TipoRegistro") IsNot DBNull.Value Then
                         .DsTipoRegistro = dr.Item("Ds_TipoRegistro")
                       Else
                         .DsTipoRegistro = String.Empty
                    End If
                    If dr.Item("Ds_Transferiu") IsNot DBNull.Value Then
                         .DsTransferiu = dr.Item("Ds_Transferiu")
                       Else
                         .DsTransferiu = String.Empty
                    End If
                    If dr.Item("Dt_Movimento") IsNot DBNull.Value Then
                         ' CDate converts the column value. A null date falls to Nothing, which
                         ' for a Date is its minimum value, 1 January of year 1.
                         .DtMovimento = CDate(dr.Item("Dt_Movimento"))
                       Else
                         .DtMovimento = Nothing
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                         .IcSincronizado = dr.Item("Ic_Sincronizado")
                       Else
                         .IcSincronizado = False
                    End If
                    If dr.Item("No_Impressora") IsNot DBNull.Value Then
                         ' The column value is converted implicitly to the Byte property, so a
                         ' stored value outside 0–255 raises an overflow during conversion,
                         ' aborting the whole query.
                         .NoImpressora = dr.Item("No_Impressora")
                       Else
                         .NoImpressora = 0
                    End If
                    If dr.Item("Vl_Cancelamentos") IsNot DBNull.Value Then
                         .VlCancelamentos = dr.Item("Vl_Cancelamentos")
                       Else
                         .VlCancelamentos = 0
                    End If
                    If dr.Item("Vl_Descontos") IsNot DBNull.Value Then
                         .VlDescontos = dr.Item("Vl_Descontos")
                       Else
                         .VlDescontos = 0
                    End If
                    If dr.Item("Vl_PorAliquota") IsNot DBNull.Value Then
                         .VlPorAliquota = dr.Item("Vl_PorAliquota")
                       Else
                         .VlPorAliquota = 0
                    End If
                    ' The checksum is read back like any other column; nothing here recomputes or
                    ' verifies it.
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                         .NoCheckSum = dr.Item("No_CheckSum")
                       Else
                         .NoCheckSum = 0
                    End If
                End With
                ' Rows are added in the order the reader returns them.
                lista.Add(ECFRegistro60Analitico)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, including a failed permission check, so the
            ' connection opened at the start of the method is closed either way.
            _BDados.FecharConexao() 'Abre e fecha conexão aqui pois não irei alterar o banco
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' A query with no matching rows returns an empty list, not Nothing.
        Return lista
    End Function
#End Region

#Region "Obter"
    ''' <summary>
    ''' Obtem o objeto ECFRegistro60AnaliticoBO de acordo com a chave primária. Este método abre e fecha conexões com o banco de dados.
    ''' </summary>
    ''' <returns>Retorna um objeto ECFRegistro60AnaliticoBO.</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DsTipoRegistro As String, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As ECFRegistro60AnaliticoBO
        ' The guard uses non-short-circuit And and throws only when all four key parts are at
        ' their defaults. For example, CdPessoaUsuaria 0, DsTipoRegistro "", DtMovimento Nothing
        ' and NoImpressora 3 passes the guard and reaches the DAL.
        If CdPessoaUsuaria = 0 And DsTipoRegistro = String.Empty And DtMovimento = Nothing And NoImpressora = 0 Then
            Throw New Exception("Erro na consulta da ECFRegistro60Analitico, não foi informado o código para pesquisa")
        End If
        ' The check above runs before any connection is opened, so a rejected call touches no
        ' database.
        Dim dados As IECFRegistro60AnaliticoDAL = FabricaDeDados.FabricarECFRegistro60AnaliticoDAL
        Dim dr As System.Data.Common.DbDataReader
        Dim ECFRegistro60Analitico As ECFRegistro60AnaliticoBO = Nothing
        
        Try
            _BDados.AbrirConexao() 'Abre e fecha conexão aqui pois não irei alterar o banco
            ' Uses the same "Consultar" permission as the list query.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = dados._obter(BDados, CdPessoaUsuaria, DsTipoRegistro, DtMovimento, NoImpressora)
            ' Only the first row is read, so if the DAL returns several rows the rest are ignored.
            If dr.Read Then
                ECFRegistro60Analitico = New ECFRegistro60AnaliticoBO(Me.BDados)
                With ECFRegistro60Analitico
                    ' Same null-to-default mapping as in Consultar; a column added to the BO must
                    ' be added in all four read methods.
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Ds_TipoRegistro") IsNot DBNull.Value Then
                        .DsTipoRegistro = dr.Item("Ds_TipoRegistro")
                    Else
                        .DsTipoRegistro = String.Empty
                    End If
                    If dr.Item("Ds_Transferiu") IsNot DBNull.Value Then
                        .DsTransferiu = dr.Item("Ds_Transferiu")
                    Else
                        .DsTransferiu = String.Empty
                    End If
                    If dr.Item("Dt_Movimento") IsNot DBNull.Value Then
                        .DtMovimento = CDate(dr.Item("Dt_Movimento"))
                    Else
                        .DtMovimento = Nothing
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dr.Item("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = dr.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If dr.Item("Vl_Cancelamentos") IsNot DBNull.Value Then
                        .VlCancelamentos = dr.Item("Vl_Cancelamentos")
                    Else
                        .VlCancelamentos = 0
                    End If
                    If dr.Item("Vl_Descontos") IsNot DBNull.Value Then
                        .VlDescontos = dr.Item("Vl_Descontos")
                    Else
                        .VlDescontos = 0
                    End If
                    If dr.Item("Vl_PorAliquota") IsNot DBNull.Value Then
                        .VlPorAliquota = dr.Item("Vl_PorAliquota")
                    Else
                        .VlPorAliquota = 0
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader is closed.
            _BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' Returns Nothing when the key matches no row; callers must test for it.
        Return ECFRegistro60Analitico
    End Function
#End Region

#Region "private Consultar"
    ''' <summary>
    ''' Consultar a coleção de objetos ECFRegistro60AnaliticoBO. Este método assume que já existe uma conexão com o banco de dados aberta.
    ''' </summary>
    ''' <returns>Retorna uma coleção de objetos ECFRegistro60AnaliticoBO.</returns>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoRegistro As String = "", Optional ByVal DtMovimento As Date = Nothing, Optional ByVal NoImpressora As Byte = 0) As List(Of ECFRegistro60AnaliticoBO)
        ' Unlike Consultar, this method never opens or closes the connection, so BDados must
        ' already be open, typically by the caller that built this object with the Friend
        ' constructor.
        Dim dados As IECFRegistro60AnaliticoDAL = FabricaDeDados.FabricarECFRegistro60AnaliticoDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim lista As New List(Of ECFRegistro60AnaliticoBO)
        
        Try
            ' The permission check still runs here and calls Contexto._obterUsuario through the
            ' caller's open connection.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Same DAL call and filter defaults as the public Consultar.
            dr = dados._consultar(BDados, CdPessoaUsuaria, DsTipoRegistro, DtMovimento, NoImpressora)
            While dr.Read
                Dim ECFRegistro60Analitico As New ECFRegistro60AnaliticoBO(Me.BDados)
                With ECFRegistro60Analitico
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                         .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                       Else
                         .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Ds_TipoRegistro") IsNot DBNull.Value Then
                         .DsTipoRegistro = dr.Item("Ds_TipoRegistro")
                       Else
                         .DsTipoRegistro = String.Empty
                    End If
                    If dr.Item("Ds_Transferiu") IsNot DBNull.Value Then
                         .DsTransferiu = dr.Item("Ds_Transferiu")
                       Else
                         .DsTransferiu = String.Empty
                    End If
                    If dr.Item("Dt_Movimento") IsNot DBNull.Value Then
                         .DtMovimento = CDate(dr.Item("Dt_Movimento"))
                       Else
                         .DtMovimento = Nothing
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                         .IcSincronizado = dr.Item("Ic_Sincronizado")
                       Else
                         .IcSincronizado = False
                    End If
                    If dr.Item("No_Impressora") IsNot DBNull.Value Then
                         .NoImpressora = dr.Item("No_Impressora")
                       Else
                         .NoImpressora = 0
                    End If
                    If dr.Item("Vl_Cancelamentos") IsNot DBNull.Value Then
                         .VlCancelamentos = dr.Item("Vl_Cancelamentos")
                       Else
                         .VlCancelamentos = 0
                    End If
                    If dr.Item("Vl_Descontos") IsNot DBNull.Value Then
                         .VlDescontos = dr.Item("Vl_Descontos")
                       Else
                         .VlDescontos = 0
                    End If
                    If dr.Item("Vl_PorAliquota") IsNot DBNull.Value Then
                         .VlPorAliquota = dr.Item("Vl_PorAliquota")
                       Else
                         .VlPorAliquota = 0
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                         .NoCheckSum = dr.Item("No_CheckSum")
                       Else
                         .NoCheckSum = 0
                    End If
                End With
                lista.Add(ECFRegistro60Analitico)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for the caller's ongoing work.
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' Returns an empty list when nothing matches.
        Return lista
    End Function
#End Region

#Region "private Obter"
    ''' <summary>
    ''' Obtem o objeto ECFRegistro60AnaliticoBO de acordo com a chave primária. Este método assume que já existe uma conexão com o banco de dados aberta.
    ''' </summary>
    ''' <returns>Retorna um objeto ECFRegistro60AnaliticoBO.</returns>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DsTipoRegistro As String, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As ECFRegistro60AnaliticoBO
        ' Same all-defaults guard as Obter: it throws only when every key part is 0, empty or
        ' Nothing.
        If CdPessoaUsuaria = 0 And DsTipoRegistro = String.Empty And DtMovimento = Nothing And NoImpressora = 0 Then
            Throw New Exception("Erro na consulta da ECFRegistro60Analitico, não foi informado o código para pesquisa")
        End If
        Dim dados As IECFRegistro60AnaliticoDAL = FabricaDeDados.FabricarECFRegistro60AnaliticoDAL
        Dim dr As System.Data.Common.DbDataReader
        Dim ECFRegistro60Analitico As ECFRegistro60AnaliticoBO = Nothing
        
        Try
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Relies on BDados already being open; no AbrirConexao call precedes it.
            dr = dados._obter(BDados, CdPessoaUsuaria, DsTipoRegistro, DtMovimento, NoImpressora)
            ' Reads at most one row; a miss leaves the result as Nothing.
            If dr.Read Then
                ECFRegistro60Analitico = New ECFRegistro60AnaliticoBO(Me.BDados)
                With ECFRegistro60Analitico
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Ds_TipoRegistro") IsNot DBNull.Value Then
                        .DsTipoRegistro = dr.Item("Ds_TipoRegistro")
                    Else
                        .DsTipoRegistro = String.Empty
                    End If
                    If dr.Item("Ds_Transferiu") IsNot DBNull.Value Then
                        .DsTransferiu = dr.Item("Ds_Transferiu")
                    Else
                        .DsTransferiu = String.Empty
                    End If
                    If dr.Item("Dt_Movimento") IsNot DBNull.Value Then
                        .DtMovimento = CDate(dr.Item("Dt_Movimento"))
                    Else
                        .DtMovimento = Nothing
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dr.Item("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = dr.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If dr.Item("Vl_Cancelamentos") IsNot DBNull.Value Then
                        .VlCancelamentos = dr.Item("Vl_Cancelamentos")
                    Else
                        .VlCancelamentos = 0
                    End If
                    If dr.Item("Vl_Descontos") IsNot DBNull.Value Then
                        .VlDescontos = dr.Item("Vl_Descontos")
                    Else
                        .VlDescontos = 0
                    End If
                    If dr.Item("Vl_PorAliquota") IsNot DBNull.Value Then
                        .VlPorAliquota = dr.Item("Vl_PorAliquota")
                    Else
                        .VlPorAliquota = 0
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is deliberately left untouched for the caller.
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' Nothing when no row matched.
        Return ECFRegistro60Analitico
    End Function
#End Region

#Region "Salvar"
    ''' <summary>
    ''' Salva a lista de objetos de ECFRegistro60AnaliticoBO. Este método inicia e finaliza a transação - commit - e fecha a conexão com o banco de dados.
    ''' </summary>
    ''' <param name="ECFRegistro60AnaliticoBO">Lista de ECFRegistro60AnaliticoBO a ser salva.</param>
    Public Sub Salvar(ByRef ECFRegistro60AnaliticoBO As List(Of ECFRegistro60AnaliticoBO))
        ' The permission check runs on a short-lived connection opened and closed before the
        ' transaction starts. The write connection is then opened again inside the scope.
        Try
            _BDados.AbrirConexao() 'trecho de verificação de acesso
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            _BDados.FecharConexao() 'trecho de verificação de acesso

            ' RequiresNew starts a transaction independent of any ambient one the caller has, so
            ' this batch commits or rolls back by itself.
            Using tr As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Opened after the scope exists, so the connection can enlist in the scope's
                ' transaction.
                _BDados.AbrirConexao()
                For Each item As ECFRegistro60AnaliticoBO In ECFRegistro60AnaliticoBO
                    ' Only items whose FoiAtualizado returns True are written. Unchanged items are
                    ' skipped and never receive this BDados.
                    If item.FoiAtualizado() Then
                        item.DefinirBDados(Me.BDados)
                        item._salvar()
                    End If
                Next
                ' Reached only if every _salvar call returned. If any item throws, the scope is
                ' disposed without Complete and the whole batch rolls back, so earlier items in
                ' the list are not kept either.
                tr.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, and also when the permission
            ' check throws before the transaction begins.
            _BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Salva o objeto de ECFRegistro60AnaliticoBO. Este método inicia e finaliza a transação - commit - e fecha a conexão com o banco de dados.
    ''' </summary>
    ''' <param name="ECFRegistro60AnaliticoBO">Objeto de ECFRegistro60AnaliticoBO a ser salvo.</param>
    Public Sub Salvar(ByRef ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO)
        ' Same sequence as the list overload, but the single object is saved without checking
        ' FoiAtualizado.
        Try
            _BDados.AbrirConexao() 'trecho de verificação de acesso
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            _BDados.FecharConexao() 'trecho de verificação de acesso

            Using tr As New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                ' The BO must be bound to this BDados before _salvar, so that its write goes
                ' through the connection opened inside the scope.
                ECFRegistro60AnaliticoBO.DefinirBDados(Me.BDados)
                ECFRegistro60AnaliticoBO._salvar()
                ' If _salvar throws, Complete is skipped and the scope rolls back on dispose.
                tr.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Novo"
    ''' <summary>
    ''' Cria uma instancia nova para ser usada
    ''' </summary>
    Public Function Novo() As ECFRegistro60AnaliticoBO
        ' The connection is opened only so the "Incluir" check can read the user, and it is closed
        ' again before the caller uses the new object.
        Try
            _BDados.AbrirConexao()
            'trecho de verificação de acesso
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            'fim trecho de verificação de acesso
            Dim ECFRegistro60AnaliticoBO As New ECFRegistro60AnaliticoBO(Me.BDados)
            ' The returned BO carries BDados, but its connection is already closed by the Finally.
            ' Saving it later means going through Salvar or Incluir, which reopen the connection.
            Return ECFRegistro60AnaliticoBO
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Inclui o objeto de ECFRegistro60Analitico no banco de dados, iniciando e finalizando a conexão.
    ''' </summary>
    Public Function Incluir(ByRef ECFRegistro60Analitico As ECFRegistro60AnaliticoBO) As Integer
        ' No TransactionScope is created here, so the insert runs in whatever transaction context
        ' the caller already has, if any.
        Try
            _BDados.AbrirConexao()
            'trecho de verificação de acesso
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            'fim trecho de verificação de acesso
            ECFRegistro60Analitico.DefinirBDados(Me.BDados)
            ' Returns the Integer produced by the BO's _incluir; its meaning is defined there.
            Return  ECFRegistro60Analitico._incluir
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Altera os dados do objeto de ECFRegistro60Analitico no banco de dados, iniciando e finalizando a conexão.
    ''' </summary>
    Public Sub Alterar(ByRef ECFRegistro60Analitico As ECFRegistro60AnaliticoBO)
        ' Like Incluir, this runs without its own TransactionScope and needs the "Alterar"
        ' permission, which Salvar also requires.
        Try
            _BDados.AbrirConexao()
            'trecho de verificação de acesso
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            'fim trecho de verificação de acesso
            ECFRegistro60Analitico.DefinirBDados(Me.BDados)
            ' The BO performs the update itself through the BDados it was just given.
            ECFRegistro60Analitico._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try

    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Exclui a lista de objetos ECFRegistro60AnaliticoBO. Este método inicia e finaliza as transações - commit, fecha a conexão com o banco de dados.
    ''' </summary>
    ''' <param name="ECFRegistro60AnaliticoBO">Lista de ECFRegistro60AnaliticoBO a ser excluída.</param>
    Public Sub Excluir(ByRef ECFRegistro60AnaliticoBO As List(Of ECFRegistro60AnaliticoBO), Optional ByVal IcSincronizando As Boolean = False)
        ' The IcSincronizando argument does not reach this method's deletion calls. The permission
        ' check runs on its own open-and-close cycle before the transaction, as in Salvar.
        Try
            _BDados.AbrirConexao() 'trecho de verificação de acesso
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            _BDados.FecharConexao() 'trecho de verificação de acesso

            Using tr As New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                ' Every item in the list is deleted. Unlike Salvar there is no FoiAtualizado
                ' filter, and an empty list simply commits an empty transaction.
                For Each item As ECFRegistro60AnaliticoBO In ECFRegistro60AnaliticoBO
                    item.DefinirBDados(Me.BDados)
                    item._excluir()
                Next
                ' A failure on any item skips Complete, so none of the deletions in the list are
                ' kept.
                tr.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui o objeto ECFRegistro60AnaliticoBO. Este método inicia e finaliza a transação - commit - e fecha a conexão com o banco de dados.
    ''' </summary>
    ''' <param name="ECFRegistro60AnaliticoBO">Objeto de ECFRegistro60AnaliticoBO a ser excluído.</param>
    Public Sub Excluir(ByRef ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-object form of the list Excluir above. It uses the same two-phase connection use:
        ' a check first, then the delete inside a new transaction.
        Try
            _BDados.AbrirConexao() 'trecho de verificação de acesso
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            _BDados.FecharConexao() 'trecho de verificação de acesso

            Using tr As New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                ECFRegistro60AnaliticoBO.DefinirBDados(Me.BDados)
                ' The deletion runs through the BDados assigned on the line above, inside the
                ' scope's transaction.
                ECFRegistro60AnaliticoBO._excluir()
                tr.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "AcessoPermitido"
    ''' <summary>
    ''' Takes the operation name as a plain string, so callers must pass exactly one of the Case
    ''' labels below; a misspelled name throws, it does not deny.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acesso As Boolean = False
        ' Loads the user from usuarioVO through the open _BDados. Every caller therefore opens the
        ' connection before calling this method, or relies on the caller's connection being open.
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, _BDados)
        ' Whether access is granted depends only on dsMetodo. Each of the five listed names,
        ' including "Impremir" as spelled, returns True whatever the loaded user is.
        Select Case dsMetodo
            Case "Consultar"
                acesso = True
            Case "Incluir"
                acesso = True
            Case "Alterar"
                acesso = True
            Case "Excluir"
                acesso = True
            Case "Impremir"
                acesso = True
            Case Else
                ' Any other name ends the call with an exception instead of returning False.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", (dsMetodo & " procure o suporte técnico")))
        End Select
        ' Reached only through one of the five listed cases, so the value returned here is always
        ' True.
        Return acesso
    End Function
#End Region

End Class
#End Region
