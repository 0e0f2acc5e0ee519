' Reads and writes TipoCorrecaoNotaSaida records by building TipoCorrecaoNotaSaidaBO objects from
' rows returned by the DAL that FabricaDeDados creates, and by routing save, insert, update and
' delete requests to those objects. A single BancoDeDados is shared by every method and handed to
' each BO, either through the BO constructor or through DefinirBDados. It is chosen by module in
' the public constructor or passed in through the Friend one. Public methods open that connection,
' run _acessoPermitido, do their work and close the connection in Finally. The Friend _consultar
' and _obter never open or close it, so the caller must already hold it open.
Imports System.Data.Common
Imports System.Transactions
Public Class TipoCorrecaoNotaSaidaBP
    ''' <summary>
    ''' Connection wrapper used by every query and write in this class; the same instance is passed
    ''' to each BO created or saved here, so all of them work against one connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' User identity given at construction; _acessoPermitido passes it to Contexto._obterUsuario
    ''' together with BDados.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoTipoCorrecaoNotaSaida(ByVal DsAndamento As String)

    ''' <summary>
    ''' Parameterless construction is rejected with ContrutorBPSemModuloException, so callers must
    ''' use an overload that supplies the module and the user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoCorrecaoNotaSaidaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own BancoDeDados built from that same module value and an empty
    ''' second argument; a module not listed in the Select leaves _BDados unassigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Frota : _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Frota, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoComercialFrota : _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoComercialFrota, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FinanceiroFrota : _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FinanceiroFrota, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.EstoqueFrota : _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.EstoqueFrota, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Transportadora : _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Transportadora, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoComercialTransportadora : _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoComercialTransportadora, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.EstoqueTransportadora : _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.EstoqueTransportadora, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FinanceiroTransportadora : _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FinanceiroTransportadora, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Agropecuaria : _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Agropecuaria, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoComercialAgropecuaria : _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoComercialAgropecuaria, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.EstoqueAgropecuaria : _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.EstoqueAgropecuaria, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets Friend code reuse a BancoDeDados it already holds, so the BP works on the caller's
    ''' connection and, with _consultar or _obter, inside the caller's open connection or
    ''' transaction.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' The optional code defaults to Nothing, which for Int32 is 0; that value is handed unchanged
    ''' to DAL._consultar, which decides how it filters. Returns an empty list, not Nothing, when no
    ''' row comes back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdTipoCorrecaoNotaSaida As Int32 = Nothing) As List(Of TipoCorrecaoNotaSaidaBO)

        Dim DAL As ITipoCorrecaoNotaSaidaDAL = FabricaDeDados.FabricarTipoCorrecaoNotaSaidaDAL
        Dim dr As DbDataReader = Nothing
        Dim Lista As New List(Of TipoCorrecaoNotaSaidaBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido
            ' queries the user through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            ' The reader stays tied to the open connection, so it must be fully read before
            ' Finally closes BDados.
            dr = DAL._consultar(BDados, CdTipoCorrecaoNotaSaida)

            ' One BO per row, each built with BDados so it can later save or reload itself on the
            ' same connection.
            While dr.Read
                Dim Obj As New TipoCorrecaoNotaSaidaBO(BDados)
                With Obj
                    ' Null columns map to defaults rather than Nothing references: a row with Cd
                    ' null and Ds null yields CdTipoCorrecaoNotaSaida 0 and
                    ' DsTipoCorrecaoNotaSaida "", since Nothing for Int32 is 0.
                    If dr("Cd_TipoCorrecaoNotaSaida") IsNot DBNull.Value Then
                        .CdTipoCorrecaoNotaSaida = CInt(dr("Cd_TipoCorrecaoNotaSaida"))
                    Else
                        .CdTipoCorrecaoNotaSaida = Nothing
                    End If
                    If dr("Ds_TipoCorrecaoNotaSaida") IsNot DBNull.Value Then
                        .DsTipoCorrecaoNotaSaida = CStr(dr("Ds_TipoCorrecaoNotaSaida"))
                    Else
                        .DsTipoCorrecaoNotaSaida = String.Empty
                    End If
                    ' A null Ic_Sincronizado becomes False and a null No_CheckSum becomes 0,
                    ' because those are the Nothing values of Boolean and Int32.
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                Lista.Add(Obj)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed first and the reader afterwards; both run on success and on
            ' failure, and the reader is closed only when the DAL call got as far as returning
            ' one.
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return Lista
    End Function


    ''' <summary>
    ''' Returns at most one BO: the first row of DAL._obter, or Nothing when the reader has no row.
    ''' </summary>
    Public Function Obter(ByRef CdTipoCorrecaoNotaSaida As Int32) As TipoCorrecaoNotaSaidaBO

        ' Comparing Int32 with Nothing tests for 0, so code 0 is rejected as "no code given"
        ' before any connection is opened.
        If CdTipoCorrecaoNotaSaida = Nothing Then
            Throw New Exception("Erro na consulta da TipoCorrecaoNotaSaida, não foi informado o código para pesquisa")
        End If

        Dim DAL As ITipoCorrecaoNotaSaidaDAL = FabricaDeDados.FabricarTipoCorrecaoNotaSaidaDAL
        Dim dr As DbDataReader
        Dim TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO = Nothing


        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = DAL._obter(BDados, CdTipoCorrecaoNotaSaida)

            ' Only the first row is read; any further rows are ignored.
            If dr.Read Then
                Dim Obj As New TipoCorrecaoNotaSaidaBO(BDados)
                With Obj
                    If dr("Cd_TipoCorrecaoNotaSaida") IsNot DBNull.Value Then
                        .CdTipoCorrecaoNotaSaida = CInt(dr("Cd_TipoCorrecaoNotaSaida"))
                    Else
                        .CdTipoCorrecaoNotaSaida = Nothing
                    End If
                    If dr("Ds_TipoCorrecaoNotaSaida") IsNot DBNull.Value Then
                        .DsTipoCorrecaoNotaSaida = CStr(dr("Ds_TipoCorrecaoNotaSaida"))
                    Else
                        .DsTipoCorrecaoNotaSaida = String.Empty
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                TipoCorrecaoNotaSaidaBO = Obj
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return TipoCorrecaoNotaSaidaBO

    End Function



    ''' <summary>
    ''' Same row mapping as Consultar but with no AbrirConexao or FecharConexao, so BDados must
    ''' already be open, for example when called through the Friend constructor inside another
    ''' operation's transaction. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTipoCorrecaoNotaSaida As Int32 = Nothing) As List(Of TipoCorrecaoNotaSaidaBO)

        Dim DAL As ITipoCorrecaoNotaSaidaDAL = FabricaDeDados.FabricarTipoCorrecaoNotaSaidaDAL
        Dim dr As DbDataReader = Nothing
        Dim Lista As New List(Of TipoCorrecaoNotaSaidaBO)

        Try
            ' The permission lookup runs on the caller's connection, which must be open at this
            ' point.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            dr = DAL._consultar(BDados, CdTipoCorrecaoNotaSaida)

            While dr.Read
                Dim Obj As New TipoCorrecaoNotaSaidaBO(BDados)
                With Obj
                    If dr("Cd_TipoCorrecaoNotaSaida") IsNot DBNull.Value Then
                        .CdTipoCorrecaoNotaSaida = CInt(dr("Cd_TipoCorrecaoNotaSaida"))
                    Else
                        .CdTipoCorrecaoNotaSaida = Nothing
                    End If
                    If dr("Ds_TipoCorrecaoNotaSaida") IsNot DBNull.Value Then
                        .DsTipoCorrecaoNotaSaida = CStr(dr("Ds_TipoCorrecaoNotaSaida"))
                    Else
                        .DsTipoCorrecaoNotaSaida = String.Empty
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                Lista.Add(Obj)
            End While


        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return Lista
    End Function


    ''' <summary>
    ''' Friend counterpart of Obter: the same 0-code rejection and single-row mapping, but it relies
    ''' on the caller to have opened BDados and leaves the connection open afterwards.
    ''' </summary>
    Friend Function _obter(ByRef CdTipoCorrecaoNotaSaida As Int32) As TipoCorrecaoNotaSaidaBO

        If CdTipoCorrecaoNotaSaida = Nothing Then
            Throw New Exception("Erro na consulta da TipoCorrecaoNotaSaida, não foi informado o código para pesquisa")
        End If

        Dim DAL As ITipoCorrecaoNotaSaidaDAL = FabricaDeDados.FabricarTipoCorrecaoNotaSaidaDAL
        Dim dr As DbDataReader
        Dim TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO = Nothing


        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = DAL._obter(BDados, CdTipoCorrecaoNotaSaida)

            If dr.Read Then
                Dim Obj As New TipoCorrecaoNotaSaidaBO(BDados)
                With Obj
                    If dr("Cd_TipoCorrecaoNotaSaida") IsNot DBNull.Value Then
                        .CdTipoCorrecaoNotaSaida = CInt(dr("Cd_TipoCorrecaoNotaSaida"))
                    Else
                        .CdTipoCorrecaoNotaSaida = Nothing
                    End If
                    If dr("Ds_TipoCorrecaoNotaSaida") IsNot DBNull.Value Then
                        .DsTipoCorrecaoNotaSaida = CStr(dr("Ds_TipoCorrecaoNotaSaida"))
                    Else
                        .DsTipoCorrecaoNotaSaida = String.Empty
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                TipoCorrecaoNotaSaidaBO = Obj
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return TipoCorrecaoNotaSaidaBO

    End Function



    ''' <summary>
    ''' Batch save. The permission check runs on a plain connection, and the writes then happen
    ''' inside a new transaction, so either every changed BO is saved or none is.
    ''' </summary>
    Public Sub Salvar(ByRef TipoCorrecaoNotaSaidaBO As List(Of TipoCorrecaoNotaSaidaBO))

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Fecha a conexão para não comitar algo no banco, caso exista alguma operação fora do escopo de Transação(Como um LOG por exemplo,ou um autoincremnto de Numerador)
            BDados.FecharConexao()

            ' RequiresNew starts its own transaction even when the caller already has an ambient
            ' one, so this batch commits or rolls back on its own.
            Using Tr As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' The connection is reopened inside the scope so that it is opened under the new
                ' transaction rather than outside it.
                BDados.AbrirConexao()

                For Each Obj As TipoCorrecaoNotaSaidaBO In TipoCorrecaoNotaSaidaBO
                    ' Only BOs flagged FoiAtualizado are written; unchanged ones are skipped, and
                    ' an empty list commits nothing.
                    If Obj.FoiAtualizado Then
                        Obj.DefinirBDados(BDados)
                        Obj._salvar()
                    End If
                Next

                ' Complete is reached only if every _salvar succeeded; if any of them throws, the
                ' scope is disposed without Complete and all writes in the batch are rolled back.
                Tr.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, closing the connection whether the
            ' transaction committed or rolled back.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object save. It uses the same check, close and reopen-in-transaction sequence as the
    ''' batch overload, but it saves the BO without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Fecha a conexão para não comitar algo no banco, caso exista alguma operação fora do escopo de Transação(Como um LOG por exemplo,ou um autoincremnto de Numerador)
            BDados.FecharConexao()

            Using Tr As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                TipoCorrecaoNotaSaidaBO.DefinirBDados(BDados)
                TipoCorrecaoNotaSaidaBO._salvar()

                Tr.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission. The returned BO keeps a reference to BDados, but the
    ''' connection is closed by Finally before the caller uses it.
    ''' </summary>
    Public Function Novo() As TipoCorrecaoNotaSaidaBO

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If


            Return New TipoCorrecaoNotaSaidaBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function


    ''' <summary>
    ''' Insert runs without a TransactionScope, directly on the opened connection, and returns the
    ''' Int32 produced by the BO's _incluir.
    ''' </summary>
    Public Function Incluir(ByRef TipoCorrecaoNotaSaida As TipoCorrecaoNotaSaidaBO) As Int32

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            TipoCorrecaoNotaSaida.DefinirBDados(BDados)

            Return TipoCorrecaoNotaSaida._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Update also runs without a TransactionScope, so it is not tied to any other write made by
    ''' this class.
    ''' </summary>
    Public Sub Alterar(ByRef TipoCorrecaoNotaSaida As TipoCorrecaoNotaSaidaBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If


            TipoCorrecaoNotaSaida.DefinirBDados(BDados)

            TipoCorrecaoNotaSaida._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Batch delete in one new transaction: every BO in the list is deleted, with no FoiAtualizado
    ''' filter, and a failure in any _excluir rolls back the whole batch.
    ''' </summary>
    Public Sub Excluir(ByRef TipoCorrecaoNotaSaidaBO As List(Of TipoCorrecaoNotaSaidaBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'Fecha a conexão para não comitar algo no banco, caso exista alguma operação fora do escopo de Transação(Como um LOG por exemplo, ou um autoincremnto de Numerador)
            BDados.FecharConexao()

            Using Tr As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each Obj As TipoCorrecaoNotaSaidaBO In TipoCorrecaoNotaSaidaBO
                    Obj.DefinirBDados(BDados)
                    Obj._excluir()
                Next

                Tr.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Single-object delete using the same check, close and reopen-in-transaction order as the
    ''' batch overload.
    ''' </summary>
    Public Sub Excluir(ByRef TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'Fecha a conexão para não comitar algo no banco, caso exista alguma operação fora do escopo de Transação(Como um LOG por exemplo, ou um autoincremnto de Numerador)
            BDados.FecharConexao()

            Using Tr As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                TipoCorrecaoNotaSaidaBO.DefinirBDados(BDados)
                TipoCorrecaoNotaSaidaBO._excluir()

                Tr.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Always calls Contexto._obterUsuario with the stored user and BDados, so BDados should be
    ''' open. It then returns True for "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir",
    ''' and throws for any other name.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Retorno As Boolean = False

        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                Retorno = True
            Case "Incluir"
                Retorno = True
            Case "Alterar"
                Retorno = True
            Case "Excluir"
                Retorno = True
            Case "Impremir"
                Retorno = True
            ' A method name outside the list raises ErroGenericoException naming that method,
            ' instead of returning False.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return Retorno
    End Function

End Class
