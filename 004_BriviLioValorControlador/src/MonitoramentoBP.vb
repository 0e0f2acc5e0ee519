' Reads and writes per-client monitoring records for one user, checking that user's group
' permissions before each operation. Most public methods open the database connection, check a
' permission through _acessoPermitido, and then either map data-reader rows into MonitoramentoBO
' objects or hand each object to its own _salvar, _incluir, _alterar or _excluir. The connection
' is closed in Finally. The list forms of Salvar and Excluir, and the single-object forms of both,
' run their writes inside a new TransactionScope that is completed only after every call has
' returned. The Friend _consultar and _obter repeat the reads without opening or closing the
' connection, so the caller controls its state.
Imports System
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>
''' Each instance is tied to the user given to its constructor and to the handle in _BDados. Every
''' permission check uses that user, so a method called on an instance is always judged by the first
''' user's group rights, whoever calls it.
''' </summary>
Public Class MonitoramentoBP

    ''' <summary>
    ''' Taken from FabricaDeDados once, when the instance is created. The same reference is passed
    ''' to every DAL call, to Contexto during permission checks, and to every MonitoramentoBO built
    ''' or saved here.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio
    ''' <summary>
    ''' Read-only view of the handle. The field is never reassigned in this class, so callers see
    ''' the same reference the methods use.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' The user whose group decides every permission. Only the constructor sets it, and it is
    ''' passed as is to Contexto._obterUsuario on each check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Stores the user and nothing more. No connection is opened and no permission is checked until
    ''' one of the methods runs.
    ''' </summary>
    Sub New(ByVal UsuarioVO As UsuarioVO)
        _usuarioVO = UsuarioVO
    End Sub

    Public Event AndamentoMonitoramento(ByVal DsAndamento As String)

    ''' <summary>
    ''' Builds one MonitoramentoBO per row of the DAL query. IdCliente is forwarded unchanged,
    ''' including the default 0. A query with no rows returns an empty list, not Nothing. The user's
    ''' group must grant 'Consultar'; otherwise ErroGenericoException is raised after the connection
    ''' has been opened, and Finally still closes it.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdCliente As Integer = 0) As List(Of MonitoramentoBO)
        ' Declarar duas variáveis:
        ' - uma para o objeto de acesso a dados
        ' - outra para o "leitor"
        Dim oDALMonitoramento As IMonitoramentoDAL = FabricaDeDados.FabricarMonitoramentoDAL()
        ' Starts as Nothing so that Finally can tell whether the DAL call was reached. When the
        ' permission check fails, the reader is never assigned and only the connection is closed.
        Dim oDbDataReader As DbDataReader = Nothing
        ' Created before the Try, so a successful query always hands back a list, even when the
        ' reader yields no rows.
        Dim lstMonitoramentoBO As New List(Of MonitoramentoBO)
        '
        Try
            ' Abrir a conexão
            BDados.AbrirConexao()
            ' Chamar o metodo 'permissao' para verificar se é possivel consultar
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Solicitar o leitor
            oDbDataReader = _
              oDALMonitoramento._consultar(BDados, IdCliente)
            ' Carregar lista com a consulta do banco de dados
            Do While oDbDataReader.Read
                ' Each row gets its own instance built with BDados. No object is reused between
                ' iterations, so the list entries are independent of each other.
                Dim oMonitoramentoBO As MonitoramentoBO
                oMonitoramentoBO = New MonitoramentoBO(BDados)
                With oMonitoramentoBO
                    ' Every column follows the same rule: a DBNull value is replaced by a fixed
                    ' default instead of being converted, because CDate, CInt and CStr cannot
                    ' convert DBNull.Value. Dates fall back to DateTime.MinValue, so code reading
                    ' these objects must test for MinValue to detect a missing date. Reading a
                    ' column name that is absent from the result set throws and abandons the whole
                    ' list.
                    If Not (oDbDataReader.Item("DtUltimaExecucaoGAB") Is DBNull.Value) Then
                        .DtUltimaExecucaoGAB = CDate(oDbDataReader.Item("DtUltimaExecucaoGAB"))
                    Else
                        .DtUltimaExecucaoGAB = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimaSincronizacao") Is DBNull.Value) Then
                        .DtUltimaSincronizacao = CDate(oDbDataReader.Item("DtUltimaSincronizacao"))
                    Else
                        .DtUltimaSincronizacao = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimBackupLocal") Is DBNull.Value) Then
                        .DtUltimBackupLocal = CDate(oDbDataReader.Item("DtUltimBackupLocal"))
                    Else
                        .DtUltimBackupLocal = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupEspelho1") Is DBNull.Value) Then
                        .DtUltimoBackupEspelho1 = CDate(oDbDataReader.Item("DtUltimoBackupEspelho1"))
                    Else
                        .DtUltimoBackupEspelho1 = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupEspelho2") Is DBNull.Value) Then
                        .DtUltimoBackupEspelho2 = CDate(oDbDataReader.Item("DtUltimoBackupEspelho2"))
                    Else
                        .DtUltimoBackupEspelho2 = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupNuvemNaoConfirmado") Is DBNull.Value) Then
                        .DtUltimoBackupNuvemNaoConfirmado = CDate(oDbDataReader.Item("DtUltimoBackupNuvemNaoConfirmado"))
                    Else
                        .DtUltimoBackupNuvemNaoConfirmado = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoExecucaoAgente") Is DBNull.Value) Then
                        .DtUltimoExecucaoAgente = CDate(oDbDataReader.Item("DtUltimoExecucaoAgente"))
                    Else
                        .DtUltimoExecucaoAgente = DateTime.MinValue
                    End If
                    ' IdCliente is an Integer, so assigning Nothing stores 0. A NULL client id
                    ' therefore cannot be told apart from 0 once it is in the BO.
                    If Not (oDbDataReader.Item("IdCliente") Is DBNull.Value) Then
                        .IdCliente = CInt(oDbDataReader.Item("IdCliente"))
                    Else
                        .IdCliente = Nothing
                    End If
                    ' Text columns fall back to String.Empty, so none of the string properties set
                    ' by this mapping is ever Nothing.
                    If Not (oDbDataReader.Item("NmApelido") Is DBNull.Value) Then
                        .NmApelido = CStr(oDbDataReader.Item("NmApelido"))
                    Else
                        .NmApelido = String.Empty
                    End If
                    ' Whatever the column's database type, CStr turns it into text. For example, a
                    ' numeric 15 becomes "15", so comparisons on these properties are string
                    ' comparisons.
                    If Not (oDbDataReader.Item("MinutoGAB") Is DBNull.Value) Then
                        .MinutoGAB = CStr(oDbDataReader.Item("MinutoGAB"))
                    Else
                        .MinutoGAB = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroGAB") Is DBNull.Value) Then
                        .DsErroGAB = CStr(oDbDataReader.Item("DsErroGAB"))
                    Else
                        .DsErroGAB = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoSincronizacao") Is DBNull.Value) Then
                        .MinutoSincronizacao = CStr(oDbDataReader.Item("MinutoSincronizacao"))
                    Else
                        .MinutoSincronizacao = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroSincronizacao") Is DBNull.Value) Then
                        .DsErroSincronizacao = CStr(oDbDataReader.Item("DsErroSincronizacao"))
                    Else
                        .DsErroSincronizacao = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupEspelho1") Is DBNull.Value) Then
                        .MinutoBackupEspelho1 = CStr(oDbDataReader.Item("MinutoBackupEspelho1"))
                    Else
                        .MinutoBackupEspelho1 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupEspelho1") Is DBNull.Value) Then
                        .DsErroBackupEspelho1 = CStr(oDbDataReader.Item("DsErroBackupEspelho1"))
                    Else
                        .DsErroBackupEspelho1 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupEspelho2") Is DBNull.Value) Then
                        .MinutoBackupEspelho2 = CStr(oDbDataReader.Item("MinutoBackupEspelho2"))
                    Else
                        .MinutoBackupEspelho2 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupEspelho2") Is DBNull.Value) Then
                        .DsErroBackupEspelho2 = CStr(oDbDataReader.Item("DsErroBackupEspelho2"))
                    Else
                        .DsErroBackupEspelho2 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupLocal") Is DBNull.Value) Then
                        .MinutoBackupLocal = CStr(oDbDataReader.Item("MinutoBackupLocal"))
                    Else
                        .MinutoBackupLocal = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupLocal") Is DBNull.Value) Then
                        .DsErroBackupLocal = CStr(oDbDataReader.Item("DsErroBackupLocal"))
                    Else
                        .DsErroBackupLocal = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoAgente") Is DBNull.Value) Then
                        .MinutoAgente = CStr(oDbDataReader.Item("MinutoAgente"))
                    Else
                        .MinutoAgente = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroAgente") Is DBNull.Value) Then
                        .DsErroAgente = CStr(oDbDataReader.Item("DsErroAgente"))
                    Else
                        .DsErroAgente = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoNuvem") Is DBNull.Value) Then
                        .MinutoNuvem = CStr(oDbDataReader.Item("MinutoNuvem"))
                    Else
                        .MinutoNuvem = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroNuvem") Is DBNull.Value) Then
                        .DsErroNuvem = CStr(oDbDataReader.Item("DsErroNuvem"))
                    Else
                        .DsErroNuvem = String.Empty
                    End If
                    ' CInt converts to a 32-bit Integer and rounds half to even, so 2.5 becomes 2.
                    ' A stored value outside Integer's range, such as 3000000000, raises
                    ' OverflowException and the query returns nothing. A NULL value becomes 0
                    ' through Nothing.
                    If Not (oDbDataReader.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = CInt(oDbDataReader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                ' Added only after every property has been filled, so a conversion error on one
                ' row never leaves a half-mapped object in the list.
                lstMonitoramentoBO.Add(oMonitoramentoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Fechar a conexão somente se ela foi aberta neste método
            BDados.FecharConexao()
            ' Tested because a failure before the DAL call, such as a refused permission, leaves
            ' the reader as Nothing.
            If oDbDataReader IsNot Nothing Then
                oDbDataReader.Close()
            End If
        End Try
        '
        Return lstMonitoramentoBO
    End Function

    ''' <summary>
    ''' Returns the object for the first row of the DAL lookup, or Nothing when no row comes back.
    ''' Read is called once, so any further rows are ignored. Like Consultar, it needs 'Consultar'
    ''' and opens and closes the connection itself.
    ''' </summary>
    Public Function Obter(ByRef IdCliente As Integer) As MonitoramentoBO
        ' For an Integer, comparing with Nothing is comparing with 0, so Obter(0) throws before
        ' any connection is opened. Negative ids pass this test and reach the DAL.
        If IdCliente = Nothing Then
            Throw New Exception("Erro na consulta da Monitoramento, não foi informado o código para pesquisa")
        End If
        ' Declarar duas variáveis:
        ' - uma para o objeto de acesso a dados
        ' - outra para o "leitor"
        Dim oDALMonitoramento As IMonitoramentoDAL = FabricaDeDados.FabricarMonitoramentoDAL()
        Dim oDbDataReader As DbDataReader = Nothing
        ' Stays Nothing unless a row is read. That is how a caller learns the client has no
        ' record.
        Dim moMonitoramentoBO As MonitoramentoBO = Nothing
        '
        Try
            ' Abrir a conexão
            BDados.AbrirConexao()
            ' Chamar o metodo 'permissao' para verificar se é possivel consultar
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Solicitar o "leitor"
            oDbDataReader = _
              oDALMonitoramento._obter(BDados, IdCliente)
            ' Carregar o objeto com a consulta do banco de dados
            If oDbDataReader.Read Then
                ' The field-by-field mapping below is repeated in Consultar, _consultar and
                ' _obter, and in reduced form in the two-argument Consultar. A column added to
                ' MonitoramentoBO has to be read in each copy, or objects from one path will lack
                ' it.
                Dim oMonitoramentoBO As New MonitoramentoBO(BDados)
                With oMonitoramentoBO
                    If Not (oDbDataReader.Item("DtUltimaExecucaoGAB") Is DBNull.Value) Then
                        .DtUltimaExecucaoGAB = CDate(oDbDataReader.Item("DtUltimaExecucaoGAB"))
                    Else
                        .DtUltimaExecucaoGAB = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimaSincronizacao") Is DBNull.Value) Then
                        .DtUltimaSincronizacao = CDate(oDbDataReader.Item("DtUltimaSincronizacao"))
                    Else
                        .DtUltimaSincronizacao = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimBackupLocal") Is DBNull.Value) Then
                        .DtUltimBackupLocal = CDate(oDbDataReader.Item("DtUltimBackupLocal"))
                    Else
                        .DtUltimBackupLocal = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupEspelho1") Is DBNull.Value) Then
                        .DtUltimoBackupEspelho1 = CDate(oDbDataReader.Item("DtUltimoBackupEspelho1"))
                    Else
                        .DtUltimoBackupEspelho1 = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupEspelho2") Is DBNull.Value) Then
                        .DtUltimoBackupEspelho2 = CDate(oDbDataReader.Item("DtUltimoBackupEspelho2"))
                    Else
                        .DtUltimoBackupEspelho2 = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupNuvemNaoConfirmado") Is DBNull.Value) Then
                        .DtUltimoBackupNuvemNaoConfirmado = CDate(oDbDataReader.Item("DtUltimoBackupNuvemNaoConfirmado"))
                    Else
                        .DtUltimoBackupNuvemNaoConfirmado = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoExecucaoAgente") Is DBNull.Value) Then
                        .DtUltimoExecucaoAgente = CDate(oDbDataReader.Item("DtUltimoExecucaoAgente"))
                    Else
                        .DtUltimoExecucaoAgente = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("IdCliente") Is DBNull.Value) Then
                        .IdCliente = CInt(oDbDataReader.Item("IdCliente"))
                    Else
                        .IdCliente = Nothing
                    End If
                    If Not (oDbDataReader.Item("NmApelido") Is DBNull.Value) Then
                        .NmApelido = CStr(oDbDataReader.Item("NmApelido"))
                    Else
                        .NmApelido = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoGAB") Is DBNull.Value) Then
                        .MinutoGAB = CStr(oDbDataReader.Item("MinutoGAB"))
                    Else
                        .MinutoGAB = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroGAB") Is DBNull.Value) Then
                        .DsErroGAB = CStr(oDbDataReader.Item("DsErroGAB"))
                    Else
                        .DsErroGAB = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoSincronizacao") Is DBNull.Value) Then
                        .MinutoSincronizacao = CStr(oDbDataReader.Item("MinutoSincronizacao"))
                    Else
                        .MinutoSincronizacao = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroSincronizacao") Is DBNull.Value) Then
                        .DsErroSincronizacao = CStr(oDbDataReader.Item("DsErroSincronizacao"))
                    Else
                        .DsErroSincronizacao = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupEspelho1") Is DBNull.Value) Then
                        .MinutoBackupEspelho1 = CStr(oDbDataReader.Item("MinutoBackupEspelho1"))
                    Else
                        .MinutoBackupEspelho1 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupEspelho1") Is DBNull.Value) Then
                        .DsErroBackupEspelho1 = CStr(oDbDataReader.Item("DsErroBackupEspelho1"))
                    Else
                        .DsErroBackupEspelho1 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupEspelho2") Is DBNull.Value) Then
                        .MinutoBackupEspelho2 = CStr(oDbDataReader.Item("MinutoBackupEspelho2"))
                    Else
                        .MinutoBackupEspelho2 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupEspelho2") Is DBNull.Value) Then
                        .DsErroBackupEspelho2 = CStr(oDbDataReader.Item("DsErroBackupEspelho2"))
                    Else
                        .DsErroBackupEspelho2 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupLocal") Is DBNull.Value) Then
                        .MinutoBackupLocal = CStr(oDbDataReader.Item("MinutoBackupLocal"))
                    Else
                        .MinutoBackupLocal = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupLocal") Is DBNull.Value) Then
                        .DsErroBackupLocal = CStr(oDbDataReader.Item("DsErroBackupLocal"))
                    Else
                        .DsErroBackupLocal = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoAgente") Is DBNull.Value) Then
                        .MinutoAgente = CStr(oDbDataReader.Item("MinutoAgente"))
                    Else
                        .MinutoAgente = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroAgente") Is DBNull.Value) Then
                        .DsErroAgente = CStr(oDbDataReader.Item("DsErroAgente"))
                    Else
                        .DsErroAgente = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoNuvem") Is DBNull.Value) Then
                        .MinutoNuvem = CStr(oDbDataReader.Item("MinutoNuvem"))
                    Else
                        .MinutoNuvem = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroNuvem") Is DBNull.Value) Then
                        .DsErroNuvem = CStr(oDbDataReader.Item("DsErroNuvem"))
                    Else
                        .DsErroNuvem = String.Empty
                    End If
                    If Not (oDbDataReader.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = CInt(oDbDataReader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                ' Set only after the whole row has been mapped. A conversion exception stops the
                ' method before this line, so no partly filled object is returned.
                moMonitoramentoBO = oMonitoramentoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Fechar a conexão somente se ela foi aberta neste método
            BDados.FecharConexao()
            ' Checked for Nothing for the same reason as in Consultar: the reader is unset when
            ' the permission check or the zero-id check fails first.
            If oDbDataReader IsNot Nothing Then
                oDbDataReader.Close()
            End If
        End Try
        '
        Return moMonitoramentoBO
    End Function

    ''' <summary>
    ''' Same rows and mapping as the public one-argument Consultar, but BDados is neither opened nor
    ''' closed here. The caller must already hold the connection in a usable state. The permission
    ''' check still runs and makes its Contexto lookups over that same connection. Only the reader
    ''' is closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdCliente As Integer = 0) As List(Of MonitoramentoBO)
        Dim oDALMonitoramento As IMonitoramentoDAL = FabricaDeDados.FabricarMonitoramentoDAL()
        Dim oDbDataReader As DbDataReader = Nothing
        Dim lstMonitoramentoBO As New List(Of MonitoramentoBO)
        Try
            ' Chamar o metodo 'permissao' para verificar se é possivel consultar
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Uses the same DAL method and arguments as the public Consultar, so both return the
            ' same rows for the same IdCliente.
            oDbDataReader = oDALMonitoramento._consultar(BDados, IdCliente)
            Do While oDbDataReader.Read
                Dim oMonitoramentoBO As MonitoramentoBO
                oMonitoramentoBO = New MonitoramentoBO(BDados)
                With oMonitoramentoBO
                    If Not (oDbDataReader.Item("DtUltimaExecucaoGAB") Is DBNull.Value) Then
                        .DtUltimaExecucaoGAB = CDate(oDbDataReader.Item("DtUltimaExecucaoGAB"))
                    Else
                        .DtUltimaExecucaoGAB = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimaSincronizacao") Is DBNull.Value) Then
                        .DtUltimaSincronizacao = CDate(oDbDataReader.Item("DtUltimaSincronizacao"))
                    Else
                        .DtUltimaSincronizacao = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimBackupLocal") Is DBNull.Value) Then
                        .DtUltimBackupLocal = CDate(oDbDataReader.Item("DtUltimBackupLocal"))
                    Else
                        .DtUltimBackupLocal = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupEspelho1") Is DBNull.Value) Then
                        .DtUltimoBackupEspelho1 = CDate(oDbDataReader.Item("DtUltimoBackupEspelho1"))
                    Else
                        .DtUltimoBackupEspelho1 = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupEspelho2") Is DBNull.Value) Then
                        .DtUltimoBackupEspelho2 = CDate(oDbDataReader.Item("DtUltimoBackupEspelho2"))
                    Else
                        .DtUltimoBackupEspelho2 = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupNuvemNaoConfirmado") Is DBNull.Value) Then
                        .DtUltimoBackupNuvemNaoConfirmado = CDate(oDbDataReader.Item("DtUltimoBackupNuvemNaoConfirmado"))
                    Else
                        .DtUltimoBackupNuvemNaoConfirmado = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoExecucaoAgente") Is DBNull.Value) Then
                        .DtUltimoExecucaoAgente = CDate(oDbDataReader.Item("DtUltimoExecucaoAgente"))
                    Else
                        .DtUltimoExecucaoAgente = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("IdCliente") Is DBNull.Value) Then
                        .IdCliente = CInt(oDbDataReader.Item("IdCliente"))
                    Else
                        .IdCliente = Nothing
                    End If
                    If Not (oDbDataReader.Item("NmApelido") Is DBNull.Value) Then
                        .NmApelido = CStr(oDbDataReader.Item("NmApelido"))
                    Else
                        .NmApelido = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoGAB") Is DBNull.Value) Then
                        .MinutoGAB = CStr(oDbDataReader.Item("MinutoGAB"))
                    Else
                        .MinutoGAB = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroGAB") Is DBNull.Value) Then
                        .DsErroGAB = CStr(oDbDataReader.Item("DsErroGAB"))
                    Else
                        .DsErroGAB = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoSincronizacao") Is DBNull.Value) Then
                        .MinutoSincronizacao = CStr(oDbDataReader.Item("MinutoSincronizacao"))
                    Else
                        .MinutoSincronizacao = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroSincronizacao") Is DBNull.Value) Then
                        .DsErroSincronizacao = CStr(oDbDataReader.Item("DsErroSincronizacao"))
                    Else
                        .DsErroSincronizacao = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupEspelho1") Is DBNull.Value) Then
                        .MinutoBackupEspelho1 = CStr(oDbDataReader.Item("MinutoBackupEspelho1"))
                    Else
                        .MinutoBackupEspelho1 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupEspelho1") Is DBNull.Value) Then
                        .DsErroBackupEspelho1 = CStr(oDbDataReader.Item("DsErroBackupEspelho1"))
                    Else
                        .DsErroBackupEspelho1 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupEspelho2") Is DBNull.Value) Then
                        .MinutoBackupEspelho2 = CStr(oDbDataReader.Item("MinutoBackupEspelho2"))
                    Else
                        .MinutoBackupEspelho2 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupEspelho2") Is DBNull.Value) Then
                        .DsErroBackupEspelho2 = CStr(oDbDataReader.Item("DsErroBackupEspelho2"))
                    Else
                        .DsErroBackupEspelho2 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupLocal") Is DBNull.Value) Then
                        .MinutoBackupLocal = CStr(oDbDataReader.Item("MinutoBackupLocal"))
                    Else
                        .MinutoBackupLocal = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupLocal") Is DBNull.Value) Then
                        .DsErroBackupLocal = CStr(oDbDataReader.Item("DsErroBackupLocal"))
                    Else
                        .DsErroBackupLocal = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoAgente") Is DBNull.Value) Then
                        .MinutoAgente = CStr(oDbDataReader.Item("MinutoAgente"))
                    Else
                        .MinutoAgente = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroAgente") Is DBNull.Value) Then
                        .DsErroAgente = CStr(oDbDataReader.Item("DsErroAgente"))
                    Else
                        .DsErroAgente = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoNuvem") Is DBNull.Value) Then
                        .MinutoNuvem = CStr(oDbDataReader.Item("MinutoNuvem"))
                    Else
                        .MinutoNuvem = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroNuvem") Is DBNull.Value) Then
                        .DsErroNuvem = CStr(oDbDataReader.Item("DsErroNuvem"))
                    Else
                        .DsErroNuvem = String.Empty
                    End If
                    If Not (oDbDataReader.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = CInt(oDbDataReader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                lstMonitoramentoBO.Add(oMonitoramentoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If oDbDataReader IsNot Nothing Then
                oDbDataReader.Close()
            End If
        End Try
        ' Reached only when no exception escaped. An empty result still yields an empty list.
        Return lstMonitoramentoBO
    End Function
     
    ''' <summary>
    ''' Friend counterpart of Obter with the same zero-id test, the same 'Consultar' check and the
    ''' same single-row read. The connection's state is left entirely to the caller, and only the
    ''' reader it opened is closed before returning.
    ''' </summary>
    Friend Function _obter(ByRef IdCliente As Integer) As MonitoramentoBO
        If IdCliente = Nothing Then
            Throw New Exception("Erro na consulta da Monitoramento, não foi informado o código para pesquisa")
        End If
        Dim oDALMonitoramento As IMonitoramentoDAL = FabricaDeDados.FabricarMonitoramentoDAL()
        Dim oDbDataReader As DbDataReader = Nothing
        Dim moMonitoramentoBO As MonitoramentoBO = Nothing
        Try
            ' Chamar o metodo 'permissao' para verificar se é possivel consultar
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader comes from the DAL's _obter, just as in Obter. Only the first row is
            ' mapped.
            oDbDataReader = oDALMonitoramento._obter(BDados, IdCliente)
            If oDbDataReader.Read Then
                Dim oMonitoramentoBO As New MonitoramentoBO(BDados)
                With oMonitoramentoBO
                    If Not (oDbDataReader.Item("DtUltimaExecucaoGAB") Is DBNull.Value) Then
                        .DtUltimaExecucaoGAB = CDate(oDbDataReader.Item("DtUltimaExecucaoGAB"))
                    Else
                        .DtUltimaExecucaoGAB = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimaSincronizacao") Is DBNull.Value) Then
                        .DtUltimaSincronizacao = CDate(oDbDataReader.Item("DtUltimaSincronizacao"))
                    Else
                        .DtUltimaSincronizacao = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimBackupLocal") Is DBNull.Value) Then
                        .DtUltimBackupLocal = CDate(oDbDataReader.Item("DtUltimBackupLocal"))
                    Else
                        .DtUltimBackupLocal = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupEspelho1") Is DBNull.Value) Then
                        .DtUltimoBackupEspelho1 = CDate(oDbDataReader.Item("DtUltimoBackupEspelho1"))
                    Else
                        .DtUltimoBackupEspelho1 = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupEspelho2") Is DBNull.Value) Then
                        .DtUltimoBackupEspelho2 = CDate(oDbDataReader.Item("DtUltimoBackupEspelho2"))
                    Else
                        .DtUltimoBackupEspelho2 = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupNuvemNaoConfirmado") Is DBNull.Value) Then
                        .DtUltimoBackupNuvemNaoConfirmado = CDate(oDbDataReader.Item("DtUltimoBackupNuvemNaoConfirmado"))
                    Else
                        .DtUltimoBackupNuvemNaoConfirmado = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoExecucaoAgente") Is DBNull.Value) Then
                        .DtUltimoExecucaoAgente = CDate(oDbDataReader.Item("DtUltimoExecucaoAgente"))
                    Else
                        .DtUltimoExecucaoAgente = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("IdCliente") Is DBNull.Value) Then
                        .IdCliente = CInt(oDbDataReader.Item("IdCliente"))
                    Else
                        .IdCliente = Nothing
                    End If
                    If Not (oDbDataReader.Item("NmApelido") Is DBNull.Value) Then
                        .NmApelido = CStr(oDbDataReader.Item("NmApelido"))
                    Else
                        .NmApelido = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoGAB") Is DBNull.Value) Then
                        .MinutoGAB = CStr(oDbDataReader.Item("MinutoGAB"))
                    Else
                        .MinutoGAB = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroGAB") Is DBNull.Value) Then
                        .DsErroGAB = CStr(oDbDataReader.Item("DsErroGAB"))
                    Else
                        .DsErroGAB = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoSincronizacao") Is DBNull.Value) Then
                        .MinutoSincronizacao = CStr(oDbDataReader.Item("MinutoSincronizacao"))
                    Else
                        .MinutoSincronizacao = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroSincronizacao") Is DBNull.Value) Then
                        .DsErroSincronizacao = CStr(oDbDataReader.Item("DsErroSincronizacao"))
                    Else
                        .DsErroSincronizacao = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupEspelho1") Is DBNull.Value) Then
                        .MinutoBackupEspelho1 = CStr(oDbDataReader.Item("MinutoBackupEspelho1"))
                    Else
                        .MinutoBackupEspelho1 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupEspelho1") Is DBNull.Value) Then
                        .DsErroBackupEspelho1 = CStr(oDbDataReader.Item("DsErroBackupEspelho1"))
                    Else
                        .DsErroBackupEspelho1 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupEspelho2") Is DBNull.Value) Then
                        .MinutoBackupEspelho2 = CStr(oDbDataReader.Item("MinutoBackupEspelho2"))
                    Else
                        .MinutoBackupEspelho2 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupEspelho2") Is DBNull.Value) Then
                        .DsErroBackupEspelho2 = CStr(oDbDataReader.Item("DsErroBackupEspelho2"))
                    Else
                        .DsErroBackupEspelho2 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupLocal") Is DBNull.Value) Then
                        .MinutoBackupLocal = CStr(oDbDataReader.Item("MinutoBackupLocal"))
                    Else
                        .MinutoBackupLocal = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupLocal") Is DBNull.Value) Then
                        .DsErroBackupLocal = CStr(oDbDataReader.Item("DsErroBackupLocal"))
                    Else
                        .DsErroBackupLocal = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoAgente") Is DBNull.Value) Then
                        .MinutoAgente = CStr(oDbDataReader.Item("MinutoAgente"))
                    Else
                        .MinutoAgente = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroAgente") Is DBNull.Value) Then
                        .DsErroAgente = CStr(oDbDataReader.Item("DsErroAgente"))
                    Else
                        .DsErroAgente = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoNuvem") Is DBNull.Value) Then
                        .MinutoNuvem = CStr(oDbDataReader.Item("MinutoNuvem"))
                    Else
                        .MinutoNuvem = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroNuvem") Is DBNull.Value) Then
                        .DsErroNuvem = CStr(oDbDataReader.Item("DsErroNuvem"))
                    Else
                        .DsErroNuvem = String.Empty
                    End If
                    If Not (oDbDataReader.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = CInt(oDbDataReader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                ' As in Obter, the result becomes non-Nothing only after a complete row has been
                ' converted.
                moMonitoramentoBO = oMonitoramentoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If oDbDataReader IsNot Nothing Then
                oDbDataReader.Close()
            End If
        End Try
        '
        Return moMonitoramentoBO
    End Function


    ''' <summary>
    ''' Saves every object in the list whose FoiAtualizado flag is set, all within one transaction
    ''' created with RequiresNew. RequiresNew means the saves do not join any transaction the caller
    ''' already has; they commit or roll back on their own. The permission check happens before the
    ''' scope exists and is not part of it.
    ''' </summary>
    Public Sub Salvar(ByRef MonitoramentoBO As List(Of MonitoramentoBO))
        ' Everything sits inside the Try, so FecharConexao runs whether the method fails the
        ' permission check, fails while saving, or finishes normally.
        Try
            ' Abre a conexão
            BDados.AbrirConexao()
            ' Chamar o metodo 'permissao' para verificar se é possivel alterar
            If Not _acessoPermitido("Alterar") Then
                ' Raised before the TransactionScope is created, so a refused save never starts a
                ' transaction or touches any object in the list.
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Fecha a conexão para não ficar presa duarante as chamadas das operações. 
            ' Desta forma é possível aproveitar a conexão aberta já no MonitoramentoBO.
            BDados.FecharConexao()
            '
            Using oTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reabre a conexão para fazer todas as operações de salvar dentro do mesmo escopo.
                BDados.AbrirConexao()
                '
                For Each oMonitoramentoBO As MonitoramentoBO In MonitoramentoBO
                    ' Objects whose FoiAtualizado is False are skipped and get no DefinirBDados
                    ' call. An empty list, or one with no changed objects, still completes the
                    ' scope without writing. If any _salvar throws, Complete is never reached and
                    ' disposing the scope rolls back the work done in it, including objects saved
                    ' earlier in the loop.
                    If oMonitoramentoBO.FoiAtualizado Then
                        ' Definir as propriedades necessárias 
                        ' antes de salvar
                        oMonitoramentoBO.DefinirBDados(BDados)
                        ' Salvar no BD (Inclusão/Alteração/Exclusão)
                        oMonitoramentoBO._salvar()
                    End If
                Next
                '
                oTransacao.Complete()
            End Using
            '
        Catch ex As Exception
            Throw ex
        Finally
            ' Fechar a conexão somente se ela foi aberta neste método.
            ' Ou seja, já chegou em uma consulta no banco com nenhuma
            ' resposta ou o retorno de uma operação de salvar
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object form of Salvar. The object is saved without the FoiAtualizado test that the
    ''' list form applies. Its own RequiresNew scope is completed only if _salvar returns normally,
    ''' and is otherwise rolled back when the Using block ends.
    ''' </summary>
    Public Sub Salvar(ByRef MonitoramentoBO As MonitoramentoBO)
        Try
            ' Abre a conexão
            BDados.AbrirConexao()
            ' Chamar o metodo 'permissao' para verificar se é possivel alterar
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Fecha a conexão para não ficar presa duarante as chamadas das operações. 
            ' Desta forma é possível aproveitar a conexão aberta já no MonitoramentoBO.
            BDados.FecharConexao()
            '
            Using oTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reabre a conexão para fazer todas as operações de salvar dentro do mesmo escopo.
                BDados.AbrirConexao()
                '
                ' Definir as propriedades necessárias 
                ' antes de salvar
                MonitoramentoBO.DefinirBDados(BDados)
                ' Salvar no BD (Inclusão/Alteração/Exclusão)
                MonitoramentoBO._salvar()
                '
                oTransacao.Complete()
            End Using
            '
        Catch ex As Exception
            Throw ex
        Finally
            ' Fechar a conexão somente se ela foi aberta neste método.
            ' Ou seja, já chegou em uma consulta no banco com nenhuma
            ' resposta ou o retorno de uma operação de salvar
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Returns a new, unsaved MonitoramentoBO built with BDados. The check asks for the group's
    ''' 'Alterar' right, not 'Incluir', so a group allowed to include but not alter is refused here.
    ''' The Return value is computed before Finally calls FecharConexao.
    ''' </summary>
    Public Function Novo() As MonitoramentoBO
        Try
            ' Abre a conexão
            BDados.AbrirConexao()
            ' Chamar o metodo 'permissao' para verificar se é possivel incluir
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Criar um novo vo
            Return New MonitoramentoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            ' Fechar a conexão somente se ela foi aberta neste método.
            ' Ou seja, já chegou em uma consulta no banco com nenhuma
            ' resposta ou o retorno de uma operação de salvar
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Requires 'Incluir', passes BDados to the object and returns whatever _incluir returns. No
    ''' TransactionScope is created here, so the insert runs in whatever ambient transaction the
    ''' caller already has, if any.
    ''' </summary>
    Public Function Incluir(ByRef Monitoramento As MonitoramentoBO) As Integer
        Try
            ' Abre a conexão
            BDados.AbrirConexao()
            ' Chamar o metodo 'permissao' para verificar se é possivel incluir
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Definir as propriedades necessárias 
            ' antes de incluir
            Monitoramento.DefinirBDados(BDados)
            ' Incluir no BD 
            Return Monitoramento._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            ' Fechar a conexão somente se ela foi aberta neste método.
            ' Ou seja, já chegou em uma consulta no banco com nenhuma
            ' resposta ou o retorno de uma operação de salvar
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' The update counterpart of Incluir: it requires 'Alterar', passes BDados to the object before
    ''' _alterar, and creates no transaction of its own.
    ''' </summary>
    Public Sub Alterar(ByRef Monitoramento As MonitoramentoBO)
        Try
            ' Abre a conexão
            BDados.AbrirConexao()
            ' Chamar o metodo 'permissao' para verificar se é possivel alterar
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Definir as propriedades necessárias 
            ' antes de Alterar
            Monitoramento.DefinirBDados(BDados)
            ' Alterar no BD 
            Monitoramento._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            ' Fechar a conexão somente se ela foi aberta neste método.
            ' Ou seja, já chegou em uma consulta no banco com nenhuma
            ' resposta ou o retorno de uma operação de salvar
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' scope. If _excluir throws for any object, the scope is left uncompleted, so deletions
    ''' already issued in the loop are rolled back with it.
    ''' </summary>
    Public Sub Excluir(ByRef MonitoramentoBO As List(Of MonitoramentoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            ' Abre a conexão
            BDados.AbrirConexao()
            ' Chamar o metodo 'permissao' para verificar se é possivel Excluir
            If Not _acessoPermitido("Excluir") Then
                ' Checked before the scope is created and before any DefinirBDados call, so a
                ' refused delete leaves every object in the list untouched.
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Fecha a conexão para não ficar presa duarante as chamadas das operações. 
            ' Desta forma é possível aproveitar a conexão aberta já no MonitoramentoBO.
            BDados.FecharConexao()
            '
            Using oTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reabre a conexão para fazer todas as operações de salvar dentro do mesmo escopo.
                BDados.AbrirConexao()
                '
                For Each oMonitoramentoBO As MonitoramentoBO In MonitoramentoBO
                    ' Definir as propriedades necessárias 
                    ' antes de Excluir
                    oMonitoramentoBO.DefinirBDados(BDados)
                    ' Excluir no BD 
                    oMonitoramentoBO._excluir()
                Next
                '
                oTransacao.Complete()
            End Using
            '
        Catch ex As Exception
            Throw ex
        Finally
            ' Fechar a conexão somente se ela foi aberta neste método.
            ' Ou seja, já chegou em uma consulta no banco com nenhuma
            ' resposta ou o retorno de uma operação de salvar
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object delete with the same 'Excluir' check and its own RequiresNew scope. Complete
    ''' runs only after _excluir returns.
    ''' </summary>
    Public Sub Excluir(ByRef MonitoramentoBO As MonitoramentoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            ' Abre a conexão
            BDados.AbrirConexao()
            ' Chamar o metodo 'permissao' para verificar se é possivel Excluir
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Fecha a conexão para não ficar presa duarante as chamadas das operações. 
            ' Desta forma é possível aproveitar a conexão aberta já no MonitoramentoBO.
            BDados.FecharConexao()
            '
            Using oTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reabre a conexão para fazer todas as operações de salvar dentro do mesmo escopo.
                BDados.AbrirConexao()
                '
                ' Definir as propriedades necessárias 
                ' antes de Excluir
                MonitoramentoBO.DefinirBDados(BDados)
                ' Excluir no BD 
                MonitoramentoBO._excluir()
                '
                oTransacao.Complete()
            End Using
            '
        Catch ex As Exception
            Throw ex
        Finally
            ' Fechar a conexão somente se ela foi aberta neste método.
            ' Ou seja, já chegou em uma consulta no banco com nenhuma
            ' resposta ou o retorno de uma operação de salvar
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an operation name to one flag of the user's group. Both lookups pass BDados to
    ''' Contexto, which is why the public methods open the connection before calling this.
    ''' 'Consultar', 'Incluir', 'Alterar' and 'Excluir' read the matching Monitoramento flags,
    ''' 'Imprimir' is always allowed, and any other name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim lbPermitido As Boolean = False
        Dim oUsuarioBO As UsuarioBO = Nothing
        Dim oGrupoUsuarioBO As GrupoUsuarioBO = Nothing

        ' Resolved again on every check rather than kept in this class, so each operation calls
        ' Contexto again for the user and the group.
        oUsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        ' Uses the group id of the user found above. If Contexto returns Nothing for the user,
        ' reading IdGrupoUsuario raises NullReferenceException before any flag is consulted.
        oGrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, oUsuarioBO.IdGrupoUsuario)

        Select Case dsMetodo
            Case "Consultar"
                lbPermitido = oGrupoUsuarioBO.MonitoramentoConsultar
            Case "Incluir"
                lbPermitido = oGrupoUsuarioBO.MonitoramentoIncluir
            Case "Alterar"
                lbPermitido = oGrupoUsuarioBO.MonitoramentoAlterar
            Case "Excluir"
                lbPermitido = oGrupoUsuarioBO.MonitoramentoExcluir
            Case "Imprimir"
                ' No group flag is consulted for this name, so every user passes.
                lbPermitido = True
            Case Else
                ' The support hint is appended to the name before formatting. For "Listar" the
                ' message reads "O usuário não tem permissão para modulo  : Listar procure o
                ' suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return lbPermitido
    End Function

    ''' <summary>
    ''' Forwards both the client and the service number to the DAL's three-argument _consultar,
    ''' under the same 'Consultar' check and open/close pattern as the other overload. Its mapping
    ''' reads IdCliente first and does not read No_CheckSum. NoCheckSum in these objects therefore
    ''' keeps whatever the MonitoramentoBO constructor sets, and a result set without that column is
    ''' accepted.
    ''' </summary>
    Public Function Consultar(ByVal IdCliente As Integer, ByVal NoServico As Integer) As List(Of MonitoramentoBO)
        ' Declarar duas variáveis:
        ' - uma para o objeto de acesso a dados
        ' - outra para o "leitor"
        Dim oDALMonitoramento As IMonitoramentoDAL = FabricaDeDados.FabricarMonitoramentoDAL()
        ' Stays Nothing until the DAL returns, so the Finally test below skips Close when the
        ' permission check fails.
        Dim oDbDataReader As DbDataReader = Nothing
        Dim lstMonitoramentoBO As New List(Of MonitoramentoBO)
        '
        Try
            ' Abrir a conexão
            BDados.AbrirConexao()
            ' Chamar o metodo 'permissao' para verificar se é possivel consultar
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Solicitar o leitor
            oDbDataReader = _
              oDALMonitoramento._consultar(BDados, IdCliente, NoServico)
            ' Carregar lista com a consulta do banco de dados
            Do While oDbDataReader.Read
                Dim oMonitoramentoBO As MonitoramentoBO
                oMonitoramentoBO = New MonitoramentoBO(BDados)
                With oMonitoramentoBO
                    ' The order in which columns are read makes no difference. Each property is
                    ' set once from its own column, with the same DBNull defaults as in the other
                    ' mapping copies.
                    If Not (oDbDataReader.Item("IdCliente") Is DBNull.Value) Then
                        .IdCliente = CInt(oDbDataReader.Item("IdCliente"))
                    Else
                        .IdCliente = Nothing
                    End If
                    If Not (oDbDataReader.Item("DtUltimaExecucaoGAB") Is DBNull.Value) Then
                        .DtUltimaExecucaoGAB = CDate(oDbDataReader.Item("DtUltimaExecucaoGAB"))
                    Else
                        .DtUltimaExecucaoGAB = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimaSincronizacao") Is DBNull.Value) Then
                        .DtUltimaSincronizacao = CDate(oDbDataReader.Item("DtUltimaSincronizacao"))
                    Else
                        .DtUltimaSincronizacao = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimBackupLocal") Is DBNull.Value) Then
                        .DtUltimBackupLocal = CDate(oDbDataReader.Item("DtUltimBackupLocal"))
                    Else
                        .DtUltimBackupLocal = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupEspelho1") Is DBNull.Value) Then
                        .DtUltimoBackupEspelho1 = CDate(oDbDataReader.Item("DtUltimoBackupEspelho1"))
                    Else
                        .DtUltimoBackupEspelho1 = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupEspelho2") Is DBNull.Value) Then
                        .DtUltimoBackupEspelho2 = CDate(oDbDataReader.Item("DtUltimoBackupEspelho2"))
                    Else
                        .DtUltimoBackupEspelho2 = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoBackupNuvemNaoConfirmado") Is DBNull.Value) Then
                        .DtUltimoBackupNuvemNaoConfirmado = CDate(oDbDataReader.Item("DtUltimoBackupNuvemNaoConfirmado"))
                    Else
                        .DtUltimoBackupNuvemNaoConfirmado = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("DtUltimoExecucaoAgente") Is DBNull.Value) Then
                        .DtUltimoExecucaoAgente = CDate(oDbDataReader.Item("DtUltimoExecucaoAgente"))
                    Else
                        .DtUltimoExecucaoAgente = DateTime.MinValue
                    End If
                    If Not (oDbDataReader.Item("NmApelido") Is DBNull.Value) Then
                        .NmApelido = CStr(oDbDataReader.Item("NmApelido"))
                    Else
                        .NmApelido = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoGAB") Is DBNull.Value) Then
                        .MinutoGAB = CStr(oDbDataReader.Item("MinutoGAB"))
                    Else
                        .MinutoGAB = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroGAB") Is DBNull.Value) Then
                        .DsErroGAB = CStr(oDbDataReader.Item("DsErroGAB"))
                    Else
                        .DsErroGAB = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoSincronizacao") Is DBNull.Value) Then
                        .MinutoSincronizacao = CStr(oDbDataReader.Item("MinutoSincronizacao"))
                    Else
                        .MinutoSincronizacao = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroSincronizacao") Is DBNull.Value) Then
                        .DsErroSincronizacao = CStr(oDbDataReader.Item("DsErroSincronizacao"))
                    Else
                        .DsErroSincronizacao = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupEspelho1") Is DBNull.Value) Then
                        .MinutoBackupEspelho1 = CStr(oDbDataReader.Item("MinutoBackupEspelho1"))
                    Else
                        .MinutoBackupEspelho1 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupEspelho1") Is DBNull.Value) Then
                        .DsErroBackupEspelho1 = CStr(oDbDataReader.Item("DsErroBackupEspelho1"))
                    Else
                        .DsErroBackupEspelho1 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupEspelho2") Is DBNull.Value) Then
                        .MinutoBackupEspelho2 = CStr(oDbDataReader.Item("MinutoBackupEspelho2"))
                    Else
                        .MinutoBackupEspelho2 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupEspelho2") Is DBNull.Value) Then
                        .DsErroBackupEspelho2 = CStr(oDbDataReader.Item("DsErroBackupEspelho2"))
                    Else
                        .DsErroBackupEspelho2 = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoBackupLocal") Is DBNull.Value) Then
                        .MinutoBackupLocal = CStr(oDbDataReader.Item("MinutoBackupLocal"))
                    Else
                        .MinutoBackupLocal = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroBackupLocal") Is DBNull.Value) Then
                        .DsErroBackupLocal = CStr(oDbDataReader.Item("DsErroBackupLocal"))
                    Else
                        .DsErroBackupLocal = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoAgente") Is DBNull.Value) Then
                        .MinutoAgente = CStr(oDbDataReader.Item("MinutoAgente"))
                    Else
                        .MinutoAgente = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroAgente") Is DBNull.Value) Then
                        .DsErroAgente = CStr(oDbDataReader.Item("DsErroAgente"))
                    Else
                        .DsErroAgente = String.Empty
                    End If
                    If Not (oDbDataReader.Item("MinutoNuvem") Is DBNull.Value) Then
                        .MinutoNuvem = CStr(oDbDataReader.Item("MinutoNuvem"))
                    Else
                        .MinutoNuvem = String.Empty
                    End If
                    If Not (oDbDataReader.Item("DsErroNuvem") Is DBNull.Value) Then
                        .DsErroNuvem = CStr(oDbDataReader.Item("DsErroNuvem"))
                    Else
                        .DsErroNuvem = String.Empty
                    End If

                End With
                ' One object per row, as in the other Consultar. An empty result gives an empty
                ' list.
                lstMonitoramentoBO.Add(oMonitoramentoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Fechar a conexão somente se ela foi aberta neste método
            BDados.FecharConexao()
            If oDbDataReader IsNot Nothing Then
                oDbDataReader.Close()
            End If
        End Try
        '
        Return lstMonitoramentoBO
    End Function

    ''' <summary>
    ''' Updates the unconfirmed cloud-backup date for one client by passing IdCliente and
    ''' DtBackupCliente unchanged to the DAL between an open and a close of BDados. No
    ''' MonitoramentoBO is built and nothing is returned to the caller.
    ''' </summary>
    Public Sub AlterarDtBackupNuvemNaoConfirmado(ByVal IdCliente As Integer, ByVal DtBackupCliente As Date)
        ' The DAL object is created before the Try, so a failure inside FabricarMonitoramentoDAL
        ' reaches the caller directly, before any connection is opened.
        Dim oDALMonitoramento As IMonitoramentoDAL = FabricaDeDados.FabricarMonitoramentoDAL()
        Try
            ' Abre a conexão
            BDados.AbrirConexao()
            oDALMonitoramento._alterarDtBackupNuvemNaoConfirmado(BDados, IdCliente, DtBackupCliente)
        Catch ex As Exception

        Finally
            ' Fechar a conexão somente se ela foi aberta neste método.
            ' Ou seja, já chegou em uma consulta no banco com nenhuma
            ' resposta ou o retorno de uma operação de salvar
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Returns the synchronization settings for one client, taken from the first row the DAL
    ''' returns. The VO is created before the query, so a client with no row still gets a
    ''' non-Nothing VO whose properties keep their initial values. Testing for Nothing cannot
    ''' distinguish a missing row from one holding defaults.
    ''' </summary>
    Public Function MonitoramentoSincronizacao(ByVal IdCliente As Integer) As MonitoramentoSincronizacaoVO
        Dim oDALMonitoramento As IMonitoramentoDAL = FabricaDeDados.FabricarMonitoramentoDAL()
        Dim oDbDataReader As DbDataReader = Nothing
        Dim moMonitoramentoSincronizacao As New MonitoramentoSincronizacaoVO
        Try
            ' Abre a conexão
            BDados.AbrirConexao()
            ' Chamar o metodo 'permissao' para verificar se é possivel consultar
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Runs only after the 'Consultar' check has passed, on the connection opened just
            ' above.
            oDbDataReader = oDALMonitoramento._monitoramentoSincronizacao(BDados, IdCliente)
            ' Only the first row is read; any further rows are ignored.
            If oDbDataReader.Read Then
                With moMonitoramentoSincronizacao
                    ' CBool maps a numeric flag to a Boolean, so 1 gives True and 0 gives False. A
                    ' NULL value is treated as not using synchronization.
                    If Not (oDbDataReader.Item("Ic_UtilizaSincronizacao") Is DBNull.Value) Then
                        .IcUtilizaSincronizacao = CBool(oDbDataReader.Item("Ic_UtilizaSincronizacao"))
                    Else
                        .IcUtilizaSincronizacao = False
                    End If
                    If Not (oDbDataReader.Item("Qt_MinutosUltimaSincronizacao") Is DBNull.Value) Then
                        ' A NULL value becomes 0 through Nothing, so a missing value looks the
                        ' same as zero minutes. CInt rounds half to even, so a stored 12.5 becomes
                        ' 12.
                        .QtMinutosUltimaSincronizacao = CInt(oDbDataReader.Item("Qt_MinutosUltimaSincronizacao"))
                    Else
                        .QtMinutosUltimaSincronizacao = Nothing
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Fechar a conexão somente se ela foi aberta neste método
            BDados.FecharConexao()
            ' Tested because the permission check can fail before the DAL call, leaving the reader
            ' as Nothing.
            If oDbDataReader IsNot Nothing Then
                oDbDataReader.Close()
            End If
        End Try
        '
        Return moMonitoramentoSincronizacao
    End Function
End Class
