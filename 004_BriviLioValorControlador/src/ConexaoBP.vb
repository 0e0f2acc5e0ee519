' Exposes connection records (ConexaoBO) through one BancoDeDados handle from FabricaDeDados,
' gated by the group permissions of the UsuarioVO given to the constructor. Most methods open the
' handle, ask _acessoPermitido about the action, call IConexaoDAL or a ConexaoBO method, and close
' the handle in Finally. Read methods turn each DbDataReader row into a ConexaoBO, replacing
' DBNull with 0 or an empty string. Salvar and Excluir work inside a new TransactionScope and
' reopen the handle inside it. ConsultarConexao, ObterNmDispositivo and IncluirConexaoTeste skip
' the initial check; IncluirConexaoTeste creates a device, optionally a database record, and a
' connection in one transaction.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>
''' Each instance is tied to the user passed to New. Every permission check passes that user to
''' Contexto._obterUsuario on each call rather than keeping the result in a field, and serving
''' another user means creating another instance.
''' </summary>
Public Class ConexaoBP


    ''' <summary>
    ''' Database handle taken once from FabricaDeDados in the constructor and reused by every method
    ''' here. It is also handed to each business object this class creates or saves, through that
    ''' object's constructor or through DefinirBDados, so those objects get the same handle that the
    ''' controller opens and closes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity given to the constructor. Only _acessoPermitido reads it, resolving it to a
    ''' UsuarioBO and then to that user's group.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Opens nothing and checks nothing: the handle is only fetched and the user is stored as
    ''' given. The user is first used when a method reaches _acessoPermitido.
    ''' </summary>
    Public Sub New(ByVal UsuarioVO As UsuarioVO)
        _BDados = FabricaDeDados.BancoDeDadosBriviLio
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Returns the same object held in _BDados. The methods below go through this property, while
    ''' IncluirConexaoTeste uses the field directly; both reach the same handle.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Gives callers the user this instance checks permissions for. Only the constructor assigns
    ''' _usuarioVO, so the value does not change after construction.
    ''' </summary>
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoConexao(ByVal DsAndamento As String)

    'LISTA 
    Public Function Consultar(Optional ByVal IdConexao As Integer = 0,
                              Optional ByVal IdClienteBD As Integer = 0,
                              Optional ByVal IdClienteServicoWeb As Integer = 0,
                              Optional ByVal CdCnpjOucCpf As String = "",
                              Optional ByVal DsSerie As String = "",
                              Optional ByVal DsCPF As String = "",
                              Optional ByVal DsTelefone As String = "",
                              Optional ByVal IdDispositivo As Integer = 0,
                              Optional ByVal IdUsuarioExterno As Integer = 0,
                              Optional ByVal IdModuloSistema As Integer = 0,
                              Optional ByVal IdBD As Integer = 0,
                              Optional ByVal NoTipoConexao As Integer = 0,
                              Optional ByVal NmDispositivo As String = "",
                              Optional ByVal NmFantasiaClienteBD As String = "") As List(Of ConexaoBO)

        ' Consultar builds the list of connections that match the optional filters. Every filter
        ' is passed unchanged to ConexaoDAO._consultar, which decides how 0 or an empty string is
        ' treated, and the rows it returns are mapped one by one. The list is created before the
        ' Try, so an empty result yields an empty list rather than Nothing, while any failure
        ' propagates instead of returning a partial list.
        Dim ConexaoBOLista As List(Of ConexaoBO)

        ' A fresh IConexaoDAL is obtained from the factory on each call and receives the shared
        ' BDados handle with the query, so the query runs on the connection opened below.
        Dim ConexaoDAO As IConexaoDAL = FabricaDeDados.FabricarConexaoDAL
        ' Starts as Nothing so the Finally block can tell whether the DAL call got as far as
        ' returning a reader. If the permission check or the DAL call throws first, there is no
        ' reader to close.
        Dim dr As DbDataReader = Nothing

        'Objeto de retorno
        ConexaoBOLista = New List(Of ConexaoBO)

        Try
            ' The handle is opened before the permission check because _acessoPermitido reads the
            ' user and the user's group through BDados, so those lookups need it open.
            BDados.AbrirConexao()

            'verifica se o usuario tem permissão de ...
            If Not (Me._acessoPermitido("Consultar")) Then
                ' Raised before any query runs. The Finally block still closes the handle, and dr
                ' is still Nothing, so no reader is closed.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'efetua a consulta
            dr = ConexaoDAO._consultar(BDados,
                                       IdConexao,
                                       IdClienteBD,
                                       IdClienteServicoWeb,
                                       CdCnpjOucCpf,
                                       DsSerie,
                                       DsCPF,
                                       DsTelefone,
                                       IdDispositivo,
                                       IdUsuarioExterno,
                                       IdModuloSistema,
                                       IdBD,
                                       NoTipoConexao,
                                       NmDispositivo,
                                       NmFantasiaClienteBD)
            ' Read advances one row at a time until the result is exhausted. Zero rows leave the
            ' list empty, and each row produces exactly one ConexaoBO, in reader order.
            While dr.Read()

                ' Every mapped object receives the same BDados handle as this controller. Salvar
                ' and Excluir later pass that same handle again through DefinirBDados.
                Dim ConexaoBO As New ConexaoBO(BDados)
                With ConexaoBO
                    ' Each column follows one rule: DBNull becomes 0 for numeric properties and
                    ' String.Empty for text, and otherwise the value is converted with CInt or
                    ' CStr. For example, a row with IdPosto NULL and NmBD 'Base1' gives IdPosto 0
                    ' and NmBD 'Base1'. A column absent from the result makes the reader indexer
                    ' throw IndexOutOfRangeException, so the DAL query must return every name read
                    ' here.
                    If dr("IdConexao") IsNot DBNull.Value Then
                        ' CInt accepts whatever numeric type the provider returns. It rounds a
                        ' fractional value to the nearest even integer, so 2.5 becomes 2 and 3.5
                        ' becomes 4, and a value outside the Integer range raises
                        ' OverflowException.
                        .IdConexao = CInt(dr("IdConexao"))
                    Else
                        .IdConexao = 0
                    End If
                    If dr("CdAutomacaoBomba") IsNot DBNull.Value Then
                        .CdAutomacaoBomba = CInt(dr("CdAutomacaoBomba"))
                    Else
                        .CdAutomacaoBomba = 0
                    End If
                    If dr("CdMedidorDeTanque") IsNot DBNull.Value Then
                        .CdMedidorDeTanque = CInt(dr("CdMedidorDeTanque"))
                    Else
                        .CdMedidorDeTanque = 0
                    End If
                    If dr("CdFazenda") IsNot DBNull.Value Then
                        .CdFazenda = CInt(dr("CdFazenda"))
                    Else
                        .CdFazenda = 0
                    End If
                    If dr("CdPessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("CdPessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("DsFormatoData") IsNot DBNull.Value Then
                        .DsFormatoData = CStr(dr("DsFormatoData"))
                    Else
                        .DsFormatoData = String.Empty
                    End If
                    ' The last-access column is copied as text through CStr rather than as a date.
                    ' If the provider returns a date, the text follows CStr's culture-dependent
                    ' date formatting.
                    If dr("HrUltimoAcesso") IsNot DBNull.Value Then
                        .HrUltimoAcesso = CStr(dr("HrUltimoAcesso"))
                    Else
                        .HrUltimoAcesso = String.Empty
                    End If
                    If dr("IdBD") IsNot DBNull.Value Then
                        .IdBD = CInt(dr("IdBD"))
                    Else
                        .IdBD = 0
                    End If
                    If dr("IdDispositivo") IsNot DBNull.Value Then
                        .IdDispositivo = CInt(dr("IdDispositivo"))
                    Else
                        .IdDispositivo = 0
                    End If
                    If dr("IdModuloSistema") IsNot DBNull.Value Then
                        .IdModuloSistema = CInt(dr("IdModuloSistema"))
                    Else
                        .IdModuloSistema = 0
                    End If
                    If dr("IdPosto") IsNot DBNull.Value Then
                        .IdPosto = CInt(dr("IdPosto"))
                    Else
                        .IdPosto = 0
                    End If
                    If dr("IdUsuarioExterno") IsNot DBNull.Value Then
                        .IdUsuarioExterno = CInt(dr("IdUsuarioExterno"))
                    Else
                        .IdUsuarioExterno = 0
                    End If
                    If dr("NoTipoConexao") IsNot DBNull.Value Then
                        .NoTipoConexao = CInt(dr("NoTipoConexao"))
                    Else
                        .NoTipoConexao = 0
                    End If
                    If dr("NmDispositivo") IsNot DBNull.Value Then
                        .NmDispositivo = CStr(dr("NmDispositivo"))
                    Else
                        .NmDispositivo = String.Empty
                    End If
                    If dr("DsSerie") IsNot DBNull.Value Then
                        .DsSerie = CStr(dr("DsSerie"))
                    Else
                        .DsSerie = String.Empty
                    End If
                    If dr("DsCPF") IsNot DBNull.Value Then
                        .DsCPF = CStr(dr("DsCPF"))
                    Else
                        .DsCPF = String.Empty
                    End If
                    If dr("DsTelefone") IsNot DBNull.Value Then
                        .DsTelefone = CStr(dr("DsTelefone"))
                    Else
                        .DsTelefone = String.Empty
                    End If
                    If dr("NoTipoBD") IsNot DBNull.Value Then
                        .NoTipoBD = CStr(dr("NoTipoBD"))
                    Else
                        .NoTipoBD = String.Empty
                    End If
                    If dr("NmBD") IsNot DBNull.Value Then
                        .NmBD = CStr(dr("NmBD"))
                    Else
                        .NmBD = String.Empty
                    End If
                    If dr("NmEstanciaBD") IsNot DBNull.Value Then
                        .NmEstanciaBD = CStr(dr("NmEstanciaBD"))
                    Else
                        .NmEstanciaBD = String.Empty
                    End If
                    If dr("DsConexao") IsNot DBNull.Value Then
                        .DsConexao = CStr(dr("DsConexao"))
                    Else
                        .DsConexao = String.Empty
                    End If
                    If dr("IdClienteBd") IsNot DBNull.Value Then
                        .IdClienteBD = CInt(dr("IdClienteBD"))
                    Else
                        .IdClienteBD = 0
                    End If
                    If dr("NmFantasiaClienteBD") IsNot DBNull.Value Then
                        .NmFantasiaClienteBD = CStr(dr("NmFantasiaClienteBD"))
                    Else
                        .NmFantasiaClienteBD = String.Empty
                    End If
                    If dr("ClienteBDNmApelido") IsNot DBNull.Value Then
                        .ClienteBDNmApelido = CStr(dr("ClienteBDNmApelido"))
                    Else
                        .ClienteBDNmApelido = String.Empty
                    End If
                    If dr("ClienteBDNoInterface") IsNot DBNull.Value Then
                        .ClienteBDNoInterface = CInt(dr("ClienteBDNoInterface"))
                    Else
                        .ClienteBDNoInterface = 0
                    End If
                    If dr("IdServicoWeb") IsNot DBNull.Value Then
                        .IdServicoWeb = CInt(dr("IdServicoWeb"))
                    Else
                        .IdServicoWeb = 0
                    End If
                    If dr("DsUrlServicoWeb") IsNot DBNull.Value Then
                        .DsUrlServicoWeb = CStr(dr("DsUrlServicoWeb"))
                    Else
                        .DsUrlServicoWeb = String.Empty
                    End If
                    If dr("ClienteServicoWebNoInterface") IsNot DBNull.Value Then
                        .ClienteServicoWebNoInterface = CInt(dr("ClienteServicoWebNoInterface"))
                    Else
                        .ClienteServicoWebNoInterface = 0
                    End If
                    If dr("ClienteServicoWebNmApelido") IsNot DBNull.Value Then
                        .ClienteServicoWebNmApelido = CStr(dr("ClienteServicoWebNmApelido"))
                    Else
                        .ClienteServicoWebNmApelido = String.Empty
                    End If
                    If dr("NmModuloSistema") IsNot DBNull.Value Then
                        .NmModuloSistema = CStr(dr("NmModuloSistema"))
                    Else
                        .NmModuloSistema = String.Empty
                    End If
                    If dr("NoLocalidadeBD") IsNot DBNull.Value Then
                        .NoLocalidadeBD = CStr(dr("NoLocalidadeBD"))
                    Else
                        .NoLocalidadeBD = 0
                    End If
                    If dr("NmServicoWeb") IsNot DBNull.Value Then
                        .NmServicoWeb = CStr(dr("NmServicoWeb"))
                    Else
                        .NmServicoWeb = String.Empty
                    End If
                    ' The result column is named No_CheckSum while the property is NoCheckSum.
                    ' Renaming either side breaks this mapping in every read method of this class.
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If


                End With
                ' The object is added only after all its fields are set. An exception in any
                ' conversion above ends the loop, and the method then returns no list at all.
                ConexaoBOLista.Add(ConexaoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally

            'fecha a conexao
            BDados.FecharConexao()

            'se for mapeado fecha o objeto
            If dr IsNot Nothing Then
                ' Runs on success and failure alike. It closes the reader obtained from ConexaoDAO
                ' whenever the DAL call got as far as returning one.
                dr.Close()
            End If

        End Try
        ' Reached only when no exception escaped, so callers get either the complete list or an
        ' exception.
        Return ConexaoBOLista
    End Function

    'objeto
    Public Function Obter(ByRef IdConexao As Integer) As ConexaoBO

        ' Obter rejects IdConexao 0 before opening anything, with a plain Exception rather than
        ' ErroGenericoException, so nothing in the database is touched. Any other value, including
        ' a negative one, goes on to the query. IdConexao is declared ByRef, but this method only
        ' reads it.
        If IdConexao = 0 Then
            Throw New Exception("Erro na consulta da Conexao, não foi informado o código para pesquisa")
        End If

        ' The DAL is created only after the zero check, so a rejected call never touches the
        ' factory.
        Dim ConexaoDAO As IConexaoDAL = FabricaDeDados.FabricarConexaoDAL

        Dim dr As DbDataReader = Nothing

        'Objeto de retorno
        Dim ConexaoBO As ConexaoBO = Nothing

        Try
            BDados.AbrirConexao()

            'verifica se o usuario tem permissão de ...
            If Not (Me._acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'efetua a consulta
            dr = ConexaoDAO._obter(BDados, IdConexao)
            ' Only the first row is mapped. If the query returns more than one row the rest are
            ' ignored, and if it returns none, ConexaoBO stays Nothing.
            If dr.Read() Then

                ' The object is created only when a row exists, which is what lets callers test
                ' the result against Nothing.
                ConexaoBO = New ConexaoBO(BDados)
                With ConexaoBO
                    If dr("IdConexao") IsNot DBNull.Value Then
                        .IdConexao = CInt(dr("IdConexao"))
                    Else
                        .IdConexao = 0
                    End If
                    If dr("CdAutomacaoBomba") IsNot DBNull.Value Then
                        .CdAutomacaoBomba = CInt(dr("CdAutomacaoBomba"))
                    Else
                        .CdAutomacaoBomba = 0
                    End If
                    If dr("CdMedidorDeTanque") IsNot DBNull.Value Then
                        .CdMedidorDeTanque = CInt(dr("CdMedidorDeTanque"))
                    Else
                        .CdMedidorDeTanque = 0
                    End If
                    If dr("CdFazenda") IsNot DBNull.Value Then
                        .CdFazenda = CInt(dr("CdFazenda"))
                    Else
                        .CdFazenda = 0
                    End If
                    If dr("CdPessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("CdPessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("DsFormatoData") IsNot DBNull.Value Then
                        .DsFormatoData = CStr(dr("DsFormatoData"))
                    Else
                        .DsFormatoData = String.Empty
                    End If
                    If dr("HrUltimoAcesso") IsNot DBNull.Value Then
                        .HrUltimoAcesso = CStr(dr("HrUltimoAcesso"))
                    Else
                        .HrUltimoAcesso = String.Empty
                    End If
                    If dr("IdBD") IsNot DBNull.Value Then
                        .IdBD = CInt(dr("IdBD"))
                    Else
                        .IdBD = 0
                    End If
                    If dr("IdDispositivo") IsNot DBNull.Value Then
                        .IdDispositivo = CInt(dr("IdDispositivo"))
                    Else
                        .IdDispositivo = 0
                    End If
                    If dr("IdModuloSistema") IsNot DBNull.Value Then
                        .IdModuloSistema = CInt(dr("IdModuloSistema"))
                    Else
                        .IdModuloSistema = 0
                    End If
                    If dr("IdPosto") IsNot DBNull.Value Then
                        .IdPosto = CInt(dr("IdPosto"))
                    Else
                        .IdPosto = 0
                    End If
                    If dr("IdUsuarioExterno") IsNot DBNull.Value Then
                        .IdUsuarioExterno = CInt(dr("IdUsuarioExterno"))
                    Else
                        .IdUsuarioExterno = 0
                    End If
                    If dr("NoTipoConexao") IsNot DBNull.Value Then
                        .NoTipoConexao = CInt(dr("NoTipoConexao"))
                    Else
                        .NoTipoConexao = 0
                    End If
                    If dr("NmDispositivo") IsNot DBNull.Value Then
                        .NmDispositivo = CStr(dr("NmDispositivo"))
                    Else
                        .NmDispositivo = String.Empty
                    End If
                    If dr("DsSerie") IsNot DBNull.Value Then
                        .DsSerie = CStr(dr("DsSerie"))
                    Else
                        .DsSerie = String.Empty
                    End If
                    If dr("DsCPF") IsNot DBNull.Value Then
                        .DsCPF = CStr(dr("DsCPF"))
                    Else
                        .DsCPF = String.Empty
                    End If
                    If dr("DsTelefone") IsNot DBNull.Value Then
                        .DsTelefone = CStr(dr("DsTelefone"))
                    Else
                        .DsTelefone = String.Empty
                    End If
                    If dr("NoTipoBD") IsNot DBNull.Value Then
                        .NoTipoBD = CStr(dr("NoTipoBD"))
                    Else
                        .NoTipoBD = String.Empty
                    End If
                    If dr("NmBD") IsNot DBNull.Value Then
                        .NmBD = CStr(dr("NmBD"))
                    Else
                        .NmBD = String.Empty
                    End If
                    If dr("NmEstanciaBD") IsNot DBNull.Value Then
                        .NmEstanciaBD = CStr(dr("NmEstanciaBD"))
                    Else
                        .NmEstanciaBD = String.Empty
                    End If
                    If dr("DsConexao") IsNot DBNull.Value Then
                        .DsConexao = CStr(dr("DsConexao"))
                    Else
                        .DsConexao = String.Empty
                    End If
                    If dr("IdClienteBd") IsNot DBNull.Value Then
                        .IdClienteBD = CInt(dr("IdClienteBD"))
                    Else
                        .IdClienteBD = 0
                    End If
                    If dr("NmFantasiaClienteBD") IsNot DBNull.Value Then
                        .NmFantasiaClienteBD = CStr(dr("NmFantasiaClienteBD"))
                    Else
                        .NmFantasiaClienteBD = String.Empty
                    End If
                    If dr("ClienteBDNmApelido") IsNot DBNull.Value Then
                        .ClienteBDNmApelido = CStr(dr("ClienteBDNmApelido"))
                    Else
                        .ClienteBDNmApelido = String.Empty
                    End If
                    If dr("ClienteBDNoInterface") IsNot DBNull.Value Then
                        .ClienteBDNoInterface = CInt(dr("ClienteBDNoInterface"))
                    Else
                        .ClienteBDNoInterface = 0
                    End If
                    If dr("IdServicoWeb") IsNot DBNull.Value Then
                        .IdServicoWeb = CInt(dr("IdServicoWeb"))
                    Else
                        .IdServicoWeb = 0
                    End If
                    If dr("DsUrlServicoWeb") IsNot DBNull.Value Then
                        .DsUrlServicoWeb = CStr(dr("DsUrlServicoWeb"))
                    Else
                        .DsUrlServicoWeb = String.Empty
                    End If
                    If dr("ClienteServicoWebNoInterface") IsNot DBNull.Value Then
                        .ClienteServicoWebNoInterface = CInt(dr("ClienteServicoWebNoInterface"))
                    Else
                        .ClienteServicoWebNoInterface = 0
                    End If
                    If dr("ClienteServicoWebNmApelido") IsNot DBNull.Value Then
                        .ClienteServicoWebNmApelido = CStr(dr("ClienteServicoWebNmApelido"))
                    Else
                        .ClienteServicoWebNmApelido = String.Empty
                    End If
                    If dr("NmModuloSistema") IsNot DBNull.Value Then
                        .NmModuloSistema = CStr(dr("NmModuloSistema"))
                    Else
                        .NmModuloSistema = String.Empty
                    End If
                    If dr("NoLocalidadeBD") IsNot DBNull.Value Then
                        .NoLocalidadeBD = CStr(dr("NoLocalidadeBD"))
                    Else
                        .NoLocalidadeBD = 0
                    End If
                    If dr("NmServicoWeb") IsNot DBNull.Value Then
                        .NmServicoWeb = CStr(dr("NmServicoWeb"))
                    Else
                        .NmServicoWeb = String.Empty
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally

            'fecha a conexao com o banco de dados
            BDados.FecharConexao()

            'se for mapeado fecha o objeto
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try
        ' Nothing means no row came back for that id, so callers must check for it before using
        ' the result.
        Return ConexaoBO
    End Function

    'LISTA
    Friend Function _consultar(Optional ByVal IdConexao As Integer = 0,
                               Optional ByVal IdClienteBD As Integer = 0,
                               Optional ByVal IdClienteServicoWeb As Integer = 0,
                               Optional ByVal CdCnpjOucCpf As String = "",
                               Optional ByVal DsSerie As String = "",
                               Optional ByVal DsCPF As String = "",
                               Optional ByVal IdDispositivo As Integer = 0,
                               Optional ByVal IdUsuarioExterno As Integer = 0,
                               Optional ByVal IdModuloSistema As Integer = 0,
                               Optional ByVal IdBD As Integer = 0,
                               Optional ByVal NoTipoConexao As Integer = 0,
                               Optional ByVal NmDispositivo As String = "",
                               Optional ByVal NmFantasiaClienteBD As String = "") As List(Of ConexaoBO)

        ' _consultar is the Friend counterpart of Consultar, with the same permission check and
        ' row mapping. It has no DsTelefone parameter and always sends an empty string in that
        ' position of the DAL call. IncluirConexaoTeste calls it with only IdConexao set, leaving
        ' every other filter at its default.
        Dim ConexaoBOLista As List(Of ConexaoBO)

        Dim ConexaoDAO As IConexaoDAL = FabricaDeDados.FabricarConexaoDAL
        Dim dr As DbDataReader = Nothing

        'Objeto de retorno
        ConexaoBOLista = New List(Of ConexaoBO)

        ' The DAL call below lists its arguments in the same order as the one in Consultar, so the
        ' literal empty string sits where Consultar passes DsTelefone. Adding a parameter means
        ' keeping both call sites aligned.
        Try
            BDados.AbrirConexao()

            'verifica se o usuario tem permissão de ...
            If Not (Me._acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'efetua a consulta
            dr = ConexaoDAO._consultar(BDados, IdConexao, IdClienteBD, IdClienteServicoWeb, CdCnpjOucCpf, DsSerie, DsCPF, "", IdDispositivo, IdUsuarioExterno, IdModuloSistema, IdBD, NoTipoConexao, NmDispositivo, NmFantasiaClienteBD)
            ' The mapping matches Consultar column for column, including DsTelefone, which is read
            ' from the result even though it cannot be used as a filter here.
            While dr.Read()

                Dim ConexaoBO As New ConexaoBO(BDados)
                With ConexaoBO
                    If dr("IdConexao") IsNot DBNull.Value Then
                        .IdConexao = CInt(dr("IdConexao"))
                    Else
                        .IdConexao = 0
                    End If
                    If dr("CdAutomacaoBomba") IsNot DBNull.Value Then
                        .CdAutomacaoBomba = CInt(dr("CdAutomacaoBomba"))
                    Else
                        .CdAutomacaoBomba = 0
                    End If
                    If dr("CdMedidorDeTanque") IsNot DBNull.Value Then
                        .CdMedidorDeTanque = CInt(dr("CdMedidorDeTanque"))
                    Else
                        .CdMedidorDeTanque = 0
                    End If
                    If dr("CdFazenda") IsNot DBNull.Value Then
                        .CdFazenda = CInt(dr("CdFazenda"))
                    Else
                        .CdFazenda = 0
                    End If
                    If dr("CdPessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("CdPessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("DsFormatoData") IsNot DBNull.Value Then
                        .DsFormatoData = CStr(dr("DsFormatoData"))
                    Else
                        .DsFormatoData = String.Empty
                    End If
                    If dr("HrUltimoAcesso") IsNot DBNull.Value Then
                        .HrUltimoAcesso = CStr(dr("HrUltimoAcesso"))
                    Else
                        .HrUltimoAcesso = String.Empty
                    End If
                    If dr("IdBD") IsNot DBNull.Value Then
                        .IdBD = CInt(dr("IdBD"))
                    Else
                        .IdBD = 0
                    End If
                    If dr("IdDispositivo") IsNot DBNull.Value Then
                        .IdDispositivo = CInt(dr("IdDispositivo"))
                    Else
                        .IdDispositivo = 0
                    End If
                    If dr("IdModuloSistema") IsNot DBNull.Value Then
                        .IdModuloSistema = CInt(dr("IdModuloSistema"))
                    Else
                        .IdModuloSistema = 0
                    End If
                    If dr("IdPosto") IsNot DBNull.Value Then
                        .IdPosto = CInt(dr("IdPosto"))
                    Else
                        .IdPosto = 0
                    End If
                    If dr("IdUsuarioExterno") IsNot DBNull.Value Then
                        .IdUsuarioExterno = CInt(dr("IdUsuarioExterno"))
                    Else
                        .IdUsuarioExterno = 0
                    End If
                    If dr("NoTipoConexao") IsNot DBNull.Value Then
                        .NoTipoConexao = CInt(dr("NoTipoConexao"))
                    Else
                        .NoTipoConexao = 0
                    End If
                    If dr("NmDispositivo") IsNot DBNull.Value Then
                        .NmDispositivo = CStr(dr("NmDispositivo"))
                    Else
                        .NmDispositivo = String.Empty
                    End If
                    If dr("DsSerie") IsNot DBNull.Value Then
                        .DsSerie = CStr(dr("DsSerie"))
                    Else
                        .DsSerie = String.Empty
                    End If
                    If dr("DsCPF") IsNot DBNull.Value Then
                        .DsCPF = CStr(dr("DsCPF"))
                    Else
                        .DsCPF = String.Empty
                    End If
                    If dr("DsTelefone") IsNot DBNull.Value Then
                        .DsTelefone = CStr(dr("DsTelefone"))
                    Else
                        .DsTelefone = String.Empty
                    End If
                    If dr("NoTipoBD") IsNot DBNull.Value Then
                        .NoTipoBD = CStr(dr("NoTipoBD"))
                    Else
                        .NoTipoBD = String.Empty
                    End If
                    If dr("NmBD") IsNot DBNull.Value Then
                        .NmBD = CStr(dr("NmBD"))
                    Else
                        .NmBD = String.Empty
                    End If
                    If dr("NmEstanciaBD") IsNot DBNull.Value Then
                        .NmEstanciaBD = CStr(dr("NmEstanciaBD"))
                    Else
                        .NmEstanciaBD = String.Empty
                    End If
                    If dr("DsConexao") IsNot DBNull.Value Then
                        .DsConexao = CStr(dr("DsConexao"))
                    Else
                        .DsConexao = String.Empty
                    End If
                    If dr("IdClienteBd") IsNot DBNull.Value Then
                        .IdClienteBD = CInt(dr("IdClienteBD"))
                    Else
                        .IdClienteBD = 0
                    End If
                    If dr("NmFantasiaClienteBD") IsNot DBNull.Value Then
                        .NmFantasiaClienteBD = CStr(dr("NmFantasiaClienteBD"))
                    Else
                        .NmFantasiaClienteBD = String.Empty
                    End If
                    If dr("ClienteBDNmApelido") IsNot DBNull.Value Then
                        .ClienteBDNmApelido = CStr(dr("ClienteBDNmApelido"))
                    Else
                        .ClienteBDNmApelido = String.Empty
                    End If
                    If dr("ClienteBDNoInterface") IsNot DBNull.Value Then
                        .ClienteBDNoInterface = CInt(dr("ClienteBDNoInterface"))
                    Else
                        .ClienteBDNoInterface = 0
                    End If
                    If dr("IdServicoWeb") IsNot DBNull.Value Then
                        .IdServicoWeb = CInt(dr("IdServicoWeb"))
                    Else
                        .IdServicoWeb = 0
                    End If
                    If dr("DsUrlServicoWeb") IsNot DBNull.Value Then
                        .DsUrlServicoWeb = CStr(dr("DsUrlServicoWeb"))
                    Else
                        .DsUrlServicoWeb = String.Empty
                    End If
                    If dr("ClienteServicoWebNoInterface") IsNot DBNull.Value Then
                        .ClienteServicoWebNoInterface = CInt(dr("ClienteServicoWebNoInterface"))
                    Else
                        .ClienteServicoWebNoInterface = 0
                    End If
                    If dr("ClienteServicoWebNmApelido") IsNot DBNull.Value Then
                        .ClienteServicoWebNmApelido = CStr(dr("ClienteServicoWebNmApelido"))
                    Else
                        .ClienteServicoWebNmApelido = String.Empty
                    End If
                    If dr("NmModuloSistema") IsNot DBNull.Value Then
                        .NmModuloSistema = CStr(dr("NmModuloSistema"))
                    Else
                        .NmModuloSistema = String.Empty
                    End If
                    If dr("NoLocalidadeBD") IsNot DBNull.Value Then
                        .NoLocalidadeBD = CStr(dr("NoLocalidadeBD"))
                    Else
                        .NoLocalidadeBD = 0
                    End If
                    If dr("NmServicoWeb") IsNot DBNull.Value Then
                        .NmServicoWeb = CStr(dr("NmServicoWeb"))
                    Else
                        .NmServicoWeb = String.Empty
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Objects are appended in reader order, so the list order is the order the DAL
                ' query returns.
                ConexaoBOLista.Add(ConexaoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally

            'fecha a conexao
            BDados.FecharConexao()

            'se for mapeado fecha o objeto
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try
        ' Returns the complete list or throws. IncluirConexaoTeste hands this list directly to its
        ' own caller.
        Return ConexaoBOLista
    End Function

    'objeto
    Friend Function _obter(ByRef IdConexao As Integer) As ConexaoBO

        ' _obter is the Friend copy of Obter: the same zero-id rejection, the same Consultar
        ' permission check and the same single-row mapping, returning Nothing when no row comes
        ' back.
        If IdConexao = 0 Then
            Throw New Exception("Erro na consulta da Conexao, não foi informado o código para pesquisa")
        End If

        Dim ConexaoDAO As IConexaoDAL = FabricaDeDados.FabricarConexaoDAL

        Dim dr As DbDataReader = Nothing

        'Objeto de retorno
        Dim ConexaoBO As ConexaoBO = Nothing

        Try
            BDados.AbrirConexao()

            'verifica se o usuario tem permissão de ...
            If Not (Me._acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'efetua a consulta
            dr = ConexaoDAO._obter(BDados, IdConexao)
            ' As in Obter, only the first row matters, and any further rows are left unread when
            ' the reader is closed.
            If dr.Read() Then

                ConexaoBO = New ConexaoBO(BDados)
                With ConexaoBO
                    If dr("IdConexao") IsNot DBNull.Value Then
                        .IdConexao = CInt(dr("IdConexao"))
                    Else
                        .IdConexao = 0
                    End If
                    If dr("CdAutomacaoBomba") IsNot DBNull.Value Then
                        .CdAutomacaoBomba = CInt(dr("CdAutomacaoBomba"))
                    Else
                        .CdAutomacaoBomba = 0
                    End If
                    If dr("CdMedidorDeTanque") IsNot DBNull.Value Then
                        .CdMedidorDeTanque = CInt(dr("CdMedidorDeTanque"))
                    Else
                        .CdMedidorDeTanque = 0
                    End If
                    If dr("CdFazenda") IsNot DBNull.Value Then
                        .CdFazenda = CInt(dr("CdFazenda"))
                    Else
                        .CdFazenda = 0
                    End If
                    If dr("CdPessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("CdPessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("DsFormatoData") IsNot DBNull.Value Then
                        .DsFormatoData = CStr(dr("DsFormatoData"))
                    Else
                        .DsFormatoData = String.Empty
                    End If
                    If dr("HrUltimoAcesso") IsNot DBNull.Value Then
                        .HrUltimoAcesso = CStr(dr("HrUltimoAcesso"))
                    Else
                        .HrUltimoAcesso = String.Empty
                    End If
                    If dr("IdBD") IsNot DBNull.Value Then
                        .IdBD = CInt(dr("IdBD"))
                    Else
                        .IdBD = 0
                    End If
                    If dr("IdDispositivo") IsNot DBNull.Value Then
                        .IdDispositivo = CInt(dr("IdDispositivo"))
                    Else
                        .IdDispositivo = 0
                    End If
                    If dr("IdModuloSistema") IsNot DBNull.Value Then
                        .IdModuloSistema = CInt(dr("IdModuloSistema"))
                    Else
                        .IdModuloSistema = 0
                    End If
                    If dr("IdPosto") IsNot DBNull.Value Then
                        .IdPosto = CInt(dr("IdPosto"))
                    Else
                        .IdPosto = 0
                    End If
                    If dr("IdUsuarioExterno") IsNot DBNull.Value Then
                        .IdUsuarioExterno = CInt(dr("IdUsuarioExterno"))
                    Else
                        .IdUsuarioExterno = 0
                    End If
                    If dr("NoTipoConexao") IsNot DBNull.Value Then
                        .NoTipoConexao = CInt(dr("NoTipoConexao"))
                    Else
                        .NoTipoConexao = 0
                    End If
                    If dr("NmDispositivo") IsNot DBNull.Value Then
                        .NmDispositivo = CStr(dr("NmDispositivo"))
                    Else
                        .NmDispositivo = String.Empty
                    End If
                    If dr("DsSerie") IsNot DBNull.Value Then
                        .DsSerie = CStr(dr("DsSerie"))
                    Else
                        .DsSerie = String.Empty
                    End If
                    If dr("DsCPF") IsNot DBNull.Value Then
                        .DsCPF = CStr(dr("DsCPF"))
                    Else
                        .DsCPF = String.Empty
                    End If
                    If dr("DsTelefone") IsNot DBNull.Value Then
                        .DsTelefone = CStr(dr("DsTelefone"))
                    Else
                        .DsTelefone = String.Empty
                    End If
                    If dr("NoTipoBD") IsNot DBNull.Value Then
                        .NoTipoBD = CStr(dr("NoTipoBD"))
                    Else
                        .NoTipoBD = String.Empty
                    End If
                    If dr("NmBD") IsNot DBNull.Value Then
                        .NmBD = CStr(dr("NmBD"))
                    Else
                        .NmBD = String.Empty
                    End If
                    If dr("NmEstanciaBD") IsNot DBNull.Value Then
                        .NmEstanciaBD = CStr(dr("NmEstanciaBD"))
                    Else
                        .NmEstanciaBD = String.Empty
                    End If
                    If dr("DsConexao") IsNot DBNull.Value Then
                        .DsConexao = CStr(dr("DsConexao"))
                    Else
                        .DsConexao = String.Empty
                    End If
                    If dr("IdClienteBd") IsNot DBNull.Value Then
                        .IdClienteBD = CInt(dr("IdClienteBD"))
                    Else
                        .IdClienteBD = 0
                    End If
                    If dr("NmFantasiaClienteBD") IsNot DBNull.Value Then
                        .NmFantasiaClienteBD = CStr(dr("NmFantasiaClienteBD"))
                    Else
                        .NmFantasiaClienteBD = String.Empty
                    End If
                    If dr("ClienteBDNmApelido") IsNot DBNull.Value Then
                        .ClienteBDNmApelido = CStr(dr("ClienteBDNmApelido"))
                    Else
                        .ClienteBDNmApelido = String.Empty
                    End If
                    If dr("ClienteBDNoInterface") IsNot DBNull.Value Then
                        .ClienteBDNoInterface = CInt(dr("ClienteBDNoInterface"))
                    Else
                        .ClienteBDNoInterface = 0
                    End If
                    If dr("IdServicoWeb") IsNot DBNull.Value Then
                        .IdServicoWeb = CInt(dr("IdServicoWeb"))
                    Else
                        .IdServicoWeb = 0
                    End If
                    If dr("DsUrlServicoWeb") IsNot DBNull.Value Then
                        .DsUrlServicoWeb = CStr(dr("DsUrlServicoWeb"))
                    Else
                        .DsUrlServicoWeb = String.Empty
                    End If
                    If dr("ClienteServicoWebNoInterface") IsNot DBNull.Value Then
                        .ClienteServicoWebNoInterface = CInt(dr("ClienteServicoWebNoInterface"))
                    Else
                        .ClienteServicoWebNoInterface = 0
                    End If
                    If dr("ClienteServicoWebNmApelido") IsNot DBNull.Value Then
                        .ClienteServicoWebNmApelido = CStr(dr("ClienteServicoWebNmApelido"))
                    Else
                        .ClienteServicoWebNmApelido = String.Empty
                    End If
                    If dr("NmModuloSistema") IsNot DBNull.Value Then
                        .NmModuloSistema = CStr(dr("NmModuloSistema"))
                    Else
                        .NmModuloSistema = String.Empty
                    End If
                    If dr("NoLocalidadeBD") IsNot DBNull.Value Then
                        .NoLocalidadeBD = CStr(dr("NoLocalidadeBD"))
                    Else
                        .NoLocalidadeBD = 0
                    End If
                    If dr("NmServicoWeb") IsNot DBNull.Value Then
                        .NmServicoWeb = CStr(dr("NmServicoWeb"))
                    Else
                        .NmServicoWeb = String.Empty
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally

            'fecha a conexao com o banco de dados
            BDados.FecharConexao()

            'se for mapeado fecha o objeto
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try
        Return ConexaoBO
    End Function

    'lista
    Public Sub Salvar(ByRef ConexaoBO As List(Of ConexaoBO))
        ' Salvar saves the objects in the list that report changes, all within one new
        ' transaction. If any _salvar throws, the scope is disposed without Complete, which rolls
        ' back the transaction. An empty list, or one with no changed objects, completes a
        ' transaction with no work in it.
        Try
            BDados.AbrirConexao()

            'verifica se o usuario tem permissão de ...
            If Not (Me._acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The handle is closed after the permission check and opened again inside the
            ' TransactionScope below, so that the opening happens while the scope is the ambient
            ' transaction.
            BDados.FecharConexao()
            'inicio da transacao
            Using td As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' RequiresNew, set on the scope above, starts a transaction of its own even when
                ' the caller is already inside one. Committing or rolling back here therefore does
                ' not depend on the caller's transaction.
                BDados.AbrirConexao()

                ' The loop walks the list passed in and does not add, remove or replace its items.
                For Each Conexao As ConexaoBO In ConexaoBO
                    ' Objects whose FoiAtualizado is False are skipped entirely: they are neither
                    ' rebound to BDados nor saved.
                    If Conexao.FoiAtualizado Then
                        ' Rebinding makes each object use this controller's handle, which was
                        ' opened inside the scope, whatever handle the object was created with.
                        Conexao.DefinirBDados(BDados)
                        Conexao._salvar()
                    End If
                Next

                ' Complete is reached only when every _salvar returned normally. The transaction
                ' commits when the Using block disposes the scope after this call.
                td.Complete()
                'final da transação
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the handle even when the permission check or a save throws. On the success
            ' path it closes the handle that was reopened inside the scope.
            BDados.FecharConexao()
        End Try
    End Sub

    'objeto
    Public Sub Salvar(ByRef ConexaoBO As ConexaoBO)
        ' The single-object Salvar uses the same permission check and transaction steps as the
        ' list overload, but saves the object unconditionally, without looking at FoiAtualizado.
        Try
            BDados.AbrirConexao()

            'verifica se o usuario tem permissão de ...
            If Not (Me._acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            'inicio da transacao
            Using td As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' A Nothing argument throws a NullReferenceException here, inside the scope, so
                ' Complete is never reached.
                ConexaoBO.DefinirBDados(BDados)
                ConexaoBO._salvar()
                ' The commit depends only on _salvar returning normally, since it is the only
                ' write in this scope.
                td.Complete()
                'final da transação
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Novo checks the Incluir permission and returns an empty ConexaoBO bound to BDados. Nothing
    ''' is written; the object reaches the database only when it is passed to Incluir or Salvar.
    ''' </summary>
    Public Function Novo() As ConexaoBO

        Try
            BDados.AbrirConexao()

            'verifica se o usuario tem permissão de ...
            If Not (Me._acessoPermitido("Incluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The Finally block still runs after this Return, so the handle is closed before the
            ' caller receives the object.
            Return New ConexaoBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Incluir writes one new connection after the Incluir permission check, without a
    ''' TransactionScope of its own. It returns the Integer produced by _incluir.
    ''' </summary>
    Public Function Incluir(ByRef Conexao As ConexaoBO) As Integer
        Try
            BDados.AbrirConexao()

            'verifica se o usuario tem permissão de ...
            If Not (Me._acessoPermitido("Incluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The object is rebound to this controller's open handle before the insert, whichever
            ' handle it was created with, for example one coming from Novo.
            Conexao.DefinirBDados(BDados)
            ' The return value is computed before Finally closes the handle, so the caller gets
            ' the result of the insert.
            Return Conexao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Alterar updates one connection after the Alterar permission check, also without a
    ''' TransactionScope. Unlike the list Salvar, it calls _alterar regardless of FoiAtualizado.
    ''' </summary>
    Public Sub Alterar(ByRef Conexao As ConexaoBO)
        Try
            BDados.AbrirConexao()

            'verifica se o usuario tem permissão de ...
            If Not (Me._acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Conexao.DefinirBDados(BDados)
            Conexao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    'lista
    Public Sub Excluir(ByRef ConexaoBO As List(Of ConexaoBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Excluir deletes every object in the list inside one new transaction, with no
        ' FoiAtualizado filter. If any _excluir throws, Complete is skipped and disposing the
        ' scope rolls back the transaction.
        Try
            BDados.AbrirConexao()

            'verifica se o usuario tem permissão de ...
            If Not (Me._acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' As in Salvar, the handle is closed here so that it is opened again while the new
            ' scope is ambient.
            BDados.FecharConexao()
            'inicio da transacao
            Using td As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Each object is rebound to the handle reopened inside the scope before its delete
                ' runs.
                For Each Conexao As ConexaoBO In ConexaoBO
                    Conexao.DefinirBDados(BDados)
                    Conexao._excluir()
                Next
                ' Reached only after every delete returned normally. A list of ten with a failure
                ' on the third commits nothing.
                td.Complete()
                'final da transação
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    'objeto
    Public Sub Excluir(ByRef ConexaoBO As ConexaoBO, Optional ByVal IcSincronizando As Boolean = False)
        ' The single-object Excluir follows the same sequence: permission check on an open handle,
        ' close, reopen inside a new RequiresNew scope, delete, then Complete.
        Try
            BDados.AbrirConexao()

            'verifica se o usuario tem permissão de ...
            If Not (Me._acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            'inicio da transacao
            Using td As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' A Nothing argument throws here, inside the scope, so nothing is committed.
                ConexaoBO.DefinirBDados(BDados)
                ConexaoBO._excluir()
                td.Complete()
                'final da transação
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an action name to one permission flag of the current user's group. It fetches the user
    ''' through Contexto using BDados and _usuarioVO, then fetches the group by the user's
    ''' IdGrupoUsuario, so BDados must be open first, as every caller here ensures. For example,
    ''' 'Alterar' returns the group's ConexaoAlterar value, and 'Imprimir' returns True for any
    ''' user.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' False is only the starting value: every branch of the Select below either assigns the
        ' flag or throws, so this default is never what is returned.
        Dim icAcessoPermitido As Boolean = False

        Dim _usuarioBO As UsuarioBO
        Dim _grupoUsuarioBO As GrupoUsuarioBO

        _usuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        ' Both lookups run on every call, so each guarded method costs two Contexto lookups before
        ' its own query.
        _grupoUsuarioBO = Contexto._obterGrupoUsuario(BDados,
                                                      _usuarioBO.IdGrupoUsuario)

        ' The callers in this class pass only Consultar, Incluir, Alterar and Excluir.
        Select Case dsMetodo

            Case "Consultar"
                icAcessoPermitido = _grupoUsuarioBO.ConexaoConsultar
            Case "Incluir"
                icAcessoPermitido = _grupoUsuarioBO.ConexaoIncluir
            Case "Alterar"
                icAcessoPermitido = _grupoUsuarioBO.ConexaoAlterar
            Case "Excluir"
                icAcessoPermitido = _grupoUsuarioBO.ConexaoExcluir
            ' 'Imprimir' grants access without reading the group's flags, although the user and
            ' group have already been loaded above.
            Case "Imprimir"
                icAcessoPermitido = True

            ' Any other name throws instead of returning False, so a misspelled action name in a
            ' caller surfaces as an error naming that action rather than as a silent denial.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo " &
                                                               " : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return icAcessoPermitido
    End Function
    ''' <summary>
    ''' ConsultarConexao queries through a different DAL method, _consultarConexao, with its own
    ''' filter set, including IdCliente and DsCNPJ. It performs no _acessoPermitido check, so any
    ''' holder of an instance can run it. Its mapping also differs: it reads CdCnpjOucCpf and
    ''' IdClienteServicoWeb, which the other read methods leave unset, and it does not read
    ''' DsTelefone.
    ''' </summary>
    Public Function ConsultarConexao(Optional ByVal IdCliente As Integer = 0,
                                     Optional ByVal IdDispositivo As Integer = 0,
                                     Optional ByVal IdModuloSistema As Integer = 0,
                                     Optional ByVal IdConexao As Integer = 0,
                                     Optional ByVal NmDispositivo As String = "",
                                     Optional ByVal DsSerie As String = "",
                                     Optional ByVal DsCPF As String = "",
                                     Optional ByVal DsCNPJ As String = "") As List(Of ConexaoBO)

        Dim ConexaoBOLista As List(Of ConexaoBO)

        Dim ConexaoDAO As IConexaoDAL = FabricaDeDados.FabricarConexaoDAL
        Dim dr As DbDataReader = Nothing

        'Objeto de retorno
        ConexaoBOLista = New List(Of ConexaoBO)

        Try
            ' Only the handle is opened here; unlike Consultar, no user or group lookups happen
            ' before the query.
            BDados.AbrirConexao()

            'efetua a consulta
            dr = ConexaoDAO._consultarConexao(BDados,
                                              IdCliente,
                                              IdDispositivo,
                                              IdModuloSistema,
                                              IdConexao,
                                              NmDispositivo,
                                              DsSerie,
                                              DsCPF,
                                              DsCNPJ)
            ' Each row becomes one ConexaoBO, and an empty result returns an empty list.
            While dr.Read()

                Dim ConexaoBO As New ConexaoBO(BDados)
                With ConexaoBO
                    If dr("IdConexao") IsNot DBNull.Value Then
                        .IdConexao = CInt(dr("IdConexao"))
                    Else
                        .IdConexao = 0
                    End If
                    If dr("CdAutomacaoBomba") IsNot DBNull.Value Then
                        .CdAutomacaoBomba = CInt(dr("CdAutomacaoBomba"))
                    Else
                        .CdAutomacaoBomba = 0
                    End If
                    If dr("CdMedidorDeTanque") IsNot DBNull.Value Then
                        .CdMedidorDeTanque = CInt(dr("CdMedidorDeTanque"))
                    Else
                        .CdMedidorDeTanque = 0
                    End If
                    If dr("CdFazenda") IsNot DBNull.Value Then
                        .CdFazenda = CInt(dr("CdFazenda"))
                    Else
                        .CdFazenda = 0
                    End If
                    If dr("CdPessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("CdPessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("DsFormatoData") IsNot DBNull.Value Then
                        .DsFormatoData = CStr(dr("DsFormatoData"))
                    Else
                        .DsFormatoData = String.Empty
                    End If
                    If dr("HrUltimoAcesso") IsNot DBNull.Value Then
                        .HrUltimoAcesso = CStr(dr("HrUltimoAcesso"))
                    Else
                        .HrUltimoAcesso = String.Empty
                    End If
                    If dr("IdBD") IsNot DBNull.Value Then
                        .IdBD = CInt(dr("IdBD"))
                    Else
                        .IdBD = 0
                    End If
                    If dr("IdDispositivo") IsNot DBNull.Value Then
                        .IdDispositivo = CInt(dr("IdDispositivo"))
                    Else
                        .IdDispositivo = 0
                    End If
                    If dr("IdModuloSistema") IsNot DBNull.Value Then
                        .IdModuloSistema = CInt(dr("IdModuloSistema"))
                    Else
                        .IdModuloSistema = 0
                    End If
                    If dr("IdPosto") IsNot DBNull.Value Then
                        .IdPosto = CInt(dr("IdPosto"))
                    Else
                        .IdPosto = 0
                    End If
                    If dr("IdUsuarioExterno") IsNot DBNull.Value Then
                        .IdUsuarioExterno = CInt(dr("IdUsuarioExterno"))
                    Else
                        .IdUsuarioExterno = 0
                    End If
                    If dr("NoTipoConexao") IsNot DBNull.Value Then
                        .NoTipoConexao = CInt(dr("NoTipoConexao"))
                    Else
                        .NoTipoConexao = 0
                    End If
                    If dr("NmDispositivo") IsNot DBNull.Value Then
                        .NmDispositivo = CStr(dr("NmDispositivo"))
                    Else
                        .NmDispositivo = String.Empty
                    End If
                    If dr("DsSerie") IsNot DBNull.Value Then
                        .DsSerie = CStr(dr("DsSerie"))
                    Else
                        .DsSerie = String.Empty
                    End If
                    If dr("DsCPF") IsNot DBNull.Value Then
                        .DsCPF = CStr(dr("DsCPF"))
                    Else
                        .DsCPF = String.Empty
                    End If
                    If dr("NoTipoBD") IsNot DBNull.Value Then
                        .NoTipoBD = CStr(dr("NoTipoBD"))
                    Else
                        .NoTipoBD = String.Empty
                    End If
                    If dr("NmBD") IsNot DBNull.Value Then
                        .NmBD = CStr(dr("NmBD"))
                    Else
                        .NmBD = String.Empty
                    End If
                    If dr("NmEstanciaBD") IsNot DBNull.Value Then
                        .NmEstanciaBD = CStr(dr("NmEstanciaBD"))
                    Else
                        .NmEstanciaBD = String.Empty
                    End If
                    If dr("DsConexao") IsNot DBNull.Value Then
                        .DsConexao = CStr(dr("DsConexao"))
                    Else
                        .DsConexao = String.Empty
                    End If
                    If dr("IdClienteBD") IsNot DBNull.Value Then
                        .IdClienteBD = CInt(dr("IdClienteBD"))
                    Else
                        .IdClienteBD = 0
                    End If
                    If dr("NmFantasiaClienteBD") IsNot DBNull.Value Then
                        .NmFantasiaClienteBD = CStr(dr("NmFantasiaClienteBD"))
                    Else
                        .NmFantasiaClienteBD = String.Empty
                    End If
                    If dr("ClienteBDNmApelido") IsNot DBNull.Value Then
                        .ClienteBDNmApelido = CStr(dr("ClienteBDNmApelido"))
                    Else
                        .ClienteBDNmApelido = String.Empty
                    End If
                    If dr("ClienteBDNoInterface") IsNot DBNull.Value Then
                        .ClienteBDNoInterface = CInt(dr("ClienteBDNoInterface"))
                    Else
                        .ClienteBDNoInterface = 0
                    End If
                    ' Only this method copies CdCnpjOucCpf from the result, so objects from
                    ' Consultar, Obter or ObterConexaoPeloContaPortalCliente keep whatever value
                    ' ConexaoBO starts with for that property.
                    If dr("CdCnpjOucCpf") IsNot DBNull.Value Then
                        .CdCnpjOucCpf = CStr(dr("CdCnpjOucCpf"))
                    Else
                        .CdCnpjOucCpf = String.Empty
                    End If
                    If dr("IdServicoWeb") IsNot DBNull.Value Then
                        .IdServicoWeb = CInt(dr("IdServicoWeb"))
                    Else
                        .IdServicoWeb = 0
                    End If
                    If dr("DsUrlServicoWeb") IsNot DBNull.Value Then
                        .DsUrlServicoWeb = CStr(dr("DsUrlServicoWeb"))
                    Else
                        .DsUrlServicoWeb = String.Empty
                    End If
                    If dr("ClienteServicoWebNoInterface") IsNot DBNull.Value Then
                        .ClienteServicoWebNoInterface = CInt(dr("ClienteServicoWebNoInterface"))
                    Else
                        .ClienteServicoWebNoInterface = 0
                    End If
                    If dr("ClienteServicoWebNmApelido") IsNot DBNull.Value Then
                        .ClienteServicoWebNmApelido = CStr(dr("ClienteServicoWebNmApelido"))
                    Else
                        .ClienteServicoWebNmApelido = String.Empty
                    End If
                    If dr("NmModuloSistema") IsNot DBNull.Value Then
                        .NmModuloSistema = CStr(dr("NmModuloSistema"))
                    Else
                        .NmModuloSistema = String.Empty
                    End If
                    If dr("NoLocalidadeBD") IsNot DBNull.Value Then
                        .NoLocalidadeBD = CStr(dr("NoLocalidadeBD"))
                    Else
                        .NoLocalidadeBD = 0
                    End If
                    If dr("NmServicoWeb") IsNot DBNull.Value Then
                        .NmServicoWeb = CStr(dr("NmServicoWeb"))
                    Else
                        .NmServicoWeb = String.Empty
                    End If
                    ' IdClienteServicoWeb is likewise mapped only here, so the result of
                    ' _consultarConexao must contain this column while the other queries need not.
                    If dr("IdClienteServicoWeb") IsNot DBNull.Value Then
                        .IdClienteServicoWeb = CInt(dr("IdClienteServicoWeb"))
                    Else
                        .IdClienteServicoWeb = 0
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ConexaoBOLista.Add(ConexaoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally

            'fecha a conexao
            BDados.FecharConexao()

            'se for mapeado fecha o objeto
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try
        ' Returned after the Finally block has closed both the handle and the reader.
        Return ConexaoBOLista
    End Function
    ''' <summary>
    ''' Returns the device name straight from ConexaoDAO._obterNmDispositivo for the given id, with
    ''' no permission check and no mapping. Whatever the DAL returns, including for an unknown id,
    ''' is passed back unchanged.
    ''' </summary>
    Public Function ObterNmDispositivo(ByVal IdDispositivo As Integer) As String
        Dim ConexaoDAO As IConexaoDAL = FabricaDeDados.FabricarConexaoDAL

        Try
            BDados.AbrirConexao()
            ' The string is obtained before Finally runs, so the handle is closed only after the
            ' DAL call has produced its result.
            Return ConexaoDAO._obterNmDispositivo(BDados, IdDispositivo)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' IncluirConexaoTeste creates a connection for a device identified by IMEI. In one new
    ''' transaction it inserts a DispositivoBO, then a BDBO unless IdModuloSistema is 14, then a
    ''' ConexaoBO linking them, and finally reads the new connection back through _consultar. No
    ''' permission is checked before the inserts; the only check happens inside _consultar, after
    ''' the transaction has committed.
    ''' </summary>
    Public Function IncluirConexaoTeste(ByVal IMEI As String,
                                        ByVal IdModuloSistema As Integer) As List(Of ConexaoBO)

        ' All four objects are built with the field _BDados, the same handle this method opens
        ' below.
        Dim _DispositivoBO As New DispositivoBO(_BDados)

        Dim _BDBO As New BDBO(_BDados)
        Dim _ServicoWebBO As New ServicoWebBO(_BDados)
        Dim _ConexaoBO As New ConexaoBO(_BDados)

        ' IdBD keeps its Integer default of 0 when the database record is skipped. That 0 is never
        ' assigned to the connection, because that branch uses the web service fields instead.
        Dim IdDispositivo As Integer
        Dim IdBD As Integer
        Dim IdConexao As Integer

        ' Here the handle is opened before the TransactionScope is created, the reverse of Salvar
        ' and Excluir, which reopen it inside their scope.
        Try

            'abre conexao
            _BDados.AbrirConexao()

            'inicio da transacao
            Using td As New TransactionScope(TransactionScopeOption.RequiresNew)

                'cria um novo dispositivo
                With _DispositivoBO
                    ' Starts the device at id 0. The Integer returned by _incluir is kept as the
                    ' device id and stored on the connection below.
                    .IdDispositivo = 0
                    ' The IMEI string is used both as the device name and as its serial, so both
                    ' fields of the new device carry the same text.
                    .NmDispositivo = IMEI
                    .DsSerie = IMEI
                    'inclue o dispositivo
                    IdDispositivo = ._incluir()
                End With

                ' Only IdModuloSistema 14 skips the database record; any other value, including 0,
                ' creates one.
                If Not (IdModuloSistema = 14) Then
                    'cria um bd
                    With _BDBO
                        .IdBD = 0
                        ' The display name is the IMEI prefixed with 'DEMOSTRACAO ', so IMEI
                        ' '12345' gives 'DEMOSTRACAO 12345'.
                        .NmFantasiaCliente = "DEMOSTRACAO " & IMEI
                        .IdCliente = 33
                        .NoTipoBD = 1
                        .NmBD = "BancoDeDadosDemostracao"
                        .NmEstanciaBD = "203.0.113.10,1500"
                        ' The same connection text is assigned here and again to the connection
                        ' object below. A change to one must be repeated in the other for the two
                        ' records to agree.
                        .DsConexao = "Data Source=203.0.113.10,1500;" &
                                     "Initial Catalog=BancoDeDadosDemostracao;" &
                                     "User ID=usuario;" &
                                     "Password=senha;" &
                                     "Connect Timeout=30"

                        'inclue o bd
                        IdBD = ._incluir()
                    End With
                End If

                'cria uma conexao
                With _ConexaoBO
                    ' The new connection always gets type TiposDeConexao.Desktop and
                    ' CdPessoaUsuaria 1, whatever the module.
                    .IdConexao = 0
                    .IdModuloSistema = IdModuloSistema
                    .NoTipoConexao = TiposDeConexao.Desktop
                    .IdDispositivo = IdDispositivo
                    .CdPessoaUsuaria = 1
                    ' Only one of the two targets is filled. Module 14 gets IdServicoWeb 2 and a
                    ' web service URL, while every other module gets the new IdBD and the
                    ' connection text, so for module 14 IdBD is never set on the connection.
                    If IdModuloSistema = 14 Then
                        .IdServicoWeb = 2
                        .DsUrlServicoWeb = "HTTP://servidor.example/RODOVIARIA.API/"
                    Else
                        .IdBD = IdBD
                        .DsConexao = "Data Source=203.0.113.10,1500;" &
                                 "Initial Catalog=BancoDeDadosDemostracao;" &
                                 "User ID=usuario;" &
                                 "Password=senha;" &
                                 "Connect Timeout=30"
                    End If


                    'inclue a conexao
                    IdConexao = ._incluir()
                End With

                ' The inserts commit together here. If any _incluir throws, Complete is skipped
                ' and disposing the scope rolls back the transaction. The value returned by the
                ' connection's _incluir is the id used for the read-back.
                td.Complete()
                'final da transação
            End Using

            'consulta e retorna conexao
            Return _consultar(IdConexao)

        Catch ex As Exception
            Throw ex
        Finally
            ' After the scope has committed, _consultar(IdConexao) opens and closes the handle
            ' itself and checks the Consultar permission. If that check fails, the exception
            ' propagates but the committed records stay. This Finally then calls FecharConexao on
            ' the handle once more.
            _BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Returns the connections linked to a client portal account, found by
    ''' ConexaoDAO._obterConexaoPeloContaPortalCliente from the account text, after the Consultar
    ''' permission check. Its mapping adds CdClienteNoPosto, which no other read method in this
    ''' class sets, and omits DsTelefone and CdCnpjOucCpf.
    ''' </summary>
    Public Function ObterConexaoPeloContaPortalCliente(ByVal DsContaPortalCliente As String) As List(Of ConexaoBO)

        Dim ConexaoBOLista As List(Of ConexaoBO)

        Dim ConexaoDAO As IConexaoDAL = FabricaDeDados.FabricarConexaoDAL
        Dim dr As DbDataReader = Nothing

        'Objeto de retorno
        ConexaoBOLista = New List(Of ConexaoBO)

        Try
            BDados.AbrirConexao()

            'verifica se o usuario tem permissão de ...
            If Not (Me._acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'efetua a consulta
            dr = ConexaoDAO._obterConexaoPeloContaPortalCliente(BDados, DsContaPortalCliente)
            ' Rows are mapped in the order the DAL returns them. An account with no connections
            ' gives an empty list, not Nothing.
            While dr.Read()

                Dim ConexaoBO As New ConexaoBO(BDados)
                With ConexaoBO
                    If dr("IdConexao") IsNot DBNull.Value Then
                        .IdConexao = CInt(dr("IdConexao"))
                    Else
                        .IdConexao = 0
                    End If
                    If dr("CdAutomacaoBomba") IsNot DBNull.Value Then
                        .CdAutomacaoBomba = CInt(dr("CdAutomacaoBomba"))
                    Else
                        .CdAutomacaoBomba = 0
                    End If
                    If dr("CdMedidorDeTanque") IsNot DBNull.Value Then
                        .CdMedidorDeTanque = CInt(dr("CdMedidorDeTanque"))
                    Else
                        .CdMedidorDeTanque = 0
                    End If
                    If dr("CdFazenda") IsNot DBNull.Value Then
                        .CdFazenda = CInt(dr("CdFazenda"))
                    Else
                        .CdFazenda = 0
                    End If
                    If dr("CdPessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("CdPessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("DsFormatoData") IsNot DBNull.Value Then
                        .DsFormatoData = CStr(dr("DsFormatoData"))
                    Else
                        .DsFormatoData = String.Empty
                    End If
                    If dr("HrUltimoAcesso") IsNot DBNull.Value Then
                        .HrUltimoAcesso = CStr(dr("HrUltimoAcesso"))
                    Else
                        .HrUltimoAcesso = String.Empty
                    End If
                    If dr("IdBD") IsNot DBNull.Value Then
                        .IdBD = CInt(dr("IdBD"))
                    Else
                        .IdBD = 0
                    End If
                    If dr("IdDispositivo") IsNot DBNull.Value Then
                        .IdDispositivo = CInt(dr("IdDispositivo"))
                    Else
                        .IdDispositivo = 0
                    End If
                    If dr("IdModuloSistema") IsNot DBNull.Value Then
                        .IdModuloSistema = CInt(dr("IdModuloSistema"))
                    Else
                        .IdModuloSistema = 0
                    End If
                    If dr("IdPosto") IsNot DBNull.Value Then
                        .IdPosto = CInt(dr("IdPosto"))
                    Else
                        .IdPosto = 0
                    End If
                    If dr("IdUsuarioExterno") IsNot DBNull.Value Then
                        .IdUsuarioExterno = CInt(dr("IdUsuarioExterno"))
                    Else
                        .IdUsuarioExterno = 0
                    End If
                    If dr("NoTipoConexao") IsNot DBNull.Value Then
                        .NoTipoConexao = CInt(dr("NoTipoConexao"))
                    Else
                        .NoTipoConexao = 0
                    End If
                    If dr("NmDispositivo") IsNot DBNull.Value Then
                        .NmDispositivo = CStr(dr("NmDispositivo"))
                    Else
                        .NmDispositivo = String.Empty
                    End If
                    If dr("DsSerie") IsNot DBNull.Value Then
                        .DsSerie = CStr(dr("DsSerie"))
                    Else
                        .DsSerie = String.Empty
                    End If
                    If dr("DsCPF") IsNot DBNull.Value Then
                        .DsCPF = CStr(dr("DsCPF"))
                    Else
                        .DsCPF = String.Empty
                    End If
                    If dr("NoTipoBD") IsNot DBNull.Value Then
                        .NoTipoBD = CStr(dr("NoTipoBD"))
                    Else
                        .NoTipoBD = String.Empty
                    End If
                    If dr("NmBD") IsNot DBNull.Value Then
                        .NmBD = CStr(dr("NmBD"))
                    Else
                        .NmBD = String.Empty
                    End If
                    If dr("NmEstanciaBD") IsNot DBNull.Value Then
                        .NmEstanciaBD = CStr(dr("NmEstanciaBD"))
                    Else
                        .NmEstanciaBD = String.Empty
                    End If
                    If dr("DsConexao") IsNot DBNull.Value Then
                        .DsConexao = CStr(dr("DsConexao"))
                    Else
                        .DsConexao = String.Empty
                    End If
                    If dr("IdClienteBd") IsNot DBNull.Value Then
                        .IdClienteBD = CInt(dr("IdClienteBD"))
                    Else
                        .IdClienteBD = 0
                    End If
                    If dr("NmFantasiaClienteBD") IsNot DBNull.Value Then
                        .NmFantasiaClienteBD = CStr(dr("NmFantasiaClienteBD"))
                    Else
                        .NmFantasiaClienteBD = String.Empty
                    End If
                    If dr("ClienteBDNmApelido") IsNot DBNull.Value Then
                        .ClienteBDNmApelido = CStr(dr("ClienteBDNmApelido"))
                    Else
                        .ClienteBDNmApelido = String.Empty
                    End If
                    If dr("ClienteBDNoInterface") IsNot DBNull.Value Then
                        .ClienteBDNoInterface = CInt(dr("ClienteBDNoInterface"))
                    Else
                        .ClienteBDNoInterface = 0
                    End If
                    If dr("IdServicoWeb") IsNot DBNull.Value Then
                        .IdServicoWeb = CInt(dr("IdServicoWeb"))
                    Else
                        .IdServicoWeb = 0
                    End If
                    If dr("DsUrlServicoWeb") IsNot DBNull.Value Then
                        .DsUrlServicoWeb = CStr(dr("DsUrlServicoWeb"))
                    Else
                        .DsUrlServicoWeb = String.Empty
                    End If
                    If dr("ClienteServicoWebNoInterface") IsNot DBNull.Value Then
                        .ClienteServicoWebNoInterface = CInt(dr("ClienteServicoWebNoInterface"))
                    Else
                        .ClienteServicoWebNoInterface = 0
                    End If
                    If dr("ClienteServicoWebNmApelido") IsNot DBNull.Value Then
                        .ClienteServicoWebNmApelido = CStr(dr("ClienteServicoWebNmApelido"))
                    Else
                        .ClienteServicoWebNmApelido = String.Empty
                    End If
                    If dr("NmModuloSistema") IsNot DBNull.Value Then
                        .NmModuloSistema = CStr(dr("NmModuloSistema"))
                    Else
                        .NmModuloSistema = String.Empty
                    End If
                    If dr("NoLocalidadeBD") IsNot DBNull.Value Then
                        .NoLocalidadeBD = CStr(dr("NoLocalidadeBD"))
                    Else
                        .NoLocalidadeBD = 0
                    End If
                    If dr("NmServicoWeb") IsNot DBNull.Value Then
                        .NmServicoWeb = CStr(dr("NmServicoWeb"))
                    Else
                        .NmServicoWeb = String.Empty
                    End If
                    ' This column must be present in this query's result, while no other query in
                    ' this class is read for it.
                    If dr("CdClienteNoPosto") IsNot DBNull.Value Then
                        .CdClienteNoPosto = CInt(dr("CdClienteNoPosto"))
                    Else
                        .CdClienteNoPosto = 0
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ConexaoBOLista.Add(ConexaoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally

            'fecha a conexao
            BDados.FecharConexao()

            'se for mapeado fecha o objeto
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try
        ' The list reaches the caller only after Finally has closed the handle and the reader.
        Return ConexaoBOLista
    End Function
End Class
