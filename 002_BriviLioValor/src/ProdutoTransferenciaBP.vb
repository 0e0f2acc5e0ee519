' Reads product transfer rows through the DAL that FabricaDeDados supplies, turning each row into
' a ProdutoTransferenciaBO, and passes save, insert, update and delete requests on to the BO's own
' methods. Every public method opens the shared BancoDeDados connection, checks the operation name
' with _acessoPermitido, does its work and closes the connection in Finally. The Friend methods
' _consultar and _obter skip the open and close, so the caller must already hold an open
' connection on the same BancoDeDados. Saves and deletes run inside a new TransactionScope, so a
' batch either completes as a whole or is not committed.
#Region " Imports "

Imports System
Imports System.Data.Common
Imports System.Collections.Generic
Imports BriviLio.Valor.Comum

Imports System.Transactions

#End Region

Public Class ProdutoTransferenciaBP

#Region " Atributos "

    ''' <summary>
    ''' Database handle chosen by the module constructor or passed in by the Friend one; every query
    ''' and every BO created here is bound to it.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' User whose context _acessoPermitido resolves through Contexto before each operation.
    ''' </summary>
    Dim _usuarioVO As UsuarioVO

#End Region

#Region " Construtores "

    ''' <summary>
    ''' Throws so that no instance can exist without a database module; callers must use one of the
    ''' other two constructors.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProdutoTransferenciaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module; each listed case passes the same enum value on,
    ''' and a value not listed leaves _BDados unset.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Trator
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Trator)
            Case Enumerador.ModuloSistema.GestaoRural
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoRural)
            Case Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro)
            Case Enumerador.ModuloSistema.Nutricao
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Nutricao)
            Case Enumerador.ModuloSistema.JCI
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.JCI)
            Case Enumerador.ModuloSistema.LeiteEgovernanca
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.LeiteEgovernanca)
            Case Enumerador.ModuloSistema.Bovinos
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Bovinos)
            Case Enumerador.ModuloSistema.FazendaLeiteira
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.FazendaLeiteira)
            Case Enumerador.ModuloSistema.TransferenciaEmbrioes
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.TransferenciaEmbrioes)
            Case Enumerador.ModuloSistema.Agricultura
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Agricultura)
            Case Enumerador.ModuloSistema.TecnicoGestor
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.TecnicoGestor)
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Stores the BancoDeDados that the caller passes in, so this object and the caller work on the
    ''' same connection object instead of opening a second one.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Propriedades "

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

#Region " Eventos "

    Public Event AndamentoProdutoTransferencia(ByVal DsAndamento As String)

#End Region

#Region "Método para Consulta "

    ''' <summary>
    ''' A zero default is passed to the DAL unchanged, so each filter the caller leaves out reaches
    ''' _consultar as 0; the result is an empty list, not Nothing, when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdProdutoBaixa As Int32 = 0, Optional ByVal CdProdutoEntrada As Int32 = 0) As System.Collections.Generic.List(Of ProdutoTransferenciaBO)

        Dim SQLDAL As IProdutoTransferenciaDAL = FabricaDeDados.FabricarProdutoTransferenciaDAL
        Dim DReader As DbDataReader = Nothing
        Dim ProdutoTransferenciaBOs As New System.Collections.Generic.List(Of ProdutoTransferenciaBO)

        Try

            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto with this BancoDeDados.
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DReader = SQLDAL._consultar(Me.BDados, CdPessoaUsuaria, CdProdutoBaixa, CdProdutoEntrada)
            ' Each row becomes a new BO bound to the same BancoDeDados, so later saves on that BO
            ' use this connection.
            Do While DReader.Read()

                Dim ProdutoTransferenciaBO As New ProdutoTransferenciaBO(Me.BDados)

                With ProdutoTransferenciaBO

                    ' A NULL column is replaced by a neutral value (0, False or 0D), so a row with
                    ' a NULL Qt_FatorMultiplicacao yields a BO whose factor is exactly 0.
                    If Not DReader.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = CType(DReader.Item("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not DReader.Item("Cd_ProdutoBaixa") Is System.DBNull.Value Then
                        .CdProdutoBaixa = CType(DReader.Item("Cd_ProdutoBaixa"), Int32)
                    Else
                        .CdProdutoBaixa = 0
                    End If
                    If Not DReader.Item("Cd_ProdutoEntrada") Is System.DBNull.Value Then
                        .CdProdutoEntrada = CType(DReader.Item("Cd_ProdutoEntrada"), Int32)
                    Else
                        .CdProdutoEntrada = 0
                    End If
                    If Not DReader.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = CType(DReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DReader.Item("Ic_TransferenciaAutomatica") Is System.DBNull.Value Then
                        .IcTransferenciaAutomatica = CType(DReader.Item("Ic_TransferenciaAutomatica"), Boolean)
                    Else
                        .IcTransferenciaAutomatica = False
                    End If
                    If Not DReader.Item("Qt_FatorMultiplicacao") Is System.DBNull.Value Then
                        .QtFatorMultiplicacao = CType(DReader.Item("Qt_FatorMultiplicacao"), Decimal)
                    Else
                        .QtFatorMultiplicacao = CType(0, Decimal)
                    End If
                    If Not DReader.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CType(DReader.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ProdutoTransferenciaBOs.Add(ProdutoTransferenciaBO)

            Loop


        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, closing the connection and then the reader if
            ' one was obtained.
            Me.BDados.FecharConexao()

            If DReader Is Nothing = False Then
                DReader.Close()
            End If
        End Try

        Return ProdutoTransferenciaBOs


    End Function

    ''' <summary>
    ''' Returns the first matching row only, or Nothing when the DAL returns no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As System.Int32, ByRef CdProdutoBaixa As System.Int32, ByRef CdProdutoEntrada As System.Int32) As ProdutoTransferenciaBO
        ' Rejects the call only when all three codes are zero; for example (5, 0, 0) passes the
        ' guard and goes to the DAL.
        If CdPessoaUsuaria = 0 And CdProdutoBaixa = 0 And CdProdutoEntrada = 0 Then Throw New Exception("Erro na consulta da ProdutoTransferencia, não foi informado o código para pesquisa")

        Dim SQLDAL As IProdutoTransferenciaDAL = FabricaDeDados.FabricarProdutoTransferenciaDAL
        Dim DReader As DbDataReader
        Dim ProdutoTransferenciaBO As ProdutoTransferenciaBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DReader = SQLDAL._obter(Me.BDados, CdPessoaUsuaria, CdProdutoBaixa, CdProdutoEntrada)

            ' Read is called once, so any further rows the DAL returns are ignored.
            If DReader.Read() Then

                ProdutoTransferenciaBO = New ProdutoTransferenciaBO(Me.BDados)

                With ProdutoTransferenciaBO

                    ' Same NULL mapping as in Consultar: missing codes become 0, missing flags
                    ' False, a missing factor 0D.
                    If Not DReader.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = CType(DReader.Item("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not DReader.Item("Cd_ProdutoBaixa") Is System.DBNull.Value Then
                        .CdProdutoBaixa = CType(DReader.Item("Cd_ProdutoBaixa"), Int32)
                    Else
                        .CdProdutoBaixa = 0
                    End If
                    If Not DReader.Item("Cd_ProdutoEntrada") Is System.DBNull.Value Then
                        .CdProdutoEntrada = CType(DReader.Item("Cd_ProdutoEntrada"), Int32)
                    Else
                        .CdProdutoEntrada = 0
                    End If
                    If Not DReader.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = CType(DReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DReader.Item("Ic_TransferenciaAutomatica") Is System.DBNull.Value Then
                        .IcTransferenciaAutomatica = CType(DReader.Item("Ic_TransferenciaAutomatica"), Boolean)
                    Else
                        .IcTransferenciaAutomatica = False
                    End If
                    If Not DReader.Item("Qt_FatorMultiplicacao") Is System.DBNull.Value Then
                        .QtFatorMultiplicacao = CType(DReader.Item("Qt_FatorMultiplicacao"), Decimal)
                    Else
                        .QtFatorMultiplicacao = CType(0, Decimal)
                    End If
                    If Not DReader.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CType(DReader.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened at the start of this method; the reader is closed next
            ' if it was assigned.
            Me.BDados.FecharConexao()

            If DReader Is Nothing = False Then
                DReader.Close()
            End If
        End Try

        Return ProdutoTransferenciaBO

    End Function


#End Region

#Region "Método para WebService "

    ''' <summary>
    ''' Same mapping as Consultar, but the connection is neither opened nor closed here; the caller
    ''' must open BDados before calling and close it afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdProdutoBaixa As Int32 = 0, Optional ByVal CdProdutoEntrada As Int32 = 0) As System.Collections.Generic.List(Of ProdutoTransferenciaBO)

        Dim SQLDAL As IProdutoTransferenciaDAL = FabricaDeDados.FabricarProdutoTransferenciaDAL
        Dim DReader As DbDataReader = Nothing
        Dim ProdutoTransferenciaBOs As New System.Collections.Generic.List(Of ProdutoTransferenciaBO)

        Try


            ' _acessoPermitido uses BDados, so it relies on the connection the caller has already
            ' opened.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DReader = SQLDAL._consultar(Me.BDados, CdPessoaUsuaria, CdProdutoBaixa, CdProdutoEntrada)
            Do While DReader.Read()

                Dim ProdutoTransferenciaBO As New ProdutoTransferenciaBO(Me.BDados)

                With ProdutoTransferenciaBO

                    If Not DReader.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = CType(DReader.Item("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not DReader.Item("Cd_ProdutoBaixa") Is System.DBNull.Value Then
                        .CdProdutoBaixa = CType(DReader.Item("Cd_ProdutoBaixa"), Int32)
                    Else
                        .CdProdutoBaixa = 0
                    End If
                    If Not DReader.Item("Cd_ProdutoEntrada") Is System.DBNull.Value Then
                        .CdProdutoEntrada = CType(DReader.Item("Cd_ProdutoEntrada"), Int32)
                    Else
                        .CdProdutoEntrada = 0
                    End If
                    If Not DReader.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = CType(DReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DReader.Item("Ic_TransferenciaAutomatica") Is System.DBNull.Value Then
                        .IcTransferenciaAutomatica = CType(DReader.Item("Ic_TransferenciaAutomatica"), Boolean)
                    Else
                        .IcTransferenciaAutomatica = False
                    End If
                    If Not DReader.Item("Qt_FatorMultiplicacao") Is System.DBNull.Value Then
                        .QtFatorMultiplicacao = CType(DReader.Item("Qt_FatorMultiplicacao"), Decimal)
                    Else
                        .QtFatorMultiplicacao = CType(0, Decimal)
                    End If
                    If Not DReader.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CType(DReader.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ProdutoTransferenciaBOs.Add(ProdutoTransferenciaBO)

            Loop


        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is closed here; the connection stays as the caller left it.
            If DReader Is Nothing = False Then
                DReader.Close()
            End If
        End Try

        Return ProdutoTransferenciaBOs


    End Function

    ''' <summary>
    ''' Same guard and single-row read as Obter, run on a connection the caller owns; Nothing means
    ''' no row matched.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As System.Int32, ByRef CdProdutoBaixa As System.Int32, ByRef CdProdutoEntrada As System.Int32) As ProdutoTransferenciaBO
        ' As in Obter, only the all-zero combination is refused.
        If CdPessoaUsuaria = 0 And CdProdutoBaixa = 0 And CdProdutoEntrada = 0 Then Throw New Exception("Erro na consulta da ProdutoTransferencia, não foi informado o código para pesquisa")

        Dim SQLDAL As IProdutoTransferenciaDAL = FabricaDeDados.FabricarProdutoTransferenciaDAL
        Dim DReader As DbDataReader
        Dim ProdutoTransferenciaBO As ProdutoTransferenciaBO = Nothing

        Try


            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DReader = SQLDAL._obter(Me.BDados, CdPessoaUsuaria, CdProdutoBaixa, CdProdutoEntrada)

            If DReader.Read() Then

                ProdutoTransferenciaBO = New ProdutoTransferenciaBO(Me.BDados)

                With ProdutoTransferenciaBO

                    If Not DReader.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = CType(DReader.Item("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not DReader.Item("Cd_ProdutoBaixa") Is System.DBNull.Value Then
                        .CdProdutoBaixa = CType(DReader.Item("Cd_ProdutoBaixa"), Int32)
                    Else
                        .CdProdutoBaixa = 0
                    End If
                    If Not DReader.Item("Cd_ProdutoEntrada") Is System.DBNull.Value Then
                        .CdProdutoEntrada = CType(DReader.Item("Cd_ProdutoEntrada"), Int32)
                    Else
                        .CdProdutoEntrada = 0
                    End If
                    If Not DReader.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = CType(DReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DReader.Item("Ic_TransferenciaAutomatica") Is System.DBNull.Value Then
                        .IcTransferenciaAutomatica = CType(DReader.Item("Ic_TransferenciaAutomatica"), Boolean)
                    Else
                        .IcTransferenciaAutomatica = False
                    End If
                    If Not DReader.Item("Qt_FatorMultiplicacao") Is System.DBNull.Value Then
                        .QtFatorMultiplicacao = CType(DReader.Item("Qt_FatorMultiplicacao"), Decimal)
                    Else
                        .QtFatorMultiplicacao = CType(0, Decimal)
                    End If
                    If Not DReader.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = CType(DReader.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally

            If DReader Is Nothing = False Then
                DReader.Close()
            End If
        End Try

        Return ProdutoTransferenciaBO

    End Function

#End Region

#Region "Método para Salvar "

    ''' <summary>
    ''' Saves in one transaction only those BOs in the list whose FoiAtualizado is True; an empty
    ''' list or one with no changed BO commits nothing.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoTransferenciaBO As System.Collections.Generic.List(Of ProdutoTransferenciaBO))

        Try

            ' Opened just long enough for the permission check, then closed so that the next open
            ' happens inside the transaction scope.
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            ' RequiresNew starts a fresh ambient transaction even if the caller already has one,
            ' so this batch commits or rolls back on its own.
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so the connection is opened while the new transaction
                ' is current.
                BDados.AbrirConexao()
                For Each BO As ProdutoTransferenciaBO In ProdutoTransferenciaBO
                    ' Unchanged BOs are skipped; with three BOs of which two are flagged, _salvar
                    ' runs twice.
                    If BO.FoiAtualizado Then
                        ' Binds the BO to this object's BancoDeDados before saving, since it may
                        ' have been created on another one.
                        BO.DefinirBDados(Me.BDados)
                        BO._salvar()
                    End If
                Next
                ' Reached only when every save returned without throwing; if one throws, Complete
                ' is skipped and disposing the scope ends the transaction without committing.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, on both the success and the failure
            ' path.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-record form of Salvar: no FoiAtualizado check is made, _salvar always runs once
    ''' inside its own RequiresNew scope.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoTransferenciaBO As ProdutoTransferenciaBO)

        Try

            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' Closed so the connection can be reopened inside the scope that follows.
            BDados.FecharConexao()

            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ProdutoTransferenciaBO.DefinirBDados(Me.BDados)
                ProdutoTransferenciaBO._salvar()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Metodos para Incluir/Excluir/Alterar/Novo s"

    ''' <summary>
    ''' Requires the "Alterar" check, not "Incluir", and returns a blank BO bound to this
    ''' BancoDeDados; nothing is written to the database.
    ''' </summary>
    Public Function Novo() As ProdutoTransferenciaBO
        Try

            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ' The Finally block still runs after this Return, so the connection is closed before
            ' the caller receives the new BO.
            Return New ProdutoTransferenciaBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Function

    ''' <summary>
    ''' Runs _incluir on the caller's BO with no TransactionScope and returns the Int32 that
    ''' _incluir produces.
    ''' </summary>
    Public Function Incluir(ByRef ProdutoTransferencia As ProdutoTransferenciaBO) As System.Int32
        Try

            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ' Rebinds the BO to this object's BancoDeDados so the insert uses the connection just
            ' opened.
            ProdutoTransferencia.DefinirBDados(Me.BDados)
            Return ProdutoTransferencia._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one BO through _alterar on this object's connection, with no TransactionScope around
    ''' it.
    ''' </summary>
    Public Sub Alterar(ByRef ProdutoTransferencia As ProdutoTransferenciaBO)
        Try

            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ProdutoTransferencia.DefinirBDados(Me.BDados)
            ProdutoTransferencia._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every BO in the list, changed or not, inside one RequiresNew transaction; an empty
    ''' list commits nothing.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoTransferenciaBO As System.Collections.Generic.List(Of ProdutoTransferenciaBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            ' If any _excluir throws, Complete is skipped and the deletes already run in this
            ' scope are not committed.
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each BO As ProdutoTransferenciaBO In ProdutoTransferenciaBO
                    BO.DefinirBDados(Me.BDados)
                    BO._excluir()
                Next
                scope.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-record delete following the same close, scope, reopen and Complete order as the list
    ''' form.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoTransferenciaBO As ProdutoTransferenciaBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
            ' Opening the connection again inside the new scope lets it take part in the
            ' transaction that Complete commits.
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ProdutoTransferenciaBO.DefinirBDados(Me.BDados)
                ProdutoTransferenciaBO._excluir()
                scope.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region " Métodos 'Privates' da Classe "

    ''' <summary>
    ''' Resolves the current user through Contexto on the open BancoDeDados, then maps the operation
    ''' name to a result: each listed name returns True and any other name throws
    ''' ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim acessoPermitido As Boolean = False
        ' Must run on an open connection; every public caller opens BDados first, and the
        ' underscore methods rely on the caller having done so.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                ' Consultar
                acessoPermitido = True
            Case "Incluir"
                'incluir
                acessoPermitido = True
            Case "Alterar"
                ' Alterar
                acessoPermitido = True
            Case "Excluir"
                ' Excluir
                acessoPermitido = True

            Case "Impremir"
                acessoPermitido = True
            ' An unknown name such as "Imprimir" does not match the "Impremir" case, so it throws
            ' with a message that names the method.
            Case Else
                Throw New ErroGenericoException(String.Format( _
                                   "O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))

        End Select

        Return acessoPermitido

    End Function
    
#End Region

End Class
