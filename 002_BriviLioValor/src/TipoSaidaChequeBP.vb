' Reads, creates, updates and deletes TipoSaidaChequeBO records for one user over a BancoDeDados
' handle chosen at construction. The public reads open the shared connection, run the permission
' check, get a data reader from a DAL made by FabricaDeDados, copy each row column by column into
' a new BO with database NULLs replaced by defaults, and close the connection and reader in
' Finally. The Friend reads _consultar and _obter do the same mapping but leave the connection to
' the caller, so code already holding an open handle can reuse it. The list and single-object
' Salvar and Excluir check permission on a briefly opened connection, close it, then reopen it
' inside a new TransactionScope and hand the handle to each BO before it writes itself. Novo,
' Incluir and Alterar open the connection, check permission and act on it without a transaction
' scope.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
'''  Classe de Regra de Negocio BP da classe TipoSaidaChequeBP
''' </summary>
''' <remarks>GERADO VIA ValorGear</remarks>
Public Class TipoSaidaChequeBP

  ''' <summary>
  ''' Database handle used by every method here and handed to each BO this class builds or writes;
  ''' it is set only in a constructor and never replaced afterwards.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' User object passed to Contexto._obterUsuario inside _acessoPermitido, the only place it is
  ''' read.
  ''' </summary>
  Private _usuarioVO As UsuarioVO

  ''' <summary>
  ''' The parameterless constructor always throws, so an instance can only exist through one of the
  ''' two constructors below that supply a handle or a module to build one from.
  ''' </summary>
  Sub New()
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoSaidaChequeBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Each listed module gets its own new BancoDeDados built with that module and an empty second
  ''' argument; a ModuloSistema value outside this list matches no Case and leaves _BDados as
  ''' Nothing. The ByRef parameters are only read, never reassigned.
  ''' </summary>
  Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
    Select Case NoModuloSistema
      Case ModuloSistema.Compras : _BDados = New BancoDeDados(ModuloSistema.Compras, "")
      Case ModuloSistema.Estoque : _BDados = New BancoDeDados(ModuloSistema.Estoque, "")
      Case ModuloSistema.Fiscal : _BDados = New BancoDeDados(ModuloSistema.Fiscal, "")
      Case ModuloSistema.Importacao : _BDados = New BancoDeDados(ModuloSistema.Importacao, "")
      Case ModuloSistema.Financeiro : _BDados = New BancoDeDados(ModuloSistema.Financeiro, "")
      Case ModuloSistema.Caixa : _BDados = New BancoDeDados(ModuloSistema.Caixa, "")
      Case ModuloSistema.Vendas : _BDados = New BancoDeDados(ModuloSistema.Vendas, "")
      Case ModuloSistema.Consultas : _BDados = New BancoDeDados(ModuloSistema.Consultas, "")
      Case ModuloSistema.Contabilidade : _BDados = New BancoDeDados(ModuloSistema.Contabilidade, "")
      Case ModuloSistema.DFe : _BDados = New BancoDeDados(ModuloSistema.DFe, "")
      Case ModuloSistema.OrdemServico : _BDados = New BancoDeDados(ModuloSistema.OrdemServico, "")
    End Select
    _usuarioVO = UsuarioVO
  End Sub

  ''' <summary>
  ''' Shares a BancoDeDados instance the caller already owns instead of creating one, which is what
  ''' the Friend _consultar and _obter expect, since they neither open nor close the connection.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
    _BDados = BDados
    _usuarioVO = UsuarioVO
  End Sub

  ''' <summary>
  ''' Every method below goes through this property, so all of them act on the single handle set by
  ''' the constructor.
  ''' </summary>
  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property

  ''' <summary>
  ''' Read by _acessoPermitido to load the user before any operation is allowed.
  ''' </summary>
  Public ReadOnly Property usuarioVO() As UsuarioVO
    Get
      Return _usuarioVO
    End Get
  End Property

  Public Event AndamentoTipoSaidaCheque(ByVal DsAndamento As String)

  ''' <summary>
  '''     Metodo Consultar como Argumentos Opcionais e retorno em List(Of TipoSaidaChequeBO)
  ''' </summary>
  ''' <example>
  '''     Dim oTipoSaidaChequeBP as BriviLio.Valor.TipoSaidaChequeBP
  '''     Dim oTipoSaidaChequeBP_LST as Generic.List(Of BriviLio.Valor.TipoSaidaChequeBO)
  '''     Dim oTipoSaidaChequeBO as BriviLio.Valor.TipoSaidaChequeBO
  '''     oTipoSaidaChequeBP = new BriviLio.Valor.TipoSaidaChequeBP
  '''     oTipoSaidaChequeBP_LST = oTipoSaidaChequeBP.Consultar()
  '''     For Each oTipoSaidaChequeBO In oTipoSaidaChequeBP_LST
  '''       'Codigo do Script
  '''     Next
  ''' </example>
  ''' <returns>BriviLio.Valor.Comum.Generic.List(Of BriviLio.Valor.TipoSaidaChequeBO)</returns>
  ''' <remarks>GERADO VIA ValorGear</remarks>
  Public Function Consultar(Optional ByVal CdSaidaCheque As Integer = 0) As Generic.List(Of TipoSaidaChequeBO)
    ' A fresh DAL comes from the factory on each call. The reader starts as Nothing so the Finally
    ' block can tell whether the DAL call was reached before closing it.
    Dim oTipoSaidaChequeDAL As ITipoSaidaChequeDAL = FabricaDeDados.FabricarTipoSaidaChequeDAL
    Dim oTipoSaidaChequeDR As System.Data.Common.DbDataReader = Nothing
    Dim oTipoSaidaChequeBO As BriviLio.Valor.TipoSaidaChequeBO
    Dim oTipoSaidaChequeBO_LST As New Generic.List(Of TipoSaidaChequeBO)

    Try
      ' The connection is opened before the permission check because _acessoPermitido loads the
      ' user through BDados.
      BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' The filter code goes to the DAL unchanged; with no argument the optional default of 0 is
      ' what is sent.
      oTipoSaidaChequeDR = oTipoSaidaChequeDAL._consultar(BDados, CdSaidaCheque)

      ' The reader is forward-only: each Read moves to the next row and returns False once the
      ' rows run out, ending the loop.
      While oTipoSaidaChequeDR.Read
        ' Every row gets its own BO bound to the same BDados, so objects in the returned list can
        ' later be saved or deleted through this handle.
        oTipoSaidaChequeBO = New TipoSaidaChequeBO(BDados)
        With oTipoSaidaChequeBO
          ' Every column is tested against DBNull before conversion, and NULL becomes 0, False or
          ' String.Empty, so a caller cannot tell a NULL from a stored zero, false or empty value.
          ' Example: a row with Cd_Banco NULL and Nm_SaidaCheque NULL yields CdBanco = 0 and
          ' NmSaidaCheque = "".
          If oTipoSaidaChequeDR("Cd_Banco") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.CdBanco = CType(oTipoSaidaChequeDR("Cd_Banco"), Integer)
          Else
            oTipoSaidaChequeBO.CdBanco = 0
          End If
          If oTipoSaidaChequeDR("Cd_SaidaCheque") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.CdSaidaCheque = CType(oTipoSaidaChequeDR("Cd_SaidaCheque"), Integer)
          Else
            oTipoSaidaChequeBO.CdSaidaCheque = 0
          End If
          If oTipoSaidaChequeDR("Fl_AceitarChDataFutura") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlAceitarChDataFutura = CType(oTipoSaidaChequeDR("Fl_AceitarChDataFutura"), Boolean)
          Else
            oTipoSaidaChequeBO.FlAceitarChDataFutura = False
          End If
          If oTipoSaidaChequeDR("Fl_DigAgencia") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlDigAgencia = CType(oTipoSaidaChequeDR("Fl_DigAgencia"), Boolean)
          Else
            oTipoSaidaChequeBO.FlDigAgencia = False
          End If
          If oTipoSaidaChequeDR("Fl_DigConta") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlDigConta = CType(oTipoSaidaChequeDR("Fl_DigConta"), Boolean)
          Else
            oTipoSaidaChequeBO.FlDigConta = False
          End If
          If oTipoSaidaChequeDR("Fl_DigFornecedor") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlDigFornecedor = CType(oTipoSaidaChequeDR("Fl_DigFornecedor"), Boolean)
          Else
            oTipoSaidaChequeBO.FlDigFornecedor = False
          End If
          If oTipoSaidaChequeDR("Fl_PedirConfirmacaoChDataFutura") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlPedirConfirmacaoChDataFutura = CType(oTipoSaidaChequeDR("Fl_PedirConfirmacaoChDataFutura"), Boolean)
          Else
            oTipoSaidaChequeBO.FlPedirConfirmacaoChDataFutura = False
          End If
          If oTipoSaidaChequeDR("Fl_SaidaParaBanco") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlSaidaParaBanco = CType(oTipoSaidaChequeDR("Fl_SaidaParaBanco"), Boolean)
          Else
            oTipoSaidaChequeBO.FlSaidaParaBanco = False
          End If
          If oTipoSaidaChequeDR("Ic_Sincronizado") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.IcSincronizado = CType(oTipoSaidaChequeDR("Ic_Sincronizado"), Boolean)
          Else
            oTipoSaidaChequeBO.IcSincronizado = False
          End If
          If oTipoSaidaChequeDR("Nm_SaidaCheque") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NmSaidaCheque = CType(oTipoSaidaChequeDR("Nm_SaidaCheque"), String)
          Else
            oTipoSaidaChequeBO.NmSaidaCheque = String.Empty
          End If
          If oTipoSaidaChequeDR("No_LayOutExportacao") IsNot DBNull.Value Then
            ' This column and No_Relatorio are converted to Byte, so a stored value outside 0 to
            ' 255, such as 300, makes CType raise an OverflowException and the whole call fails
            ' with no list returned.
            oTipoSaidaChequeBO.NoLayOutExportacao = CType(oTipoSaidaChequeDR("No_LayOutExportacao"), Byte)
          Else
            oTipoSaidaChequeBO.NoLayOutExportacao = 0
          End If
          If oTipoSaidaChequeDR("No_Relatorio") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NoRelatorio = CType(oTipoSaidaChequeDR("No_Relatorio"), Byte)
          Else
            oTipoSaidaChequeBO.NoRelatorio = 0
          End If
          If oTipoSaidaChequeDR("No_CheckSum") IsNot DBNull.Value Then
            ' Read as Integer like the two code columns; a NULL checksum becomes 0.
            oTipoSaidaChequeBO.NoCheckSum = CType(oTipoSaidaChequeDR("No_CheckSum"), Integer)
          Else
            oTipoSaidaChequeBO.NoCheckSum = 0
          End If
        End With
        ' Rows are appended in the order the DAL returns them; when no row matches, the method
        ' returns an empty list rather than Nothing.
        oTipoSaidaChequeBO_LST.Add(oTipoSaidaChequeBO)
      End While
    Catch ex As Exception
      ' Any failure, including the permission exception, propagates to the caller only after the
      ' Finally block has run.
      Throw ex
    Finally
      ' The connection is closed first and the reader second, and both happen even when the
      ' permission check threw before the reader existed.
      BDados.FecharConexao()
      If Not oTipoSaidaChequeDR Is Nothing Then
        oTipoSaidaChequeDR.Close()
      End If
    End Try
    ' Reached only on success; the list holds one BO per row read.
    Return oTipoSaidaChequeBO_LST
  End Function

  ''' <summary>
  '''   Método Obter com parâmetro ByRef Integer CdTipoSaidaCheque
  ''' </summary>
  ''' <example>
  '''   Dim oTipoSaidaChequeBP As BriviLio.Valor.TipoSaidaChequeBP
  '''   Dim oTipoSaidaChequeBO As BriviLio.Valor.TipoSaidaChequeBO
  '''   oTipoSaidaChequeBP = New BriviLio.Valor.TipoSaidaChequeBP
  '''   oTipoSaidaChequeBO = oTipoSaidaChequeBP.Obter(CdTipoSaidaCheque)
  ''' </example>
  ''' <param name="CdSaidaCheque">Paramêtro Identificador ByRef Integer do BriviLio.Valor.TipoSaidaChequeBO" /></param>
  ''' <returns>BriviLio.Valor.TipoSaidaChequeBO</returns>
  ''' <remarks>GERADO VIA ValorGear</remarks>
  Public Function Obter(ByRef CdSaidaCheque As Integer) As TipoSaidaChequeBO
    ' A zero code is rejected before any connection is opened, so Obter(0) throws a plain
    ' Exception without touching the database. The ByRef argument is never reassigned.
    If CdSaidaCheque = 0 Then
      Throw New Exception("Erro na consulta da TipoSaidaCheque, não foi informado o código para pesquisa")
    End If
    Dim oTipoSaidaChequeDAL As ITipoSaidaChequeDAL = FabricaDeDados.FabricarTipoSaidaChequeDAL
    Dim oTipoSaidaChequeDR As System.Data.Common.DbDataReader
    Dim oTipoSaidaChequeBO As TipoSaidaChequeBO = Nothing
    Try
      ' As in Consultar, the connection must be open before the permission check, which reads the
      ' user through BDados.
      BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' The DAL is asked for the single record with this code.
      oTipoSaidaChequeDR = oTipoSaidaChequeDAL._obter(BDados, CdSaidaCheque)
      ' Only the first row is read; any further rows are ignored, and when there is no row the BO
      ' stays Nothing and Nothing is returned, so callers must test the result.
      If oTipoSaidaChequeDR.Read Then
        ' The new BO is bound to BDados and filled by the same NULL-to-default mapping used in
        ' Consultar.
        oTipoSaidaChequeBO = New TipoSaidaChequeBO(BDados)
        With oTipoSaidaChequeBO
          If oTipoSaidaChequeDR("Cd_Banco") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.CdBanco = CType(oTipoSaidaChequeDR("Cd_Banco"), Integer)
          Else
            oTipoSaidaChequeBO.CdBanco = 0
          End If
          If oTipoSaidaChequeDR("Cd_SaidaCheque") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.CdSaidaCheque = CType(oTipoSaidaChequeDR("Cd_SaidaCheque"), Integer)
          Else
            oTipoSaidaChequeBO.CdSaidaCheque = 0
          End If
          If oTipoSaidaChequeDR("Fl_AceitarChDataFutura") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlAceitarChDataFutura = CType(oTipoSaidaChequeDR("Fl_AceitarChDataFutura"), Boolean)
          Else
            oTipoSaidaChequeBO.FlAceitarChDataFutura = False
          End If
          If oTipoSaidaChequeDR("Fl_DigAgencia") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlDigAgencia = CType(oTipoSaidaChequeDR("Fl_DigAgencia"), Boolean)
          Else
            oTipoSaidaChequeBO.FlDigAgencia = False
          End If
          If oTipoSaidaChequeDR("Fl_DigConta") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlDigConta = CType(oTipoSaidaChequeDR("Fl_DigConta"), Boolean)
          Else
            oTipoSaidaChequeBO.FlDigConta = False
          End If
          If oTipoSaidaChequeDR("Fl_DigFornecedor") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlDigFornecedor = CType(oTipoSaidaChequeDR("Fl_DigFornecedor"), Boolean)
          Else
            oTipoSaidaChequeBO.FlDigFornecedor = False
          End If
          If oTipoSaidaChequeDR("Fl_PedirConfirmacaoChDataFutura") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlPedirConfirmacaoChDataFutura = CType(oTipoSaidaChequeDR("Fl_PedirConfirmacaoChDataFutura"), Boolean)
          Else
            oTipoSaidaChequeBO.FlPedirConfirmacaoChDataFutura = False
          End If
          If oTipoSaidaChequeDR("Fl_SaidaParaBanco") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlSaidaParaBanco = CType(oTipoSaidaChequeDR("Fl_SaidaParaBanco"), Boolean)
          Else
            oTipoSaidaChequeBO.FlSaidaParaBanco = False
          End If
          If oTipoSaidaChequeDR("Ic_Sincronizado") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.IcSincronizado = CType(oTipoSaidaChequeDR("Ic_Sincronizado"), Boolean)
          Else
            oTipoSaidaChequeBO.IcSincronizado = False
          End If
          If oTipoSaidaChequeDR("Nm_SaidaCheque") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NmSaidaCheque = CType(oTipoSaidaChequeDR("Nm_SaidaCheque"), String)
          Else
            oTipoSaidaChequeBO.NmSaidaCheque = String.Empty
          End If
          If oTipoSaidaChequeDR("No_LayOutExportacao") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NoLayOutExportacao = CType(oTipoSaidaChequeDR("No_LayOutExportacao"), Byte)
          Else
            oTipoSaidaChequeBO.NoLayOutExportacao = 0
          End If
          If oTipoSaidaChequeDR("No_Relatorio") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NoRelatorio = CType(oTipoSaidaChequeDR("No_Relatorio"), Byte)
          Else
            oTipoSaidaChequeBO.NoRelatorio = 0
          End If
          If oTipoSaidaChequeDR("No_CheckSum") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NoCheckSum = CType(oTipoSaidaChequeDR("No_CheckSum"), Integer)
          Else
            oTipoSaidaChequeBO.NoCheckSum = 0
          End If
        End With
      End If
    Catch ex As Exception
      ' The exception reaches the caller after the connection and reader are closed.
      Throw ex
    Finally
      ' Closes the connection whether the lookup succeeded, found nothing, or failed.
      BDados.FecharConexao()
      If Not oTipoSaidaChequeDR Is Nothing Then
        oTipoSaidaChequeDR.Close()
      End If
    End Try
    ' Either the filled BO or Nothing when the code matched no row.
    Return oTipoSaidaChequeBO
  End Function

  ''' <summary>
  ''' Same query and row mapping as Consultar, but the connection is neither opened nor closed here:
  ''' the caller must have BDados open beforehand and remains responsible for closing it. The
  ''' permission check still runs and reads the user over that open connection.
  ''' </summary>
  Friend Function _consultar(Optional ByVal CdSaidaCheque As Integer = 0) As Generic.List(Of TipoSaidaChequeBO)
    Dim oTipoSaidaChequeDAL As ITipoSaidaChequeDAL = FabricaDeDados.FabricarTipoSaidaChequeDAL
    Dim oTipoSaidaChequeDR As System.Data.Common.DbDataReader = Nothing
    Dim oTipoSaidaChequeBO As BriviLio.Valor.TipoSaidaChequeBO
    Dim oTipoSaidaChequeBO_LST As New Generic.List(Of TipoSaidaChequeBO)

    Try
      ' Runs on the caller's connection; this works only if that connection is already open.
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      oTipoSaidaChequeDR = oTipoSaidaChequeDAL._consultar(BDados, CdSaidaCheque)

      ' Each row becomes one BO bound to the caller's BDados, mapped with the same NULL defaults
      ' as the public Consultar.
      While oTipoSaidaChequeDR.Read
        oTipoSaidaChequeBO = New TipoSaidaChequeBO(BDados)
        With oTipoSaidaChequeBO
          If oTipoSaidaChequeDR("Cd_Banco") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.CdBanco = CType(oTipoSaidaChequeDR("Cd_Banco"), Integer)
          Else
            oTipoSaidaChequeBO.CdBanco = 0
          End If
          If oTipoSaidaChequeDR("Cd_SaidaCheque") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.CdSaidaCheque = CType(oTipoSaidaChequeDR("Cd_SaidaCheque"), Integer)
          Else
            oTipoSaidaChequeBO.CdSaidaCheque = 0
          End If
          If oTipoSaidaChequeDR("Fl_AceitarChDataFutura") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlAceitarChDataFutura = CType(oTipoSaidaChequeDR("Fl_AceitarChDataFutura"), Boolean)
          Else
            oTipoSaidaChequeBO.FlAceitarChDataFutura = False
          End If
          If oTipoSaidaChequeDR("Fl_DigAgencia") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlDigAgencia = CType(oTipoSaidaChequeDR("Fl_DigAgencia"), Boolean)
          Else
            oTipoSaidaChequeBO.FlDigAgencia = False
          End If
          If oTipoSaidaChequeDR("Fl_DigConta") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlDigConta = CType(oTipoSaidaChequeDR("Fl_DigConta"), Boolean)
          Else
            oTipoSaidaChequeBO.FlDigConta = False
          End If
          If oTipoSaidaChequeDR("Fl_DigFornecedor") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlDigFornecedor = CType(oTipoSaidaChequeDR("Fl_DigFornecedor"), Boolean)
          Else
            oTipoSaidaChequeBO.FlDigFornecedor = False
          End If
          If oTipoSaidaChequeDR("Fl_PedirConfirmacaoChDataFutura") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlPedirConfirmacaoChDataFutura = CType(oTipoSaidaChequeDR("Fl_PedirConfirmacaoChDataFutura"), Boolean)
          Else
            oTipoSaidaChequeBO.FlPedirConfirmacaoChDataFutura = False
          End If
          If oTipoSaidaChequeDR("Fl_SaidaParaBanco") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlSaidaParaBanco = CType(oTipoSaidaChequeDR("Fl_SaidaParaBanco"), Boolean)
          Else
            oTipoSaidaChequeBO.FlSaidaParaBanco = False
          End If
          If oTipoSaidaChequeDR("Ic_Sincronizado") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.IcSincronizado = CType(oTipoSaidaChequeDR("Ic_Sincronizado"), Boolean)
          Else
            oTipoSaidaChequeBO.IcSincronizado = False
          End If
          If oTipoSaidaChequeDR("Nm_SaidaCheque") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NmSaidaCheque = CType(oTipoSaidaChequeDR("Nm_SaidaCheque"), String)
          Else
            oTipoSaidaChequeBO.NmSaidaCheque = String.Empty
          End If
          If oTipoSaidaChequeDR("No_LayOutExportacao") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NoLayOutExportacao = CType(oTipoSaidaChequeDR("No_LayOutExportacao"), Byte)
          Else
            oTipoSaidaChequeBO.NoLayOutExportacao = 0
          End If
          If oTipoSaidaChequeDR("No_Relatorio") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NoRelatorio = CType(oTipoSaidaChequeDR("No_Relatorio"), Byte)
          Else
            oTipoSaidaChequeBO.NoRelatorio = 0
          End If
          If oTipoSaidaChequeDR("No_CheckSum") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NoCheckSum = CType(oTipoSaidaChequeDR("No_CheckSum"), Integer)
          Else
            oTipoSaidaChequeBO.NoCheckSum = 0
          End If
        End With
        oTipoSaidaChequeBO_LST.Add(oTipoSaidaChequeBO)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' Only the reader is closed, so the connection stays in whatever state the caller left it.
      If Not oTipoSaidaChequeDR Is Nothing Then
        oTipoSaidaChequeDR.Close()
      End If
    End Try
    ' Empty list when no row matched.
    Return oTipoSaidaChequeBO_LST
  End Function

  ''' <summary>
  ''' Friend counterpart of Obter: same zero-code guard and single-row mapping, with the connection
  ''' left entirely to the caller.
  ''' </summary>
  Friend Function _obter(ByRef CdSaidaCheque As Integer) As TipoSaidaChequeBO
    If CdSaidaCheque = 0 Then
      Throw New Exception("Erro na consulta da TipoSaidaCheque, não foi informado o código para pesquisa")
    End If
    Dim oTipoSaidaChequeDAL As ITipoSaidaChequeDAL = FabricaDeDados.FabricarTipoSaidaChequeDAL
    Dim oTipoSaidaChequeDR As System.Data.Common.DbDataReader
    Dim oTipoSaidaChequeBO As TipoSaidaChequeBO = Nothing
    Try
      ' The permission check uses the caller's already open connection.
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      oTipoSaidaChequeDR = oTipoSaidaChequeDAL._obter(BDados, CdSaidaCheque)
      ' First row only; with no row the method returns Nothing.
      If oTipoSaidaChequeDR.Read Then
        oTipoSaidaChequeBO = New TipoSaidaChequeBO(BDados)
        With oTipoSaidaChequeBO
          If oTipoSaidaChequeDR("Cd_Banco") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.CdBanco = CType(oTipoSaidaChequeDR("Cd_Banco"), Integer)
          Else
            oTipoSaidaChequeBO.CdBanco = 0
          End If
          If oTipoSaidaChequeDR("Cd_SaidaCheque") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.CdSaidaCheque = CType(oTipoSaidaChequeDR("Cd_SaidaCheque"), Integer)
          Else
            oTipoSaidaChequeBO.CdSaidaCheque = 0
          End If
          If oTipoSaidaChequeDR("Fl_AceitarChDataFutura") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlAceitarChDataFutura = CType(oTipoSaidaChequeDR("Fl_AceitarChDataFutura"), Boolean)
          Else
            oTipoSaidaChequeBO.FlAceitarChDataFutura = False
          End If
          If oTipoSaidaChequeDR("Fl_DigAgencia") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlDigAgencia = CType(oTipoSaidaChequeDR("Fl_DigAgencia"), Boolean)
          Else
            oTipoSaidaChequeBO.FlDigAgencia = False
          End If
          If oTipoSaidaChequeDR("Fl_DigConta") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlDigConta = CType(oTipoSaidaChequeDR("Fl_DigConta"), Boolean)
          Else
            oTipoSaidaChequeBO.FlDigConta = False
          End If
          If oTipoSaidaChequeDR("Fl_DigFornecedor") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlDigFornecedor = CType(oTipoSaidaChequeDR("Fl_DigFornecedor"), Boolean)
          Else
            oTipoSaidaChequeBO.FlDigFornecedor = False
          End If
          If oTipoSaidaChequeDR("Fl_PedirConfirmacaoChDataFutura") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlPedirConfirmacaoChDataFutura = CType(oTipoSaidaChequeDR("Fl_PedirConfirmacaoChDataFutura"), Boolean)
          Else
            oTipoSaidaChequeBO.FlPedirConfirmacaoChDataFutura = False
          End If
          If oTipoSaidaChequeDR("Fl_SaidaParaBanco") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.FlSaidaParaBanco = CType(oTipoSaidaChequeDR("Fl_SaidaParaBanco"), Boolean)
          Else
            oTipoSaidaChequeBO.FlSaidaParaBanco = False
          End If
          If oTipoSaidaChequeDR("Ic_Sincronizado") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.IcSincronizado = CType(oTipoSaidaChequeDR("Ic_Sincronizado"), Boolean)
          Else
            oTipoSaidaChequeBO.IcSincronizado = False
          End If
          If oTipoSaidaChequeDR("Nm_SaidaCheque") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NmSaidaCheque = CType(oTipoSaidaChequeDR("Nm_SaidaCheque"), String)
          Else
            oTipoSaidaChequeBO.NmSaidaCheque = String.Empty
          End If
          If oTipoSaidaChequeDR("No_LayOutExportacao") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NoLayOutExportacao = CType(oTipoSaidaChequeDR("No_LayOutExportacao"), Byte)
          Else
            oTipoSaidaChequeBO.NoLayOutExportacao = 0
          End If
          If oTipoSaidaChequeDR("No_Relatorio") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NoRelatorio = CType(oTipoSaidaChequeDR("No_Relatorio"), Byte)
          Else
            oTipoSaidaChequeBO.NoRelatorio = 0
          End If
          If oTipoSaidaChequeDR("No_CheckSum") IsNot DBNull.Value Then
            oTipoSaidaChequeBO.NoCheckSum = CType(oTipoSaidaChequeDR("No_CheckSum"), Integer)
          Else
            oTipoSaidaChequeBO.NoCheckSum = 0
          End If
        End With
      End If
    Catch ex As Exception
      Throw ex
    Finally
      ' Closes just the reader, leaving the caller's connection open.
      If Not oTipoSaidaChequeDR Is Nothing Then
        oTipoSaidaChequeDR.Close()
      End If
    End Try
    Return oTipoSaidaChequeBO
  End Function

  ''' <summary>
  '''   Método publico Salvar sobrecarregado para atualizar uma lista de TipoSaidaChequeBO (INSERT ou UPDATE) em uma transação
  ''' </summary>
  ''' <param name="TipoSaidaChequeBO">BriviLio.ValorTipoSaidaChequeBO</param>
  ''' <example>
  '''   Dim oTipoSaidaChequeBO_LST As Generic.List(Of BriviLio.Valor.TipoSaidaChequeBO)
  '''   Dim TipoSaidaChequeBP As BriviLio.Valor.TipoSaidaChequeBP
  '''   TipoSaidaChequeBP = New BriviLio.ValorTipoSaidaChequeBP  
  '''   TipoSaidaChequeBP.Salvar(oTipoSaidaChequeBO_LST)
  ''' </example>
  ''' <remarks>GERADO VIA ValorGear</remarks>
  Public Sub Salvar(ByRef TipoSaidaChequeBO As Generic.List(Of TipoSaidaChequeBO))
    ' The list is written as one unit: either every updated item is saved or none is.
    Try
      ' Opened only for the permission check and closed again right after it, per the existing
      ' comment.
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      'A Conexao é Fechada para não ficar Aberta enquanto houver digitação
      BDados.FecharConexao()
      ' RequiresNew starts a transaction of its own even when the caller already has an ambient
      ' one, so these writes commit or roll back independently of the caller's transaction.
      Using oEscopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
        ' The connection is reopened inside the scope so that it joins the new transaction rather
        ' than staying outside it.
        BDados.AbrirConexao()
        For Each TipoSaidaChequeBO_TRA As TipoSaidaChequeBO In TipoSaidaChequeBO
          ' Only items whose FoiAtualizado is True are written. Example: in a list of three where
          ' only the second was changed, _salvar runs once and the other two are skipped.
          If TipoSaidaChequeBO_TRA.FoiAtualizado Then
            ' The BO is rebound to this handle before saving, so it writes over the connection
            ' open inside the scope, whichever handle it carried before.
            TipoSaidaChequeBO_TRA.DefinirBDados(BDados)
            TipoSaidaChequeBO_TRA._salvar()
          End If
        Next
        ' Complete is reached only if every _salvar returned normally; an exception skips it, and
        ' disposing the scope at End Using then rolls back every write made in the loop.
        oEscopo.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      ' Runs after the scope has been disposed, closing the connection on both success and
      ' rollback.
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  '''   Método Salvar para Atualizar um TipoSaidaChequeBO (INSERT ou UPDATE)
  ''' </summary>
  ''' <param name="TipoSaidaChequeBO">BriviLio.ValorTipoSaidaChequeBO</param>
  ''' <example>
  '''   Dim oTipoSaidaChequeBO As BriviLio.Valor.TipoSaidaChequeBO
  '''   Dim TipoSaidaChequeBP As BriviLio.Valor.TipoSaidaChequeBP
  '''   TipoSaidaChequeBP = New BriviLio.Valor.TipoSaidaChequeBP  
  '''   TipoSaidaChequeBP.Salvar(oTipoSaidaChequeBO)
  ''' </example>
  ''' <remarks>GERADO VIA ValorGear</remarks>
  Public Sub Salvar(ByRef TipoSaidaChequeBO As TipoSaidaChequeBO)
    ' Same pattern as the list overload but for one object, and without the FoiAtualizado test, so
    ' the object is always written.
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      'A Conexao é Fechada para não ficar Aberta enquanto houver digitação  
      BDados.FecharConexao()
      ' Its own transaction, separate from any the caller has open.
      Using oEscopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
        ' Reopened inside the scope so the save joins this transaction.
        BDados.AbrirConexao()
        ' The BO must carry this open handle before _salvar runs.
        TipoSaidaChequeBO.DefinirBDados(BDados)
        TipoSaidaChequeBO._salvar()
        ' Skipped when _salvar throws, in which case disposing the scope rolls the save back.
        oEscopo.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Opens the connection only to run the permission check, which uses the name "Alterar". The
  ''' returned BO is bound to BDados, but Finally closes the connection after the return value is
  ''' built, so the new object comes back with its handle closed.
  ''' </summary>
  Public Function Novo() As TipoSaidaChequeBO
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      ' The BO is created in memory only; nothing is written until it is passed to Incluir or
      ' Salvar.
      Return New TipoSaidaChequeBO(BDados)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function


  ''' <summary>
  '''   Método publico Incluir para TipoSaidaCheque
  ''' </summary>
  ''' ''' <example>
  '''   Dim oTipoSaidaChequeBO As BriviLio.Valor.TipoSaidaChequeBO
  '''   Dim TipoSaidaChequeBP As BriviLio.Valor.TipoSaidaChequeBP
  '''   Dim CdTipoSaidaCheque As Integer
  '''   TipoSaidaChequeBP = new BriviLio.Valor.TipoSaidaChequeBP  
  '''   oTipoSaidaChequeBO = TipoSaidaChequeBP.Novo()
  '''   CdTipoSaidaCheque =  TipoSaidaChequeBP.Incluir(oTipoSaidaChequeBO)
  ''' </example>
  ''' <param name="TipoSaidaCheque">TipoSaidaChequeBO</param>
  ''' <returns>Integer com valor da PK</returns>
  ''' <remarks>GERADO VIA ValorGear</remarks>
  Public Function Incluir(ByRef TipoSaidaCheque As TipoSaidaChequeBO) As Integer
    ' The insert runs on the plain connection with no TransactionScope opened here, unlike Salvar
    ' and Excluir.
    Try
      BDados.AbrirConexao()
      ' Uses the "Incluir" permission name, while Novo and Salvar use "Alterar".
      If Not _acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If
      ' Rebinds the BO to this handle, so an object created by another BP instance or by Novo
      ' writes through this open connection.
      TipoSaidaCheque.DefinirBDados(BDados)
      ' Returns whatever _incluir returns, which the documentation above describes as the key
      ' value; Finally closes the connection after that value has been computed.
      Return TipoSaidaCheque._incluir()
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  '''   Método Publico Alterar para TipoSaidaCheque
  ''' </summary>
  ''' ''' <example>
  '''   Dim oTipoSaidaChequeBO As BriviLio.Valor.TipoSaidaChequeBO
  '''   Dim TipoSaidaChequeBP As BriviLio.Valor.TipoSaidaChequeBP
  '''   TipoSaidaChequeBP = new BriviLio.Valor.TipoSaidaChequeBP  
  '''   oTipoSaidaChequeBO = TipoSaidaChequeBP.Novo()
  '''   oTipoSaidaChequeBP.Alterar(oTipoSaidaChequeBO)
  ''' </example>
  ''' <param name="TipoSaidaCheque">TipoSaidaChequeBO</param>
  ''' <remarks>GERADO VIA ValorGear</remarks>
  Public Sub Alterar(ByRef TipoSaidaCheque As TipoSaidaChequeBO)
    ' Same shape as Incluir: permission check, rebinding to this handle, then the BO's own
    ' _alterar, with no transaction scope.
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      ' The BO must carry the open handle before _alterar runs.
      TipoSaidaCheque.DefinirBDados(BDados)
      TipoSaidaCheque._alterar()
    Catch ex As Exception
      Throw ex
    Finally
      ' Closed whether _alterar succeeded or threw.
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  '''   Método publico de Exclusão para TipoSaidaCheque
  ''' </summary>
  ''' <param name="TipoSaidaChequeBO">BriviLio.Valor.TipoSaidaChequeBO</param>
  ''' ''' <example>
  '''   Dim oTipoSaidaChequeBO As BriviLio.Valor.TipoSaidaChequeBO
  '''   Dim TipoSaidaChequeBP As BriviLio.Valor.TipoSaidaChequeBP
  '''   TipoSaidaChequeBP = New BriviLio.Valor.TipoSaidaChequeBP  
  '''   oTipoSaidaChequeBO = TipoSaidaChequeBP.Consultar()
  '''   TipoSaidaChequeBP.Excluir(oTipoSaidaChequeBO)
  ''' </example>
  ''' <remarks>GERADO VIA ValorGear</remarks>
  Public Sub Excluir(ByRef TipoSaidaChequeBO As Generic.List(Of TipoSaidaChequeBO), Optional ByVal IcSincronizando As Boolean = False)
    ' Every item in the list is deleted, with no FoiAtualizado filter, all inside one new
    ' transaction. Example: if the third of three items fails in _excluir, the deletions of the
    ' first two are rolled back too.
    Try
      ' Opened only for the permission check; the existing comment explains why it is closed again
      ' before the scope.
      BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      'A Conexao é Fechada para não ficar Aberta enquanto houver digitação
      BDados.FecharConexao()

      ' RequiresNew keeps these deletions out of any transaction the caller already holds.
      Using oEscopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
        ' Reopened inside the scope so each _excluir joins the transaction.
        BDados.AbrirConexao()
        For Each TipoSaidaChequeBO_TRA As TipoSaidaChequeBO In TipoSaidaChequeBO
          ' Each item is rebound to the open handle before it deletes itself.
          TipoSaidaChequeBO_TRA.DefinirBDados(BDados)
          TipoSaidaChequeBO_TRA._excluir()
        Next
        ' Reached only if every deletion returned normally; otherwise disposing the scope undoes
        ' them all.
        oEscopo.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      ' Closes the connection after the scope is disposed, whether it committed or rolled back.
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  '''   Método publico de Exclusão para TipoSaidaCheque
  ''' </summary>
  ''' <param name="TipoSaidaChequeBO">BriviLio.Valor.TipoSaidaChequeBO</param>
  ''' ''' <example>
  '''   Dim oTipoSaidaChequeBO As BriviLio.Valor.TipoSaidaChequeBO
  '''   Dim TipoSaidaChequeBP As BriviLio.Valor.TipoSaidaChequeBP
  '''   TipoSaidaChequeBP = New BriviLio.Valor.TipoSaidaChequeBP  
  '''   oTipoSaidaChequeBO = TipoSaidaChequeBP.Consultar()
  '''   TipoSaidaChequeBP.Excluir(oTipoSaidaChequeBO)
  ''' </example>
  ''' <remarks>GERADO VIA ValorGear</remarks>
  Public Sub Excluir(ByRef TipoSaidaChequeBO As TipoSaidaChequeBO, Optional ByVal IcSincronizando As Boolean = False)
    ' Single-object version of the list Excluir: permission check, close, then delete inside a new
    ' transaction of its own.
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      'A Conexao é Fechada para não ficar Aberta enquanto houver digitação
      BDados.FecharConexao()

      Using oEscopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
        ' Reopened inside the scope so the deletion joins the transaction.
        BDados.AbrirConexao()
        TipoSaidaChequeBO.DefinirBDados(BDados)
        TipoSaidaChequeBO._excluir()
        ' Without this call, for example when _excluir throws, disposing the scope rolls the
        ' deletion back.
        oEscopo.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Requires BDados to be usable, since the user is loaded through it; the public methods open the
  ''' connection first, and the Friend ones rely on the caller having done so.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
    Dim flAcessoPermitido As Boolean = False
    ' The user is loaded before the name is examined, so even a name that will be rejected causes
    ' a database read.
    Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
    ' The decision depends only on the string: "Consultar", "Incluir", "Alterar", "Excluir" and
    ' "Impremir" return True, and any other text, such as "Listar" or "consultar" in lower case
    ' under the default binary comparison, throws ErroGenericoException with the name in its
    ' message.
    Select Case dsMetodo
      Case "Consultar" : flAcessoPermitido = True
      Case "Incluir" : flAcessoPermitido = True
      Case "Alterar" : flAcessoPermitido = True
      Case "Excluir" : flAcessoPermitido = True
      Case "Impremir" : flAcessoPermitido = True
      Case Else
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select
    ' Only reached through one of the five matching cases, each of which has set the flag to True.
    Return flAcessoPermitido
  End Function

End Class
