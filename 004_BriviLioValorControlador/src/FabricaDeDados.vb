' Picks the database engine once, then hands out connection strings, connections, BancoDeDados
' objects and DAL implementations for that engine. NoTipoBD resolves the engine type lazily into a
' shared field and keeps it for the life of the process. DsConexaoBDBriviLio reads that field
' directly, so NoTipoBD must have been read before a string is built; ConexaoBriviLio does this.
' Connection strings are decrypted from constants and cut after their first "=". The connection
' and BancoDeDados are cached in shared fields but rebuilt for an empty or "ServidorBriviLio38"
' controller name, and every factory returns either a new SQL Server class or Nothing.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Seguranca
Imports System.Transactions
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Npgsql

''' <summary>
''' All members are Shared, so the cached type, strings, connection and BancoDeDados form one set
''' per application domain, seen by every caller.
''' </summary>
Public Class FabricaDeDados

#Region "Conexao"

    ''' <summary>
    ''' Stays Nothing until BancoDeDadosBriviLio first runs.
    ''' </summary>
    Private Shared _BancoDeDadosBriviLio As BancoDeDados
    ''' <summary>
    ''' 0 means not yet resolved. NoTipoBD fills it on first read and never clears it, while
    ''' DsConexaoBDBriviLio compares against this field directly.
    ''' </summary>
    Private Shared _noTipoBD As TipoBD = 0
    ''' <summary>
    ''' Cache for DsBriviLioConfig. An empty string means not yet decrypted, so a decryption that
    ''' yields empty text is retried on the next read.
    ''' </summary>
    Private Shared _dsBriviLioConfig As String = String.Empty
    ''' <summary>
    ''' Holds the last string built by DsConexaoBDBriviLio. Each call that matches a branch
    ''' overwrites it, and a call that matches none returns it unchanged.
    ''' </summary>
    Private Shared _dsConexaoBDBriviLio As String = String.Empty
    ''' <summary>
    ''' Connection handed out by ConexaoBriviLio; nothing in this class opens it, so callers open
    ''' and close it themselves.
    ''' </summary>
    Private Shared _conexaoBriviLio As DbConnection = Nothing


    Public Shared ReadOnly Property NoTipoBD As TipoBD
        Get
            ' A positive Contexto.NoTipoBD wins, otherwise the SQL Server constant is used.
            ' Example: if Contexto.NoTipoBD is 0 on the first read, the field takes the SQL Server
            ' value, and a later change in Contexto is not seen because the field is no longer 0.
            If _noTipoBD = 0 Then
                If Contexto.NoTipoBD > 0 Then
                    _noTipoBD = Contexto.NoTipoBD
                Else
                    _noTipoBD = CInt(Constante.BDSQLSERVER)
                End If
            End If
            Return _noTipoBD
        End Get
    End Property

    Public Shared ReadOnly Property DsBriviLioConfig As String
        Get
            ' After one non-empty result, later reads skip decryption entirely.
            If _dsBriviLioConfig = String.Empty Then
                ' Unlike DsConexaoBDBriviLio, the decrypted text is returned whole, including any
                ' prefix up to the first "=".
                _dsBriviLioConfig = Cripto.DesCriptografar(Constante.DSCONEXAOBDBYTEONSQLSERVER, Constante.SENHA_CRIPTO)
            End If

            Return FabricaDeDados._dsBriviLioConfig
        End Get
    End Property

    ''' <summary>
    ''' Recomputes the string on every call and stores it in _dsConexaoBDBriviLio. The branch
    ''' depends first on NmControlador and then on the _noTipoBD field, not on the NoTipoBD
    ''' property.
    ''' </summary>
    Public Shared ReadOnly Property DsConexaoBDBriviLio(Optional ByVal NmControlador As String = "") As String
        Get

            ' The controller name "ServidorBriviLio38" selects the card-statement database, regardless
            ' of the configured type: the setting DSCONEXAOBDEXTRATOELETRONICO (prefix stripped as in the
            ' SQL Server branch), else a fixed connection string.
            If NmControlador = "ServidorBriviLio38" AndAlso Constante.DSCONEXAOBDEXTRATOELETRONICO IsNot Nothing Then
                _dsConexaoBDBriviLio = Cripto.DesCriptografar(Constante.DSCONEXAOBDEXTRATOELETRONICO, Constante.SENHA_CRIPTO)
                ' Keeps only the text after the first "="; for example, a decrypted value of
                ' "chave=Server=a;Database=b" becomes "Server=a;Database=b". If there is no "=",
                ' IndexOf gives -1, the start index is 0, and the whole trimmed text is kept.
                _dsConexaoBDBriviLio = _dsConexaoBDBriviLio.Substring(_dsConexaoBDBriviLio.IndexOf("=") + 1).Trim()
            ElseIf NmControlador = "ServidorBriviLio38" Then
                ' Reached only when the encrypted setting is Nothing. The literal is used as is,
                ' with no decryption or trimming, and sets a 60-second connect timeout.
                _dsConexaoBDBriviLio = "Data Source=203.0.113.38,1500;Initial Catalog=ExtratoEletronico;User ID=<usuario>;Password=<senha>;Connect Timeout=60"
            ElseIf _noTipoBD = TipoBD.BDSQLSERVER Then

                ' This branch decrypts again on every call, as does the PostgreSQL branch.
                _dsConexaoBDBriviLio = Cripto.DesCriptografar(Constante.DSCONEXAOBDBYTEONSQLSERVER, Constante.SENHA_CRIPTO)
                _dsConexaoBDBriviLio = _dsConexaoBDBriviLio.Substring(_dsConexaoBDBriviLio.IndexOf("=") + 1).Trim()
            ElseIf _noTipoBD = TipoBD.BDPOSTGRESQL Then
                _dsConexaoBDBriviLio = Cripto.DesCriptografar(Constante.DSCONEXAOBDBYTEONPOSTGRESQL, Constante.SENHA_CRIPTO)
                _dsConexaoBDBriviLio = _dsConexaoBDBriviLio.Substring(_dsConexaoBDBriviLio.IndexOf("=") + 1).Trim()
            End If

            ' If neither the name nor the type matched, for instance while _noTipoBD is still 0,
            ' this returns whatever an earlier call left, which is initially String.Empty.
            Return FabricaDeDados._dsConexaoBDBriviLio
        End Get
    End Property


    ''' <summary>
    ''' DsConexao matters only when a new SQL Server connection is built. It is ignored when the
    ''' cached connection is returned and in the PostgreSQL case.
    ''' </summary>
    Public Shared ReadOnly Property ConexaoBriviLio(Optional ByVal NmControlador As String = "", Optional ByVal DsConexao As String = "") As DbConnection
        Get
            ' The cached connection is reused only when a non-empty controller name other than
            ' "ServidorBriviLio38" is passed. The default empty name, which ObterConexao passes
            ' when called without arguments, always builds a new connection.
            If _conexaoBriviLio Is Nothing OrElse NmControlador = "ServidorBriviLio38" OrElse NmControlador = String.Empty Then
                ' NoTipoBD is read here before DsConexaoBDBriviLio runs, which resolves the
                ' _noTipoBD field that the string lookup depends on.
                Select Case NoTipoBD
                    Case TipoBD.BDSQLSERVER

                        If DsConexao <> String.Empty Then
                            ' An explicit DsConexao bypasses decryption and the controller name
                            ' entirely, including the "ServidorBriviLio38" database.
                            _conexaoBriviLio = New SqlConnection(DsConexao)
                        Else
                            _conexaoBriviLio = New SqlConnection(FabricaDeDados.DsConexaoBDBriviLio(NmControlador))
                        End If

                    Case TipoBD.BDPOSTGRESQL
                        ' The Npgsql connection is returned through the common DbConnection type,
                        ' so callers handle both engines alike.
                        _conexaoBriviLio = New NpgsqlConnection(FabricaDeDados.DsConexaoBDBriviLio(NmControlador))

                End Select
            End If
            ' The earlier connection in the field is overwritten without being closed or disposed
            ' here, so any caller still holding it keeps ownership of it. If NoTipoBD matches
            ' neither case, nothing is built and the field's earlier value, possibly Nothing, is
            ' returned.
            Return _conexaoBriviLio
        End Get
    End Property

    ''' <summary>
    ''' Same rebuild rule as ConexaoBriviLio: an empty name or "ServidorBriviLio38" creates a fresh
    ''' BancoDeDados and replaces the shared one.
    ''' </summary>
    Public Shared ReadOnly Property BancoDeDadosBriviLio(Optional ByVal NmControlador As String = "") As BancoDeDados
        Get
            If _BancoDeDadosBriviLio Is Nothing OrElse NmControlador = "ServidorBriviLio38" OrElse NmControlador = String.Empty Then
                ' NmControlador is passed on with an empty second argument. A non-empty name other
                ' than "ServidorBriviLio38" keeps whichever instance already exists, whatever name
                ' it was built with.
                _BancoDeDadosBriviLio = New BancoDeDados(NmControlador, "")
            End If
            Return _BancoDeDadosBriviLio
        End Get


    End Property

    ''' <summary>
    ''' Thin wrapper over ConexaoBriviLio. Called with no arguments, it builds a new connection each
    ''' time, because the empty name forces a rebuild.
    ''' </summary>
    Public Shared Function ObterConexao(Optional ByVal NmControlador As String = "", Optional DsConexao As String = "") As DbConnection
        Return FabricaDeDados.ConexaoBriviLio(NmControlador, DsConexao)
    End Function

    ''' <summary>
    ''' Always passes the empty name, so each call creates a new BancoDeDados and makes it the
    ''' shared one. An instance obtained earlier is then no longer the one held in
    ''' _BancoDeDadosBriviLio.
    ''' </summary>
    Public Shared Function ObterBancoDeDados() As BancoDeDados
        Return FabricaDeDados.BancoDeDadosBriviLio()
    End Function

#End Region

    ''' <summary>
    ''' Retorna o DAL fabricado de acordo com o tipo do banco de dados configurado
    ''' </summary>
    Public Shared Function FabricarAnexoTarefaDAL() As IAnexoTarefaDAL

        ' Each factory creates a new DAL per call, with no caching. Reading NoTipoBD here fixes
        ' the engine for the process if it has not been resolved yet. TipoBD.BDPOSTGRESQL and any
        ' unmatched type fall through to Return Nothing, so callers must check the result before
        ' use.
        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New AnexoTarefaDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    ''' <summary>
    ''' Retorna o DAL fabricado de acordo com o tipo do banco de dados configurado
    ''' </summary>
    Public Shared Function FabricarBackupsDAL() As IBackupsDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New BackupsDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    ''' <summary>
    ''' Retorna o DAL fabricado de acordo com o tipo do banco de dados configurado
    ''' </summary>
    Public Shared Function FabricarClienteDAL() As IClienteDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New ClienteDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    Public Shared Function FabricarCidadeDAL() As ICidadeDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New CidadeDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    Public Shared Function FabricarConexaoDAL() As IConexaoDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New ConexaoDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function


    Public Shared Function FabricarTipoResumoVendaEDIDAL() As ITipoResumoVendaEDIDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New TipoResumoVendaEDIDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    ''' <summary>
    ''' Retorna o DAL fabricado de acordo com o tipo do banco de dados configurado
    ''' </summary>
    Public Shared Function FabricarGrupoUsuarioDAL() As IGrupoUsuarioDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New GrupoUsuarioDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    ''' <summary>
    ''' Retorna o DAL fabricado de acordo com o tipo do banco de dados configurado
    ''' </summary>
    Public Shared Function FabricarLogBackupDAL() As ILogBackupDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New LogBackupDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    ''' <summary>
    ''' Retorna o DAL fabricado de acordo com o tipo do banco de dados configurado
    ''' </summary>
    Public Shared Function FabricarLogErrosDAL() As ILogErrosDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New LogErrosDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    ''' <summary>
    ''' Retorna o DAL fabricado de acordo com o tipo do banco de dados configurado
    ''' </summary>
    Public Shared Function FabricarModuloSistemaDAL() As IModuloSistemaDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New ModuloSistemaDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    ''' <summary>
    ''' Retorna o DAL fabricado de acordo com o tipo do banco de dados configurado
    ''' </summary>
    Public Shared Function FabricarMonitoramentoDAL() As IMonitoramentoDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New MonitoramentoDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    ''' <summary>
    ''' Retorna o DAL fabricado de acordo com o tipo do banco de dados configurado
    ''' </summary>
    Public Shared Function FabricarTarefaDAL() As ITarefaDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New TarefaDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    ''' <summary>
    ''' Retorna o DAL fabricado de acordo com o tipo do banco de dados configurado
    ''' </summary>
    Public Shared Function FabricarUsuarioDAL() As IUsuarioDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New UsuarioDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    ''' <summary>
    ''' Retorna o DAL fabricado de acordo com o tipo do banco de dados configurado
    ''' </summary>
    Public Shared Function FabricarUsuarioClienteDAL() As IUsuarioClienteDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New UsuarioClienteDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    Public Shared Function FabricarAjusteEDIDAL() As IAjusteEDIDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New AjusteEDIDALSqlServer
            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

    Public Shared Function FabricarTipoAjusteEDIDAL() As ITipoAjusteEDIDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New TipoAjusteEDIDALSqlServer
            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#Region "Servico Web"

    Public Shared Function FabricarServicoWebDAL() As IServicoWebDAL

        ' The factories read the NoTipoBD property rather than the field, so they resolve the
        ' engine themselves and do not depend on a connection having been requested first.
        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New ServicoWebDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "Sistema Terceiro"

    Public Shared Function FabricarSistemaTerceiroDAL() As ISistemaTerceiroDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New SistemaTerceiroDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "BD"

    ''' <summary>
    ''' The IBDDAL returned here also carries _consultarImpostoIBPT, so that query is reached
    ''' through this factory as well.
    ''' </summary>
    Public Shared Function FabricarBDDAL() As IBDDAL


        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New BDDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "Dispositivo"

    Public Shared Function FabricarDispositivoDAL() As IDispositivoDAL


        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New DispositivoDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "AdministradoraCartaoEDI"

    Public Shared Function FabricarAdministradoraCartaoEDIDAL() As IAdministradoraCartaoEDIDAL


        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New AdministradoraCartaoEDIDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "Arquivo EDI"

    Public Shared Function FabricarArquivoEDIDAL() As IArquivoEDIDAL


        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New ArquivoEDIDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "BandeiraEDI"

    Public Shared Function FabricarBandeiraEDIDAL() As IBandeiraEDIDAL


        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New BandeiraEDIDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "ComprovanteDeVendaEDI"

    Public Shared Function FabricarComprovanteDeVendaEDIDAL() As IComprovanteDeVendaEDIDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New ComprovanteDeVendaEDIDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "TefHouse"

    Public Shared Function FabricarTEFHouseDAL() As ITEFHouseDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New TEFHouseDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region


#Region "MotivoRejeicaoEDI"

    Public Shared Function FabricarMotivoRejeicaoEDIDAL() As IMotivoRejeicaoEDIDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New MotivoRejeicaoEDIDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "ParametroEDI"

    Public Shared Function FabricarParametroEDIDAL() As IParametroEDIDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New ParametroEDIDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "ExtratoTEF"

    Public Shared Function FabricarExtratoTEFDAL() As IExtratoTEFDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New ExtratoTEFDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "ParcelaComprovanteDeVendaEDI"
    Public Shared Function FabricarParcelaComprovanteDeVendaEDIDAL() As IParcelaComprovanteDeVendaEDIDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New ParcelaComprovanteDeVendaEDIDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "ResumoDeVendaEDI"

    Public Shared Function FabricarResumoDeVendaEDIDAL() As IResumoDeVendaEDIDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New ResumoDeVendaEDIDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "TipoCaptura"

    Public Shared Function FabricarTipoCapturaEDIDAL() As ITipoCapturaEDIDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New TipoCapturaEDIDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "ParametroTEF"

    Public Shared Function FabricarParametroTEFDAL() As IParametroTEFDAL


        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New ParametroTEFDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "UsuarioExterno"

    Public Shared Function FabricarUsuarioExternoDAL() As IUsuarioExternoDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New UsuarioExternoDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "ContaPortalCliente"

    Public Shared Function FabricarContaPortalClienteDAL() As IContaPortalClienteDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New ContaPortalClienteDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

#Region "TarefaBD"

    Public Shared Function FabricarTarefaBDDAL() As ITarefaBDDAL

        Select Case NoTipoBD
            Case TipoBD.BDSQLSERVER
                Return New TarefaBDDALSqlServer

            Case TipoBD.BDPOSTGRESQL

        End Select
        Return Nothing

    End Function

#End Region

End Class
