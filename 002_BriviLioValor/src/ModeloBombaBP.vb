' Business layer for pump model records: it checks the caller's permission, gets a data-access
' object from FabricaDeDados for reads, hands writes to each ModeloBombaBO, and opens and closes
' the BancoDeDados connection around each call. The public methods open the shared connection, run
' the permission check, do their work and close the connection in Finally. The Friend _consultar
' and _obter variants skip opening and closing and rely on a connection the caller already holds.
' Each reader row becomes a ModeloBombaBO through the same column mapping, which turns database
' nulls into 0, String.Empty or False. Saves and deletes run inside a new TransactionScope, so
' their writes commit together only when Complete is reached.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common
Imports System.Transactions


''' <summary>
''' Every operation goes through the one BancoDeDados held in _BDados, so the connection state one
''' method leaves behind is the state the next method sees.
''' </summary>
Public Class ModeloBombaBP

#Region "[Propriedades]"
    ''' <summary>
    ''' Connection wrapper shared by this class and by every ModeloBombaBO it creates or receives,
    ''' because each record is bound to it through DefinirBDados or its constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#End Region

#Region "[Construtores]"

    ''' <summary>
    ''' Creating the class without a module always throws, so every instance must come from one of
    ''' the two constructors that supply a BancoDeDados and a user.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ModeloBombaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed ModuloSistema value builds a BancoDeDados for that same module, with an empty
    ''' string as the second argument. For a value with no Case, _BDados stays Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.GestaoTotal
                _BDados = New BancoDeDados(ModuloSistema.GestaoTotal, "")
            Case ModuloSistema.CotaViaMonitor
                _BDados = New BancoDeDados(ModuloSistema.CotaViaMonitor, "")
            Case ModuloSistema.COT
                _BDados = New BancoDeDados(ModuloSistema.COT, "")
            Case ModuloSistema.CRM
                _BDados = New BancoDeDados(ModuloSistema.CRM, "")
            Case ModuloSistema.ModuloPortal
                _BDados = New BancoDeDados(ModuloSistema.ModuloPortal, "")
            Case ModuloSistema.ModuloInstalador
                _BDados = New BancoDeDados(ModuloSistema.ModuloInstalador, "")
            Case ModuloSistema.FAS
                _BDados = New BancoDeDados(ModuloSistema.FAS, "")
            Case ModuloSistema.SMP
                _BDados = New BancoDeDados(ModuloSistema.SMP, "")
            Case ModuloSistema.LIS
                _BDados = New BancoDeDados(ModuloSistema.LIS, "")
            Case ModuloSistema.ModuloAPI
                _BDados = New BancoDeDados(ModuloSistema.ModuloAPI, "")
            Case ModuloSistema.Recepcoes
                _BDados = New BancoDeDados(ModuloSistema.Recepcoes, "")
        End Select

        ' The user is stored whatever the module, and _acessoPermitido reads it on every
        ' operation.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Takes a BancoDeDados that already exists instead of building one, so this instance shares
    ''' the caller's connection. The Friend _consultar and _obter methods depend on that shared,
    ''' already-open connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "[Propriedades]"

    ''' <summary>
    ''' Read-only access to the shared connection wrapper. All methods go through this property
    ''' rather than the field.
    ''' </summary>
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

#End Region
   
#Region "[Metodos]"

#Region "[Consultar]"

#Region "[Publica]"

    ''' <summary>
    ''' Returns every pump model when CdModeloBomba is 0, its default; otherwise the value is passed
    ''' to the DAL as a filter. If the reader yields no rows, the result is an empty list, never
    ''' Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdModeloBomba As Integer = 0) As List(Of ModeloBombaBO)

        Dim DAL As IModeloBombaDAL = FabricaDeDados.FabricarModeloBombaDAL()
        Dim DtModeloBomba As DbDataReader = Nothing
        Dim Lista As New List(Of ModeloBombaBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL runs the query on the open BDados connection and hands back a live reader,
            ' so the connection must stay open until the loop below finishes.
            DtModeloBomba = DAL._consultar(BDados, CdModeloBomba)

            While DtModeloBomba.Read()

                ' Each record gets the same BDados instance, so later operations called on the
                ' object use this connection wrapper.
                Dim Registro As New ModeloBombaBO(BDados)

                With Registro


                    ' Every column is tested against DBNull before it is assigned. A null falls
                    ' back to 0, String.Empty or False instead of failing the conversion. For
                    ' example, a row whose Nm_FabricanteBomba is NULL gives NmFabricanteBomba =
                    ' String.Empty.
                    If Not DtModeloBomba("Cd_FabricanteBomba") Is DBNull.Value Then
                        .CdFabricanteBomba = DtModeloBomba("Cd_FabricanteBomba")
                    Else
                        .CdFabricanteBomba = 0
                    End If

                    If Not DtModeloBomba("Cd_ModeloBomba") Is DBNull.Value Then
                        .CdModeloBomba = DtModeloBomba("Cd_ModeloBomba")
                    Else
                        .CdModeloBomba = 0
                    End If

                    If Not DtModeloBomba("Ds_ModeloBomba") Is DBNull.Value Then
                        .DsModeloBomba = DtModeloBomba("Ds_ModeloBomba")
                    Else
                        .DsModeloBomba = String.Empty
                    End If

                    If Not DtModeloBomba("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DtModeloBomba("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not DtModeloBomba("No_TipoBomba") Is DBNull.Value Then
                        .NoTipoBomba = DtModeloBomba("No_TipoBomba")
                    Else
                        .NoTipoBomba = 0
                    End If

                    If Not DtModeloBomba("Nm_FabricanteBomba") Is DBNull.Value Then
                        .NmFabricanteBomba = DtModeloBomba("Nm_FabricanteBomba")
                    Else
                        .NmFabricanteBomba = String.Empty
                    End If

                    If Not DtModeloBomba("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DtModeloBomba("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                Lista.Add(Registro)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block runs on success and on error, so the connection is closed and the
            ' reader released even when the permission check or a column read throws.
            BDados.FecharConexao()

            If DtModeloBomba IsNot Nothing Then
                DtModeloBomba.Close()
            End If

        End Try

        ' Holds one ModeloBombaBO for each row read, in the order the reader returned them.
        Return Lista

    End Function

#End Region

#End Region

#Region "[Obter]"

#Region "[Publica]"

    ''' <summary>
    ''' Fetches a single pump model by code. A code of 0 is rejected before any connection is
    ''' opened, and when no row matches the method returns Nothing rather than throwing.
    ''' </summary>
    Public Function Obter(ByRef CdModeloBomba As Integer) As ModeloBombaBO

        If CdModeloBomba = 0 Then
            Throw New Exception("Erro na consulta da ModeloBomba, não foi informado o código para pesquisa")
        End If

        Dim DAL As IModeloBombaDAL = FabricaDeDados.FabricarModeloBombaDAL()
        Dim DtModeloBomba As DbDataReader = Nothing
        Dim Registro As ModeloBombaBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL lookup is expected to return at most one row, and only the first row is
            ' read.
            DtModeloBomba = DAL._obter(BDados, CdModeloBomba)

            ' When Read returns False, Registro stays Nothing, and the caller must handle that.
            If DtModeloBomba.Read Then

                Registro = New ModeloBombaBO(BDados)

                With Registro

                    If Not DtModeloBomba("Cd_FabricanteBomba") Is DBNull.Value Then
                        .CdFabricanteBomba = DtModeloBomba("Cd_FabricanteBomba")
                    Else
                        .CdFabricanteBomba = 0
                    End If

                    If Not DtModeloBomba("Cd_ModeloBomba") Is DBNull.Value Then
                        .CdModeloBomba = DtModeloBomba("Cd_ModeloBomba")
                    Else
                        .CdModeloBomba = 0
                    End If

                    If Not DtModeloBomba("Ds_ModeloBomba") Is DBNull.Value Then
                        .DsModeloBomba = DtModeloBomba("Ds_ModeloBomba")
                    Else
                        .DsModeloBomba = String.Empty
                    End If

                    If Not DtModeloBomba("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DtModeloBomba("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not DtModeloBomba("No_TipoBomba") Is DBNull.Value Then
                        .NoTipoBomba = DtModeloBomba("No_TipoBomba")
                    Else
                        .NoTipoBomba = 0
                    End If

                    If Not DtModeloBomba("Nm_FabricanteBomba") Is DBNull.Value Then
                        .NmFabricanteBomba = DtModeloBomba("Nm_FabricanteBomba")
                    Else
                        .NmFabricanteBomba = String.Empty
                    End If

                    If Not DtModeloBomba("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DtModeloBomba("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

            If DtModeloBomba IsNot Nothing Then
                DtModeloBomba.Close()
            End If

        End Try

        Return Registro

    End Function

#End Region

#Region "[Interna]"

    ''' <summary>
    ''' Same listing as Consultar, but it never opens or closes the connection. The caller must
    ''' already have BDados open, and the connection is still open when this method returns.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdModeloBomba As Integer = 0) As List(Of ModeloBombaBO)

        Dim DAL As IModeloBombaDAL = FabricaDeDados.FabricarModeloBombaDAL()
        Dim DtModeloBomba As DbDataReader = Nothing
        Dim Lista As New List(Of ModeloBombaBO)

        Try


            ' The check still runs here and loads the user through the caller's open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DtModeloBomba = DAL._consultar(BDados, CdModeloBomba)

            While DtModeloBomba.Read()

                Dim Registro As New ModeloBombaBO(BDados)

                With Registro


                    If Not DtModeloBomba("Cd_FabricanteBomba") Is DBNull.Value Then
                        .CdFabricanteBomba = DtModeloBomba("Cd_FabricanteBomba")
                    Else
                        .CdFabricanteBomba = 0
                    End If

                    If Not DtModeloBomba("Cd_ModeloBomba") Is DBNull.Value Then
                        .CdModeloBomba = DtModeloBomba("Cd_ModeloBomba")
                    Else
                        .CdModeloBomba = 0
                    End If

                    If Not DtModeloBomba("Ds_ModeloBomba") Is DBNull.Value Then
                        .DsModeloBomba = DtModeloBomba("Ds_ModeloBomba")
                    Else
                        .DsModeloBomba = String.Empty
                    End If

                    If Not DtModeloBomba("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DtModeloBomba("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not DtModeloBomba("No_TipoBomba") Is DBNull.Value Then
                        .NoTipoBomba = DtModeloBomba("No_TipoBomba")
                    Else
                        .NoTipoBomba = 0
                    End If

                    If Not DtModeloBomba("Nm_FabricanteBomba") Is DBNull.Value Then
                        .NmFabricanteBomba = DtModeloBomba("Nm_FabricanteBomba")
                    Else
                        .NmFabricanteBomba = String.Empty
                    End If

                    If Not DtModeloBomba("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DtModeloBomba("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                Lista.Add(Registro)

            End While

        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is closed here; the connection belongs to the caller.
            If DtModeloBomba IsNot Nothing Then
                DtModeloBomba.Close()
            End If

        End Try

        Return Lista

    End Function

    ''' <summary>
    ''' Single-record lookup for callers that already hold an open BDados. A code of 0 throws, and
    ''' no matching row returns Nothing.
    ''' </summary>
    Friend Function _obter(ByRef CdModeloBomba As Integer) As ModeloBombaBO

        If CdModeloBomba = 0 Then
            Throw New Exception("Erro na consulta da ModeloBomba, não foi informado o código para pesquisa")
        End If

        Dim DAL As IModeloBombaDAL = FabricaDeDados.FabricarModeloBombaDAL()
        Dim DtModeloBomba As DbDataReader = Nothing
        Dim Registro As ModeloBombaBO = Nothing

        Try


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on the caller's connection, which must already be open.
            DtModeloBomba = DAL._obter(BDados, CdModeloBomba)

            If DtModeloBomba.Read Then

                Registro = New ModeloBombaBO(BDados)

                With Registro

                    If Not DtModeloBomba("Cd_FabricanteBomba") Is DBNull.Value Then
                        .CdFabricanteBomba = DtModeloBomba("Cd_FabricanteBomba")
                    Else
                        .CdFabricanteBomba = 0
                    End If

                    If Not DtModeloBomba("Cd_ModeloBomba") Is DBNull.Value Then
                        .CdModeloBomba = DtModeloBomba("Cd_ModeloBomba")
                    Else
                        .CdModeloBomba = 0
                    End If

                    If Not DtModeloBomba("Ds_ModeloBomba") Is DBNull.Value Then
                        .DsModeloBomba = DtModeloBomba("Ds_ModeloBomba")
                    Else
                        .DsModeloBomba = String.Empty
                    End If

                    If Not DtModeloBomba("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DtModeloBomba("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not DtModeloBomba("No_TipoBomba") Is DBNull.Value Then
                        .NoTipoBomba = DtModeloBomba("No_TipoBomba")
                    Else
                        .NoTipoBomba = 0
                    End If

                    If Not DtModeloBomba("Nm_FabricanteBomba") Is DBNull.Value Then
                        .NmFabricanteBomba = DtModeloBomba("Nm_FabricanteBomba")
                    Else
                        .NmFabricanteBomba = String.Empty
                    End If

                    If Not DtModeloBomba("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DtModeloBomba("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally

            If DtModeloBomba IsNot Nothing Then
                DtModeloBomba.Close()
            End If

        End Try

        ' Nothing when no row matched, otherwise a record bound to the shared BDados.
        Return Registro

    End Function

#End Region

#End Region

#Region "[Salvar]"

#Region "[Publica]"

    ''' <summary>
    ''' Saves a batch in one transaction, and only the records whose FoiAtualizado is True are
    ''' written. If any _salvar throws, Complete is never reached, so disposing the scope discards
    ''' the batch's writes.
    ''' </summary>
    Public Sub Salvar(ByRef ModeloBombaBO As List(Of ModeloBombaBO))

        Try
            ' The permission check needs a connection, so one is opened and then closed again
            ' before the transaction begins.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closing here lets the connection be reopened inside the TransactionScope below, so
            ' it is opened under the new transaction.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction separate from any ambient one, so the outcome of
            ' this batch does not depend on a transaction the caller may already have.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each Registro In ModeloBombaBO

                    ' Records whose FoiAtualizado is False are skipped entirely. A list where no
                    ' record is flagged opens and completes an empty transaction.
                    If Registro.FoiAtualizado Then

                        ' Rebinds each record to this class's BDados so that _salvar writes
                        ' through the connection opened inside the scope.
                        Registro.DefinirBDados(BDados)

                        Registro._salvar()

                    End If

                Next

                ' Called only after every flagged record was saved. An exception before this line
                ' leaves the scope uncompleted when the Using block disposes it.
                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs even after an error, so the connection reopened inside the scope is always
            ' closed.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Saves one record in its own RequiresNew transaction, in the same steps as the batch
    ''' overload. The FoiAtualizado flag is not checked here, so _salvar always runs.
    ''' </summary>
    Public Sub Salvar(ByRef ModeloBombaBO As ModeloBombaBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed and reopened so that the write happens on a connection
            ' opened inside the transaction scope.
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ModeloBombaBO.DefinirBDados(BDados)
                ModeloBombaBO._salvar()

                ' If _salvar throws, this line is skipped and the scope ends without being
                ' completed.
                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#End Region

#Region "[Novo]"

#Region "[Publica]"

    ''' <summary>
    ''' Returns an empty record bound to BDados. It is gated by the Alterar permission, not by
    ''' Incluir.
    ''' </summary>
    Public Function Novo() As ModeloBombaBO

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The Finally block still closes the connection after this Return. The new record
            ' holds the BDados instance but gets no open connection.
            Dim Registro As New ModeloBombaBO(BDados)
            Return Registro

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

#End Region

#End Region

#Region "[Incluir]"

#Region "[Publica]"

    ''' <summary>
    ''' Inserts one record with no TransactionScope; the operation is atomic only as far as _incluir
    ''' makes it. The integer returned is whatever _incluir returns.
    ''' </summary>
    Public Function Incluir(ByRef ModeloBomba As ModeloBombaBO) As Integer

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The record is bound to this class's connection before inserting, so a record built
            ' elsewhere still writes through BDados.
            ModeloBomba.DefinirBDados(BDados)

            Return ModeloBomba._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

#End Region

#End Region

#Region "[Alterar]"

#Region "[Publica]"

    ''' <summary>
    ''' Updates one record through _alterar on the connection opened here, with no TransactionScope
    ''' around it.
    ''' </summary>
    Public Sub Alterar(ByRef ModeloBomba As ModeloBombaBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The record is rebound so that _alterar uses the connection opened just above.
            ModeloBomba.DefinirBDados(BDados)

            ModeloBomba._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#End Region

#Region "[Excluir]"

#Region "[Publica]"

    ''' <summary>
    ''' Deletes every record in the list inside one RequiresNew transaction. Unlike the batch
    ''' Salvar, no record is filtered out. IcSincronizando has no effect on anything in this body.
    ''' </summary>
    Public Sub Excluir(ByRef ModeloBombaBO As List(Of ModeloBombaBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' The connection is closed after the check so that it can be reopened inside the
            ' transaction scope.
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' If any _excluir throws, the loop stops and Complete below is never called.
                For Each Registro In ModeloBombaBO

                    Registro.DefinirBDados(BDados)

                    Registro._excluir()

                Next

                ' Reached only after every record in the list was deleted.
                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-record delete with the same steps as the batch overload: check permission, close,
    ''' reopen inside a RequiresNew scope, delete, complete.
    ''' </summary>
    Public Sub Excluir(ByRef ModeloBombaBO As ModeloBombaBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' The record is bound to this class's BDados before _excluir, so the delete uses
                ' the connection opened inside the scope.
                ModeloBombaBO.DefinirBDados(BDados)
                ModeloBombaBO._excluir()

                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#End Region

#End Region

#Region "[Funções Auxiliares]"

    ''' <summary>
    ''' Maps an operation name to a permission. The five names listed return True, and any other
    ''' name throws instead of returning False. Callers pass the exact strings "Consultar",
    ''' "Incluir", "Alterar" or "Excluir", so a misspelled name surfaces as an exception.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim permAcessoPermitido As Boolean = False
        ' Loads the current user through BDados, so the connection must already be open. The
        ' public methods open it first, and the Friend methods rely on the caller having done so.
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The match is on the exact string, so a name that differs in case or spelling falls
        ' through to Case Else.
        Select Case dsMetodo
            Case "Consultar"

                permAcessoPermitido = True


            Case "Incluir"

                permAcessoPermitido = True


            Case "Alterar"

                permAcessoPermitido = True


            Case "Excluir"

                permAcessoPermitido = True


            Case "Impremir"

                permAcessoPermitido = True


            ' An unknown operation name throws an ErroGenericoException whose message includes
            ' that name.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Reached only for one of the five listed names, so the value returned here is always
        ' True.
        Return permAcessoPermitido
    End Function

#End Region


#Region "[Eventos]"

    ''' <summary>
    ''' Public event carrying one string argument, DsAndamento, to its subscribers.
    ''' </summary>
    Public Event AndamentoModeloBomba(ByVal DsAndamento As String)

#End Region

End Class
