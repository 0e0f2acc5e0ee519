' Exposes query, save, insert, update and delete operations for fidelity-accumulation coupon
' records, sitting between callers and a data-access object built by FabricaDeDados. Each public
' method opens the shared BancoDeDados connection, passes a permission check, does its work and
' closes the connection in a Finally block. The Friend _consultar and _obter variants skip opening
' and closing, so they can run on a connection a caller already holds. Reads turn each data-reader
' row into an AcumuloFidelidadeAdministradoraCupomFiscalBO and replace database nulls with fixed
' defaults. Writes hand the shared BancoDeDados to each business object through DefinirBDados and
' call that object's own _salvar, _incluir, _alterar or _excluir; the Salvar and Excluir overloads
' wrap this in a new TransactionScope.
Imports System.Transactions

Public Class AcumuloFidelidadeAdministradoraCupomFiscalBP


    ''' <summary>
    ''' Connection wrapper used by every method and handed to each business object built or saved
    ''' here. It is set once by a constructor and never replaced afterwards.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Evento lançado no andamento do processamento em lote.
    ''' </summary>
    ''' <param name="DsAndamento">Descrição do andamento</param>
    ''' <remarks></remarks>
    Public Event AndamentoAcumuloFidelidadeAdministradoraCupomFiscal(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be built through a constructor that supplies a module
    ''' or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AcumuloFidelidadeAdministradoraCupomFiscalBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Creates a fresh BancoDeDados for the given module, with an empty string as the second
    ''' argument. Each of the ten listed modules maps to the same module value. A module value not
    ''' listed in the Select leaves _BDados as Nothing. Both arguments are ByRef but are only read.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        MyBase.New()
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Oficina
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Oficina, "")
            Case Comum.Enumerador.ModuloSistema.Cooperativa
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cooperativa, "")
            Case Comum.Enumerador.ModuloSistema.Medico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Medico, "")
            Case Comum.Enumerador.ModuloSistema.Restaurante
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Restaurante, "")
            Case Comum.Enumerador.ModuloSistema.Seguradora
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Seguradora, "")
            Case Comum.Enumerador.ModuloSistema.Supermercado
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Supermercado, "")
            Case Comum.Enumerador.ModuloSistema.AC
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AC, "")
            Case Comum.Enumerador.ModuloSistema.Certificado
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Certificado, "")
            Case Comum.Enumerador.ModuloSistema.ControleRepositorio
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleRepositorio, "")
            Case Comum.Enumerador.ModuloSistema.EstoqueNota
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EstoqueNota, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, so this object and the caller
    ''' share the same connection state. That suits the Friend _consultar and _obter methods, which
    ''' work on whatever connection state BDados already has.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        MyBase.New()
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Returns the same instance held in _BDados, and every method reaches the connection through
    ''' this property.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Filtered list query. Every filter defaults to zero or Nothing, and the arguments are passed
    ''' unchanged to the data-access _consultar, so that code decides how a zero filter is treated.
    ''' When no row matches, an empty list is returned rather than Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As Date = Nothing, Optional ByVal NoCupomFiscal As Integer = 0, Optional ByVal NoImpressora As Byte = 0) As List(Of AcumuloFidelidadeAdministradoraCupomFiscalBO)
        Dim dalAList As IAcumuloFidelidadeAdministradoraCupomFiscalDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraCupomFiscalDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim _AcumuloFidelidadeAdministradoraCupomFiscalList As New List(Of AcumuloFidelidadeAdministradoraCupomFiscalBO)()

        Try
            ' The connection is opened before the permission check because that check passes
            ' BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = dalAList._consultar(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
            While dr.Read
                ' One business object is built per row. Each is bound to the same BDados so it can
                ' later save itself through that connection.
                Dim obj As New AcumuloFidelidadeAdministradoraCupomFiscalBO(BDados)
                With obj
                    ' Null columns become defaults: 0 for the codes and numbers, Nothing
                    ' (Date.MinValue) for the date, False for the sync flag and -1 for
                    ' No_BDFezAtualizacao. For example, a row with a null No_BDFezAtualizacao and
                    ' No_CupomFiscal 1234 yields NoBDFezAtualizacao = -1 and NoCupomFiscal = 1234.
                    If dr("Cd_AcumuloFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdAcumuloFidelidadeAdministradora = dr("Cd_AcumuloFidelidadeAdministradora")
                    Else
                        .CdAcumuloFidelidadeAdministradora = 0
                    End If
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = dr("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dr("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = dr("No_BDFezAtualizacao")
                    Else
                        ' This column alone falls back to -1 instead of 0, so a null here is told
                        ' apart from a stored 0.
                        .NoBDFezAtualizacao = -1
                    End If
                    If dr("No_CupomFiscal") IsNot DBNull.Value Then
                        .NoCupomFiscal = dr("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If
                    If dr("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = dr("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _AcumuloFidelidadeAdministradoraCupomFiscalList.Add(obj)
            End While
        Catch e As Exception
            Throw e
        Finally
            ' Runs on success and on error, so the connection is closed even when the permission
            ' check or the read throws.
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return _AcumuloFidelidadeAdministradoraCupomFiscalList
    End Function

    ''' <summary>
    ''' Single-record lookup by the five-part key. Returns Nothing when the reader yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As AcumuloFidelidadeAdministradoraCupomFiscalBO

        ' Rejects a call in which every key equals its type default. Nothing compares as 0 for the
        ' Integer and Byte keys and as Date.MinValue for the date. Obter(0, 0, Nothing, 0, 0)
        ' throws here before any connection is opened, while Obter(7, 0, Nothing, 0, 0) goes on,
        ' because a single non-default key is enough to make the combined And false.
        If (CdAcumuloFidelidadeAdministradora = Nothing) And (CdPessoaUsuaria = Nothing) And (DtEmissao = Nothing) And (NoCupomFiscal = Nothing) And (NoImpressora = Nothing) Then
            Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraCupomFiscal, não foi informado o código para pesquisa")
        End If

        Dim dalAObj As IAcumuloFidelidadeAdministradoraCupomFiscalDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraCupomFiscalDAL()
        Dim dr As Common.DbDataReader
        Dim objAcumuloFidelidadeAdministradoraCupomFiscal As AcumuloFidelidadeAdministradoraCupomFiscalBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = dalAObj._obter(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
            ' If rather than While, so only the first matching row is mapped and any further rows
            ' are ignored.
            If dr.Read Then
                objAcumuloFidelidadeAdministradoraCupomFiscal = New AcumuloFidelidadeAdministradoraCupomFiscalBO(BDados)
                With objAcumuloFidelidadeAdministradoraCupomFiscal
                    If dr("Cd_AcumuloFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdAcumuloFidelidadeAdministradora = dr("Cd_AcumuloFidelidadeAdministradora")
                    Else
                        .CdAcumuloFidelidadeAdministradora = 0
                    End If
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = dr("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dr("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = dr("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If dr("No_CupomFiscal") IsNot DBNull.Value Then
                        .NoCupomFiscal = dr("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If
                    If dr("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = dr("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch e As Exception
            Throw e
        Finally
            ' Also runs in the no-row case, where Nothing is returned after the connection is
            ' closed.
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return objAcumuloFidelidadeAdministradoraCupomFiscal
    End Function


    ''' <summary>
    ''' Mirrors Consultar but never opens or closes the connection, so the caller must open BDados
    ''' beforehand. It still runs the permission check and closes the reader it created.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As Date = Nothing, Optional ByVal NoCupomFiscal As Integer = 0, Optional ByVal NoImpressora As Byte = 0) As List(Of AcumuloFidelidadeAdministradoraCupomFiscalBO)
        Dim dalAList As IAcumuloFidelidadeAdministradoraCupomFiscalDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraCupomFiscalDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim _AcumuloFidelidadeAdministradoraCupomFiscalList As New List(Of AcumuloFidelidadeAdministradoraCupomFiscalBO)()

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Uses the same data-access call and the same null defaults as Consultar, so results
            ' from the two methods match field for field.
            dr = dalAList._consultar(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
            While dr.Read
                Dim obj As New AcumuloFidelidadeAdministradoraCupomFiscalBO(BDados)
                With obj
                    If dr("Cd_AcumuloFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdAcumuloFidelidadeAdministradora = dr("Cd_AcumuloFidelidadeAdministradora")
                    Else
                        .CdAcumuloFidelidadeAdministradora = 0
                    End If
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = dr("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dr("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = dr("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If dr("No_CupomFiscal") IsNot DBNull.Value Then
                        .NoCupomFiscal = dr("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If
                    If dr("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = dr("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _AcumuloFidelidadeAdministradoraCupomFiscalList.Add(obj)
            End While
        Catch e As Exception
            Throw e
        Finally
            ' Only the reader is closed here; the connection stays in whatever state the caller
            ' left it.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return _AcumuloFidelidadeAdministradoraCupomFiscalList
    End Function

    ''' <summary>
    ''' Uses the same all-defaults guard and row mapping as Obter, but runs on the caller's already
    ''' open connection. Nothing comes back when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As AcumuloFidelidadeAdministradoraCupomFiscalBO

        If (CdAcumuloFidelidadeAdministradora = Nothing) And (CdPessoaUsuaria = Nothing) And (DtEmissao = Nothing) And (NoCupomFiscal = Nothing) And (NoImpressora = Nothing) Then
            Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraCupomFiscal, não foi informado o código para pesquisa")
        End If

        Dim dalAObj As IAcumuloFidelidadeAdministradoraCupomFiscalDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraCupomFiscalDAL()
        Dim dr As Common.DbDataReader
        Dim objAcumuloFidelidadeAdministradoraCupomFiscal As AcumuloFidelidadeAdministradoraCupomFiscalBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Only the first row read is mapped, as in Obter.
            dr = dalAObj._obter(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
            If dr.Read Then
                objAcumuloFidelidadeAdministradoraCupomFiscal = New AcumuloFidelidadeAdministradoraCupomFiscalBO(BDados)
                With objAcumuloFidelidadeAdministradoraCupomFiscal
                    If dr("Cd_AcumuloFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdAcumuloFidelidadeAdministradora = dr("Cd_AcumuloFidelidadeAdministradora")
                    Else
                        .CdAcumuloFidelidadeAdministradora = 0
                    End If
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = dr("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dr("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = dr("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If dr("No_CupomFiscal") IsNot DBNull.Value Then
                        .NoCupomFiscal = dr("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If
                    If dr("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = dr("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch e As Exception
            Throw e
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return objAcumuloFidelidadeAdministradoraCupomFiscal
    End Function

    ''' <summary>
    ''' Saves a batch as one unit. Only items whose FoiAtualizado is True are written; the others
    ''' are skipped untouched. An empty list, or one with no updated item, still opens and completes
    ''' an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef AcumuloFidelidadeAdministradoraCupomFiscalBO As List(Of AcumuloFidelidadeAdministradoraCupomFiscalBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed before the TransactionScope
            ' starts and reopened inside it. A connection opened within the scope can then enlist
            ' in the new ambient transaction.
            BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even if the caller already has one, so
            ' this batch commits or rolls back on its own.
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each AcumuloFidelidadeAdministradoraCupomFiscal As AcumuloFidelidadeAdministradoraCupomFiscalBO In AcumuloFidelidadeAdministradoraCupomFiscalBO
                    If AcumuloFidelidadeAdministradoraCupomFiscal.FoiAtualizado Then
                        ' Each item is pointed at this class's BDados before _salvar, so all of
                        ' its writes go through the connection reopened inside the scope.
                        AcumuloFidelidadeAdministradoraCupomFiscal.DefinirBDados(BDados)
                        AcumuloFidelidadeAdministradoraCupomFiscal._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally. If one throws, the scope is
                ' disposed without Complete and the whole batch is rolled back.
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection whether
            ' the batch committed or failed.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of Salvar. Unlike the list form, it calls _salvar without checking
    ''' FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef AcumuloFidelidadeAdministradoraCupomFiscalBO As AcumuloFidelidadeAdministradoraCupomFiscalBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                AcumuloFidelidadeAdministradoraCupomFiscalBO.DefinirBDados(BDados)
                AcumuloFidelidadeAdministradoraCupomFiscalBO._salvar()
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Hands out an empty business object bound to BDados, gated by the Alterar permission rather
    ''' than Incluir. The connection is opened only for that check, and Finally closes it once the
    ''' new object has been built.
    ''' </summary>
    Public Function Novo() As AcumuloFidelidadeAdministradoraCupomFiscalBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New AcumuloFidelidadeAdministradoraCupomFiscalBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts one object without a TransactionScope and returns the Integer produced by its
    ''' _incluir.
    ''' </summary>
    Public Function Incluir(ByRef AcumuloFidelidadeAdministradoraCupomFiscal As AcumuloFidelidadeAdministradoraCupomFiscalBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            AcumuloFidelidadeAdministradoraCupomFiscal.DefinirBDados(BDados)
            Return AcumuloFidelidadeAdministradoraCupomFiscal._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one object through its _alterar on the shared connection; no TransactionScope is
    ''' opened here.
    ''' </summary>
    Public Sub Alterar(ByRef AcumuloFidelidadeAdministradoraCupomFiscal As AcumuloFidelidadeAdministradoraCupomFiscalBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            AcumuloFidelidadeAdministradoraCupomFiscal.DefinirBDados(BDados)
            AcumuloFidelidadeAdministradoraCupomFiscal._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction. Unlike the list form of Salvar,
    ''' there is no FoiAtualizado filter, so each item's _excluir is called.
    ''' </summary>
    Public Sub Excluir(ByRef AcumuloFidelidadeAdministradoraCupomFiscalBO As List(Of AcumuloFidelidadeAdministradoraCupomFiscalBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each AcumuloFidelidadeAdministradoraCupomFiscal As AcumuloFidelidadeAdministradoraCupomFiscalBO In AcumuloFidelidadeAdministradoraCupomFiscalBO
                    AcumuloFidelidadeAdministradoraCupomFiscal.DefinirBDados(BDados)
                    AcumuloFidelidadeAdministradoraCupomFiscal._excluir()
                Next
                ' If any _excluir throws, Complete is skipped and none of the deletions in the
                ' batch are kept.
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete, run in its own new transaction like the list form.
    ''' </summary>
    Public Sub Excluir(ByRef AcumuloFidelidadeAdministradoraCupomFiscalBO As AcumuloFidelidadeAdministradoraCupomFiscalBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                AcumuloFidelidadeAdministradoraCupomFiscalBO.DefinirBDados(BDados)
                AcumuloFidelidadeAdministradoraCupomFiscalBO._excluir()
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Returns True for each of the five recognized operation names and throws
    ''' ErroGenericoException for any other name, such as "Salvar". The outcome therefore depends
    ''' only on dsMetodo. The user is loaded from usuarioVO through BDados before the name is
    ''' examined, so an error raised there propagates even for a valid name.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim retorno As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                retorno = True
            Case "Incluir"
                retorno = True
            Case "Alterar"
                retorno = True
            Case "Excluir"
                retorno = True
            Case "Imprimir"
                retorno = True
            Case Else
                ' The message embeds the requested name; for example, "Imprimir2" reaches this
                ' branch and appears in the text.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return retorno
    End Function
End Class
