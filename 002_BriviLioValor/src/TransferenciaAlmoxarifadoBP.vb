' Reads and writes TransferenciaAlmoxarifado headers and their ItemTransferenciaAlmoxarifado rows.
' DAL data readers from FabricaDeDados are turned into BO objects, and writes are handed to the
' BOs' own _salvar, _incluir, _alterar and _excluir methods. Each instance holds one BancoDeDados
' and one UsuarioVO. The Public query and write methods open that connection, do their work and
' close it in Finally, while the Friend methods starting with an underscore expect the caller to
' have opened it already, so several of them can run inside one transaction. Salvar and Excluir
' check _acessoPermitido on an open connection, close it, then reopen it inside a RequiresNew
' TransactionScope, so their writes are kept only when Complete is reached.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class TransferenciaAlmoxarifadoBP
    ''' <summary>
    ''' The single BancoDeDados that every method here opens, closes and passes to DAL calls and
    ''' BOs; only a constructor assigns it, and nothing replaces it afterwards.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identifies the current user; in the shown code it is read only by _acessoPermitido, which
    ''' passes it to Contexto._obterUsuario.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Sub New()
        ' Always throws ContrutorBPSemModuloException, so an instance must be built either with a
        ' module or with an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TransferenciaAlmoxarifadoBP sem informar o módulo do Sistema")
    End Sub

    Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets a new BancoDeDados built with that same module value and an
        ' empty second argument; a module value not listed in these cases leaves _BDados as
        ' Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Comum
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Comum, "")
            Case Enumerador.ModuloSistema.ContasPagar
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ContasPagar, "")
            Case Enumerador.ModuloSistema.ContasReceber
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ContasReceber, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.Contabilidade
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabilidade, "")
            Case Enumerador.ModuloSistema.Recepcao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Recepcao, "")
            Case Enumerador.ModuloSistema.EmissorCTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.EmissorCTe, "")
            Case Enumerador.ModuloSistema.EmissorNF3eTeleCom
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.EmissorNF3eTeleCom, "")
            Case Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSe, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares the caller's BancoDeDados object instead of creating a new one, so every AbrirConexao
    ''' and FecharConexao made here acts on the same object the caller is using.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

  Event AndamentoTransferenciaAlmoxarifado(ByVal DsAndamento As String)

#Region "TransferenciaAlmoxarifado"
  ''' <summary>
  ''' Every filter defaults to 0, an empty string or Nothing and is passed unchanged to the DAL's
  ''' _consultar, which decides how those defaults filter. Each row read becomes one
  ''' TransferenciaAlmoxarifadoBO built with BDados, and a query that returns no rows gives an empty
  ''' list rather than Nothing.
  ''' </summary>
  Public Function Consultar(Optional ByVal CdAlmoxarifadoEntrada As Integer = 0, Optional ByVal CdAlmoxarifadoSaida As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTransferenciaAlmoxarifado As Integer = 0, Optional ByVal DtTransferenciaAlmoxarifadoInicial As Date = Nothing, Optional ByVal DtTransferenciaAlmoxarifadoFinal As Date = Nothing, Optional ByVal NmFuncionario As String = "", Optional ByVal IcSincronizado As Integer = 0) As List(Of TransferenciaAlmoxarifadoBO)
    Dim ObjDAL As ITransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarTransferenciaAlmoxarifadoDAL
    Dim Dr As Common.DbDataReader = Nothing
    Dim TransferenciaAlmoxarifadoLista As New List(Of TransferenciaAlmoxarifadoBO)
    Try
      ' The connection is opened before the permission check because _acessoPermitido passes
      ' BDados to Contexto._obterUsuario.
      BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      Dr = ObjDAL._consultar(BDados, CdAlmoxarifadoEntrada, CdAlmoxarifadoSaida, CdFuncionario, CdPessoaUsuaria, CdTransferenciaAlmoxarifado, DtTransferenciaAlmoxarifadoInicial, DtTransferenciaAlmoxarifadoFinal, NmFuncionario, IcSincronizado)
      While Dr.Read
        Dim ObjBOLista As New TransferenciaAlmoxarifadoBO(BDados)
        With ObjBOLista
          ' A NULL column is mapped to 0, Nothing or String.Empty rather than kept as DBNull. For
          ' example, a row whose Nm_AlmoxarifadoSaida is NULL yields NmAlmoxarifadoSaida =
          ' String.Empty, and a NULL Dt_TransferenciaAlmoxarifado yields the default Date.
          If Dr("Cd_AlmoxarifadoEntrada") IsNot DBNull.Value Then .CdAlmoxarifadoEntrada = CInt(Dr("Cd_AlmoxarifadoEntrada")) Else .CdAlmoxarifadoEntrada = 0
          If Dr("Cd_AlmoxarifadoSaida") IsNot DBNull.Value Then .CdAlmoxarifadoSaida = CInt(Dr("Cd_AlmoxarifadoSaida")) Else .CdAlmoxarifadoSaida = 0
          If Dr("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = CInt(Dr("Cd_Funcionario")) Else .CdFuncionario = 0
          If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
          If Dr("Cd_TransferenciaAlmoxarifado") IsNot DBNull.Value Then .CdTransferenciaAlmoxarifado = CInt(Dr("Cd_TransferenciaAlmoxarifado")) Else .CdTransferenciaAlmoxarifado = 0
          If Dr("Dt_TransferenciaAlmoxarifado") IsNot DBNull.Value Then .DtTransferenciaAlmoxarifado = CDate(Dr("Dt_TransferenciaAlmoxarifado")) Else .DtTransferenciaAlmoxarifado = Nothing
          If Dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CInt(Dr("Ic_Sincronizado")) Else .IcSincronizado = 0
          If Dr("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = CStr(Dr("Nm_Pessoa")) Else .NmPessoa = String.Empty
          If Dr("Nm_AlmoxarifadoSaida") IsNot DBNull.Value Then .NmAlmoxarifadoSaida = CStr(Dr("Nm_AlmoxarifadoSaida")) Else .NmAlmoxarifadoSaida = String.Empty
          If Dr("Nm_AlmoxarifadoEntrada") IsNot DBNull.Value Then .NmAlmoxarifadoEntrada = CStr(Dr("Nm_AlmoxarifadoEntrada")) Else .NmAlmoxarifadoEntrada = String.Empty
          If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(Dr("No_CheckSum")) Else .NoCheckSum = 0
        End With
        TransferenciaAlmoxarifadoLista.Add(ObjBOLista)
      End While
    Catch ex As System.Exception
      Throw ex
    Finally
      ' Runs whether the rows were read or an exception escaped. The reader is closed only if the
      ' DAL call got far enough to return one.
      BDados.FecharConexao()
      If Dr IsNot Nothing Then Dr.Close()
    End Try

    ' Reached only when no exception escaped; a failure at any row rethrows, and the partly filled
    ' list is never returned.
    Return TransferenciaAlmoxarifadoLista
  End Function

  Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer) As TransferenciaAlmoxarifadoBO
    ' Throws only when both codes are 0. With And, both comparisons are evaluated, and a call such
    ' as (7, 0) is accepted and left to the DAL to match.
    If CdPessoaUsuaria = 0 And CdTransferenciaAlmoxarifado = 0 Then Throw New System.Exception("Erro na consulta da TransferenciaAlmoxarifado, não foi informado o código para pesquisa")
    Dim ObjDAL As ITransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarTransferenciaAlmoxarifadoDAL
    ' Dr has no initializer, but as a local reference it starts as Nothing, so the Finally check
    ' still holds if _obter throws before assigning it.
    Dim Dr As Common.DbDataReader
    Dim TransferenciaAlmoxarifado As TransferenciaAlmoxarifadoBO = Nothing
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      Dr = ObjDAL._obter(BDados, CdPessoaUsuaria, CdTransferenciaAlmoxarifado)
      ' Only the first row is read, and any further rows from the DAL are ignored; when there is
      ' no row the result stays Nothing.
      If Dr.Read Then
        Dim TransferenciaAlmoxarifadoReg As New TransferenciaAlmoxarifadoBO(BDados)
        With TransferenciaAlmoxarifadoReg
          If Dr("Cd_AlmoxarifadoEntrada") IsNot DBNull.Value Then .CdAlmoxarifadoEntrada = CInt(Dr("Cd_AlmoxarifadoEntrada")) Else .CdAlmoxarifadoEntrada = 0
          If Dr("Cd_AlmoxarifadoSaida") IsNot DBNull.Value Then .CdAlmoxarifadoSaida = CInt(Dr("Cd_AlmoxarifadoSaida")) Else .CdAlmoxarifadoSaida = 0
          If Dr("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = CInt(Dr("Cd_Funcionario")) Else .CdFuncionario = 0
          If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
          If Dr("Cd_TransferenciaAlmoxarifado") IsNot DBNull.Value Then .CdTransferenciaAlmoxarifado = CInt(Dr("Cd_TransferenciaAlmoxarifado")) Else .CdTransferenciaAlmoxarifado = 0
          If Dr("Dt_TransferenciaAlmoxarifado") IsNot DBNull.Value Then .DtTransferenciaAlmoxarifado = CDate(Dr("Dt_TransferenciaAlmoxarifado")) Else .DtTransferenciaAlmoxarifado = Nothing
          If Dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CInt(Dr("Ic_Sincronizado")) Else .IcSincronizado = 0
          If Dr("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = CStr(Dr("Nm_Pessoa")) Else .NmPessoa = String.Empty
          If Dr("Nm_AlmoxarifadoSaida") IsNot DBNull.Value Then .NmAlmoxarifadoSaida = CStr(Dr("Nm_AlmoxarifadoSaida")) Else .NmAlmoxarifadoSaida = String.Empty
          If Dr("Nm_AlmoxarifadoEntrada") IsNot DBNull.Value Then .NmAlmoxarifadoEntrada = CStr(Dr("Nm_AlmoxarifadoEntrada")) Else .NmAlmoxarifadoEntrada = String.Empty
          If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(Dr("No_CheckSum")) Else .NoCheckSum = 0
        End With
        TransferenciaAlmoxarifado = TransferenciaAlmoxarifadoReg
      End If
    Catch ex As System.Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If Dr IsNot Nothing Then Dr.Close()
    End Try

    Return TransferenciaAlmoxarifado
  End Function

  ''' <summary>
  ''' Friend counterpart of Consultar that neither opens nor closes BDados, so it runs on a
  ''' connection the caller already opened, for example inside the caller's TransactionScope. It has
  ''' no NmFuncionario parameter and passes an empty string in that position to the DAL.
  ''' </summary>
  Friend Function _consultar(Optional ByVal CdAlmoxarifadoEntrada As Integer = 0, Optional ByVal CdAlmoxarifadoSaida As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTransferenciaAlmoxarifado As Integer = 0, Optional ByVal DtTransferenciaAlmoxarifadoInicial As Date = Nothing, Optional ByVal DtTransferenciaAlmoxarifadoFinal As Date = Nothing, Optional ByVal IcSincronizado As Integer = 0) As List(Of TransferenciaAlmoxarifadoBO)
    Dim ObjDAL As ITransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarTransferenciaAlmoxarifadoDAL
    Dim Dr As Common.DbDataReader = Nothing
    Dim TransferenciaAlmoxarifadoLista As New List(Of TransferenciaAlmoxarifadoBO)
    Try

      ' _acessoPermitido uses BDados, so here the caller is responsible for having opened it.
      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      Dr = ObjDAL._consultar(BDados, CdAlmoxarifadoEntrada, CdAlmoxarifadoSaida, CdFuncionario, CdPessoaUsuaria, CdTransferenciaAlmoxarifado, DtTransferenciaAlmoxarifadoInicial, DtTransferenciaAlmoxarifadoFinal, "", IcSincronizado)
      While Dr.Read
        Dim TransferenciaAlmoxarifadoReg As New TransferenciaAlmoxarifadoBO(BDados)
        With TransferenciaAlmoxarifadoReg
          If Dr("Cd_AlmoxarifadoEntrada") IsNot DBNull.Value Then .CdAlmoxarifadoEntrada = CInt(Dr("Cd_AlmoxarifadoEntrada")) Else .CdAlmoxarifadoEntrada = 0
          If Dr("Cd_AlmoxarifadoSaida") IsNot DBNull.Value Then .CdAlmoxarifadoSaida = CInt(Dr("Cd_AlmoxarifadoSaida")) Else .CdAlmoxarifadoSaida = 0
          If Dr("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = CInt(Dr("Cd_Funcionario")) Else .CdFuncionario = 0
          If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
          If Dr("Cd_TransferenciaAlmoxarifado") IsNot DBNull.Value Then .CdTransferenciaAlmoxarifado = CInt(Dr("Cd_TransferenciaAlmoxarifado")) Else .CdTransferenciaAlmoxarifado = 0
          If Dr("Dt_TransferenciaAlmoxarifado") IsNot DBNull.Value Then .DtTransferenciaAlmoxarifado = CDate(Dr("Dt_TransferenciaAlmoxarifado")) Else .DtTransferenciaAlmoxarifado = Nothing
          If Dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CInt(Dr("Ic_Sincronizado")) Else .IcSincronizado = 0
          If Dr("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = CStr(Dr("Nm_Pessoa")) Else .NmPessoa = String.Empty
          If Dr("Nm_AlmoxarifadoSaida") IsNot DBNull.Value Then .NmAlmoxarifadoSaida = CStr(Dr("Nm_AlmoxarifadoSaida")) Else .NmAlmoxarifadoSaida = String.Empty
          If Dr("Nm_AlmoxarifadoEntrada") IsNot DBNull.Value Then .NmAlmoxarifadoEntrada = CStr(Dr("Nm_AlmoxarifadoEntrada")) Else .NmAlmoxarifadoEntrada = String.Empty
          If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(Dr("No_CheckSum")) Else .NoCheckSum = 0
        End With
        TransferenciaAlmoxarifadoLista.Add(TransferenciaAlmoxarifadoReg)
      End While
    Catch ex As System.Exception
      Throw ex
    Finally
      ' Only the reader is closed; the connection is left in whatever state the caller put it.
      If Dr IsNot Nothing Then Dr.Close()
    End Try

    Return TransferenciaAlmoxarifadoLista
  End Function

  ''' <summary>
  ''' Same zero-code guard, first-row-only read and Nothing-on-no-row result as Obter, but without
  ''' opening or closing BDados, so it can be used on a connection the caller already opened.
  ''' </summary>
  Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer) As TransferenciaAlmoxarifadoBO
    If CdPessoaUsuaria = 0 And CdTransferenciaAlmoxarifado = 0 Then Throw New System.Exception("Erro na consulta da TransferenciaAlmoxarifado, não foi informado o código para pesquisa")
    Dim ObjDAL As ITransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarTransferenciaAlmoxarifadoDAL
    Dim Dr As Common.DbDataReader
    Dim TransferenciaAlmoxarifado As TransferenciaAlmoxarifadoBO = Nothing
    Try

      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      Dr = ObjDAL._obter(BDados, CdPessoaUsuaria, CdTransferenciaAlmoxarifado)
      If Dr.Read Then
        Dim TransferenciaAlmoxarifadoReg As New TransferenciaAlmoxarifadoBO(BDados)
        With TransferenciaAlmoxarifadoReg
          If Dr("Cd_AlmoxarifadoEntrada") IsNot DBNull.Value Then .CdAlmoxarifadoEntrada = CInt(Dr("Cd_AlmoxarifadoEntrada")) Else .CdAlmoxarifadoEntrada = 0
          If Dr("Cd_AlmoxarifadoSaida") IsNot DBNull.Value Then .CdAlmoxarifadoSaida = CInt(Dr("Cd_AlmoxarifadoSaida")) Else .CdAlmoxarifadoSaida = 0
          If Dr("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = CInt(Dr("Cd_Funcionario")) Else .CdFuncionario = 0
          If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
          If Dr("Cd_TransferenciaAlmoxarifado") IsNot DBNull.Value Then .CdTransferenciaAlmoxarifado = CInt(Dr("Cd_TransferenciaAlmoxarifado")) Else .CdTransferenciaAlmoxarifado = 0
          If Dr("Dt_TransferenciaAlmoxarifado") IsNot DBNull.Value Then .DtTransferenciaAlmoxarifado = CDate(Dr("Dt_TransferenciaAlmoxarifado")) Else .DtTransferenciaAlmoxarifado = Nothing
          If Dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CInt(Dr("Ic_Sincronizado")) Else .IcSincronizado = 0
          If Dr("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = CStr(Dr("Nm_Pessoa")) Else .NmPessoa = String.Empty
          If Dr("Nm_AlmoxarifadoSaida") IsNot DBNull.Value Then .NmAlmoxarifadoSaida = CStr(Dr("Nm_AlmoxarifadoSaida")) Else .NmAlmoxarifadoSaida = String.Empty
          If Dr("Nm_AlmoxarifadoEntrada") IsNot DBNull.Value Then .NmAlmoxarifadoEntrada = CStr(Dr("Nm_AlmoxarifadoEntrada")) Else .NmAlmoxarifadoEntrada = String.Empty
          If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(Dr("No_CheckSum")) Else .NoCheckSum = 0
        End With
        TransferenciaAlmoxarifado = TransferenciaAlmoxarifadoReg
      End If
    Catch ex As System.Exception
      Throw ex
    Finally
      If Dr IsNot Nothing Then Dr.Close()
    End Try

    Return TransferenciaAlmoxarifado
  End Function

  ''' <summary>
  ''' Saves a list of headers as one unit. The permission check runs on its own connection, which is
  ''' closed before the scope is created, so that the connection reopened inside the scope is opened
  ''' under the new transaction.
  ''' </summary>
  Public Sub Salvar(ByRef TransferenciaAlmoxarifadoBO As List(Of TransferenciaAlmoxarifadoBO))
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      BDados.FecharConexao()
      ' RequiresNew starts a transaction independent of any ambient one the caller may hold, so
      ' this batch commits or rolls back on its own.
      Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        For Each TransferenciaAlmoxarifado As TransferenciaAlmoxarifadoBO In TransferenciaAlmoxarifadoBO
          ' Only BOs whose FoiAtualizado is True are written, and the rest are skipped without
          ' touching the database. An empty list, or one with no updated BOs, completes the scope
          ' having written nothing.
          If TransferenciaAlmoxarifado.FoiAtualizado Then
            ' Binds the BO to this instance's BancoDeDados, which is now the connection opened
            ' inside the scope, before it writes.
            TransferenciaAlmoxarifado.DefinirBDados(BDados)
            TransferenciaAlmoxarifado._salvar()
          End If
        Next
        ' Reached only if every _salvar returned. An exception skips Complete, and disposing the
        ' scope then rolls back every write in the batch, including those already made.
        TS.Complete()
      End Using
    Catch ex As System.Exception
      Throw ex
    Finally
      ' Closes whichever connection is open at that point: the one reopened inside the scope, or
      ' the one opened for the permission check if that check threw.
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Unlike the list overload, this writes the BO without looking at FoiAtualizado.
  ''' </summary>
  Public Sub Salvar(ByRef TransferenciaAlmoxarifadoBO As TransferenciaAlmoxarifadoBO)
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      BDados.FecharConexao()
      Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        TransferenciaAlmoxarifadoBO.DefinirBDados(BDados)
        TransferenciaAlmoxarifadoBO._salvar()
        TS.Complete()
      End Using
    Catch ex As System.Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Requires the "Alterar" permission rather than "Incluir". The connection is opened only for
  ''' that check, and the new BO is built with BDados, which is closed again before returning.
  ''' </summary>
  Public Function Novo() As TransferenciaAlmoxarifadoBO
    Dim TransferenciaAlmoxarifado As TransferenciaAlmoxarifadoBO
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      TransferenciaAlmoxarifado = New TransferenciaAlmoxarifadoBO(BDados)
    Catch ex As System.Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

    Return TransferenciaAlmoxarifado
  End Function

  ''' <summary>
  ''' Writes in one step on the plain open connection, with no TransactionScope. The Integer from
  ''' _incluir is returned as is, and Finally closes the connection after that value has been
  ''' computed.
  ''' </summary>
  Public Function Incluir(ByRef TransferenciaAlmoxarifado As TransferenciaAlmoxarifadoBO) As Integer
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      TransferenciaAlmoxarifado.DefinirBDados(BDados)
      Return TransferenciaAlmoxarifado._incluir
    Catch ex As System.Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Like Incluir, this calls _alterar on the plain open connection with no TransactionScope, so
  ''' only what _alterar itself does is covered.
  ''' </summary>
  Public Sub Alterar(ByRef TransferenciaAlmoxarifado As TransferenciaAlmoxarifadoBO)
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      TransferenciaAlmoxarifado.DefinirBDados(BDados)
      TransferenciaAlmoxarifado._alterar()
    Catch ex As System.Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Deletes every BO in the list inside one RequiresNew transaction. Unlike the single-BO
  ''' overload, it calls only each BO's _excluir and does not call
  ''' _excluirItemTransferenciaAlmoxarifado first.
  ''' </summary>
  Public Sub Excluir(ByRef TransferenciaAlmoxarifadoBO As List(Of TransferenciaAlmoxarifadoBO), Optional ByVal IcSincronizando As Boolean = False)
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      BDados.FecharConexao()
      Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        For Each TransferenciaAlmoxarifado As TransferenciaAlmoxarifadoBO In TransferenciaAlmoxarifadoBO
          TransferenciaAlmoxarifado.DefinirBDados(BDados)
          TransferenciaAlmoxarifado._excluir()
        Next
        ' If any _excluir throws, Complete is skipped and none of the deletions in the list are
        ' kept.
        TS.Complete()
      End Using
    Catch ex As System.Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Deletes one header together with all of its items inside a single RequiresNew transaction.
  ''' </summary>
  Public Sub Excluir(ByRef TransferenciaAlmoxarifadoBO As TransferenciaAlmoxarifadoBO, Optional ByVal IcSincronizando As Boolean = False)
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      BDados.FecharConexao()
      Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        TransferenciaAlmoxarifadoBO.DefinirBDados(BDados)
        ' Items are deleted before the header inside the same scope, so a failure in either step
        ' rolls both back and leaves the header with its items. This call needs both codes
        ' nonzero, otherwise _consultarItemTransferenciaAlmoxarifado throws before anything is
        ' deleted.
        _excluirItemTransferenciaAlmoxarifado(TransferenciaAlmoxarifadoBO.CdPessoaUsuaria, TransferenciaAlmoxarifadoBO.CdTransferenciaAlmoxarifado)
        TransferenciaAlmoxarifadoBO._excluir()
        TS.Complete()
      End Using
    Catch ex As System.Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Returns True for each of the five names Consultar, Incluir, Alterar, Excluir and Imprimir, and
  ''' throws ErroGenericoException for any other name, so it never returns False. It fetches a
  ''' UsuarioBO through Contexto._obterUsuario with BDados, and every caller opens the connection
  ''' before calling it.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
    Dim AcessoPermitido As Boolean = False
    Dim ObjUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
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
        ' The message embeds dsMetodo. For example, "Salvar" gives "O usuário não tem permissão
        ' para modulo  : Salvar procure o suporte técnico".
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select

    Return AcessoPermitido
  End Function
#End Region

#Region "ItemTransferenciaAlmoxarifado"
  ''' <summary>
  ''' Re-saves every item already stored for the given header. The items are read from the database
  ''' and each one is written back through its own _salvar, all inside one RequiresNew transaction.
  ''' </summary>
  Public Sub SalvarItemTransferenciaAlmoxarifado(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer)
    Dim ItemSincronizarEntradaLista As New List(Of ItemTransferenciaAlmoxarifadoBO)
    Try
      ' The connection is opened inside the scope, so the read and every write share it. Finally
      ' closes it only after the scope has been disposed.
      Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        _salvarItemTransferenciaAlmoxarifado(CdPessoaUsuaria, CdTransferenciaAlmoxarifado)
        TS.Complete()
      End Using
    Catch ex As System.Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Creates or updates one item from the given values inside its own RequiresNew transaction; the
  ''' BO returned by the Friend method is discarded here.
  ''' </summary>
  Public Sub SalvarItemTransferenciaAlmoxarifado(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer, ByVal NoItemTransferenciaAlmoxarifado As Integer, ByVal CdProduto As Integer, ByVal QtUnidade As Decimal, ByVal CdAlmoxarifadoEntrada As Integer, ByVal CdAlmoxarifadoSaida As Integer, ByVal DtTransferenciaAlmoxarifado As Date)
    Try
      Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        _salvarItemTransferenciaAlmoxarifado(CdPessoaUsuaria, CdTransferenciaAlmoxarifado, NoItemTransferenciaAlmoxarifado, CdProduto, QtUnidade, CdAlmoxarifadoEntrada, CdAlmoxarifadoSaida, DtTransferenciaAlmoxarifado)
        TS.Complete()
      End Using
    Catch ex As System.Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Deletes every item of one header inside a new transaction. Both codes must be nonzero, or
  ''' _consultarItemTransferenciaAlmoxarifado throws and the scope is disposed without Complete.
  ''' </summary>
  Public Sub ExcluirItemTransferenciaAlmoxarifado(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer)
    Try
      Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        _excluirItemTransferenciaAlmoxarifado(CdPessoaUsuaria, CdTransferenciaAlmoxarifado)
        TS.Complete()
      End Using
    Catch ex As System.Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Deletes the single item identified by the three codes, inside its own transaction.
  ''' </summary>
  Public Sub ExcluirItemTransferenciaAlmoxarifado(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer, ByVal NoItemTransferenciaAlmoxarifado As Integer)
    Try
      Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        _excluirItemTransferenciaAlmoxarifado(CdPessoaUsuaria, CdTransferenciaAlmoxarifado, NoItemTransferenciaAlmoxarifado)
        TS.Complete()
      End Using
    Catch ex As System.Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Opens and closes the connection around _obterItemTransferenciaAlmoxarifado and returns Nothing
  ''' when no row matches; no TransactionScope is used because nothing is written.
  ''' </summary>
  Public Function ObterItemTransferenciaAlmoxarifado(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer, ByVal NoItemTransferenciaAlmoxarifado As Integer) As ItemTransferenciaAlmoxarifadoBO
    Dim ItemTransferenciaAlmoxarifado As ItemTransferenciaAlmoxarifadoBO
    Try
      BDados.AbrirConexao()
      ItemTransferenciaAlmoxarifado = _obterItemTransferenciaAlmoxarifado(CdPessoaUsuaria, CdTransferenciaAlmoxarifado, NoItemTransferenciaAlmoxarifado)
    Catch ex As System.Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

    Return ItemTransferenciaAlmoxarifado
  End Function

  ''' <summary>
  ''' Returns all items of one header. Both codes must be nonzero, and a header with no items gives
  ''' an empty list.
  ''' </summary>
  Public Function ConsultarItemTransferenciaAlmoxarifado(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer) As List(Of ItemTransferenciaAlmoxarifadoBO)
    Dim ItensTransferenciaAlmoxarifadoBO As List(Of ItemTransferenciaAlmoxarifadoBO)
    Try
      BDados.AbrirConexao()
      ItensTransferenciaAlmoxarifadoBO = _consultarItemTransferenciaAlmoxarifado(CdPessoaUsuaria, CdTransferenciaAlmoxarifado)
    Catch ex As System.Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

    Return ItensTransferenciaAlmoxarifadoBO
  End Function


  ''' <summary>
  ''' Runs on the caller's open connection. It reads the stored items, rebinds each to BDados and
  ''' calls its _salvar, so one enclosing transaction covers every item.
  ''' </summary>
  Friend Sub _salvarItemTransferenciaAlmoxarifado(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer)
    Dim ItensTransferenciaAlmoxarifado As List(Of ItemTransferenciaAlmoxarifadoBO) = _consultarItemTransferenciaAlmoxarifado(CdPessoaUsuaria, CdTransferenciaAlmoxarifado)
    For Each ItemTransferenciaAlmoxarifado As ItemTransferenciaAlmoxarifadoBO In ItensTransferenciaAlmoxarifado
      With ItemTransferenciaAlmoxarifado
        .DefinirBDados(BDados)
        ._salvar()
      End With
    Next
  End Sub

  ''' <summary>
  ''' Builds an item BO with BDados from the given key and values, saves it and returns it. Like the
  ''' other Friend members, it expects BDados to be open already.
  ''' </summary>
  Friend Function _salvarItemTransferenciaAlmoxarifado(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer, ByVal NoItemTransferenciaAlmoxarifado As Integer, ByVal CdProduto As Integer, ByVal QtUnidade As Decimal, ByVal CdAlmoxarifadoEntrada As Integer, ByVal CdAlmoxarifadoSaida As Integer, ByVal DtTransferenciaAlmoxarifado As Date) As ItemTransferenciaAlmoxarifadoBO
    Dim ItemTransferenciaAlmoxarifado As New ItemTransferenciaAlmoxarifadoBO(BDados)
    With ItemTransferenciaAlmoxarifado
      .CdPessoaUsuaria = CdPessoaUsuaria
      .CdTransferenciaAlmoxarifado = CdTransferenciaAlmoxarifado
      .NoItemTransferenciaAlmoxarifado = NoItemTransferenciaAlmoxarifado
      .CdProduto = CdProduto
      ' The key fields are set before ._consultar and the new values after it. Whatever
      ' ._consultar fills in for that key therefore cannot replace the QtUnidade,
      ' CdAlmoxarifadoEntrada, CdAlmoxarifadoSaida and DtTransferenciaAlmoxarifado assigned below.
      ._consultar()

      .QtUnidade = QtUnidade
      .CdAlmoxarifadoEntrada = CdAlmoxarifadoEntrada
      .CdAlmoxarifadoSaida = CdAlmoxarifadoSaida
      .DtTransferenciaAlmoxarifado = DtTransferenciaAlmoxarifado

      ._salvar()
    End With

    Return ItemTransferenciaAlmoxarifado
  End Function

  ''' <summary>
  ''' Sets the three key fields and calls ._consultar before ._excluir, so the BO carries whatever
  ''' ._consultar fills in for that key when it deletes.
  ''' </summary>
  Friend Sub _excluirItemTransferenciaAlmoxarifado(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer, ByVal NoItemTransferenciaAlmoxarifado As Integer)
    Dim ItemTransferenciaAlmoxarifado As New ItemTransferenciaAlmoxarifadoBO(BDados)
    With ItemTransferenciaAlmoxarifado
      .CdPessoaUsuaria = CdPessoaUsuaria
      .CdTransferenciaAlmoxarifado = CdTransferenciaAlmoxarifado
      .NoItemTransferenciaAlmoxarifado = NoItemTransferenciaAlmoxarifado
      ._consultar()
      ._excluir()
    End With
  End Sub

  ''' <summary>
  ''' Each item returned by _consultarItemTransferenciaAlmoxarifado is rebound to BDados and
  ''' refreshed with ._consultar before ._excluir. A header with no items deletes nothing, and a
  ''' zero code throws before any deletion.
  ''' </summary>
  Friend Sub _excluirItemTransferenciaAlmoxarifado(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer)
    Dim ItensTransferenciaAlmoxarifado As List(Of ItemTransferenciaAlmoxarifadoBO) = _consultarItemTransferenciaAlmoxarifado(CdPessoaUsuaria, CdTransferenciaAlmoxarifado)
    For Each ItemTransferenciaAlmoxarifado As ItemTransferenciaAlmoxarifadoBO In ItensTransferenciaAlmoxarifado
      With ItemTransferenciaAlmoxarifado
        .DefinirBDados(BDados)
        ._consultar()
        ._excluir()
      End With
    Next
  End Sub

  Friend Function _obterItemTransferenciaAlmoxarifado(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer, ByVal NoItemTransferenciaAlmoxarifado As Integer) As ItemTransferenciaAlmoxarifadoBO
    ' Throws only when all three codes are 0, so (5, 0, 0) goes through to the DAL. This guard is
    ' looser than the one in _consultarItemTransferenciaAlmoxarifado, which needs both header
    ' codes.
    If CdTransferenciaAlmoxarifado = 0 And CdPessoaUsuaria = 0 And NoItemTransferenciaAlmoxarifado = 0 Then Throw New System.Exception("Erro na consulta da ItemTransferenciaAlmoxarifado, não foi informado o código para pesquisa")
    Dim ObjDAL As IItemTransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarItemTransferenciaAlmoxarifadoDAL
    Dim Dr As Common.DbDataReader
    Dim ItemTransferenciaAlmoxarifado As ItemTransferenciaAlmoxarifadoBO = Nothing
    Try
      ' The DAL's _obter takes CdTransferenciaAlmoxarifado before CdPessoaUsuaria, the reverse of
      ' this method's own parameter order, so keep that order when editing the call.
      Dr = ObjDAL._obter(BDados, CdTransferenciaAlmoxarifado, CdPessoaUsuaria, NoItemTransferenciaAlmoxarifado)
      If Dr.Read Then
        Dim ItemTransferenciaAlmoxarifadoReg As New ItemTransferenciaAlmoxarifadoBO(BDados)
        With ItemTransferenciaAlmoxarifadoReg
          ' NULL columns become 0 or String.Empty. Qt_Unidade goes through CDec, so a fractional
          ' quantity such as 2.5 is kept rather than rounded.
          If Dr("Cd_KardexEntrada") IsNot DBNull.Value Then .CdKardexEntrada = CInt(Dr("Cd_KardexEntrada")) Else .CdKardexEntrada = 0
          If Dr("Cd_KardexSaida") IsNot DBNull.Value Then .CdKardexSaida = CInt(Dr("Cd_KardexSaida")) Else .CdKardexSaida = 0
          If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
          If Dr("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(Dr("Cd_Produto")) Else .CdProduto = 0
          If Dr("Cd_TransferenciaAlmoxarifado") IsNot DBNull.Value Then .CdTransferenciaAlmoxarifado = CInt(Dr("Cd_TransferenciaAlmoxarifado")) Else .CdTransferenciaAlmoxarifado = 0
          If Dr("No_ItemTransferenciaAlmoxarifado") IsNot DBNull.Value Then .NoItemTransferenciaAlmoxarifado = CInt(Dr("No_ItemTransferenciaAlmoxarifado")) Else .NoItemTransferenciaAlmoxarifado = 0
          If Dr("Qt_Unidade") IsNot DBNull.Value Then .QtUnidade = CDec(Dr("Qt_Unidade")) Else .QtUnidade = 0
          If Dr("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CStr(Dr("Nm_Produto")) Else .NmProduto = String.Empty
          If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(Dr("No_CheckSum")) Else .NoCheckSum = 0
        End With
        ItemTransferenciaAlmoxarifado = ItemTransferenciaAlmoxarifadoReg
      End If
    Catch ex As System.Exception
      Throw ex
    Finally
      If Dr IsNot Nothing Then Dr.Close()
    End Try

    Return ItemTransferenciaAlmoxarifado
  End Function

  Friend Function _consultarItemTransferenciaAlmoxarifado(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer) As List(Of ItemTransferenciaAlmoxarifadoBO)
    Dim ObjDAL As IItemTransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarItemTransferenciaAlmoxarifadoDAL
    Dim Dr As Common.DbDataReader = Nothing
    Dim ItemTransferenciaAlmoxarifadoLista As New List(Of ItemTransferenciaAlmoxarifadoBO)
    ' Both header codes are required here (OrElse): (5, 0) or (0, 9) throws before the DAL is
    ' called. This means the callers that re-save or delete all items stop before acting on a
    ' partial key.
    If CdTransferenciaAlmoxarifado = 0 OrElse CdPessoaUsuaria = 0 Then Throw New System.Exception("Erro na consulta da ItemTransferenciaAlmoxarifado, não foi informado o código para pesquisa")

    Try
      ' Unlike the item _obter call above, this DAL call takes CdPessoaUsuaria before
      ' CdTransferenciaAlmoxarifado.
      Dr = ObjDAL._consultar(BDados, CdPessoaUsuaria, CdTransferenciaAlmoxarifado)

      While Dr.Read
        Dim ItemTransferenciaAlmoxarifadoReg As New ItemTransferenciaAlmoxarifadoBO(BDados)
        With ItemTransferenciaAlmoxarifadoReg
          If Dr("Cd_KardexEntrada") IsNot DBNull.Value Then .CdKardexEntrada = CInt(Dr("Cd_KardexEntrada")) Else .CdKardexEntrada = 0
          If Dr("Cd_KardexSaida") IsNot DBNull.Value Then .CdKardexSaida = CInt(Dr("Cd_KardexSaida")) Else .CdKardexSaida = 0
          If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
          If Dr("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(Dr("Cd_Produto")) Else .CdProduto = 0
          If Dr("Cd_TransferenciaAlmoxarifado") IsNot DBNull.Value Then .CdTransferenciaAlmoxarifado = CInt(Dr("Cd_TransferenciaAlmoxarifado")) Else .CdTransferenciaAlmoxarifado = 0
          If Dr("No_ItemTransferenciaAlmoxarifado") IsNot DBNull.Value Then .NoItemTransferenciaAlmoxarifado = CInt(Dr("No_ItemTransferenciaAlmoxarifado")) Else .NoItemTransferenciaAlmoxarifado = 0
          If Dr("Qt_Unidade") IsNot DBNull.Value Then .QtUnidade = CDec(Dr("Qt_Unidade")) Else .QtUnidade = 0
          If Dr("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CStr(Dr("Nm_Produto")) Else .NmProduto = String.Empty
          If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(Dr("No_CheckSum")) Else .NoCheckSum = 0
        End With
        ItemTransferenciaAlmoxarifadoLista.Add(ItemTransferenciaAlmoxarifadoReg)
      End While
    Catch ex As System.Exception
      Throw ex
    Finally
      ' Only the reader is closed; the connection stays open for the caller, which may go on to
      ' write the returned items on it.
      If Dr IsNot Nothing Then Dr.Close()
    End Try

    Return ItemTransferenciaAlmoxarifadoLista
  End Function

#End Region

End Class
