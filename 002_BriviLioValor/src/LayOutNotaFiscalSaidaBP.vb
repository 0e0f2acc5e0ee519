' Reads and writes the print layout settings for outgoing fiscal notes, keyed by a user-person
' code, through a data-access object from FabricaDeDados. Each reader row is mapped onto a
' LayOutNotaFiscalSaidaBO. Every public method opens the shared BancoDeDados connection, runs
' _acessoPermitido, does its work and closes the connection in Finally. The Friend _consultar and
' _obter read the same way but never open or close the connection, so they rely on a connection
' the caller already holds open. Save and delete paths close the connection after the permission
' check and reopen it inside a new TransactionScope, then hand this connection to each business
' object through DefinirBDados before calling its own _salvar, _incluir, _alterar or _excluir.
Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>
''' Every business object this class creates or saves is bound to the same BancoDeDados held here,
''' so connection state set by one method is seen by all of them.
''' </summary>
Public Class LayOutNotaFiscalSaidaBP

    ''' <summary>
    ''' Set once by a constructor and never replaced; every query, permission check and business
    ''' object in this class goes through it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    Public Event AndamentoLayOutNotaFiscalSaida(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only come from the overloads that supply a module or an
    ''' existing connection.
    ''' </summary>
    Public Sub New()
        Throw _
            New ContrutorBPSemModuloException(
                "Chamada ao Construtor da Classe LayOutNotaFiscalSaidaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own BancoDeDados built with an empty second argument. A module
    ''' value not in the Select leaves _BDados as Nothing, and the first AbrirConexao call would
    ''' then fail. The ByRef arguments are only read, never assigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.LAN
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.LAN, "")
            Case Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.FrenteDeLoja
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.FrenteDeLoja, "")
            Case Enumerador.ModuloSistema.Nucleo
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Nucleo, "")
            Case Enumerador.ModuloSistema.Ponto
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Ponto, "")
            Case Enumerador.ModuloSistema.BPM
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.BPM, "")
            Case Enumerador.ModuloSistema.ModuloWeb
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloWeb, "")
            Case Enumerador.ModuloSistema.LogIntegrador
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.LogIntegrador, "")
            Case Enumerador.ModuloSistema.Mobile
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Mobile, "")
            Case Enumerador.ModuloSistema.TabletRestaurante
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.TabletRestaurante, "")
            Case Enumerador.ModuloSistema.Servico
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Servico, "")

        End Select
        ' Stored whatever module was chosen, because the permission check needs it later.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a connection the caller already owns, so this instance shares its open state and any
    ''' ambient transaction; this pairs with _consultar and _obter, which leave the connection
    ''' alone.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Returns one business object per row that DAO._consultar yields, or an empty list when there
    ''' are none. The default code 0 is passed through unchanged, and its meaning is up to the DAO.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of LayOutNotaFiscalSaidaBO)
        Dim DAO As ILayOutNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutNotaFiscalSaidaDAL
        ' Starts as Nothing so the Finally block can tell whether a reader was ever obtained when
        ' the permission check or the DAO call throws first.
        Dim drLayOutNotaFiscalSaida As Data.Common.DbDataReader = Nothing
        Dim colLayOutNotaFiscalSaida As New List(Of LayOutNotaFiscalSaidaBO)
        Dim oLayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO
        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through Contexto._obterUsuario with this same BancoDeDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            '##################################################################################
            '## NOME_TABELA: LayOutNotaFiscalSaida                                  ##
            '## DESCRICAO : Vamos pegar todas as NotaFiscalSaidas da base de Dados ##
            '##################################################################################
            drLayOutNotaFiscalSaida = DAO._consultar(Me.BDados, CdPessoaUsuaria)
            ' Each Read moves to the next row and returns False after the last one, which ends the
            ' loop.
            While drLayOutNotaFiscalSaida.Read
                ' Every object is bound to this instance's BancoDeDados, so later saves through it
                ' use the same connection.
                oLayOutNotaFiscalSaidaBO = New LayOutNotaFiscalSaidaBO(Me.BDados)
                With oLayOutNotaFiscalSaidaBO
                    ' Any DBNull column becomes 0, or False for the flag, so the object never
                    ' holds DBNull. For example, a null Qt_LarguraPapel yields 0, and a decimal
                    ' value of 210.6 becomes 211 through CInt's rounding.
                    If Not drLayOutNotaFiscalSaida.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drLayOutNotaFiscalSaida.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    ' CBool turns any nonzero number into True and 0 into False.
                    If Not drLayOutNotaFiscalSaida.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drLayOutNotaFiscalSaida.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("No_LocalNFCanhoto") Is DBNull.Value Then
                        .NoLocalNFCanhoto = CInt(drLayOutNotaFiscalSaida.Item("No_LocalNFCanhoto"))
                    Else
                        .NoLocalNFCanhoto = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_ComprimentoPapel") Is DBNull.Value Then
                        .QtComprimentoPapel = CInt(drLayOutNotaFiscalSaida.Item("Qt_ComprimentoPapel"))
                    Else
                        .QtComprimentoPapel = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoLinhaObservacao") Is DBNull.Value Then
                        .QtDistanciaDoTopoLinhaObservacao =
                            CInt(drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoLinhaObservacao"))
                    Else
                        .QtDistanciaDoTopoLinhaObservacao = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoPrimeiroItem") Is DBNull.Value Then
                        .QtDistanciaDoTopoPrimeiroItem =
                            CInt(drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoPrimeiroItem"))
                    Else
                        .QtDistanciaDoTopoPrimeiroItem = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoUltimoItem") Is DBNull.Value Then
                        .QtDistanciaDoTopoUltimoItem = CInt(drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoUltimoItem"))
                    Else
                        .QtDistanciaDoTopoUltimoItem = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_LarguraPapel") Is DBNull.Value Then
                        .QtLarguraPapel = CInt(drLayOutNotaFiscalSaida.Item("Qt_LarguraPapel"))
                    Else
                        .QtLarguraPapel = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drLayOutNotaFiscalSaida.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Added only after every field is filled, so a conversion error on a later column
                ' leaves the partly built object out of the list.
                colLayOutNotaFiscalSaida.Add(oLayOutNotaFiscalSaidaBO)
            End While
        Catch ex As Exception
            ' The error reaches the caller after Finally has released the connection and the
            ' reader.
            Throw ex
        Finally
            ' Finally runs on both success and error. The connection is closed first and the
            ' reader afterwards, and only when one was obtained.
            Me.BDados.FecharConexao()
            If Not drLayOutNotaFiscalSaida Is Nothing Then drLayOutNotaFiscalSaida.Close()
        End Try
        ' Reached only when no exception occurred, after Finally has already closed the
        ' connection.
        Return colLayOutNotaFiscalSaida
    End Function

    ''' <summary>
    ''' Rejects code 0 with a plain Exception before any connection is opened. Otherwise returns the
    ''' object for the first matching row, or Nothing when the DAO yields no row. The ByRef code is
    ''' never modified.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer) As LayOutNotaFiscalSaidaBO
        If CdPessoaUsuaria = 0 Then _
            Throw New Exception(
                "Erro na consulta da LayOutNotaFiscalSaida, não foi informado o código para pesquisa")
        Dim DAO As ILayOutNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutNotaFiscalSaidaDAL
        Dim drLayOutNotaFiscalSaida As Data.Common.DbDataReader
        Dim oLayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            '##########################################################################################
            '## NOME_TABELA: LayOutNotaFiscalSaida                                             ##
            '## DESCRICAO : Vamos pegar somente UMA NotaFiscalSaida, referente ao Código informado ##
            '##########################################################################################
            drLayOutNotaFiscalSaida = DAO._obter(Me.BDados, CdPessoaUsuaria)
            ' Only the first row is read; any further rows the DAO returns are ignored.
            If drLayOutNotaFiscalSaida.Read Then
                oLayOutNotaFiscalSaidaBO = New LayOutNotaFiscalSaidaBO(Me.BDados)
                With oLayOutNotaFiscalSaidaBO
                    If Not drLayOutNotaFiscalSaida.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drLayOutNotaFiscalSaida.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drLayOutNotaFiscalSaida.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("No_LocalNFCanhoto") Is DBNull.Value Then
                        .NoLocalNFCanhoto = CInt(drLayOutNotaFiscalSaida.Item("No_LocalNFCanhoto"))
                    Else
                        .NoLocalNFCanhoto = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_ComprimentoPapel") Is DBNull.Value Then
                        .QtComprimentoPapel = CInt(drLayOutNotaFiscalSaida.Item("Qt_ComprimentoPapel"))
                    Else
                        .QtComprimentoPapel = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoLinhaObservacao") Is DBNull.Value Then
                        .QtDistanciaDoTopoLinhaObservacao =
                            CInt(drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoLinhaObservacao"))
                    Else
                        .QtDistanciaDoTopoLinhaObservacao = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoPrimeiroItem") Is DBNull.Value Then
                        .QtDistanciaDoTopoPrimeiroItem =
                            CInt(drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoPrimeiroItem"))
                    Else
                        .QtDistanciaDoTopoPrimeiroItem = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoUltimoItem") Is DBNull.Value Then
                        .QtDistanciaDoTopoUltimoItem = CInt(drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoUltimoItem"))
                    Else
                        .QtDistanciaDoTopoUltimoItem = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_LarguraPapel") Is DBNull.Value Then
                        .QtLarguraPapel = CInt(drLayOutNotaFiscalSaida.Item("Qt_LarguraPapel"))
                    Else
                        .QtLarguraPapel = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drLayOutNotaFiscalSaida.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not drLayOutNotaFiscalSaida Is Nothing Then drLayOutNotaFiscalSaida.Close()
        End Try
        ' Nothing when no row matched, so callers must test for it.
        Return oLayOutNotaFiscalSaidaBO
    End Function

    ''' <summary>
    ''' Maps rows exactly like Consultar but never opens or closes the connection. The caller must
    ''' already have BDados open, because the permission check and the DAO both run on it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of LayOutNotaFiscalSaidaBO)
        Dim DAO As ILayOutNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutNotaFiscalSaidaDAL
        Dim drLayOutNotaFiscalSaida As Data.Common.DbDataReader = Nothing
        Dim colLayOutNotaFiscalSaida As New List(Of LayOutNotaFiscalSaidaBO)
        Dim oLayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO
        Try
            ' Same check as the public path, run on the caller's open connection.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            '##################################################################################
            '## NOME_TABELA: LayOutNotaFiscalSaida                                  ##
            '## DESCRICAO : Vamos pegar todas as NotaFiscalSaidas da base de Dados ##
            '##################################################################################
            drLayOutNotaFiscalSaida = DAO._consultar(Me.BDados, CdPessoaUsuaria)
            While drLayOutNotaFiscalSaida.Read
                oLayOutNotaFiscalSaidaBO = New LayOutNotaFiscalSaidaBO(Me.BDados)
                With oLayOutNotaFiscalSaidaBO
                    If Not drLayOutNotaFiscalSaida.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drLayOutNotaFiscalSaida.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drLayOutNotaFiscalSaida.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("No_LocalNFCanhoto") Is DBNull.Value Then
                        .NoLocalNFCanhoto = CInt(drLayOutNotaFiscalSaida.Item("No_LocalNFCanhoto"))
                    Else
                        .NoLocalNFCanhoto = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_ComprimentoPapel") Is DBNull.Value Then
                        .QtComprimentoPapel = CInt(drLayOutNotaFiscalSaida.Item("Qt_ComprimentoPapel"))
                    Else
                        .QtComprimentoPapel = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoLinhaObservacao") Is DBNull.Value Then
                        .QtDistanciaDoTopoLinhaObservacao =
                            CInt(drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoLinhaObservacao"))
                    Else
                        .QtDistanciaDoTopoLinhaObservacao = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoPrimeiroItem") Is DBNull.Value Then
                        .QtDistanciaDoTopoPrimeiroItem =
                            CInt(drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoPrimeiroItem"))
                    Else
                        .QtDistanciaDoTopoPrimeiroItem = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoUltimoItem") Is DBNull.Value Then
                        .QtDistanciaDoTopoUltimoItem = CInt(drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoUltimoItem"))
                    Else
                        .QtDistanciaDoTopoUltimoItem = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_LarguraPapel") Is DBNull.Value Then
                        .QtLarguraPapel = CInt(drLayOutNotaFiscalSaida.Item("Qt_LarguraPapel"))
                    Else
                        .QtLarguraPapel = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drLayOutNotaFiscalSaida.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                colLayOutNotaFiscalSaida.Add(oLayOutNotaFiscalSaidaBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays in whatever state the caller
            ' left it.
            If Not drLayOutNotaFiscalSaida Is Nothing Then drLayOutNotaFiscalSaida.Close()
        End Try
        Return colLayOutNotaFiscalSaida
    End Function

    ''' <summary>
    ''' Single-row counterpart of _consultar. It rejects 0 the same way, needs an already open
    ''' connection and returns Nothing when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As LayOutNotaFiscalSaidaBO
        If CdPessoaUsuaria = 0 Then _
            Throw New Exception(
                "Erro na consulta da LayOutNotaFiscalSaida, não foi informado o código para pesquisa")
        Dim DAO As ILayOutNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutNotaFiscalSaidaDAL
        Dim drLayOutNotaFiscalSaida As Data.Common.DbDataReader
        Dim oLayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO = Nothing
        Try
            ' Runs on the caller's connection, as in _consultar.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            '##########################################################################################
            '## NOME_TABELA: LayOutNotaFiscalSaida                                             ##
            '## DESCRICAO : Vamos pegar somente UMA NotaFiscalSaida, referente ao Código informado ##
            '##########################################################################################
            drLayOutNotaFiscalSaida = DAO._obter(Me.BDados, CdPessoaUsuaria)
            ' Only the first row is read, as in Obter.
            If drLayOutNotaFiscalSaida.Read Then
                oLayOutNotaFiscalSaidaBO = New LayOutNotaFiscalSaidaBO(Me.BDados)
                With oLayOutNotaFiscalSaidaBO
                    If Not drLayOutNotaFiscalSaida.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drLayOutNotaFiscalSaida.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drLayOutNotaFiscalSaida.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("No_LocalNFCanhoto") Is DBNull.Value Then
                        .NoLocalNFCanhoto = CInt(drLayOutNotaFiscalSaida.Item("No_LocalNFCanhoto"))
                    Else
                        .NoLocalNFCanhoto = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_ComprimentoPapel") Is DBNull.Value Then
                        .QtComprimentoPapel = CInt(drLayOutNotaFiscalSaida.Item("Qt_ComprimentoPapel"))
                    Else
                        .QtComprimentoPapel = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoLinhaObservacao") Is DBNull.Value Then
                        .QtDistanciaDoTopoLinhaObservacao =
                            CInt(drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoLinhaObservacao"))
                    Else
                        .QtDistanciaDoTopoLinhaObservacao = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoPrimeiroItem") Is DBNull.Value Then
                        .QtDistanciaDoTopoPrimeiroItem =
                            CInt(drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoPrimeiroItem"))
                    Else
                        .QtDistanciaDoTopoPrimeiroItem = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoUltimoItem") Is DBNull.Value Then
                        .QtDistanciaDoTopoUltimoItem = CInt(drLayOutNotaFiscalSaida.Item("Qt_DistanciaDoTopoUltimoItem"))
                    Else
                        .QtDistanciaDoTopoUltimoItem = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("Qt_LarguraPapel") Is DBNull.Value Then
                        .QtLarguraPapel = CInt(drLayOutNotaFiscalSaida.Item("Qt_LarguraPapel"))
                    Else
                        .QtLarguraPapel = 0
                    End If
                    If Not drLayOutNotaFiscalSaida.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drLayOutNotaFiscalSaida.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left to the caller.
            If Not drLayOutNotaFiscalSaida Is Nothing Then drLayOutNotaFiscalSaida.Close()
        End Try
        Return oLayOutNotaFiscalSaidaBO
    End Function

    ''' <summary>
    ''' Writes only the objects whose FoiAtualizado is True, all in one new transaction. An empty
    ''' list, or one with no changed objects, commits an empty scope.
    ''' </summary>
    Public Sub Salvar(ByRef LayOutNotaFiscalSaidaBO As List(Of LayOutNotaFiscalSaidaBO))
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closing here and reopening inside the scope lets the new connection enlist in the
            ' scope's ambient transaction; a connection that stayed open from before the scope
            ' would not join it.
            Me.BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even when the caller is already inside
            ' one, so this batch commits or rolls back on its own.
            Using EscopoTransacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each oLayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO In LayOutNotaFiscalSaidaBO
                    If oLayOutNotaFiscalSaidaBO.FoiAtualizado Then
                        ' Binds the object to the connection opened inside the scope, so its write
                        ' is part of this transaction.
                        oLayOutNotaFiscalSaidaBO.DefinirBDados(Me.BDados)
                        oLayOutNotaFiscalSaidaBO._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally. An exception skips this call,
                ' and disposing the scope at End Using rolls back every write in the batch.
                EscopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed, on both success and failure.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the list overload, but the object is saved without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef LayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closed so the reopen inside the scope enlists in the new transaction.
            Me.BDados.FecharConexao()
            Using EscopoTransacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                LayOutNotaFiscalSaidaBO.DefinirBDados(Me.BDados)
                LayOutNotaFiscalSaidaBO._salvar()
                ' Skipped if _salvar throws, so the scope is disposed without committing.
                EscopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" permission and returns a fresh object bound to this connection. The
    ''' Finally block runs before the value reaches the caller, so the connection is already closed
    ''' when the object is used.
    ''' </summary>
    Public Function Novo() As LayOutNotaFiscalSaidaBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New LayOutNotaFiscalSaidaBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try


    End Function

    ''' <summary>
    ''' Returns whatever integer the object's _incluir produces. No TransactionScope is created
    ''' here, unlike Salvar and Excluir.
    ''' </summary>
    Public Function Incluir(ByRef LayOutNotaFiscalSaida As LayOutNotaFiscalSaidaBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ' Binds the object to this open connection before it inserts.
            LayOutNotaFiscalSaida.DefinirBDados(Me.BDados)
            Return LayOutNotaFiscalSaida._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs the object's _alterar on this connection with no FoiAtualizado check and no
    ''' TransactionScope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef LayOutNotaFiscalSaida As LayOutNotaFiscalSaidaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            LayOutNotaFiscalSaida.DefinirBDados(Me.BDados)
            LayOutNotaFiscalSaida._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list inside one new transaction. If any _excluir throws,
    ''' Complete is skipped and all deletions in the batch are rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef LayOutNotaFiscalSaidaBO As List(Of LayOutNotaFiscalSaidaBO),
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            ' Closed so the reopen inside the scope enlists in the new transaction, as in Salvar.
            Me.BDados.FecharConexao()
            Using EscopoTransacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each oLayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO In LayOutNotaFiscalSaidaBO
                    oLayOutNotaFiscalSaidaBO.DefinirBDados(Me.BDados)
                    oLayOutNotaFiscalSaidaBO._excluir()
                Next
                ' Commits only after every object in the list has been deleted without error.
                EscopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of the list overload, with the same close, reopen and commit order.
    ''' </summary>
    Public Sub Excluir(ByRef LayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO,
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using EscopoTransacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                LayOutNotaFiscalSaidaBO.DefinirBDados(Me.BDados)
                LayOutNotaFiscalSaidaBO._excluir()
                ' Skipped if _excluir throws, so disposing the scope undoes the deletion.
                EscopoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Loads the current user first, then decides by method name. "Consultar", "Incluir",
    ''' "Alterar", "Excluir" and "Impremir" return True; any other string throws instead of
    ''' returning False. The callers' own "not permitted" branches therefore never fire for the
    ''' names they pass.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' Runs before the Select, so it needs BDados usable and any error it raises surfaces even
        ' for a listed name.
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        '#####################################################
        '## PERMISSOES_DO_USUARIO_PADRAO  ##
        '#####################################################
        Select Case dsMetodo
            Case Is = "Consultar"
                acessoPermitido = True
            Case Is = "Incluir"
                acessoPermitido = True
            Case Is = "Alterar"
                acessoPermitido = True
            Case Is = "Excluir"
                acessoPermitido = True
            Case Is = "Impremir"
                acessoPermitido = True
            Case Else
                ' The name and the support text are joined into the message. For example, "Listar"
                ' produces "O usuário não tem permissão para modulo  : Listar procure o suporte
                ' técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}",
                                                              dsMetodo & " procure o suporte técnico"))
        End Select
        ' Only reached through one of the listed names, each of which set the flag to True.
        Return acessoPermitido
    End Function

End Class
