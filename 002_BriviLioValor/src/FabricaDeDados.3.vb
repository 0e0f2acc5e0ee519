' Hands out database access for each module of the suite: ADO.NET connections, BancoDeDados
' helpers and data-access objects for single entities. Each member first asks NoTipoBD for the
' configured database type and builds something only for SQL Server; any other type gives Nothing.
' Most connection and helper properties here build their object once and keep it in a shared
' field, while a few build a new one on every call. LimpararStringDeConexao clears those fields
' and the stored strings so the next read rebuilds them. ObterConexao and ObterBancoDeDados route
' a module value to the matching member, and the cached connection getters also record part of
' their connection string in Contexto.
Imports BriviLio.Valor.DAL.DataBase
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Partial Public Class FabricaDeDados

  ''' <summary>
  ''' Lazily built and cached in a shared field, so every caller gets the same SqlConnection object
  ''' until LimpararStringDeConexao clears the field; one caller closing or disposing it affects all
  ''' the others.
  ''' </summary>
  Public Shared ReadOnly Property ConexaoSincronizacaoServidor As DbConnection
    Get
      ' The field is filled only on the first successful read, so the Contexto side effect below
      ' also happens only once per reset.
      If _conexaoSincronizacaoServidor Is Nothing Then
        ' There is no Case Else: for a type other than SQL Server the field stays Nothing, the
        ' check repeats on every read, and Nothing is returned.
        Select Case NoTipoBD(Enumerador.ModuloSistema.SincronizacaoServidor)
          Case Enumerador.TipoBD.SQLServer
            _conexaoSincronizacaoServidor = New SqlConnection(DsConexaoBDSincronizacaoServidor)
            ' Keeps only the text before the first semicolon, e.g. "Server=S1;Database=D" stores
            ' "Server=S1". A string with no semicolon is stored whole.
            Contexto.DsInstanciaServidorBancoDeDados = DsConexaoBDSincronizacaoServidor.Split(";")(0)
        End Select
      End If
      ' Nothing when the module is not configured for SQL Server.
      Return _conexaoSincronizacaoServidor
    End Get
  End Property

  ''' <summary>
  ''' Unlike the cached properties, each call returns a new SqlConnection that the caller owns, and
  ''' Contexto is not touched.
  ''' </summary>
  Public Shared Function ConexaoValorDispMovel() As DbConnection
    Select Case NoTipoBD(Enumerador.ModuloSistema.ValorDispositivoMovel)
      Case Enumerador.TipoBD.SQLServer
        Return (New SqlConnection(DsConexaoBDValorDispMovel))
    End Select
    ' Reached for any type other than SQL Server; there is no field, so nothing is kept between
    ' calls.
    Return Nothing
  End Function

  ''' <summary>
  ''' Same shape as ConexaoValorDispMovel: a new connection per call for SQL Server, Nothing
  ''' otherwise.
  ''' </summary>
  Public Shared Function ConexaoValorFidelidade() As DbConnection
    Select Case NoTipoBD(Enumerador.ModuloSistema.ValorFidelidade)
      Case Enumerador.TipoBD.SQLServer
        Return (New SqlConnection(DsConexaoBDValorFidelidade))
    End Select
    Return Nothing
  End Function

  ''' <summary>
  ''' Cached like ConexaoSincronizacaoServidor and cleared by LimpararStringDeConexao.
  ''' </summary>
  Public Shared ReadOnly Property ConexaoSatServico As DbConnection
    Get
      If _conexaoSatServico Is Nothing Then
        Select Case NoTipoBD(Enumerador.ModuloSistema.SatServico)
          Case Enumerador.TipoBD.SQLServer
            _conexaoSatServico = New SqlConnection(DsConexaoBDSatServico)
            ' Writes the same Contexto field as the SincronizacaoServidor and SatDispositivoMovel
            ' getters, so after several first reads it holds the server part of whichever
            ' connection was created last.
            Contexto.DsInstanciaServidorBancoDeDados = DsConexaoBDSatServico.Split(";")(0)
        End Select
      End If
      Return _conexaoSatServico
    End Get
  End Property

  ''' <summary>
  ''' Cached per module; the first successful read also overwrites
  ''' Contexto.DsInstanciaServidorBancoDeDados.
  ''' </summary>
  Public Shared ReadOnly Property ConexaoSatDispositivoMovel As DbConnection
    Get
      If _conexaoSatDispositivoMovel Is Nothing Then
        Select Case NoTipoBD(Enumerador.ModuloSistema.SatDispositivoMovel)
          Case Enumerador.TipoBD.SQLServer
            _conexaoSatDispositivoMovel = New SqlConnection(DsConexaoBDSatDispositivoMovel)
            Contexto.DsInstanciaServidorBancoDeDados = DsConexaoBDSatDispositivoMovel.Split(";")(0)
        End Select
      End If
      Return _conexaoSatDispositivoMovel
    End Get
  End Property

  ''' <summary>
  ''' Same lazy pattern as the Sat getters, but the value taken from the string goes to a different
  ''' Contexto field.
  ''' </summary>
  Public Shared ReadOnly Property ConexaoValorPosSitef As DbConnection
    Get
      If _conexaoValorPosSitef Is Nothing Then
        Select Case NoTipoBD(Enumerador.ModuloSistema.ValorPosSitef)
          Case Enumerador.TipoBD.SQLServer
            _conexaoValorPosSitef = New SqlConnection(DsConexaoBDValorPosSitef)
            ' Writes Contexto.DsInstanciaBancoDeDados, not DsInstanciaServidorBancoDeDados; the
            ' Gerencial5, PDV5 and GAB5 getters share this field, so the last one created decides
            ' its value.
            Contexto.DsInstanciaBancoDeDados = DsConexaoBDValorPosSitef.Split(";")(0)
        End Select
      End If
      Return _conexaoValorPosSitef
    End Get
  End Property

  ''' <summary>
  ''' Cached connection for ValorGerencial5; ObterConexao returns it for that module.
  ''' </summary>
  Public Shared ReadOnly Property ConexaoValorGerencial5 As DbConnection
    Get
      If _conexaoValorGerencial5 Is Nothing Then
        Select Case NoTipoBD(Enumerador.ModuloSistema.ValorGerencial5)
          Case Enumerador.TipoBD.SQLServer
            _conexaoValorGerencial5 = New SqlConnection(DsConexaoBDValorGerencial5)
            Contexto.DsInstanciaBancoDeDados = DsConexaoBDValorGerencial5.Split(";")(0)
        End Select
      End If
      Return _conexaoValorGerencial5
    End Get
  End Property

  ''' <summary>
  ''' Cached connection for ValorPDV5, built once per reset.
  ''' </summary>
  Public Shared ReadOnly Property ConexaoValorPDV5 As DbConnection
    Get
      If _conexaoValorPDV5 Is Nothing Then
        Select Case NoTipoBD(Enumerador.ModuloSistema.ValorPDV5)
          Case Enumerador.TipoBD.SQLServer
            _conexaoValorPDV5 = New SqlConnection(DsConexaoBDValorPDV5)
            Contexto.DsInstanciaBancoDeDados = DsConexaoBDValorPDV5.Split(";")(0)
        End Select
      End If
      Return _conexaoValorPDV5
    End Get
  End Property

  ''' <summary>
  ''' Cached connection for ValorGAB5, built once per reset.
  ''' </summary>
  Public Shared ReadOnly Property ConexaoValorGAB5 As DbConnection
    Get
      If _conexaoValorGAB5 Is Nothing Then
        Select Case NoTipoBD(Enumerador.ModuloSistema.ValorGAB5)
          Case Enumerador.TipoBD.SQLServer
            _conexaoValorGAB5 = New SqlConnection(DsConexaoBDValorGAB5)
            Contexto.DsInstanciaBancoDeDados = DsConexaoBDValorGAB5.Split(";")(0)
        End Select
      End If
      Return _conexaoValorGAB5
    End Get
  End Property

  ''' <summary>
  ''' Cached helper built from the module value alone; no connection string is passed here.
  ''' </summary>
  Public Shared ReadOnly Property BancoDeDadosValorWindowns As BancoDeDados
    Get
      If _BancoDeDadosValorWindowns Is Nothing Then
        Select Case NoTipoBD(Enumerador.ModuloSistema.ValorWindows)
          Case Enumerador.TipoBD.SQLServer
            ' Only created for SQL Server; otherwise the field stays Nothing and each read checks
            ' again.
            _BancoDeDadosValorWindowns = New BancoDeDados(Enumerador.ModuloSistema.ValorWindows)
        End Select
      End If
      Return _BancoDeDadosValorWindowns
    End Get
  End Property

  ''' <summary>
  ''' Cached in _BancoDeDadosValorGerencial, but ObterBancoDeDados does not return it for
  ''' ValorGerencial5: its Case Else builds a separate helper.
  ''' </summary>
  Public Shared ReadOnly Property BancoDeDadosValorGerencial() As BancoDeDados
    Get
      If _BancoDeDadosValorGerencial Is Nothing Then
        ' Uses the ValorGerencial5 module value for both the type check and the helper.
        Select Case NoTipoBD(Enumerador.ModuloSistema.ValorGerencial5)
          Case Enumerador.TipoBD.SQLServer
            _BancoDeDadosValorGerencial = New BancoDeDados(Enumerador.ModuloSistema.ValorGerencial5)
        End Select
      End If
      Return _BancoDeDadosValorGerencial
    End Get
  End Property

  ''' <summary>
  ''' Cached helper for ValorPDV5; ObterBancoDeDados reaches ValorPDV5 only through its Case Else,
  ''' not through this property.
  ''' </summary>
  Public Shared ReadOnly Property BancoDeDadosValorPDV() As BancoDeDados
    Get
      If _BancoDeDadosValorPDV Is Nothing Then
        Select Case NoTipoBD(Enumerador.ModuloSistema.ValorPDV5)
          Case Enumerador.TipoBD.SQLServer
            _BancoDeDadosValorPDV = New BancoDeDados(Enumerador.ModuloSistema.ValorPDV5)
        End Select
      End If
      Return _BancoDeDadosValorPDV
    End Get
  End Property

  ''' <summary>
  ''' Cached helper for ValorGAB5; like the PDV one, ObterBancoDeDados does not read this property.
  ''' </summary>
  Public Shared ReadOnly Property BancoDeDadosValorGAB() As BancoDeDados
    Get
      If _BancoDeDadosValorGAB Is Nothing Then
        Select Case NoTipoBD(Enumerador.ModuloSistema.ValorGAB5)
          Case Enumerador.TipoBD.SQLServer
            _BancoDeDadosValorGAB = New BancoDeDados(Enumerador.ModuloSistema.ValorGAB5)
        End Select
      End If
      Return _BancoDeDadosValorGAB
    End Get
  End Property

  ''' <summary>
  ''' Cached helper, returned by ObterBancoDeDados for ValorFrotaWindows.
  ''' </summary>
  Public Shared ReadOnly Property BancoDeDadosValorFrotaWindows As BancoDeDados
    Get
      If _BancoDeDadosValorFrotaWindows Is Nothing Then
        Select Case NoTipoBD(Enumerador.ModuloSistema.ValorFrotaWindows)
          Case Enumerador.TipoBD.SQLServer
            _BancoDeDadosValorFrotaWindows = New BancoDeDados(Enumerador.ModuloSistema.ValorFrotaWindows)
        End Select
      End If
      Return _BancoDeDadosValorFrotaWindows
    End Get
  End Property

  ''' <summary>
  ''' Cached helper for the combined PDV and GAB module, returned by ObterBancoDeDados.
  ''' </summary>
  Public Shared ReadOnly Property BancoDeDadosValorPDVeGAB() As BancoDeDados
    Get
      If _BancoDeDadosValorPDVeGAB Is Nothing Then
        Select Case NoTipoBD(Enumerador.ModuloSistema.ValorPDVeGAB)
          Case Enumerador.TipoBD.SQLServer
            _BancoDeDadosValorPDVeGAB = New BancoDeDados(Enumerador.ModuloSistema.ValorPDVeGAB)
        End Select
      End If
      Return _BancoDeDadosValorPDVeGAB
    End Get
  End Property

  ''' <summary>
  ''' Cached helper for SincronizacaoLocal; cleared by LimpararStringDeConexao.
  ''' </summary>
  Public Shared ReadOnly Property BancoDeDadosSincronizacaoLocal As BancoDeDados
    Get
      If _BancoDeDadosSincronizacaoLocal Is Nothing Then
        Select Case NoTipoBD(Enumerador.ModuloSistema.SincronizacaoLocal)
          Case Enumerador.TipoBD.SQLServer
            _BancoDeDadosSincronizacaoLocal = New BancoDeDados(Enumerador.ModuloSistema.SincronizacaoLocal)
        End Select
      End If
      Return (_BancoDeDadosSincronizacaoLocal)
    End Get
  End Property

  ''' <summary>
  ''' Cached helper for SincronizacaoServidor; it is separate from the ConexaoSincronizacaoServidor
  ''' connection, and the two are cleared together.
  ''' </summary>
  Public Shared ReadOnly Property BancoDeDadosSincronizacaoServidor As BancoDeDados
    Get
      If _BancoDeDadosSincronizacaoServidor Is Nothing Then
        Select Case NoTipoBD(Enumerador.ModuloSistema.SincronizacaoServidor)
          Case Enumerador.TipoBD.SQLServer
            _BancoDeDadosSincronizacaoServidor = New BancoDeDados(Enumerador.ModuloSistema.SincronizacaoServidor)
        End Select
      End If
      Return (_BancoDeDadosSincronizacaoServidor)
    End Get
  End Property

  ''' <summary>
  ''' There is no Nothing check, so each read under SQL Server replaces the field with a new helper.
  ''' Under another type it returns whatever the field last held, which is Nothing after a reset.
  ''' </summary>
  Public Shared ReadOnly Property BancoDeDadosValorDispMovel() As BancoDeDados
    Get
      Select Case NoTipoBD(Enumerador.ModuloSistema.ValorDispositivoMovel)
        Case Enumerador.TipoBD.SQLServer
          ' Two reads give two distinct helpers; callers must not rely on getting the same object
          ' back.
          _BancoDeDadosValorDispMovel = New BancoDeDados(Enumerador.ModuloSistema.ValorDispositivoMovel)
      End Select
      Return (_BancoDeDadosValorDispMovel)
    End Get
  End Property

  ''' <summary>
  ''' Rebuilt on every read like BancoDeDadosValorDispMovel; the field only remembers the last
  ''' helper made.
  ''' </summary>
  Public Shared ReadOnly Property BancoDeDadosValorFidelidade() As BancoDeDados
    Get
      Select Case NoTipoBD(Enumerador.ModuloSistema.ValorFidelidade)
        Case Enumerador.TipoBD.SQLServer
          _BancoDeDadosValorFidelidade = New BancoDeDados(Enumerador.ModuloSistema.ValorFidelidade)
      End Select
      Return (_BancoDeDadosValorFidelidade)
    End Get
  End Property

  ''' <summary>
  ''' Also rebuilt on every read, unlike the cached ConexaoSatServico connection for the same
  ''' module.
  ''' </summary>
  Public Shared ReadOnly Property BancoDeDadosSatServico As BancoDeDados
    Get
      Select Case NoTipoBD(Enumerador.ModuloSistema.SatServico)
        Case Enumerador.TipoBD.SQLServer
          _BancoDeDadosSatServico = New BancoDeDados(Enumerador.ModuloSistema.SatServico)
      End Select
      Return (_BancoDeDadosSatServico)
    End Get
  End Property

  ''' <summary>
  ''' Rebuilt on every read; under another type it returns the last helper built, or Nothing after a
  ''' reset.
  ''' </summary>
  Public Shared ReadOnly Property BancoDeDadosSatDispositivoMovel As BancoDeDados
    Get
      Select Case NoTipoBD(Enumerador.ModuloSistema.SatDispositivoMovel)
        Case Enumerador.TipoBD.SQLServer
          _BancoDeDadosSatDispositivoMovel = New BancoDeDados(Enumerador.ModuloSistema.SatDispositivoMovel)
      End Select
      Return (_BancoDeDadosSatDispositivoMovel)
    End Get
  End Property

  ''' <summary>
  ''' Drops cached state so the next access to any member above rebuilds from the current strings
  ''' and type.
  ''' </summary>
  Public Shared Sub LimpararStringDeConexao()
    ' The cached connections for SatServico, SatDispositivoMovel, ValorPosSitef,
    ' ValorGerencial5, ValorPDV5 and ValorGAB5 are reset in this method as well. They are
    ' rebuilt from the current string on the next access.
    _conexaoSatServico = Nothing
    _conexaoSatDispositivoMovel = Nothing
    _conexaoValorPosSitef = Nothing
    _conexaoValorGerencial5 = Nothing
    _conexaoValorPDV5 = Nothing
    _conexaoValorGAB5 = Nothing
    ' Beyond the connections named above, the ValorWindows, FrotaWindows, Sincronizacao and
    ' PDVeGAB connections and their string fields are cleared too.
    _conexaoValorWindowns = Nothing
    _dsConexaoBDValorWindowns = Nothing
    _conexaoValorFrotaWindows = Nothing
    _dsConexaoBDValorFrotaWindows = Nothing
    _conexaoSincronizacaoLocal = Nothing
    _dsConexaoBDSincronizacaoLocal = Nothing
    _conexaoSincronizacaoServidor = Nothing
    _dsConexaoBDSincronizacaoServidor = Nothing
    ' The DispMovel and Fidelidade connection functions keep no connection field, so only their
    ' string fields are cleared.
    _dsConexaoBDValorDispMovel = Nothing
    _dsConexaoBDValorFidelidade = Nothing
    _dsConexaoBDSatServico = Nothing
    _dsConexaoBDSatDispositivoMovel = Nothing
    _conexaoValorPDVeGAB = Nothing
    _dsConexaoBDValorPDVeGAB = Nothing
    ' All helper fields are dropped, including those of the four properties that rebuild on every
    ' read anyway.
    _BancoDeDadosValorWindowns = Nothing
    _BancoDeDadosValorFrotaWindows = Nothing
    _BancoDeDadosValorPDVeGAB = Nothing
    _BancoDeDadosSincronizacaoLocal = Nothing
    _BancoDeDadosSincronizacaoServidor = Nothing
    _BancoDeDadosSincronizacaoLocal = Nothing
    _BancoDeDadosValorDispMovel = Nothing
    _BancoDeDadosValorFidelidade = Nothing
    _BancoDeDadosSatServico = Nothing
    _BancoDeDadosSatDispositivoMovel = Nothing
    _BancoDeDadosValorGerencial = Nothing
    _BancoDeDadosValorPDV = Nothing
    _BancoDeDadosValorGAB = Nothing
    ' _noTipoBD is cleared last together with everything else, so no value set before the reset
    ' stays in this field.
    _noTipoBD = Nothing
  End Sub


  ''' <summary>
  ''' Maps a module to its connection. DsConexao is passed on only for ValorWindows and is ignored
  ''' for every other module. The screens of the suite's programs (every module without a case of
  ''' its own) work on the back-office database of ValorWindows. A type other than SQL Server gives
  ''' Nothing. The module is taken ByRef but is never assigned here.
  ''' </summary>
  Public Shared Function ObterConexao(ByRef NoModuloSistema As Enumerador.ModuloSistema, Optional DsConexao As String = "") As DbConnection
    ' The ValorWindows case and Case Else make the same call, so any module not listed gets the
    ' ValorWindows connection built with the passed DsConexao.
    Select Case NoModuloSistema
      Case Enumerador.ModuloSistema.ValorWindows
        Return ConexaoValorWindowns(DsConexao)
      Case Enumerador.ModuloSistema.ValorFrotaWindows
        Return ConexaoValorFrotaWindows
      Case Enumerador.ModuloSistema.SincronizacaoLocal
        Return ConexaoSincronizacaoLocal
      Case Enumerador.ModuloSistema.SincronizacaoServidor
        Return ConexaoSincronizacaoServidor
      Case Enumerador.ModuloSistema.ValorPDVeGAB
        Return ConexaoValorPDVeGAB
      Case Enumerador.ModuloSistema.ValorDispositivoMovel
        ' DispMovel and Fidelidade return a new connection per call, while the neighbouring cases
        ' return a shared cached one.
        Return ConexaoValorDispMovel()
      Case Enumerador.ModuloSistema.ValorFidelidade
        Return ConexaoValorFidelidade()
      Case Enumerador.ModuloSistema.SatServico
        Return ConexaoSatServico
      Case Enumerador.ModuloSistema.SatDispositivoMovel
        Return ConexaoSatDispositivoMovel
      Case Enumerador.ModuloSistema.ValorPosSitef
        Return ConexaoValorPosSitef
      Case Enumerador.ModuloSistema.ValorGerencial5
        Return ConexaoValorGerencial5
      Case Enumerador.ModuloSistema.ValorPDV5
        Return ConexaoValorPDV5
      Case Enumerador.ModuloSistema.ValorGAB5
        Return ConexaoValorGAB5
      Case Else
        ' Example: ObterConexao(ValorGerencial5) takes the case above, while a module with no case
        ' of its own lands here and gets the ValorWindows connection.
        Return ConexaoValorWindowns(DsConexao)
    End Select
  End Function

  ''' <summary>
  ''' Maps a module to its database helper. Every other module (ValorPosSitef, ValorGerencial5,
  ''' ValorPDV5, ValorGAB5 and the screens of the suite's programs) gets a new helper on the
  ''' connection ObterConexao gives it.
  ''' </summary>
  Public Shared Function ObterBancoDeDados(ByRef NoModuloSistema As Enumerador.ModuloSistema) As BancoDeDados
    ' Takes no connection string, so unlike ObterConexao the ValorWindows case cannot be pointed
    ' at another database from here.
    Select Case NoModuloSistema
      Case Enumerador.ModuloSistema.ValorWindows
        Return BancoDeDadosValorWindowns
      Case Enumerador.ModuloSistema.ValorFrotaWindows
        Return BancoDeDadosValorFrotaWindows
      Case Enumerador.ModuloSistema.SincronizacaoLocal
        Return BancoDeDadosSincronizacaoLocal
      Case Enumerador.ModuloSistema.SincronizacaoServidor
        Return BancoDeDadosSincronizacaoServidor
      Case Enumerador.ModuloSistema.ValorPDVeGAB
        Return BancoDeDadosValorPDVeGAB
      Case Enumerador.ModuloSistema.ValorDispositivoMovel
        Return BancoDeDadosValorDispMovel
      Case Enumerador.ModuloSistema.ValorFidelidade
        Return BancoDeDadosValorFidelidade
      Case Enumerador.ModuloSistema.SatServico
        Return BancoDeDadosSatServico
      Case Enumerador.ModuloSistema.SatDispositivoMovel
        Return BancoDeDadosSatDispositivoMovel
      Case Else
        ' No cache is used: two calls with ValorPDV5 give two distinct helpers, and the cached
        ' BancoDeDadosValorPDV property is never consulted.
        Return New BancoDeDados(NoModuloSistema)
    End Select
  End Function


  ''' <summary>
  ''' Each Fabricar function returns a new data-access object on every call; nothing is cached, and
  ''' LimpararStringDeConexao does not affect them.
  ''' </summary>
  Public Shared Function FabricarAbastecimentoDAL() As IAbastecimentoDAL
    ' These factories call NoTipoBD with no module, unlike the connection and helper members,
    ' which pass one.
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New AbastecimentoDALSqlServer()
    End Select
    ' Any type other than SQL Server falls through to here, so callers get Nothing and fail on
    ' first use if they do not check.
    Return Nothing
  End Function

  Public Shared Function FabricarAcertoAbastecimentoDAL() As IAcertoAbastecimentoDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New AcertoAbastecimentoDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarAdiantamentoClienteDAL() As IAdiantamentoClienteDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New AdiantamentoClienteDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarAdministradoraFidelidadeDAL() As IAdministradoraFidelidadeDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New AdministradoraFidelidadeDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarAdministradoraCartaoDAL() As IAdministradoraCartaoDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New AdministradoraCartaoDALSqlServer()
    End Select
    Return Nothing
  End Function

  ''' <summary>
  ''' The return type is the interface, so callers depend only on IAdministradoraCartaoEDIDAL and
  ''' never on the SQL Server class.
  ''' </summary>
  Public Shared Function FabricarAdministradoraCartaoEDIDAL() As IAdministradoraCartaoEDIDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New AdministradoraCartaoEDIDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarAdministradoraTerminalDAL() As IAdministradoraTerminalDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New AdministradoraTerminalDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarAjusteEDIDAL() As IAjusteEDIDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New AjusteEDIDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarAlmoxarifadoDAL() As IAlmoxarifadoDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New AlmoxarifadoDALSqlServer()
    End Select
    Return Nothing
  End Function

  ''' <summary>
  ''' Same pattern as the factories above: SQL Server gives a new ApuracaoCofinsDALSqlServer,
  ''' anything else gives Nothing.
  ''' </summary>
  Public Shared Function FabricarApuracaoCofinsDAL() As IApuracaoCofinsDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New ApuracaoCofinsDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarApuracaoICMSDAL() As IApuracaoICMSDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New ApuracaoICMSDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarApuracaoPISDAL() As IApuracaoPISDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New ApuracaoPISDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarAtividadeEconomicaDAL() As IAtividadeEconomicaDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New AtividadeEconomicaDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarAutomacaoBombaDAL() As IAutomacaoBombaDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New AutomacaoBombaDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarBairroDAL() As IBairroDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New BairroDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarBancoDAL() As IBancoDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New BancoDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarBandeiraCartaoDAL() As IBandeiraCartaoDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New BandeiraCartaoDALSqlServer()
    End Select
    Return Nothing
  End Function

  ''' <summary>
  ''' Supporting another database type means adding a Case here that returns another implementation
  ''' of the same interface.
  ''' </summary>
  Public Shared Function FabricarBandeiraCartaoContratoEDIDAL() As IBandeiraCartaoContratoEDIDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New BandeiraCartaoContratoEDIDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarBandeiraCartaoEDIDAL() As IBandeiraCartaoEDIDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New BandeiraCartaoEDIDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarBicoDAL() As IBicoDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New BicoDALSqlServer()
    End Select
    Return Nothing
  End Function

  ''' <summary>
  ''' A new instance per call, with no shared state between the objects it returns.
  ''' </summary>
  Public Shared Function FabricarBicosComQuebraContinuidadeEncerrantesDAL() As IBicosComQuebraContinuidadeEncerrantesDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New BicosComQuebraContinuidadeEncerrantesDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarBoletoDAL() As IBoletoDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New BoletoDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarBombaDAL() As IBombaDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New BombaDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarBrindeDAL() As IBrindeDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New BrindeDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarBrindeConcedidoDAL() As IBrindeConcedidoDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New BrindeConcedidoDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarBrindeFidelidadeDAL() As IBrindeFidelidadeDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New BrindeFidelidadeDALSqlServer()
    End Select
    Return Nothing
  End Function

  ''' <summary>
  ''' Like every factory here, the result depends only on NoTipoBD() at the moment of the call.
  ''' </summary>
  Public Shared Function FabricarCaixaDAL() As ICaixaDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New CaixaDALSqlServer()
    End Select
    Return Nothing
  End Function

  Public Shared Function FabricarCarCobDAL() As ICarCobDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New CarCobDALSqlServer()
    End Select
    Return Nothing
  End Function

  ''' <summary>
  ''' The Select has only the SQL Server case, so every other TipoBD value reaches the Nothing
  ''' return.
  ''' </summary>
  Public Shared Function FabricarCargaFilaDAL() As ICargaFilaDAL
    Select Case NoTipoBD()
      Case Enumerador.TipoBD.SQLServer
        Return New CargaFilaDALSqlServer()
    End Select
    Return Nothing
  End Function

End Class
