' Business layer for holidays. It checks the caller's permission and asks a holiday data-access
' object from FabricaDeDados for a reader. Each row it reads becomes a FeriadoBO. Writes go
' through each FeriadoBO after it is given this instance's BancoDeDados. Public methods open and
' close the connection themselves, while the Friend _consultar and _obter leave the connection to
' a caller that already has BDados open. List saves and deletes run inside a new TransactionScope,
' so either every item is written or none is. Each public entry point calls _acessoPermitido after
' AbrirConexao, because that check loads the user through the same handle.
#Region "Imports"
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum
#End Region

Public Class FeriadoBP

#Region "Atributos Privados"
    ''' <summary>
    ''' Database handle shared with every FeriadoBO this class creates, reads or writes, so the
    ''' objects and this class work on one connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#End Region

#Region "Construtor"

    ''' <summary>
    ''' Construction without arguments is refused with an exception, so callers must name the system
    ''' module that selects the database.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FeriadoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the chosen module, with an empty second argument. A module
    ''' value not listed in the Select leaves _BDados as Nothing. The ByRef parameters are only
    ''' read, never reassigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Desktop
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Desktop, "")
            Case Enumerador.ModuloSistema.Web
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Web, "")
            Case Enumerador.ModuloSistema.IcmsPis
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.IcmsPis, "")
            Case Enumerador.ModuloSistema.Servidor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Servidor, "")
            Case Enumerador.ModuloSistema.FiscoDF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FiscoDF, "")
            Case Enumerador.ModuloSistema.ClawTeste
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ClawTeste, "")
            Case Enumerador.ModuloSistema.ClawProducao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ClawProducao, "")
            Case Enumerador.ModuloSistema.NFCe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFCe, "")
            Case Enumerador.ModuloSistema.XMLExportarImportar
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.XMLExportarImportar, "")
            Case Enumerador.ModuloSistema.ValorMensagens
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMensagens, "")
            Case Enumerador.ModuloSistema.Evento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Evento, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend overload that reuses a BancoDeDados already built elsewhere instead of creating a new
    ''' one for a module.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Métodos de Leitura"

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

    Public Event AndamentoFeriado(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns every holiday the data layer yields for DtFeriado, which is passed through as given,
    ''' including the default Date. No rows gives an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal DtFeriado As Date = Nothing) As List(Of FeriadoBO)
        Dim FeriadoDAL As IFeriadoDAL
        FeriadoDAL = FabricaDeDados.FabricarFeriadoDAL
        Dim DbReader As DbDataReader = Nothing
        Dim Retornar As New List(Of FeriadoBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DbReader = FeriadoDAL._consultar(BDados, DtFeriado)
            While DbReader.Read
                ' Each FeriadoBO is bound to BDados at creation, so later saves or deletes of it
                ' can use the same handle.
                Dim newFeriado As New FeriadoBO(BDados)
                With newFeriado
                    ' DBNull columns get defaults: an empty description, Date Nothing
                    ' (01/01/0001), False for the sync flag and 0 for the checksum.
                    If DbReader("Ds_Feriado") IsNot DBNull.Value Then
                        .DsFeriado = DbReader("Ds_Feriado")
                    Else
                        .DsFeriado = String.Empty
                    End If
                    If DbReader("Dt_Feriado") IsNot DBNull.Value Then
                        .DtFeriado = DbReader("Dt_Feriado")
                    Else
                        .DtFeriado = Nothing
                    End If
                    If DbReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DbReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DbReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DbReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Retornar.Add(newFeriado)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether reading succeeded or threw, so the connection opened above is always
            ' released.
            BDados.FecharConexao()
            If DbReader IsNot Nothing Then DbReader.Close()
        End Try
        Return Retornar
    End Function

    ''' <summary>
    ''' Looks up one holiday by date. A DtFeriado equal to Nothing, the default Date, is rejected
    ''' before any database work. Returns Nothing when the reader has no row.
    ''' </summary>
    Public Function Obter(ByRef DtFeriado As Date) As FeriadoBO
        If DtFeriado = Nothing Then
            Throw New Exception("Erro na consulta da Feriado, não foi informado o código para pesquisa")
        End If
        Dim FeriadoDAL As IFeriadoDAL
        FeriadoDAL = FabricaDeDados.FabricarFeriadoDAL
        Dim DbReader As DbDataReader
        Dim Retornar As FeriadoBO = Nothing
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DbReader = FeriadoDAL._obter(BDados, DtFeriado)
            ' Only the first row is mapped; if several rows come back, the rest are ignored.
            If DbReader.Read Then
                Dim newFeriado As New FeriadoBO(BDados)
                With newFeriado
                    If DbReader("Ds_Feriado") IsNot DBNull.Value Then
                        .DsFeriado = DbReader("Ds_Feriado")
                    Else
                        .DsFeriado = String.Empty
                    End If
                    If DbReader("Dt_Feriado") IsNot DBNull.Value Then
                        .DtFeriado = DbReader("Dt_Feriado")
                    Else
                        .DtFeriado = Nothing
                    End If
                    If DbReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DbReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DbReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DbReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Retornar = newFeriado
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If DbReader IsNot Nothing Then DbReader.Close()
        End Try
        Return Retornar
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but neither opens nor closes the connection, so the caller must
    ''' already have BDados open. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal DtFeriado As Date = Nothing) As List(Of FeriadoBO)
        Dim FeriadoDAL As IFeriadoDAL
        FeriadoDAL = FabricaDeDados.FabricarFeriadoDAL
        Dim DbReader As DbDataReader = Nothing
        Dim Retornar As New List(Of FeriadoBO)
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DbReader = FeriadoDAL._consultar(BDados, DtFeriado)
            While DbReader.Read
                Dim newFeriado As New FeriadoBO(BDados)
                With newFeriado
                    If DbReader("Ds_Feriado") IsNot DBNull.Value Then
                        .DsFeriado = DbReader("Ds_Feriado")
                    Else
                        .DsFeriado = String.Empty
                    End If
                    If DbReader("Dt_Feriado") IsNot DBNull.Value Then
                        .DtFeriado = DbReader("Dt_Feriado")
                    Else
                        .DtFeriado = Nothing
                    End If
                    If DbReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DbReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DbReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DbReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Retornar.Add(newFeriado)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If DbReader IsNot Nothing Then DbReader.Close()
        End Try
        Return Retornar
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter, with the same date check and first-row mapping and the
    ''' connection left to the caller.
    ''' </summary>
    Friend Function _obter(ByRef DtFeriado As Date) As FeriadoBO
        If DtFeriado = Nothing Then
            Throw New Exception("Erro na consulta da Feriado, não foi informado o código para pesquisa")
        End If
        Dim FeriadoDAL As IFeriadoDAL
        FeriadoDAL = FabricaDeDados.FabricarFeriadoDAL
        Dim DbReader As DbDataReader
        Dim Retornar As FeriadoBO = Nothing
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DbReader = FeriadoDAL._obter(BDados, DtFeriado)
            If DbReader.Read Then
                Dim newFeriado As New FeriadoBO(BDados)
                With newFeriado
                    If DbReader("Ds_Feriado") IsNot DBNull.Value Then
                        .DsFeriado = DbReader("Ds_Feriado")
                    Else
                        .DsFeriado = String.Empty
                    End If
                    If DbReader("Dt_Feriado") IsNot DBNull.Value Then
                        .DtFeriado = DbReader("Dt_Feriado")
                    Else
                        .DtFeriado = Nothing
                    End If
                    If DbReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DbReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DbReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DbReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Retornar = newFeriado
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If DbReader IsNot Nothing Then DbReader.Close()
        End Try
        Return Retornar
    End Function

    ''' <summary>
    ''' Saves a list in one transaction and writes only items whose FoiAtualizado is set. If any
    ''' _salvar throws, Complete is skipped and disposing the scope rolls back the writes already
    ''' made in this call.
    ''' </summary>
    Public Sub Salvar(ByRef FeriadoBO As List(Of FeriadoBO))
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed after the permission check and reopened inside the scope so
            ' it can enlist in the new transaction; a connection opened before the scope existed
            ' would not join it.
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even when the caller already has one,
            ' so these writes commit or roll back on their own.
            Using tst As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oFeriado As FeriadoBO In FeriadoBO
                    If oFeriado.FoiAtualizado Then
                        ' Hands the current handle to each item so its _salvar runs on the
                        ' connection opened inside the scope.
                        oFeriado.DefinirBDados(BDados)
                        oFeriado._salvar()
                    End If
                Next
                tst.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item save with the same check, close and reopen-in-scope sequence as the list
    ''' overload, but without testing FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef FeriadoBO As FeriadoBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using tst As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                FeriadoBO.DefinirBDados(BDados)
                FeriadoBO._salvar()
                tst.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty FeriadoBO bound to BDados after an Alterar check. The return value is kept
    ''' while Finally closes the connection.
    ''' </summary>
    Public Function Novo() As FeriadoBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New FeriadoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts through Feriado._incluir and returns its Integer result. Unlike the save and delete
    ''' methods, this runs without a TransactionScope, on the connection opened here.
    ''' </summary>
    Public Function Incluir(ByRef Feriado As FeriadoBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            Feriado.DefinirBDados(BDados)
            Return Feriado._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one holiday through _alterar, also outside any TransactionScope, after giving it
    ''' this instance's handle.
    ''' </summary>
    Public Sub Alterar(ByRef Feriado As FeriadoBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Feriado.DefinirBDados(BDados)
            Feriado._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list within one new transaction, with no FoiAtualizado filter. A
    ''' single failing _excluir rolls back the deletions already made in this call.
    ''' </summary>
    Public Sub Excluir(ByRef FeriadoBO As List(Of FeriadoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oFeriado As FeriadoBO In FeriadoBO
                    oFeriado.DefinirBDados(BDados)
                    oFeriado._excluir()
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
    ''' Single-item delete with the same close, reopen-in-scope and Complete sequence as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef FeriadoBO As FeriadoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                FeriadoBO.DefinirBDados(BDados)
                FeriadoBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#Region "Métodos Privados"

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario with this instance's user and handle, then
    ''' maps the method name. Consultar, Incluir, Alterar, Excluir and Impremir return True, and any
    ''' other name throws ErroGenericoException. Callers compare the result with False, so a False
    ''' return would raise their own permission error instead.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        ' Default result; each Select branch below either returns True or throws, so this value is
        ' never the one returned.
        _acessoPermitido = False

        Dim UsuarioBO As UsuarioBO
        ' Runs on every check through BDados, which is why the public callers open the connection
        ' before calling here.
        UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case Is = "Consultar"
                Return True
            Case Is = "Incluir"
                Return True
            Case Is = "Alterar"
                Return True
            Case Is = "Excluir"
                Return True
            Case Is = "Impremir"
                Return True
            Case Else
                ' For example, dsMetodo "Imprimir" matches no case, since the listed name is
                ' spelled Impremir, and ends up here with that name in the message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

    End Function

#End Region

End Class
