' Reads and writes tank measurement records (centimetres, litres, type, checksum, sync flag)
' through a BancoDeDados connection chosen from the system module. Public methods open the
' connection, check permission in _acessoPermitido, delegate to a DAL made by FabricaDeDados or to
' the MedidaTanqueBO's own persistence methods, and close the connection in Finally. Reads copy
' each DbDataReader row into a new MedidaTanqueBO, turning DBNull into False or 0. The Friend
' _consultar and _obter do the same reads but never open or close the connection, so their caller
' must already have opened BDados. The list Salvar, both Salvar and both Excluir close the
' connection after the permission check and reopen it inside a new TransactionScope.
Option Explicit On
Option Strict On
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>
''' Camada de negócios para manipular objetos do tipo MedidaTanque
''' </summary>
''' <remarks></remarks>
Public Class MedidaTanqueBP

    ''' <summary>
    ''' Connection wrapper shared by every method here and handed to each MedidaTanqueBO through its
    ''' constructor or DefinirBDados; it stays Nothing when the module-based constructor gets a
    ''' module with no branch.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

#Region " Construtores "

    ''' <summary>
    ''' Construtor sem parâmetros lança exceção para evitar que seja construido sem ser com Módulo e UsuarioVO
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Always throws, so an instance can only come from the module constructor or the Friend
        ' constructor that takes a BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MedidaTanqueBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module and keeps the user as given.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

        ' Desconhecido, ValorPremium, ValorBike, ValorPremiumWeb, ValorPremiumCloud, ValorPOS,
        ' ValorTransportes, valorBIZViewer, ValorMovel and any unlisted value match no assignment,
        ' so _BDados keeps Nothing and the first AbrirConexao call throws NullReferenceException.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Desconhecido
            Case Enumerador.ModuloSistema.ValorEMS
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorEMS)
            Case Enumerador.ModuloSistema.ValorBusinessPro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorBusinessPro)
            Case Enumerador.ModuloSistema.ValorGold
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorGold)
            Case Enumerador.ModuloSistema.ValorBancoHoras
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorBancoHoras)
            Case Enumerador.ModuloSistema.ValorRestaurantesPro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorRestaurantesPro)
            Case Enumerador.ModuloSistema.ValorPremium
            Case Enumerador.ModuloSistema.ValorBike
            Case Enumerador.ModuloSistema.ValorPremiumWeb
            Case Enumerador.ModuloSistema.ValorPremiumCloud
            Case Enumerador.ModuloSistema.ValorPOS
            Case Enumerador.ModuloSistema.APIValor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.APIValor)
            Case Enumerador.ModuloSistema.valorClientWCF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.valorClientWCF)
            Case Enumerador.ModuloSistema.ValorTransportes
            Case Enumerador.ModuloSistema.valorBIZViewer
            Case Enumerador.ModuloSistema.ValorMovel
            Case Enumerador.ModuloSistema.Menu
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Menu)
            Case Enumerador.ModuloSistema.ValorRestaurante
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorRestaurante)
            Case Enumerador.ModuloSistema.ValorNFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNFe)
            Case Enumerador.ModuloSistema.ValorCTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCTe)
        End Select
        ' Stored whatever the module, including modules that left _BDados unset.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados supplied by code in the same assembly, so this object and that caller
    ''' share one connection and its open or closed state.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region " Propriedades "

    ''' <summary>
    ''' Retorna o objeto _BDados responsável pela comunicação com o banco
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region " Métodos "

    ''' <summary>
    ''' Consulta MedidaTanques no banco de acordo com o filtro levando em considerações os campos preenchidos.
    ''' </summary>
    ''' <returns>Retorna uma coleção de objetos MedidaTanque</returns>
    ''' <remarks></remarks>
    Public Function Consultar(Optional ByVal QtCentimetros As Decimal = Nothing, Optional ByVal TpMedidaTanque As Byte = 0) As List(Of MedidaTanqueBO)

        ' A fresh DAL is made on each call; it receives BDados and returns an open reader.
        Dim _dalMedidaTanque As IMedidaTanqueDAL = FabricaDeDados.FabricarMedidaTanqueDAL()
        ' Starts as Nothing so the Finally block can tell whether the DAL ever returned a reader.
        Dim _dataReader As DbDataReader = Nothing
        Dim _lista As New List(Of MedidaTanqueBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            ' Omitted filters arrive as 0 (Nothing for a Decimal is 0D); whether a zero value
            ' means "no filter" is decided by the DAL's _consultar.
            _dataReader = _dalMedidaTanque._consultar(BDados, QtCentimetros, TpMedidaTanque)

            While _dataReader.Read()


                Dim MedidaTanque As New MedidaTanqueBO(BDados)
                With MedidaTanque
                    ' Each NULL column becomes a default: a NULL Qt_Litros gives QtLitros = 0 and
                    ' a NULL Ic_Sincronizado gives False. A Tp_MedidaTanque above 255 makes CByte
                    ' throw OverflowException and abort the whole read.
                    If _dataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(_dataReader("Ic_Sincronizado")) Else .IcSincronizado = False
                    If _dataReader("Qt_Centimetros") IsNot DBNull.Value Then .QtCentimetros = CDec(_dataReader("Qt_Centimetros")) Else .QtCentimetros = 0
                    If _dataReader("Qt_Litros") IsNot DBNull.Value Then .QtLitros = CDec(_dataReader("Qt_Litros")) Else .QtLitros = 0
                    If _dataReader("Tp_MedidaTanque") IsNot DBNull.Value Then .TpMedidaTanque = CByte(_dataReader("Tp_MedidaTanque")) Else .TpMedidaTanque = 0
                    If _dataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(_dataReader("No_CheckSum")) Else .NoCheckSum = 0
                End With

                _lista.Add(MedidaTanque)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and failure alike: the connection is closed first, then the reader
            ' if one was created.
            _BDados.FecharConexao()
            If (Not _dataReader Is Nothing) Then
                _dataReader.Close()
            End If
        End Try
        ' Empty list, not Nothing, when no row matches.
        Return _lista
    End Function


    ''' <summary>
    ''' Obtém um objeto MedidaTanque de acordo com o critério passado
    ''' </summary>
    ''' <returns>Retorna um objeto do tipo MedidaTanque preenchido</returns>
    ''' <remarks></remarks>
    Public Function Obter(ByRef QtCentimetros As Decimal,
                        ByRef TpMedidaTanque As Byte) _
        As MedidaTanqueBO
        ' Throws only when both keys are zero; for example (0, 2) or (15.5, 0) still go to the
        ' DAL.
        If QtCentimetros = 0 And TpMedidaTanque = 0 Then
            Throw New Exception("Erro na consulta da MedidaTanque, não foi informado o código para pesquisa")
        End If

        Dim _dalMedidaTanque As IMedidaTanqueDAL = FabricaDeDados.FabricarMedidaTanqueDAL()
        ' Not initialised explicitly, but a reference local starts as Nothing, so the Finally
        ' check still works if the DAL call throws.
        Dim _dataReader As DbDataReader

        Dim MedidaTanqueResult As MedidaTanqueBO = Nothing

        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _dataReader = _dalMedidaTanque._obter(BDados, QtCentimetros, TpMedidaTanque)
            ' Only the first row is read; any further rows are ignored.
            If _dataReader.Read() Then

                Dim MedidaTanque As New MedidaTanqueBO(BDados)

                With MedidaTanque
                    If _dataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(_dataReader("Ic_Sincronizado")) Else .IcSincronizado = False
                    If _dataReader("Qt_Centimetros") IsNot DBNull.Value Then .QtCentimetros = CDec(_dataReader("Qt_Centimetros")) Else .QtCentimetros = 0
                    If _dataReader("Qt_Litros") IsNot DBNull.Value Then .QtLitros = CDec(_dataReader("Qt_Litros")) Else .QtLitros = 0
                    If _dataReader("Tp_MedidaTanque") IsNot DBNull.Value Then .TpMedidaTanque = CByte(_dataReader("Tp_MedidaTanque")) Else .TpMedidaTanque = 0
                    If _dataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(_dataReader("No_CheckSum")) Else .NoCheckSum = 0
                End With

                MedidaTanqueResult = MedidaTanque
            End If

        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
            If (Not _dataReader Is Nothing) Then
                _dataReader.Close()
            End If
        End Try
        ' Nothing when the DAL returned no row.
        Return MedidaTanqueResult
    End Function

    ''' <summary>
    ''' Consulta MedidaTanques no banco de acordo com o filtro levando em considerações os campos preenchidos.
    ''' 
    ''' </summary>
    ''' <returns>Retorna uma coleção de objetos MedidaTanque</returns>
    ''' <remarks></remarks>
    Friend Function _consultar(Optional ByVal QtCentimetros As Decimal = Nothing, Optional ByVal TpMedidaTanque As Byte = 0) As List(Of MedidaTanqueBO)

        ' Same mapping as Consultar but without opening or closing BDados, so the caller must have
        ' the connection open and it stays open afterwards; only the reader is closed here.
        Dim _dalMedidaTanque As IMedidaTanqueDAL = FabricaDeDados.FabricarMedidaTanqueDAL()
        Dim _dataReader As DbDataReader = Nothing
        Dim _lista As New List(Of MedidaTanqueBO)
        Try

            ' Still loads the user through BDados, so this needs the caller's open connection too.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            _dataReader = _dalMedidaTanque._consultar(BDados, QtCentimetros, TpMedidaTanque)

            While _dataReader.Read()


                Dim MedidaTanque As New MedidaTanqueBO(BDados)
                With MedidaTanque
                    If _dataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(_dataReader("Ic_Sincronizado")) Else .IcSincronizado = False
                    If _dataReader("Qt_Centimetros") IsNot DBNull.Value Then .QtCentimetros = CDec(_dataReader("Qt_Centimetros")) Else .QtCentimetros = 0
                    If _dataReader("Qt_Litros") IsNot DBNull.Value Then .QtLitros = CDec(_dataReader("Qt_Litros")) Else .QtLitros = 0
                    If _dataReader("Tp_MedidaTanque") IsNot DBNull.Value Then .TpMedidaTanque = CByte(_dataReader("Tp_MedidaTanque")) Else .TpMedidaTanque = 0
                    If _dataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(_dataReader("No_CheckSum")) Else .NoCheckSum = 0
                End With

                _lista.Add(MedidaTanque)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If (Not _dataReader Is Nothing) Then
                _dataReader.Close()
            End If
        End Try
        Return _lista
    End Function

    ''' <summary>
    ''' Obtém um objeto MedidaTanque de acordo com o critério passado
    ''' 
    ''' </summary>
    ''' <returns>Retorna um objeto do tipo MedidaTanque preenchido</returns>
    ''' <remarks></remarks>
    Friend Function _obter(ByRef QtCentimetros As Decimal,
                        ByRef TpMedidaTanque As Byte) _
        As MedidaTanqueBO
        ' Same zero-key guard as Obter, applied before any database access.
        If QtCentimetros = 0 And TpMedidaTanque = 0 Then
            Throw New Exception("Erro na consulta da MedidaTanque, não foi informado o código para pesquisa")
        End If

        Dim _dalMedidaTanque As IMedidaTanqueDAL = FabricaDeDados.FabricarMedidaTanqueDAL()
        Dim _dataReader As DbDataReader

        Dim MedidaTanqueResult As MedidaTanqueBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Uses the caller's open connection; nothing here opens or closes it.
            _dataReader = _dalMedidaTanque._obter(BDados, QtCentimetros, TpMedidaTanque)
            If _dataReader.Read() Then

                Dim MedidaTanque As New MedidaTanqueBO(BDados)

                With MedidaTanque
                    If _dataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(_dataReader("Ic_Sincronizado")) Else .IcSincronizado = False
                    If _dataReader("Qt_Centimetros") IsNot DBNull.Value Then .QtCentimetros = CDec(_dataReader("Qt_Centimetros")) Else .QtCentimetros = 0
                    If _dataReader("Qt_Litros") IsNot DBNull.Value Then .QtLitros = CDec(_dataReader("Qt_Litros")) Else .QtLitros = 0
                    If _dataReader("Tp_MedidaTanque") IsNot DBNull.Value Then .TpMedidaTanque = CByte(_dataReader("Tp_MedidaTanque")) Else .TpMedidaTanque = 0
                    If _dataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(_dataReader("No_CheckSum")) Else .NoCheckSum = 0
                End With

                MedidaTanqueResult = MedidaTanque
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If (Not _dataReader Is Nothing) Then
                _dataReader.Close()
            End If
        End Try
        ' Nothing when no row matched, same as Obter.
        Return MedidaTanqueResult
    End Function

    ''' <summary>
    ''' Salva MedidaTanques que tiveram seu status alteraro, para cada item de MedidaTanque da coleção, cria um objeto de DAO e solicita o armazenamento no banco.
    ''' </summary>
    ''' <param name="MedidaTanqueBO">Coleção de MedidaTanques a serem armazenadas</param>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef MedidaTanqueBO As List(Of MedidaTanqueBO))
        ' Checks Alterar permission, then writes only items flagged FoiAtualizado, all under one
        ' new transaction.
        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed after the check so that the connection used for writing is opened only once
            ' the TransactionScope exists.
            _BDados.FecharConexao()
            ' RequiresNew starts a transaction separate from any ambient one, so an outer caller's
            ' rollback does not undo these writes.
            Using _trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                For Each _MedidaTanqueBO In MedidaTanqueBO
                    ' Items whose FoiAtualizado is False are skipped; an empty list commits an
                    ' empty scope.
                    If _MedidaTanqueBO.FoiAtualizado Then
                        ' Each BO is pointed at this BancoDeDados before saving, so every write
                        ' goes through the connection opened inside the scope.
                        _MedidaTanqueBO.DefinirBDados(BDados)
                        _MedidaTanqueBO._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeded; if one throws, the scope is disposed
                ' without Complete and the transaction is not committed.
                _trans.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on every exit, including after an exception thrown inside the Using block.
            _BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves one BO under its own new transaction; unlike the list version it saves without
    ''' checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef MedidaTanqueBO As MedidaTanqueBO)
        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            _BDados.FecharConexao()
            Using _trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                MedidaTanqueBO.DefinirBDados(BDados)
                MedidaTanqueBO._salvar()
                _trans.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Needs Alterar permission, not Incluir. It only builds an empty BO bound to BDados and writes
    ''' nothing; the Finally still closes the connection after the return value is taken.
    ''' </summary>
    Public Function Novo() As MedidaTanqueBO
        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Dim _MedidaTanque As New MedidaTanqueBO(BDados)
            Return _MedidaTanque
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Cria um objeto de DAO e solicita ao DAO que insira no banco a MedidaTanque passada.
    ''' </summary>
    ''' <param name="MedidaTanque">Objeto MedidaTanque a ser persistido no banco de dados</param>
    ''' <returns> Integer</returns>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef MedidaTanque As MedidaTanqueBO) As Integer
        ' Opens the connection, checks Incluir, and lets the BO insert itself with no
        ' TransactionScope; the Integer comes unchanged from the BO's _incluir.
        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            MedidaTanque.DefinirBDados(BDados)
            ' The connection is closed by Finally after _incluir has produced the return value.
            Return MedidaTanque._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Cria um objeto de DAO e solicita ao DAO que atualize no banco a MedidaTanque passada.
    ''' </summary>
    ''' <param name="MedidaTanque">Objeto MedidaTanque a ser persistido no banco de dados</param>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef MedidaTanque As MedidaTanqueBO)
        ' Updates one BO on a plain open connection, with no TransactionScope, after an Alterar
        ' check.
        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            MedidaTanque.DefinirBDados(BDados)
            MedidaTanque._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui todas as MedidaTanques da coleção no banco de dados.
    ''' </summary>
    ''' <param name="MedidaTanqueBO">Coleção de MedidaTanques a serem excluídas</param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef MedidaTanqueBO As List(Of MedidaTanqueBO), Optional ByVal IcSincronizando As Boolean = False)

        ' Same flow as the list Salvar, but every item is deleted, with no FoiAtualizado filter.
        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            _BDados.FecharConexao()

            Using _trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                For Each _MedidaTanqueBO In MedidaTanqueBO
                    _MedidaTanqueBO.DefinirBDados(BDados)
                    ' If one deletion throws, the loop stops, Complete is never reached and the
                    ' scope ends without committing.
                    _MedidaTanqueBO._excluir()
                Next

                _trans.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui uma MedidaTanque no banco de dados.
    ''' </summary>
    ''' <param name="MedidaTanqueBO">MedidaTanque a ser excluída</param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef MedidaTanqueBO As MedidaTanqueBO, Optional ByVal IcSincronizando As Boolean = False)

        ' Deletes a single BO inside its own RequiresNew transaction after an Excluir check.
        Try
            _BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            _BDados.FecharConexao()

            Using _trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                MedidaTanqueBO.DefinirBDados(BDados)
                MedidaTanqueBO._excluir()
                _trans.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Returns True for Consultar, Incluir, Alterar, Excluir and Impremir and throws
    ''' ErroGenericoException for any other name, so it never returns False. The name must match one
    ''' of those strings exactly.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _acesso As Boolean = False

        ' Requires BDados to be usable; each caller opens the connection first, or for the Friend
        ' methods relies on the caller having opened it.
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                _acesso = True
            Case "Incluir"
                _acesso = True
            Case "Alterar"
                _acesso = True
            Case "Excluir"
                _acesso = True
            Case "Impremir"
                _acesso = True
            Case Else
                ' The message joins the method name and the support text into one string, e.g. "O
                ' usuário não tem permissão para modulo  : Imprimir procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return _acesso
    End Function

#End Region


    ''' <summary>
    ''' Handlers receive a progress description as a string in DsAndamento.
    ''' </summary>
    Public Event AndamentoMedidaTanque(ByVal DsAndamento As String)

End Class
