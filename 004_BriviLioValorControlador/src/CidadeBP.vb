' Provides the entry points for reading, creating, changing and deleting city records, around a
' data-access object built by FabricaDeDados and the CidadeBO entity. All of them share one
' database handle, which the constructor takes from FabricaDeDados. Each public method opens that
' handle, asks _acessoPermitido whether the operation name is allowed, does its work, and closes
' the handle in Finally, so callers never manage the connection. Reads turn each DbDataReader row
' into a CidadeBO, replacing DBNull with fixed defaults; the Friend _consultar and _obter do the
' same but leave the connection as they found it. Batch and single saves and deletes run inside a
' new TransactionScope that is completed only after every item succeeds.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class CidadeBP

    ''' <summary>
    ''' Handle shared by every method and handed to each CidadeBO built or saved here; it is opened
    ''' and closed per call, not once per instance.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO
    ''' <summary>
    ''' Looks up the user and the user's group through Contexto before the switch, so a failure
    ''' there surfaces before the name is checked; every caller opens BDados first because the
    ''' lookups receive it. The five known names return True, and any other name throws
    ''' ErroGenericoException instead of returning False. Example: "Imprimir" gives True, while
    ''' "Exportar" throws.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False
        Dim usuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim grupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, usuarioBO.IdGrupoUsuario)
        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Imprimir"
                _acessoPermitido = True
            Case Else
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo & " procure o suporte técnico"}")
        End Select
        Return _acessoPermitido
    End Function
    ''' <summary>
    ''' Only the user comes from the caller and is kept for the permission lookups; the database
    ''' handle always comes from FabricaDeDados.
    ''' </summary>
    Sub New(ByVal UsuarioVO As UsuarioVO)
        _BDados = FabricaDeDados.BancoDeDadosBriviLio
        _usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            usuarioVO = _usuarioVO
        End Get
    End Property
    Public Delegate Sub AndamentoCidadeEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoCidade As AndamentoCidadeEventHandler

    ''' <summary>
    ''' Returns one new CidadeBO, bound to BDados, for each row the DAL yields for the code and name
    ''' filters. No match gives an empty list, never Nothing. The defaults 0 and "" are passed
    ''' straight to the DAL, which decides how they filter.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCidade As Integer = 0, Optional ByVal NmCidade As String = "") As List(Of CidadeBO)
        Dim CidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim Lista As New List(Of CidadeBO)

        Try
            ' The connection must be open before the permission check, which reads the user
            ' through BDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido( "Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Columns are read by name; a renamed or missing column makes dr(...) throw and fails
            ' the whole call.
            dr = CidadeDAL._consultar(Me.BDados, CdCidade, NmCidade)
            Do While dr.Read

                Dim CidadeBO As New CidadeBO(Me.BDados)
                With CidadeBO
                    ' Each column has a fallback when it is DBNull. Numeric codes take Nothing,
                    ' strings become String.Empty, Ic_Sincronizado becomes False,
                    ' No_BDFezAtualizacao -1 and No_CheckSum 0. Example: a row with Cd_EpInicial
                    ' and No_BDFezAtualizacao both null ends with CdEpInicial = "" and
                    ' NoBDFezAtualizacao = -1.
                    If DBNull.Value.Equals(dr("Cd_Cidade")) = False Then
                        .CdCidade = CInt(dr("Cd_Cidade"))
                    Else
                        .CdCidade = Nothing
                    End If
                    If DBNull.Value.Equals(dr("Cd_CidadeIBGE")) = False Then
                        .CdCidadeIBGE = CInt(dr("Cd_CidadeIBGE"))
                    Else
                        .CdCidadeIBGE = Nothing
                    End If
                    If DBNull.Value.Equals(dr("Cd_EpFinal")) = False Then
                        .CdEpFinal = CStr(dr("Cd_EpFinal"))
                    Else
                        .CdEpFinal = String.Empty
                    End If
                    If DBNull.Value.Equals(dr("Cd_EpInicial")) = False Then
                        .CdEpInicial = CStr(dr("Cd_EpInicial"))
                    Else
                        .CdEpInicial = String.Empty
                    End If
                    If DBNull.Value.Equals(dr("Cd_UF")) = False Then
                        .CdUF = CInt(dr("Cd_UF"))
                    Else
                        .CdUF = Nothing
                    End If
                    If DBNull.Value.Equals(dr("Ic_Sincronizado")) = False Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If DBNull.Value.Equals(dr("Nm_Cidade")) = False Then
                        .NmCidade = CStr(dr("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If
                    If DBNull.Value.Equals(dr("No_Atualizacao")) = False Then
                        .NoAtualizacao = CInt(dr("No_Atualizacao"))
                    Else
                        .NoAtualizacao = Nothing
                    End If
                    If DBNull.Value.Equals(dr("No_BDFezAtualizacao")) = False Then
                        .NoBDFezAtualizacao = CInt(dr("No_BDFezAtualizacao"))
                    Else
                        ' A null here reads as -1, unlike the other integer columns, so a stored 0
                        ' and a missing value end up different.
                        .NoBDFezAtualizacao = -1
                    End If
                    If DBNull.Value.Equals(dr("No_CheckSum")) = False Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Lista.Add(CidadeBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether mapping succeeded or threw; the connection is closed first, then the
            ' reader if one was obtained.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return Lista
    End Function
    ''' <summary>
    ''' Reads one city by code. Comparing an Integer with Nothing tests against 0, so a code of 0 is
    ''' rejected before any database work. When no row matches, the result is Nothing rather than an
    ''' exception.
    ''' </summary>
    Public Function Obter(ByRef CdCidade As Integer) As CidadeBO

        If CdCidade = Nothing Then
            Throw New Exception("Erro na consulta da Cidade, não foi informado o código para pesquisa")
        End If

        Dim CidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim CidadeBO As CidadeBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido( "Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = CidadeDAL._obter(Me.BDados, CdCidade)
            ' Only the first row is mapped; any further rows the DAL returns are ignored.
            If dr.Read Then

                CidadeBO = New CidadeBO(Me.BDados)
                With CidadeBO
                    ' Same DBNull defaults as in Consultar; when a column is added, the four
                    ' mapping blocks in this class must change together.
                    If DBNull.Value.Equals(dr("Cd_Cidade")) = False Then
                        .CdCidade = CInt(dr("Cd_Cidade"))
                    Else
                        .CdCidade = Nothing
                    End If
                    If DBNull.Value.Equals(dr("Cd_CidadeIBGE")) = False Then
                        .CdCidadeIBGE = CInt(dr("Cd_CidadeIBGE"))
                    Else
                        .CdCidadeIBGE = Nothing
                    End If
                    If DBNull.Value.Equals(dr("Cd_EpFinal")) = False Then
                        .CdEpFinal = CStr(dr("Cd_EpFinal"))
                    Else
                        .CdEpFinal = String.Empty
                    End If
                    If DBNull.Value.Equals(dr("Cd_EpInicial")) = False Then
                        .CdEpInicial = CStr(dr("Cd_EpInicial"))
                    Else
                        .CdEpInicial = String.Empty
                    End If
                    If DBNull.Value.Equals(dr("Cd_UF")) = False Then
                        .CdUF = CInt(dr("Cd_UF"))
                    Else
                        .CdUF = Nothing
                    End If
                    If DBNull.Value.Equals(dr("Ic_Sincronizado")) = False Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If DBNull.Value.Equals(dr("Nm_Cidade")) = False Then
                        .NmCidade = CStr(dr("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If
                    If DBNull.Value.Equals(dr("No_Atualizacao")) = False Then
                        .NoAtualizacao = CInt(dr("No_Atualizacao"))
                    Else
                        .NoAtualizacao = Nothing
                    End If
                    If DBNull.Value.Equals(dr("No_BDFezAtualizacao")) = False Then
                        .NoBDFezAtualizacao = CInt(dr("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If DBNull.Value.Equals(dr("No_CheckSum")) = False Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return CidadeBO
    End Function
    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados. The caller must already
    ''' have it open, and it stays open afterwards; only the reader is closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCidade As Integer = 0, Optional ByVal NmCidade As String = "") As List(Of CidadeBO)
        Dim CidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim Lista As New List(Of CidadeBO)

        Try
            If Not _acessoPermitido( "Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = CidadeDAL._consultar(Me.BDados, CdCidade, NmCidade)
            Do While dr.Read

                Dim CidadeBO As New CidadeBO(Me.BDados)
                With CidadeBO
                    If DBNull.Value.Equals(dr("Cd_Cidade")) = False Then
                        .CdCidade = CInt(dr("Cd_Cidade"))
                    Else
                        .CdCidade = Nothing
                    End If
                    If DBNull.Value.Equals(dr("Cd_CidadeIBGE")) = False Then
                        .CdCidadeIBGE = CInt(dr("Cd_CidadeIBGE"))
                    Else
                        .CdCidadeIBGE = Nothing
                    End If
                    If DBNull.Value.Equals(dr("Cd_EpFinal")) = False Then
                        .CdEpFinal = CStr(dr("Cd_EpFinal"))
                    Else
                        .CdEpFinal = String.Empty
                    End If
                    If DBNull.Value.Equals(dr("Cd_EpInicial")) = False Then
                        .CdEpInicial = CStr(dr("Cd_EpInicial"))
                    Else
                        .CdEpInicial = String.Empty
                    End If
                    If DBNull.Value.Equals(dr("Cd_UF")) = False Then
                        .CdUF = CInt(dr("Cd_UF"))
                    Else
                        .CdUF = Nothing
                    End If
                    If DBNull.Value.Equals(dr("Ic_Sincronizado")) = False Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If DBNull.Value.Equals(dr("Nm_Cidade")) = False Then
                        .NmCidade = CStr(dr("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If
                    If DBNull.Value.Equals(dr("No_Atualizacao")) = False Then
                        .NoAtualizacao = CInt(dr("No_Atualizacao"))
                    Else
                        .NoAtualizacao = Nothing
                    End If
                    If DBNull.Value.Equals(dr("No_BDFezAtualizacao")) = False Then
                        .NoBDFezAtualizacao = CInt(dr("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If DBNull.Value.Equals(dr("No_CheckSum")) = False Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Lista.Add(CidadeBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return Lista
    End Function
    ''' <summary>
    ''' Counterpart of Obter with the same 0 check and single-row mapping, but the connection is
    ''' left as the caller had it.
    ''' </summary>
    Friend Function _obter(ByRef CdCidade As Integer) As CidadeBO

        If CdCidade = Nothing Then
            Throw New Exception("Erro na consulta da Cidade, não foi informado o código para pesquisa")
        End If

        Dim CidadeDAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim CidadeBO As CidadeBO = Nothing

        Try
            If Not _acessoPermitido( "Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = CidadeDAL._obter(Me.BDados, CdCidade)
            If dr.Read Then

                CidadeBO = New CidadeBO(Me.BDados)
                With CidadeBO
                    If DBNull.Value.Equals(dr("Cd_Cidade")) = False Then
                        .CdCidade = CInt(dr("Cd_Cidade"))
                    Else
                        .CdCidade = Nothing
                    End If
                    If DBNull.Value.Equals(dr("Cd_CidadeIBGE")) = False Then
                        .CdCidadeIBGE = CInt(dr("Cd_CidadeIBGE"))
                    Else
                        .CdCidadeIBGE = Nothing
                    End If
                    If DBNull.Value.Equals(dr("Cd_EpFinal")) = False Then
                        .CdEpFinal = CStr(dr("Cd_EpFinal"))
                    Else
                        .CdEpFinal = String.Empty
                    End If
                    If DBNull.Value.Equals(dr("Cd_EpInicial")) = False Then
                        .CdEpInicial = CStr(dr("Cd_EpInicial"))
                    Else
                        .CdEpInicial = String.Empty
                    End If
                    If DBNull.Value.Equals(dr("Cd_UF")) = False Then
                        .CdUF = CInt(dr("Cd_UF"))
                    Else
                        .CdUF = Nothing
                    End If
                    If DBNull.Value.Equals(dr("Ic_Sincronizado")) = False Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If DBNull.Value.Equals(dr("Nm_Cidade")) = False Then
                        .NmCidade = CStr(dr("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If
                    If DBNull.Value.Equals(dr("No_Atualizacao")) = False Then
                        .NoAtualizacao = CInt(dr("No_Atualizacao"))
                    Else
                        .NoAtualizacao = Nothing
                    End If
                    If DBNull.Value.Equals(dr("No_BDFezAtualizacao")) = False Then
                        .NoBDFezAtualizacao = CInt(dr("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If DBNull.Value.Equals(dr("No_CheckSum")) = False Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return CidadeBO
    End Function
    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True; unchanged items are skipped without any
    ''' call to _salvar. All saves share one transaction, so a failure on one item rolls back the
    ''' earlier saves in the list.
    ''' </summary>
    Public Sub Salvar(ByRef CidadeBO As List(Of CidadeBO))
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido( "Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed and reopened inside the
            ' scope. The saves then use a connection opened while the new transaction is ambient,
            ' which providers that support it enlist in.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any the caller already has, so this
            ' batch commits or rolls back on its own.
            Using TransacaoSalvarCidade As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                For Each Cidade As CidadeBO In CidadeBO
                    If Cidade.FoiAtualizado Then
                        ' Rebinds each item to this instance's handle, the one opened inside the
                        ' scope, before the item's own _salvar runs.
                        Cidade.DefinirBDados(Me.BDados)
                        Cidade._salvar()
                    End If
                Next
                ' Reached only if no item threw; leaving the Using without Complete makes Dispose
                ' roll the transaction back.
                TransacaoSalvarCidade.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed, so the connection closes once the transaction has
            ' been committed or rolled back.
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item form. Unlike the list form, it does not check FoiAtualizado, so the item is
    ''' always passed to _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef CidadeBO As CidadeBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido( "Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()
            Using TransacaoSalvarCidade As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                CidadeBO.DefinirBDados(Me.BDados)
                CidadeBO._salvar()
                TransacaoSalvarCidade.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Checks the "Alterar" permission, not "Incluir", and only builds an empty CidadeBO bound to
    ''' BDados; nothing is read or written.
    ''' </summary>
    Public Function Novo() As CidadeBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido( "Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New CidadeBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns whatever Cidade._incluir returns. No TransactionScope is created here, so the insert
    ''' runs on the connection opened for the permission check, under whatever transaction the
    ''' caller may have.
    ''' </summary>
    Public Function Incluir(ByRef Cidade As CidadeBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido( "Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            Cidade.DefinirBDados(Me.BDados)
            Return Cidade._incluir
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Like Incluir, this uses no transaction of its own and runs _alterar on the connection opened
    ''' for the permission check.
    ''' </summary>
    Public Sub Alterar(ByRef Cidade As CidadeBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido( "Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Cidade.DefinirBDados(Me.BDados)

            Cidade._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list without a FoiAtualizado filter, all inside one new
    ''' transaction, so either the whole list is removed or none of it is.
    ''' </summary>
    Public Sub Excluir(ByRef CidadeBO As List(Of CidadeBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido( "Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()
            Using TransacaoExcluirCidade As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                For Each Cidade As CidadeBO In CidadeBO
                    ' Every item is rebound to the connection opened inside the scope before its
                    ' _excluir runs.
                    Cidade.DefinirBDados (Me.BDados)
                    Cidade._excluir()
                Next
                TransacaoExcluirCidade.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete with the same order of steps as the list form: check permission, close,
    ''' reopen inside a RequiresNew scope, delete, then Complete.
    ''' </summary>
    Public Sub Excluir(ByRef CidadeBO As CidadeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido( "Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()
            Using TransacaoExcluirCidade As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                CidadeBO.DefinirBDados (Me.BDados)
                CidadeBO._excluir()
                TransacaoExcluirCidade.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
End Class
