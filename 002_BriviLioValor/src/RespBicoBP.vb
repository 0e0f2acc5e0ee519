' Manages RespBico records for a module's database. It reads them through a DAL built by
' FabricaDeDados and maps each reader row into a RespBicoBO. Inserts, updates, saves and deletions
' are handed to the objects themselves after they are bound to the shared BancoDeDados. Every
' public method except ControleDeResponsabilidade opens the connection, checks _acessoPermitido
' and closes the connection in Finally; the Friend _consultar and _obter variants neither open nor
' close it and expect a caller that already holds it open. ControleDeResponsabilidade walks a
' user's bicos, updates or flags them by control type, then reloads or blacklists that user's RFID
' cards in the pump automation, reporting progress through AndamentoSistema.
Imports System
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Threading.Thread
Imports BriviLio.Valor.Comum

Public Class RespBicoBP
''' <summary>
''' Shared by every read and write of this instance and passed into each RespBicoBO it builds or
''' persists, so they all act through the same database object.
''' </summary>
Private _BDados As BancoDeDados
  ''' <summary>
  ''' Read back through the usuarioVO property by _acessoPermitido, which resolves it via Contexto,
  ''' and by ControleDeResponsabilidade, which hands it to the helper BPs it creates.
  ''' </summary>
  Private _usuarioVO As Comum.UsuarioVO

  ''' <summary>
  ''' Signature for progress handlers that receive a plain-text description of the current step.
  ''' </summary>
  Public Delegate Sub AndamentoRespBicoEventHandler(ByVal DsAndamento As String)
  ''' <summary>
  ''' Returned by ControleDeResponsabilidade; as a Structure its three flags start False and change
  ''' only in the branches that assign them, e.g. IcRecadastrarCartoesComCaixaAberto turns True only
  ''' when a per-caixa bico meets one of the listed automation models.
  ''' </summary>
  Public Structure ResultadoControleDeResponsabilidade
      Dim IcConcluidoComSucesso As Boolean
      Dim IcRecadastrarCartoesComCaixaAberto As Boolean
      Dim IcLiberarBicosComCaixa As Boolean
  End Structure
''' <summary>
''' Refuses construction without a module, because the module is what selects the BancoDeDados
''' instance; use one of the other constructors.
''' </summary>
Public Sub New()
  Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RespBicoBP sem informar o módulo do Sistema")
End Sub

''' <summary>
''' Public entry point: creates its own BancoDeDados for the given module and keeps the user for
''' permission checks and helper objects.
''' </summary>
Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, _
    ByRef UsuarioVO As Comum.UsuarioVO)
  ' Each listed module builds a BancoDeDados for that same module with an empty second argument; a
  ' module value outside these cases leaves _BDados as Nothing.
  Select Case NoModuloSistema
    Case Comum.Enumerador.ModuloSistema.ModuloBaseDados
      _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloBaseDados, "")
    Case Comum.Enumerador.ModuloSistema.ModuloContabil
      _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloContabil, "")
    Case Comum.Enumerador.ModuloSistema.ModuloControleCaixa
      _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloControleCaixa, "")
    Case Comum.Enumerador.ModuloSistema.ModuloControleCheque
      _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloControleCheque, "")
    Case Comum.Enumerador.ModuloSistema.ModuloFarmacia
      _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloFarmacia, "")
    Case Comum.Enumerador.ModuloSistema.ModuloPDV
      _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloPDV, "")
    Case Comum.Enumerador.ModuloSistema.ModuloFiscal
      _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloFiscal, "")
    Case Comum.Enumerador.ModuloSistema.ModuloRestaurante
      _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloRestaurante, "")
    Case Comum.Enumerador.ModuloSistema.ModuloMovimentoDiario
      _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloMovimentoDiario, "")
    Case Comum.Enumerador.ModuloSistema.ModuloControleRefeicao
      _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloControleRefeicao, "")
    Case Comum.Enumerador.ModuloSistema.ModuloSegurancaAlimentar
      _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ModuloSegurancaAlimentar, "")
  End Select
  _usuarioVO = UsuarioVO
End Sub

''' <summary>
''' Lets code in the same assembly reuse an existing BancoDeDados, so work done here goes through
''' the caller's database object instead of a new one.
''' </summary>
Friend Sub New(ByRef BDados As BancoDeDados, _
    ByRef UsuarioVO As Comum.UsuarioVO)
  _BDados = BDados
  _usuarioVO = UsuarioVO
End Sub

''' <summary>
''' The database object every method below opens and closes; callers of the Friend methods must have
''' it open before calling them.
''' </summary>
Public ReadOnly Property BDados() As BancoDeDados
  Get
    Return _BDados
  End Get
End Property

Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
  Get
    Return _usuarioVO
  End Get
End Property
      Public Event AndamentoRespBico As AndamentoRespBicoEventHandler

      ''' <summary>
      ''' Lists RespBico rows matching the filters; omitted arguments arrive as 0 or the default
      ''' Date and are passed to the DAL unchanged, which decides how they filter. The connection is
      ''' opened and closed here, so the caller needs none open, and no matching rows gives an empty
      ''' list, not Nothing.
      ''' </summary>
      Public Function Consultar _
(Optional ByVal CdBico As Byte = Nothing, _
 Optional ByVal CdCaixa As Integer = Nothing, _
 Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
 Optional ByVal DtRespBico As Date = Nothing) _
        As List(Of RespBicoBO)


          'Criar DAO
          Dim dao As IRespBicoDAL = FabricaDeDados.FabricarRespBicoDAL()
          ' Declared outside Try so Finally can close it; it stays Nothing if the permission check
          ' or the DAL call throws first.
          Dim reader As Common.DbDataReader = Nothing
          Dim colecaoRespBicoBO As List(Of RespBicoBO) = New List(Of RespBicoBO)

          ' The Finally block closes the connection on every path, including a refused permission
          ' check.
          Try

              'Abrir conexão e verifica permissão.
              BDados.AbrirConexao()

              ' Checked only after the connection is open; a refusal throws and Finally still
              ' closes the connection.
              If _acessoPermitido("Consultar") = False Then
                  Throw New ErroGenericoException( _
                   "Usuário não tem permissão para consultar")
              End If

              'Consultar
              reader = dao._consultar(BDados, _
                 CdBico, _
                 CdCaixa, _
                 CdPessoaUsuaria, _
                 DtRespBico)

              ' One RespBicoBO per row, each bound to the same BDados as this instance.
              While reader.Read() = True
                  Dim RespBicoBO As New RespBicoBO(BDados)
                  With RespBicoBO
    ' Every column follows the same pattern: a DBNull becomes Nothing, which gives the property
    ' the default value of its type; otherwise the raw value is assigned and converted implicitly
    ' to the property type.
    If reader("Cd_Bico") IsNot DBNull.Value Then
      .CdBico = (reader("Cd_Bico"))
    Else
      .CdBico = Nothing
    End If
    If reader("Cd_Caixa") IsNot DBNull.Value Then
      .CdCaixa = (reader("Cd_Caixa"))
    Else
      .CdCaixa = Nothing
    End If
    If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
      .CdPessoaUsuaria = (reader("Cd_PessoaUsuaria"))
    Else
      .CdPessoaUsuaria = Nothing
    End If
    If reader("Dt_RespBico") IsNot DBNull.Value Then
      .DtRespBico = (reader("Dt_RespBico"))
    Else
      .DtRespBico = Nothing
    End If
    If reader("Ic_Sincronizado") IsNot DBNull.Value Then
      .IcSincronizado = (reader("Ic_Sincronizado"))
    Else
      .IcSincronizado = Nothing
    End If
    If reader("No_EncerranteEletronicoAbertura") IsNot DBNull.Value Then
      .NoEncerranteEletronicoAbertura = (reader("No_EncerranteEletronicoAbertura"))
    Else
      .NoEncerranteEletronicoAbertura = Nothing
    End If
    If reader("No_EncerranteEletronicoFechamento") IsNot DBNull.Value Then
      .NoEncerranteEletronicoFechamento = (reader("No_EncerranteEletronicoFechamento"))
    Else
      .NoEncerranteEletronicoFechamento = Nothing
    End If
    If reader("No_EncerranteMecanicoAbertura") IsNot DBNull.Value Then
      .NoEncerranteMecanicoAbertura = (reader("No_EncerranteMecanicoAbertura"))
    Else
      .NoEncerranteMecanicoAbertura = Nothing
    End If
    If reader("No_EncerranteMecanicoFechamento") IsNot DBNull.Value Then
      .NoEncerranteMecanicoFechamento = (reader("No_EncerranteMecanicoFechamento"))
    Else
      .NoEncerranteMecanicoFechamento = Nothing
    End If
    If reader("Qt_Venda") IsNot DBNull.Value Then
      .QtVenda = (reader("Qt_Venda"))
    Else
      .QtVenda = Nothing
    End If
    If reader("No_CheckSum") IsNot DBNull.Value Then
      .NoCheckSum = (reader("No_CheckSum"))
    Else
      .NoCheckSum = Nothing
    End If
                  End With

                  ' Rows are appended in the order the reader returns them.
                  colecaoRespBicoBO.Add(RespBicoBO)
              End While

          Catch Ex As Exception
              Throw Ex
          Finally

              'Fechar Conexão
              BDados.FecharConexao()
              ' Closed after FecharConexao; the guard covers a reader that was never assigned
              ' because an earlier step threw.
              If reader IsNot Nothing Then
                  reader.Close()
              End If
          End Try

          Return colecaoRespBicoBO

      End Function

      ''' <summary>
      ''' Fetches a single RespBico by key; when the DAL yields no row it returns Nothing, and only
      ''' the first row is read even if more match.
      ''' </summary>
      Public Function Obter _
      (ByRef CdBico As Byte, _
       ByRef CdCaixa As Integer, _
       ByRef CdPessoaUsuaria As Integer, _
       ByRef DtRespBico As Date) _
                 As RespBicoBO

          ' Rejects a lookup with no key at all: with CdBico = 0, CdCaixa = 0, CdPessoaUsuaria = 0
          ' and DtRespBico at its default every test is True and it throws, while a single
          ' non-default value such as CdCaixa = 7 lets the query run. This happens before any
          ' connection is opened.
          If CdBico = Nothing And
              CdCaixa = Nothing And
              CdPessoaUsuaria = Nothing And
              DtRespBico = Nothing Then

              Throw New Exception("Erro na consulta da RespBico, não foi informado o código para pesquisa")
          End If

          'Criar DAO
          Dim dao As IRespBicoDAL = FabricaDeDados.FabricarRespBicoDAL()
          Dim reader As Common.DbDataReader = Nothing
          Dim RespBicoBO As RespBicoBO = Nothing

          Try

              'Abrir conexão e verifica permissão.
              BDados.AbrirConexao()

              If _acessoPermitido("Consultar") = False Then
                  Throw New ErroGenericoException( _
                   "Usuário não tem permissão para consultar")
              End If

              'Consultar
              reader = dao._obter(BDados, CdBico, CdCaixa, CdPessoaUsuaria, DtRespBico)

              'Ler dados
              If reader.Read() Then
                  ' Mapped with the same DBNull rule as Consultar and assigned to the result only
                  ' after every column is set.
                  Dim obj As New RespBicoBO(BDados)
                  With obj
    If reader("Cd_Bico") IsNot DBNull.Value Then
      .CdBico = (reader("Cd_Bico"))
    Else
      .CdBico = Nothing
    End If
    If reader("Cd_Caixa") IsNot DBNull.Value Then
      .CdCaixa = (reader("Cd_Caixa"))
    Else
      .CdCaixa = Nothing
    End If
    If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
      .CdPessoaUsuaria = (reader("Cd_PessoaUsuaria"))
    Else
      .CdPessoaUsuaria = Nothing
    End If
    If reader("Dt_RespBico") IsNot DBNull.Value Then
      .DtRespBico = (reader("Dt_RespBico"))
    Else
      .DtRespBico = Nothing
    End If
    If reader("Ic_Sincronizado") IsNot DBNull.Value Then
      .IcSincronizado = (reader("Ic_Sincronizado"))
    Else
      .IcSincronizado = Nothing
    End If
    If reader("No_EncerranteEletronicoAbertura") IsNot DBNull.Value Then
      .NoEncerranteEletronicoAbertura = (reader("No_EncerranteEletronicoAbertura"))
    Else
      .NoEncerranteEletronicoAbertura = Nothing
    End If
    If reader("No_EncerranteEletronicoFechamento") IsNot DBNull.Value Then
      .NoEncerranteEletronicoFechamento = (reader("No_EncerranteEletronicoFechamento"))
    Else
      .NoEncerranteEletronicoFechamento = Nothing
    End If
    If reader("No_EncerranteMecanicoAbertura") IsNot DBNull.Value Then
      .NoEncerranteMecanicoAbertura = (reader("No_EncerranteMecanicoAbertura"))
    Else
      .NoEncerranteMecanicoAbertura = Nothing
    End If
    If reader("No_EncerranteMecanicoFechamento") IsNot DBNull.Value Then
      .NoEncerranteMecanicoFechamento = (reader("No_EncerranteMecanicoFechamento"))
    Else
      .NoEncerranteMecanicoFechamento = Nothing
    End If
    If reader("Qt_Venda") IsNot DBNull.Value Then
      .QtVenda = (reader("Qt_Venda"))
    Else
      .QtVenda = Nothing
    End If
    If reader("No_CheckSum") IsNot DBNull.Value Then
      .NoCheckSum = (reader("No_CheckSum"))
    Else
      .NoCheckSum = Nothing
    End If
                  End With
                  RespBicoBO = obj
              End If

          Catch Ex As Exception
              Throw Ex
          Finally

              BDados.FecharConexao()
              If reader IsNot Nothing Then
                  reader.Close()
              End If
          End Try
          ' Nothing here means no matching row; errors are thrown rather than returned.
          Return RespBicoBO
      End Function

      ''' <summary>
      ''' Same query and mapping as Consultar, but it neither opens nor closes the connection: the
      ''' caller must already have BDados open and it stays open afterwards; only the reader is
      ''' closed here.
      ''' </summary>
      Friend Function _consultar _
  (Optional ByVal CdBico As Byte = Nothing, _
   Optional ByVal CdCaixa As Integer = Nothing, _
   Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
   Optional ByVal DtRespBico As Date = Nothing) _
            As List(Of RespBicoBO)


          'Criar DAO
          Dim dao As IRespBicoDAL = FabricaDeDados.FabricarRespBicoDAL()
          Dim reader As Common.DbDataReader = Nothing
          Dim colecaoRespBicoBO As List(Of RespBicoBO) = New List(Of RespBicoBO)

          Try

              ' The permission check still runs on each call, even when used inside a larger
              ' operation.
              If _acessoPermitido("Consultar") = False Then
                  Throw New ErroGenericoException( _
                   "Usuário não tem permissão para consultar")
              End If

              'Consultar
              reader = dao._consultar(BDados, _
                   CdBico, _
                   CdCaixa, _
                   CdPessoaUsuaria, _
                   DtRespBico)

              While reader.Read() = True
                  Dim RespBicoBO As New RespBicoBO(BDados)
                  With RespBicoBO
    If reader("Cd_Bico") IsNot DBNull.Value Then
      .CdBico = (reader("Cd_Bico"))
    Else
      .CdBico = Nothing
    End If
    If reader("Cd_Caixa") IsNot DBNull.Value Then
      .CdCaixa = (reader("Cd_Caixa"))
    Else
      .CdCaixa = Nothing
    End If
    If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
      .CdPessoaUsuaria = (reader("Cd_PessoaUsuaria"))
    Else
      .CdPessoaUsuaria = Nothing
    End If
    If reader("Dt_RespBico") IsNot DBNull.Value Then
      .DtRespBico = (reader("Dt_RespBico"))
    Else
      .DtRespBico = Nothing
    End If
    If reader("Ic_Sincronizado") IsNot DBNull.Value Then
      .IcSincronizado = (reader("Ic_Sincronizado"))
    Else
      .IcSincronizado = Nothing
    End If
    If reader("No_EncerranteEletronicoAbertura") IsNot DBNull.Value Then
      .NoEncerranteEletronicoAbertura = (reader("No_EncerranteEletronicoAbertura"))
    Else
      .NoEncerranteEletronicoAbertura = Nothing
    End If
    If reader("No_EncerranteEletronicoFechamento") IsNot DBNull.Value Then
      .NoEncerranteEletronicoFechamento = (reader("No_EncerranteEletronicoFechamento"))
    Else
      .NoEncerranteEletronicoFechamento = Nothing
    End If
    If reader("No_EncerranteMecanicoAbertura") IsNot DBNull.Value Then
      .NoEncerranteMecanicoAbertura = (reader("No_EncerranteMecanicoAbertura"))
    Else
      .NoEncerranteMecanicoAbertura = Nothing
    End If
    If reader("No_EncerranteMecanicoFechamento") IsNot DBNull.Value Then
      .NoEncerranteMecanicoFechamento = (reader("No_EncerranteMecanicoFechamento"))
    Else
      .NoEncerranteMecanicoFechamento = Nothing
    End If
    If reader("Qt_Venda") IsNot DBNull.Value Then
      .QtVenda = (reader("Qt_Venda"))
    Else
      .QtVenda = Nothing
    End If
    If reader("No_CheckSum") IsNot DBNull.Value Then
      .NoCheckSum = (reader("No_CheckSum"))
    Else
      .NoCheckSum = Nothing
    End If
                  End With

                  colecaoRespBicoBO.Add(RespBicoBO)
              End While

          Catch Ex As Exception
              Throw Ex
          Finally

              'Fechar reader
              If reader IsNot Nothing Then
                  ' Closing the reader is the only cleanup, which leaves the caller's connection
                  ' usable for its next step.
                  reader.Close()
              End If
          End Try

          Return colecaoRespBicoBO

      End Function

      ''' <summary>
      ''' Connection-less counterpart of Obter with the same all-empty key guard; the caller owns
      ''' the open connection.
      ''' </summary>
      Friend Function _obter _
    (ByRef CdBico As Byte, _
     ByRef CdCaixa As Integer, _
     ByRef CdPessoaUsuaria As Integer, _
     ByRef DtRespBico As Date) _
               As RespBicoBO

          If CdBico = Nothing And
              CdCaixa = Nothing And
              CdPessoaUsuaria = Nothing And
              DtRespBico = Nothing Then

              Throw New Exception("Erro na consulta da RespBico, não foi informado o código para pesquisa")
          End If

          'Criar DAO
          Dim dao As IRespBicoDAL = FabricaDeDados.FabricarRespBicoDAL()
          Dim reader As Common.DbDataReader = Nothing
          Dim RespBicoBO As RespBicoBO = Nothing

          Try

              ' Runs on the caller's open connection, since nothing here opens one.
              If _acessoPermitido("Consultar") = False Then
                  Throw New ErroGenericoException( _
                   "Usuário não tem permissão para consultar")
              End If

              'Consultar
              reader = dao._obter(BDados, CdBico, CdCaixa, CdPessoaUsuaria, DtRespBico)

              'Ler dados
              If reader.Read() Then
                  Dim obj As New RespBicoBO(BDados)
                  With obj
    If reader("Cd_Bico") IsNot DBNull.Value Then
      .CdBico = (reader("Cd_Bico"))
    Else
      .CdBico = Nothing
    End If
    If reader("Cd_Caixa") IsNot DBNull.Value Then
      .CdCaixa = (reader("Cd_Caixa"))
    Else
      .CdCaixa = Nothing
    End If
    If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
      .CdPessoaUsuaria = (reader("Cd_PessoaUsuaria"))
    Else
      .CdPessoaUsuaria = Nothing
    End If
    If reader("Dt_RespBico") IsNot DBNull.Value Then
      .DtRespBico = (reader("Dt_RespBico"))
    Else
      .DtRespBico = Nothing
    End If
    If reader("Ic_Sincronizado") IsNot DBNull.Value Then
      .IcSincronizado = (reader("Ic_Sincronizado"))
    Else
      .IcSincronizado = Nothing
    End If
    If reader("No_EncerranteEletronicoAbertura") IsNot DBNull.Value Then
      .NoEncerranteEletronicoAbertura = (reader("No_EncerranteEletronicoAbertura"))
    Else
      .NoEncerranteEletronicoAbertura = Nothing
    End If
    If reader("No_EncerranteEletronicoFechamento") IsNot DBNull.Value Then
      .NoEncerranteEletronicoFechamento = (reader("No_EncerranteEletronicoFechamento"))
    Else
      .NoEncerranteEletronicoFechamento = Nothing
    End If
    If reader("No_EncerranteMecanicoAbertura") IsNot DBNull.Value Then
      .NoEncerranteMecanicoAbertura = (reader("No_EncerranteMecanicoAbertura"))
    Else
      .NoEncerranteMecanicoAbertura = Nothing
    End If
    If reader("No_EncerranteMecanicoFechamento") IsNot DBNull.Value Then
      .NoEncerranteMecanicoFechamento = (reader("No_EncerranteMecanicoFechamento"))
    Else
      .NoEncerranteMecanicoFechamento = Nothing
    End If
    If reader("Qt_Venda") IsNot DBNull.Value Then
      .QtVenda = (reader("Qt_Venda"))
    Else
      .QtVenda = Nothing
    End If
    If reader("No_CheckSum") IsNot DBNull.Value Then
      .NoCheckSum = (reader("No_CheckSum"))
    Else
      .NoCheckSum = Nothing
    End If
                  End With
                  RespBicoBO = obj
              End If

          Catch Ex As Exception
              Throw Ex
          Finally

              'Fechar reader
              If reader IsNot Nothing Then
                  reader.Close()
              End If
          End Try
          ' Nothing when no row matched.
          Return RespBicoBO
      End Function



      ''' <summary>
      ''' Saves the changed objects of a list in one transaction: if any _salvar throws, the scope
      ''' is disposed without Complete and none of the work is committed.
      ''' </summary>
      Public Sub Salvar(ByRef RespBicoBO As List(Of RespBicoBO))
          Try
              'Abrir Conexão
              BDados.AbrirConexao()

              ' The permission check uses a connection opened outside any transaction, which is
              ' closed again before the scope starts.
              If _acessoPermitido("Alterar") = False Then
                  Throw New ErroGenericoException( _
                   "Usuário não tem permissão para salvar")
              End If

              ' Closing here and reopening inside the scope opens the connection under the new
              ' ambient transaction; RequiresNew means it does not join a transaction the caller
              ' may already have.
              BDados.FecharConexao()
              'Abrir transação
              Using scope As _
                New Transactions.TransactionScope( _
                    Transactions.TransactionScopeOption.RequiresNew)

                  'Abrir Conexão
                  BDados.AbrirConexao()
                  ' Items with FoiAtualizado False are skipped, so a list without changed items
                  ' commits an empty transaction.
                  For Each item As RespBicoBO In RespBicoBO
                      If item.FoiAtualizado = True Then
                          ' Rebinds each item to this instance's BDados so it uses the connection
                          ' opened inside the scope, even if it was loaded through another one.
                          item.DefinirBDados(BDados)
                          item._salvar()
                      End If
                  Next
                  'Fecha transação
                  scope.Complete()

              End Using

          Catch Ex As Exception
              Throw Ex
          Finally
              'Fechar Conexão
              BDados.FecharConexao()
          End Try

      End Sub

      ''' <summary>
      ''' Single-object save: unlike the list overload it does not test FoiAtualizado, so the object
      ''' always reaches _salvar.
      ''' </summary>
      Public Sub Salvar(ByRef RespBicoBO As RespBicoBO)
          Try

              'Abrir Conexão
              BDados.AbrirConexao()


              If _acessoPermitido("Alterar") = False Then
                  Throw New ErroGenericoException( _
                   "Usuário não tem permissão para salvar")
              End If
              BDados.FecharConexao()

              'Abrir transação
              Using scope As _
                New Transactions.TransactionScope( _
                    Transactions.TransactionScopeOption.RequiresNew)

                  'Abrir Conexão
                  BDados.AbrirConexao()
                  RespBicoBO.DefinirBDados(BDados)
                  ' Complete below is reached only if _salvar returns normally; otherwise
                  ' disposing the scope discards the change.
                  RespBicoBO._salvar()


                  'Fecha transação
                  scope.Complete()

              End Using

          Catch Ex As Exception
              Throw Ex
          Finally
              'Fechar Conexão
              BDados.FecharConexao()
          End Try
      End Sub


      ''' <summary>
      ''' Returns an empty RespBicoBO bound to BDados after an "Alterar" check; the connection is
      ''' opened only for that check, and Finally closes it after the return value is built.
      ''' </summary>
      Public Function Novo() As RespBicoBO
          Try
              BDados.AbrirConexao()
              If _acessoPermitido("Alterar") = False Then
                  Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
              End If

              Return New RespBicoBO(BDados)

          Catch Ex As Exception
              Throw Ex
          Finally
              BDados.FecharConexao()
          End Try
      End Function


      ''' <summary>
      ''' Inserts one record on a plain open connection, without a TransactionScope, and returns the
      ''' Integer given back by _incluir through the function-name variable.
      ''' </summary>
      Public Function Incluir(ByRef RespBico As RespBicoBO) _
                      As Integer
          Try
              BDados.AbrirConexao()

              If _acessoPermitido("Incluir") = False Then
                  Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
              End If

              RespBico.DefinirBDados(BDados)
              Incluir = RespBico._incluir()

          Catch Ex As Exception
              Throw Ex
          Finally
              BDados.FecharConexao()
          End Try
      End Function


      ''' <summary>
      ''' Updates one record on a plain open connection, with no transaction of its own.
      ''' </summary>
      Public Sub Alterar(ByRef RespBico As RespBicoBO)
          Try

              BDados.AbrirConexao()

              If _acessoPermitido("Alterar") = False Then
                  Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
              End If

              RespBico.DefinirBDados(BDados)
              RespBico._alterar()

          Catch Ex As Exception
              Throw Ex
          Finally
              BDados.FecharConexao()
          End Try
      End Sub

      ''' <summary>
      ''' Deletes every item of the list in one new transaction; if any _excluir throws, Complete is
      ''' skipped and no deletion is committed.
      ''' </summary>
      Public Sub Excluir(ByRef RespBicoBO As List(Of RespBicoBO), Optional IcSincronizando As Boolean = False)
          Try
              'Abrir Conexão
              BDados.AbrirConexao()
              If _acessoPermitido("Excluir") = False Then
                  Throw New ErroGenericoException( _
                   "Usuário não tem permissão para excluir")
              End If

              ' Closed before the scope so the connection can be reopened under the new
              ' transaction, as in Salvar.
              BDados.FecharConexao()

              'Abrir transação
              Using scope As _
                New Transactions.TransactionScope( _
                    Transactions.TransactionScopeOption.RequiresNew)

                  'Abrir Conexão
                  BDados.AbrirConexao()
                  ' Unlike the list Salvar there is no filter: every item is rebound and deleted.
                  For Each item As RespBicoBO In RespBicoBO
                      item.DefinirBDados(BDados)
                      item._excluir()
                  Next

                  'Fecha transação
                  scope.Complete()

              End Using

          Catch Ex As Exception
              Throw Ex
          Finally
              'Fechar Conexão
              BDados.FecharConexao()
          End Try

      End Sub

      ''' <summary>
      ''' Single-object delete wrapped in its own RequiresNew transaction, like the list overload.
      ''' </summary>
      Public Sub Excluir _
   (ByRef RespBicoBO As RespBicoBO, Optional IcSincronizando As Boolean = False)
          Try

              'Abrir Conexão
              BDados.AbrirConexao()

              If _acessoPermitido("Excluir") = False Then
                  Throw New ErroGenericoException( _
                   "Usuário não tem permissão para excluir")
              End If

              BDados.FecharConexao()

              'Abrir transação
              Using scope As _
                New Transactions.TransactionScope( _
                    Transactions.TransactionScopeOption.RequiresNew)

                  'Abrir Conexão
                  BDados.AbrirConexao()

                  RespBicoBO.DefinirBDados(BDados)
                  RespBicoBO._excluir()

                  'Fecha transação
                  scope.Complete()

              End Using

          Catch Ex As Exception
              Throw Ex
          Finally
              'Fechar Conexão
              BDados.FecharConexao()
          End Try

      End Sub

      ''' <summary>
      ''' Raised with step descriptions during ControleDeResponsabilidade so a caller can show
      ''' progress.
      ''' </summary>
      Public Event AndamentoSistema(ByVal DsAndamento As String)


      ''' <summary>
      ''' Maps an operation name to a permission: the five names below all return True, and any
      ''' other name throws instead of returning False. Names must match exactly, including
      ''' "Impremir".
      ''' </summary>
      Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

          Dim permitido As Boolean = False
          ' Resolves the user through Contexto with BDados before the name is tested, so this runs
          ' on every check.
          Dim usuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

          Select Case dsMetodo
              Case "Consultar"
                  'consultar
                  permitido = True
              Case "Incluir"
                  'Incluir
                  permitido = True
              Case "Alterar"
                  'Alterar
                  permitido = True
              Case "Excluir"
                  'Excluir
                  permitido = True
              Case "Impremir"
                  'Impremir
                  permitido = True

              ' An unknown name raises ErroGenericoException whose message includes the name.
              Case Else
                  Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
          End Select


          Return permitido

      End Function

      ''' <summary>
      ''' Applies the responsibility control to every bico of a user in three stages: read the
      ''' bicos, process them in one transaction, then, when flagged, reload or blacklist the user's
      ''' RFID cards outside that transaction. Any exception propagates, so a returned result always
      ''' has IcConcluidoComSucesso True.
      ''' </summary>
      Public Function ControleDeResponsabilidade _
     (ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema,
      ByRef CdPessoaUsuaria As Integer, _
      ByRef AutomacaoBO As AutomacaoBombaBO) _
      As ResultadoControleDeResponsabilidade

          'Criar DAO
          Dim dao As IRespBicoDAL = FabricaDeDados.FabricarRespBicoDAL()
          ' Both helpers are built from the module passed in and this instance's user.
          Dim bicosBP As New BicoBP(NoModuloSistema,
                                    usuarioVO)
          Dim cartaoRFIDBP As New CartaoRfIdBP(NoModuloSistema,
                                               usuarioVO)

          Dim listaBicosBO As New List(Of BicoBO)
          Dim listaCartoesBO As New List(Of CartaoRfIdBO)

          ' The Structure and the Boolean start False; icExcluirCartoes turns True only in the
          ' per-caixa branch below and decides whether the card stage runs.
          Dim resultado As ResultadoControleDeResponsabilidade
          Dim icExcluirCartoes As Boolean
          RaiseEvent AndamentoSistema("Iniciando Controle de Responsabilidade")

          Try
              BDados.AbrirConexao()

              ' Bicos are read with the connection open and outside any transaction; the arguments
              ' besides CdPessoaUsuaria are passed as they stand.
              listaBicosBO = bicosBP._consultar(0, CdPessoaUsuaria, 0, "", 0, -1)
              BDados.FecharConexao()
              Try

                  ' All bico updates share one RequiresNew scope with the connection opened inside
                  ' it; if any update throws, Complete is skipped and none of them is committed.
                  Using scope As _
                New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                      BDados.AbrirConexao()
                      'Faz a retirada da postura que o bico deve ter de acordo com o controle de responsabilidade
                      For Each objBico As BicoBO In listaBicosBO
                          'responsabilidade por caixa
                          If objBico.NoTipoControleResponsabilidade = 2 Then
                              ' True when the model is CBC06Identifid, HorustechIdentifid,
                              ' HorustechTWC or CESNA: for HorustechTWC the inner And chain is
                              ' False and Not makes it True; for a model outside the four both
                              ' parts are False and the Else branch runs.
                              If Not (AutomacaoBO.CdModeloAutomacaoBombas <> Comum.Enumerador.ModeloAutomacaoBombas.CBC06Identifid AndAlso
                                AutomacaoBO.CdModeloAutomacaoBombas <> Comum.Enumerador.ModeloAutomacaoBombas.HorustechIdentifid AndAlso
                                AutomacaoBO.CdModeloAutomacaoBombas <> Comum.Enumerador.ModeloAutomacaoBombas.HorustechTWC) OrElse
                                AutomacaoBO.CdModeloAutomacaoBombas = Comum.Enumerador.ModeloAutomacaoBombas.CESNA Then
                                  ' Matching bicos are not written here; they only set the flags
                                  ' that trigger the card stage.
                                  resultado.IcRecadastrarCartoesComCaixaAberto = True
                                  'Deve-se solicitar para parar o bico
                                  icExcluirCartoes = True
                              Else
                                  ' Other models get their liberation record rewritten with the
                                  ' bico's current values, passing False in the eleventh argument.
                                  bicosBP._atulizarLiberacaoBico(BDados,
                                                                 objBico.CdPessoaUsuaria,
                                                                 objBico.CdBico,
                                                                 objBico.CdCaixa,
                                                                 objBico.CdVeiculo,
                                                                 objBico.NoTipoPagamento,
                                                                 objBico.NoTipoVencimento,
                                                                 objBico.IcBaixaAutomatica,
                                                                 objBico.VlAbastecimento,
                                                                 objBico.TxDescontoAbastecimento,
                                                                 False,
                                                                 objBico.NoHodometro)
                              End If
                              'Responsabilidade por operador
                          ElseIf objBico.NoTipoControleResponsabilidade = 1 Then
                              ' Per-operator bicos only mark the result; nothing is written for
                              ' them.
                              resultado.IcLiberarBicosComCaixa = False
                              resultado.IcConcluidoComSucesso = True
                          End If
                      Next
                      ' Commits only after every bico in the list has been handled without an
                      ' exception.
                      scope.Complete()
                  End Using
              Catch ex As Exception
                  Throw ex
              Finally
                  ' Closing here ends the transactional connection whether or not the scope
                  ' completed.
                  BDados.FecharConexao()
              End Try
              'Identifica os cartões na automação de acordo com o modo de controle
              BDados.AbrirConexao()
              ' The card stage runs on a fresh connection outside the transaction, so its changes
              ' are not rolled back with the bico updates; it is skipped unless a per-caixa bico
              ' met one of the four models.
              If icExcluirCartoes = True Then
                  ' For every model except HorustechTWC the automation's attendant identifiers are
                  ' all cleared and then rebuilt from the user's cards.
                  If AutomacaoBO.CdModeloAutomacaoBombas <> Comum.Enumerador.ModeloAutomacaoBombas.HorustechTWC Then
                      RaiseEvent AndamentoSistema("Excluindo todos cartões da automação")
                      AutomacaoBO._limparTodosIdentificadoresDeFrentista()
                      RaiseEvent AndamentoSistema("Concluido")
                      listaCartoesBO = cartaoRFIDBP._consultar(0, CdPessoaUsuaria, 0, "", "", "", "", 0)

                      Dim cartaoRFID As CartaoRfIdBO
                      For Each cartaoRFID In listaCartoesBO
                          With cartaoRFID
                              ' Only cards whose holder has at least one open caixa are loaded
                              ' back; a count of 0 sends the card to the Else branch.
                              If .ConsultarQtCaixaAberto(BDados,
                                                         .CdPessoaUsuaria,
                                                         .CdFuncionario) > 0 Then
                                  RaiseEvent AndamentoSistema("Incluíndo o cartão " & .DsIdentificadorCartao)
                                  ' Pauses the calling thread 500 ms before each inclusion, so
                                  ' loading 10 cards adds at least 5 seconds.
                                  Sleep(500)
                                  ' The automation returns the slot it used in NoResultado and an
                                  ' error text in DsResultadoErro.
                                  Dim resultadoVO As BriviLio.Valor.Comum.ResultadoIntegerVO = AutomacaoBO._incluirIdentificadorDeFrentista(cartaoRFID)
                                  .NoPosicaoRegistro = resultadoVO.NoResultado
                                  ' -1 marks a failed inclusion: its error text is reported and
                                  ' the card is not saved; otherwise _alterar persists the new
                                  ' position together with the Frentista identification type.
                                  If .NoPosicaoRegistro <> -1 Then
                                      RaiseEvent AndamentoSistema("Concluído inclusão cartão : " & .DsIdentificadorCartao & " ; Posição : " & .NoPosicaoRegistro)
                                      .NoTipoIdentificacao = Comum.Enumerador.NoTipoIdentificacaoRfid.Frentista
                                      ._alterar()
                                  Else
                                      RaiseEvent AndamentoSistema(resultadoVO.DsResultadoErro)
                                  End If
                              Else
                                  ' Cards without an open caixa get -1 in memory only; _alterar is
                                  ' not called for them.
                                  .NoPosicaoRegistro = -1
                              End If
                          End With
                      Next
                  ElseIf AutomacaoBO.CdModeloAutomacaoBombas = Comum.Enumerador.ModeloAutomacaoBombas.HorustechTWC Then
                      ' HorustechTWC is not cleared and refilled: each card returned for the
                      ' blacklist gets a task recorded with the
                      ' SolicitadoParaInclusaoCartaoListaNegra status instead of a direct call to
                      ' the automation.
                      listaCartoesBO = cartaoRFIDBP._consultarCartoesQueSeraoIncluidosNaListaNegra(CdPessoaUsuaria)
                      RaiseEvent AndamentoSistema("Vão ser incluido " & listaCartoesBO.Count.ToString & " na lista negra")
                      For Each cartaoRFID As CartaoRfIdBO In listaCartoesBO
                          With cartaoRFID
                              cartaoRFIDBP._incluirTarefaIdentificacaoRFIDAutomacao(cartaoRFID, Comum.Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.SolicitadoParaInclusaoCartaoListaNegra)
                          End With
                      Next
                  End If
              End If
              RaiseEvent AndamentoSistema("Concluído o Controle de Responsabilidade")
              ' Reached only when nothing threw; the Finally below closes the card-stage
              ' connection.
              resultado.IcConcluidoComSucesso = True

          Catch Ex As Exception
              Throw Ex
          Finally
              BDados.FecharConexao()
          End Try
          Return resultado
      End Function

  End Class
