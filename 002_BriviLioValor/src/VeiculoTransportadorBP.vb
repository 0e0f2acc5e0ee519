' Reads vehicle records through a data-access object from FabricaDeDados, copies each returned
' column into a VeiculoTransportadorBO, and hands writes back to each BO's own _salvar, _incluir,
' _alterar and _excluir. Every method shares the single BancoDeDados held in _BDados, and every BO
' it creates or receives is given that same instance. The public methods open the connection, run
' _acessoPermitido, do their work and close the connection in Finally. The Friend methods
' _consultar and _obter neither open nor close the connection, so the caller must already have it
' open. The two Salvar overloads and the two Excluir overloads check permission on a short-lived
' connection, close it, and then reopen it inside a new TransactionScope before writing.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>
''' Classe responsável pelo BP do(a) VeiculoTransportador
''' 
''' </summary>
''' <remarks></remarks>
Public Class VeiculoTransportadorBP

    ''' <summary>
    ''' Shared database handle, set only by the constructors. It is passed to the DAL, to Contexto
    ''' and to every BO built here, so all of them work on the same connection that this class opens
    ''' and closes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity stored at construction. _acessoPermitido passes it to Contexto._obterUsuario
    ''' on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Construtor da Classe
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The parameterless constructor throws every time, so an instance can only come from the
        ' module-and-user constructor or from the Friend constructor that takes an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe " & _
                                                "VeiculoTransportadorBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor da Classe
    ''' </summary>
    ''' <param name="NoModuloSistema"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each case builds a BancoDeDados for the same module it matched, with the same second
        ' argument. The net effect is one new handle per instance for the ten listed modules. A
        ' module value that matches no case leaves _BDados unset.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Ralretor_PortoMontenegro
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Ralretor_PortoMontenegro, "")
            Case Enumerador.ModuloSistema.Bradeto_Comercial_Tocantins
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Bradeto_Comercial_Tocantins, "")
            Case Enumerador.ModuloSistema.Agro_Petroquimica
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Agro_Petroquimica, "")
            Case Enumerador.ModuloSistema.RALSAVIO_Construções_Eirele
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.RALSAVIO_Construções_Eirele, "")
            Case Enumerador.ModuloSistema.Zaltaza
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Zaltaza, "")
            Case Enumerador.ModuloSistema.Terraplenagem
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Terraplenagem, "")
            Case Enumerador.ModuloSistema.Aprimore
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Aprimore, "")
            Case Enumerador.ModuloSistema.CalroRo
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CalroRo, "")
            Case Enumerador.ModuloSistema.MIRALOR
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.MIRALOR, "")
            Case Enumerador.ModuloSistema.SELTEVEX
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.SELTEVEX, "")
        End Select
        ' The user is stored whether or not the module matched a case.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Construtor da Classe
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        ' Shares the caller's BancoDeDados instead of creating one, so this object and the caller
        ' open, use and close the same connection. The Friend methods _consultar and _obter depend
        ' on this, because they expect the connection to be open already.
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#Region "   ----- PROPRIEDADES -----"

    ''' <summary>
    ''' Propriedade que contém a conexão com o Banco de Dados para uso externo das classes BO.
    ''' </summary>
    ''' <value>Classe responsável pela conexão com o Banco de Dados</value>
    ''' <returns>Instância da Conexão com o Banco de Dados</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            ' Returns the same instance on every read. BOs built here and DAL calls receive this
            ' exact object rather than a copy.
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Read-only access to the stored user. It is the value _acessoPermitido hands to Contexto.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

    Public Event AndamentoVeiculoTransportador(ByVal DsAndamento As String)

    ''' <summary>
    ''' Método responsável por consultar do(a) VeiculoTransportador
    ''' 
    ''' </summary>
    ''' 
    ''' <param name="CdVeiculoTransportador">Código do(a) VeiculoTransportador</param>
    ''' <returns>List(Of VeiculoTransportadorBO)</returns>
    ''' <remarks>VeiculoTransportadorBO</remarks>
    Public Function Consultar( _
            Optional ByVal CdVeiculoTransportador As Integer = 0, _
            Optional ByVal DsPlaca As String = "") As List(Of VeiculoTransportadorBO)

        ' Instancia os DAL
        Dim VeiculoTransportadorDAL As IVeiculoTransportadorDAL
        ' A fresh DAL is obtained from the factory on each call. Nothing from an earlier query is
        ' cached in the class.
        VeiculoTransportadorDAL = FabricaDeDados.FabricarVeiculoTransportadorDAL
        ' Define o DataReader padrão
        Dim dr As DbDataReader = Nothing
        ' Instancia a Coleção de VeiculoTransportador
        Dim VeiculoTransportadorColecaoBO As New List(Of VeiculoTransportadorBO)

        ' The steps run in this order: open the connection, check permission, run the query, map
        ' the rows. Finally closes the connection and then the reader, whether the steps succeeded
        ' or threw.
        Try

            ' Abre conexão com o Banco de Dados
            BDados.AbrirConexao()

            ' The check runs after the connection is opened, because _acessoPermitido hands the
            ' same BDados to Contexto._obterUsuario. A refusal throws before the DAL is called, so
            ' dr stays Nothing.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Seta o objeto do Banco para as classes DAL
            dr = VeiculoTransportadorDAL._consultar(Me.BDados, CdVeiculoTransportador, _
                                                    DsPlaca)

            ' Builds one BO per row, in the order the reader returns them. A query with zero rows
            ' returns an empty list, not Nothing.
            While dr.Read()

                ' Instancia um(a) VeiculoTransportador
                Dim VeiculoTransportadorBO As New VeiculoTransportadorBO(Me.BDados)

                ' Each column follows the same rule: a DBNull becomes 0, String.Empty or False,
                ' and any other value is converted. A row with Cd_UF null and Qt_TaraKg 8000
                ' yields CdUF = 0 and QtTaraKg = 8000, so a stored 0 and a null look the same on
                ' the BO.
                With VeiculoTransportadorBO

                    ' Columns are looked up by name. A query result missing any of these column
                    ' names throws inside the loop, and the partly filled list is discarded.
                    If dr("Cd_UF") IsNot DBNull.Value Then
                        ' CType on an Object converts with the VB rules. A value outside the Int32
                        ' range throws OverflowException, and a fractional value is rounded.
                        .CdUF = CType(dr("Cd_UF"), Int32)
                    Else
                        .CdUF = 0
                    End If

                    If dr("Cd_VeiculoTransportador") IsNot DBNull.Value Then
                        .CdVeiculoTransportador = CType(dr("Cd_VeiculoTransportador"), Int32)
                    Else
                        .CdVeiculoTransportador = 0
                    End If

                    If dr("Ds_Placa") IsNot DBNull.Value Then
                        .DsPlaca = CType(dr("Ds_Placa"), System.String)
                    Else
                        .DsPlaca = String.Empty
                    End If

                    If dr("Ds_Renavam") IsNot DBNull.Value Then
                        .DsRenavam = CType(dr("Ds_Renavam"), System.String)
                    Else
                        .DsRenavam = String.Empty
                    End If

                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        ' The Boolean conversion treats any nonzero number as True. Only DBNull
                        ' falls back to False.
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), System.Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If dr("No_Propriedade") IsNot DBNull.Value Then
                        .NoPropriedade = CType(dr("No_Propriedade"), Int32)
                    Else
                        .NoPropriedade = 0
                    End If

                    If dr("No_TipoCarroceria") IsNot DBNull.Value Then
                        .NoTipoCarroceria = CType(dr("No_TipoCarroceria"), Int32)
                    Else
                        .NoTipoCarroceria = 0
                    End If

                    If dr("No_TipoRodado") IsNot DBNull.Value Then
                        .NoTipoRodado = CType(dr("No_TipoRodado"), Int32)
                    Else
                        .NoTipoRodado = 0
                    End If

                    If dr("No_TipoVeiculo") IsNot DBNull.Value Then
                        .NoTipoVeiculo = CType(dr("No_TipoVeiculo"), Int32)
                    Else
                        .NoTipoVeiculo = 0
                    End If

                    ' Capacities are held as Int32. A decimal column value is rounded to even on
                    ' ties, so 12.5 becomes 12 and 13.5 becomes 14.
                    If dr("Qt_CapacidadeKg") IsNot DBNull.Value Then
                        .QtCapacidadeKg = CType(dr("Qt_CapacidadeKg"), Int32)
                    Else
                        .QtCapacidadeKg = 0
                    End If

                    ' Same rounding rule as the weight capacity. A fractional cubic value such as
                    ' 30.6 is stored as 31.
                    If dr("Qt_CapacidadeM3") IsNot DBNull.Value Then
                        .QtCapacidadeM3 = CType(dr("Qt_CapacidadeM3"), Int32)
                    Else
                        .QtCapacidadeM3 = 0
                    End If

                    If dr("Qt_TaraKg") IsNot DBNull.Value Then
                        .QtTaraKg = CType(dr("Qt_TaraKg"), Int32)
                    Else
                        .QtTaraKg = 0
                    End If

                    ' The descriptive text columns are copied alongside their numeric codes. A
                    ' null description becomes String.Empty even when its matching code is
                    ' nonzero.
                    If dr("Ds_Propriedade") IsNot DBNull.Value Then
                        .DsPropriedade = CType(dr("Ds_Propriedade"), System.String)
                    Else
                        .DsPropriedade = String.Empty
                    End If

                    If dr("Ds_TipoCarroceria") IsNot DBNull.Value Then
                        .DsTipoCarroceria = CType(dr("Ds_TipoCarroceria"), System.String)
                    Else
                        .DsTipoCarroceria = String.Empty
                    End If

                    If dr("Ds_TipoRodado") IsNot DBNull.Value Then
                        .DsTipoRodado = CType(dr("Ds_TipoRodado"), System.String)
                    Else
                        .DsTipoRodado = String.Empty
                    End If

                    If dr("Ds_TipoVeiculo") IsNot DBNull.Value Then
                        .DsTipoVeiculo = CType(dr("Ds_TipoVeiculo"), System.String)
                    Else
                        .DsTipoVeiculo = String.Empty
                    End If

                    ' The checksum is copied exactly as read, with 0 for null. This method does
                    ' not compute or check it.
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' Adiciona um(a) VeiculoTransportador na coleção
                VeiculoTransportadorColecaoBO.Add(VeiculoTransportadorBO)

            End While

        Catch ex As Exception
            ' Any failure, including the permission refusal, reaches the caller. Finally still
            ' runs first.
            Throw ex
        Finally
            ' Fecha a conexão com o Banco de Dados
            BDados.FecharConexao()
            ' dr is still Nothing if the permission check or the DAL call threw, so the test
            ' avoids calling Close on nothing.
            If (Not dr Is Nothing) Then dr.Close()
        End Try

        ' Reached only when no exception occurred. The list may be empty.
        Return VeiculoTransportadorColecaoBO

    End Function

    ''' <summary>
    ''' Método responsável por buscar um(a) VeiculoTransportador
    ''' 
    ''' </summary>
    ''' 
    ''' <param name="CdVeiculoTransportador">Código do(a) VeiculoTransportador</param>
    ''' <returns>VeiculoTransportadorBO</returns>
    ''' <remarks>VeiculoTransportadorBO</remarks>
    Public Function Obter(ByRef CdVeiculoTransportador As Integer) _
        As VeiculoTransportadorBO

        ' Se o código não foi informado, dispara erro
        If (CdVeiculoTransportador = 0) Then Throw New Exception _
            ("Erro na consulta da VeiculoTransportador, não foi informado o código para pesquisa")

        ' Instancia a VeiculoTransportadoraDAL
        Dim VeiculoTransportadorDAL As IVeiculoTransportadorDAL
        ' Reached only with a nonzero code. The check above throws a plain Exception before the
        ' Try block, so code 0 never opens or closes a connection.
        VeiculoTransportadorDAL = FabricaDeDados.FabricarVeiculoTransportadorDAL
        ' Define o DataReader
        Dim dr As DbDataReader
        ' Define o retorno
        Dim VeiculoTransportadorBO As VeiculoTransportadorBO = Nothing

        ' Same order as Consultar: open, check permission, query, map, then close the connection
        ' and the reader in Finally.
        Try

            ' Abre conexão com o Banco de Dados
            BDados.AbrirConexao()

            ' Reading a single record needs the same Consultar permission as listing records.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Chama o método Obter da DAL
            dr = VeiculoTransportadorDAL._obter(Me.BDados, CdVeiculoTransportador)

            ' Only the first row is read. If the DAL returns no row the result stays Nothing, and
            ' any extra rows are ignored. For example, a code with no match returns Nothing
            ' instead of throwing.
            If dr.Read Then

                ' Instancia a classe de negócio
                VeiculoTransportadorBO = New VeiculoTransportadorBO(Me.BDados)

                ' The column-by-column mapping is identical to Consultar, including 0,
                ' String.Empty and False for null values.
                With VeiculoTransportadorBO

                    If dr("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = CType(dr("Cd_UF"), Int32)
                    Else
                        .CdUF = 0
                    End If

                    If dr("Cd_VeiculoTransportador") IsNot DBNull.Value Then
                        ' The key is taken from the row rather than from the argument, so the
                        ' returned object carries whatever code the DAL row holds.
                        .CdVeiculoTransportador = CType(dr("Cd_VeiculoTransportador"), Int32)
                    Else
                        .CdVeiculoTransportador = 0
                    End If

                    If dr("Ds_Placa") IsNot DBNull.Value Then
                        .DsPlaca = CType(dr("Ds_Placa"), System.String)
                    Else
                        .DsPlaca = String.Empty
                    End If

                    If dr("Ds_Renavam") IsNot DBNull.Value Then
                        .DsRenavam = CType(dr("Ds_Renavam"), System.String)
                    Else
                        .DsRenavam = String.Empty
                    End If

                    ' Nonzero numeric values give True, and null gives False.
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), System.Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If dr("No_Propriedade") IsNot DBNull.Value Then
                        .NoPropriedade = CType(dr("No_Propriedade"), Int32)
                    Else
                        .NoPropriedade = 0
                    End If

                    If dr("No_TipoCarroceria") IsNot DBNull.Value Then
                        .NoTipoCarroceria = CType(dr("No_TipoCarroceria"), Int32)
                    Else
                        .NoTipoCarroceria = 0
                    End If

                    If dr("No_TipoRodado") IsNot DBNull.Value Then
                        .NoTipoRodado = CType(dr("No_TipoRodado"), Int32)
                    Else
                        .NoTipoRodado = 0
                    End If

                    If dr("No_TipoVeiculo") IsNot DBNull.Value Then
                        .NoTipoVeiculo = CType(dr("No_TipoVeiculo"), Int32)
                    Else
                        .NoTipoVeiculo = 0
                    End If

                    ' Rounded to Int32 by CType when the column is fractional, for example 12.5
                    ' becomes 12.
                    If dr("Qt_CapacidadeKg") IsNot DBNull.Value Then
                        .QtCapacidadeKg = CType(dr("Qt_CapacidadeKg"), Int32)
                    Else
                        .QtCapacidadeKg = 0
                    End If

                    If dr("Qt_CapacidadeM3") IsNot DBNull.Value Then
                        .QtCapacidadeM3 = CType(dr("Qt_CapacidadeM3"), Int32)
                    Else
                        .QtCapacidadeM3 = 0
                    End If

                    If dr("Qt_TaraKg") IsNot DBNull.Value Then
                        .QtTaraKg = CType(dr("Qt_TaraKg"), Int32)
                    Else
                        .QtTaraKg = 0
                    End If

                    If dr("Ds_Propriedade") IsNot DBNull.Value Then
                        .DsPropriedade = CType(dr("Ds_Propriedade"), System.String)
                    Else
                        .DsPropriedade = String.Empty
                    End If

                    If dr("Ds_TipoCarroceria") IsNot DBNull.Value Then
                        .DsTipoCarroceria = CType(dr("Ds_TipoCarroceria"), System.String)
                    Else
                        .DsTipoCarroceria = String.Empty
                    End If

                    If dr("Ds_TipoRodado") IsNot DBNull.Value Then
                        .DsTipoRodado = CType(dr("Ds_TipoRodado"), System.String)
                    Else
                        .DsTipoRodado = String.Empty
                    End If

                    If dr("Ds_TipoVeiculo") IsNot DBNull.Value Then
                        .DsTipoVeiculo = CType(dr("Ds_TipoVeiculo"), System.String)
                    Else
                        .DsTipoVeiculo = String.Empty
                    End If

                    ' The checksum is copied as read, with 0 when null.
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            ' Failures reach the caller after Finally closes the connection and, if it was
            ' assigned, the reader.
            Throw ex
        Finally
            ' Fecha a conexão com o Banco de Dados
            BDados.FecharConexao()
            ' If the DAL call never returned, dr was never assigned, so the test guards the Close
            ' call.
            If (Not dr Is Nothing) Then dr.Close()
        End Try

        ' Returns Nothing when the code matched no row.
        Return VeiculoTransportadorBO

    End Function

    ''' <summary>
    ''' Método responsável por consultar do(a) VeiculoTransportador
    ''' 
    ''' </summary>
    ''' 
    ''' <param name="CdVeiculoTransportador">Código do(a) VeiculoTransportador</param>
    ''' <returns>List(Of VeiculoTransportadorBO)</returns>
    ''' <remarks>VeiculoTransportadorBO</remarks>
    Friend Function _consultar( _
            Optional ByVal CdVeiculoTransportador As Integer = 0, _
            Optional ByVal DsPlaca As String = "") As List(Of VeiculoTransportadorBO)

        ' Instancia os DAL
        Dim VeiculoTransportadorDAL As IVeiculoTransportadorDAL
        ' Friend variant of Consultar. It uses the caller's BancoDeDados, which must already be
        ' open, and it never opens or closes that connection.
        VeiculoTransportadorDAL = FabricaDeDados.FabricarVeiculoTransportadorDAL
        ' Define o DataReader padrão
        Dim dr As DbDataReader = Nothing
        ' Instancia a Coleção de VeiculoTransportador
        Dim VeiculoTransportadorColecaoBO As New List(Of VeiculoTransportadorBO)

        ' Finally here closes only the reader, leaving the connection open for the caller's next
        ' step.
        Try

            ' The permission check still runs, using the caller's open connection for the Contexto
            ' lookup.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Seta o objeto do Banco para as classes DAL
            dr = VeiculoTransportadorDAL._consultar(Me.BDados, CdVeiculoTransportador, _
                                                    DsPlaca)

            ' Same row-by-row mapping as Consultar. Zero rows return an empty list.
            While dr.Read()

                ' Instancia um(a) VeiculoTransportador
                Dim VeiculoTransportadorBO As New VeiculoTransportadorBO(Me.BDados)

                With VeiculoTransportadorBO

                    ' A null becomes 0, and otherwise the value is converted by CType, which
                    ' throws on values outside the Int32 range.
                    If dr("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = CType(dr("Cd_UF"), Int32)
                    Else
                        .CdUF = 0
                    End If

                    If dr("Cd_VeiculoTransportador") IsNot DBNull.Value Then
                        .CdVeiculoTransportador = CType(dr("Cd_VeiculoTransportador"), Int32)
                    Else
                        .CdVeiculoTransportador = 0
                    End If

                    If dr("Ds_Placa") IsNot DBNull.Value Then
                        .DsPlaca = CType(dr("Ds_Placa"), System.String)
                    Else
                        .DsPlaca = String.Empty
                    End If

                    If dr("Ds_Renavam") IsNot DBNull.Value Then
                        .DsRenavam = CType(dr("Ds_Renavam"), System.String)
                    Else
                        .DsRenavam = String.Empty
                    End If

                    ' Nonzero numbers give True, and null gives False.
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), System.Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If dr("No_Propriedade") IsNot DBNull.Value Then
                        .NoPropriedade = CType(dr("No_Propriedade"), Int32)
                    Else
                        .NoPropriedade = 0
                    End If

                    If dr("No_TipoCarroceria") IsNot DBNull.Value Then
                        .NoTipoCarroceria = CType(dr("No_TipoCarroceria"), Int32)
                    Else
                        .NoTipoCarroceria = 0
                    End If

                    If dr("No_TipoRodado") IsNot DBNull.Value Then
                        .NoTipoRodado = CType(dr("No_TipoRodado"), Int32)
                    Else
                        .NoTipoRodado = 0
                    End If

                    If dr("No_TipoVeiculo") IsNot DBNull.Value Then
                        .NoTipoVeiculo = CType(dr("No_TipoVeiculo"), Int32)
                    Else
                        .NoTipoVeiculo = 0
                    End If

                    If dr("Qt_CapacidadeKg") IsNot DBNull.Value Then
                        .QtCapacidadeKg = CType(dr("Qt_CapacidadeKg"), Int32)
                    Else
                        .QtCapacidadeKg = 0
                    End If

                    ' Fractional capacities are rounded to an integer, for example 7.5 becomes 8,
                    ' since ties go to the even number.
                    If dr("Qt_CapacidadeM3") IsNot DBNull.Value Then
                        .QtCapacidadeM3 = CType(dr("Qt_CapacidadeM3"), Int32)
                    Else
                        .QtCapacidadeM3 = 0
                    End If

                    If dr("Qt_TaraKg") IsNot DBNull.Value Then
                        .QtTaraKg = CType(dr("Qt_TaraKg"), Int32)
                    Else
                        .QtTaraKg = 0
                    End If

                    If dr("Ds_Propriedade") IsNot DBNull.Value Then
                        .DsPropriedade = CType(dr("Ds_Propriedade"), System.String)
                    Else
                        .DsPropriedade = String.Empty
                    End If

                    If dr("Ds_TipoCarroceria") IsNot DBNull.Value Then
                        .DsTipoCarroceria = CType(dr("Ds_TipoCarroceria"), System.String)
                    Else
                        .DsTipoCarroceria = String.Empty
                    End If

                    If dr("Ds_TipoRodado") IsNot DBNull.Value Then
                        .DsTipoRodado = CType(dr("Ds_TipoRodado"), System.String)
                    Else
                        .DsTipoRodado = String.Empty
                    End If

                    If dr("Ds_TipoVeiculo") IsNot DBNull.Value Then
                        .DsTipoVeiculo = CType(dr("Ds_TipoVeiculo"), System.String)
                    Else
                        .DsTipoVeiculo = String.Empty
                    End If

                    ' The checksum is copied unchanged, with 0 for null.
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' Adiciona um(a) VeiculoTransportador na coleção
                VeiculoTransportadorColecaoBO.Add(VeiculoTransportadorBO)

            End While

        Catch ex As Exception
            ' Errors reach the caller, and the connection stays open for the caller to close.
            Throw ex
        Finally
            ' Fecha o DataReader
            If (Not dr Is Nothing) Then dr.Close()
        End Try

        ' Returns the list, possibly empty, to the caller that owns the connection.
        Return VeiculoTransportadorColecaoBO

    End Function

    ''' <summary>
    ''' Método responsável por buscar um(a) VeiculoTransportador
    ''' 
    ''' </summary>
    ''' 
    ''' <param name="CdVeiculoTransportador">Código do(a) VeiculoTransportador</param>
    ''' <returns>VeiculoTransportadorBO</returns>
    ''' <remarks>VeiculoTransportadorBO</remarks>
    Friend Function _obter(ByRef CdVeiculoTransportador As Integer) _
        As VeiculoTransportadorBO

        ' Se o código não foi informado, dispara erro
        If (CdVeiculoTransportador = 0) Then Throw New Exception _
            ("Erro na consulta da VeiculoTransportador, não foi informado o código para pesquisa")

        ' Instancia a VeiculoTransportadoraDAL
        Dim VeiculoTransportadorDAL As IVeiculoTransportadorDAL
        ' Reached only with a nonzero code. Like _consultar, this works on the caller's
        ' already-open connection.
        VeiculoTransportadorDAL = FabricaDeDados.FabricarVeiculoTransportadorDAL
        ' Define o DataReader
        Dim dr As DbDataReader
        ' Define o retorno
        Dim VeiculoTransportadorBO As VeiculoTransportadorBO = Nothing

        ' Finally closes only the reader, so the caller's connection stays usable afterwards.
        Try

            ' Needs the Consultar permission, checked through the caller's connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Chama o método Obter da DAL
            dr = VeiculoTransportadorDAL._obter(Me.BDados, CdVeiculoTransportador)


            ' Only the first row is used. When there is none, Nothing is returned.
            If dr.Read Then

                ' Instancia a classe de negócio
                VeiculoTransportadorBO = New VeiculoTransportadorBO(Me.BDados)

                ' Same mapping as Obter, with 0, String.Empty or False standing in for nulls.
                With VeiculoTransportadorBO

                    If dr("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = CType(dr("Cd_UF"), Int32)
                    Else
                        .CdUF = 0
                    End If

                    If dr("Cd_VeiculoTransportador") IsNot DBNull.Value Then
                        .CdVeiculoTransportador = CType(dr("Cd_VeiculoTransportador"), Int32)
                    Else
                        .CdVeiculoTransportador = 0
                    End If

                    If dr("Ds_Placa") IsNot DBNull.Value Then
                        .DsPlaca = CType(dr("Ds_Placa"), System.String)
                    Else
                        .DsPlaca = String.Empty
                    End If

                    If dr("Ds_Renavam") IsNot DBNull.Value Then
                        .DsRenavam = CType(dr("Ds_Renavam"), System.String)
                    Else
                        .DsRenavam = String.Empty
                    End If

                    ' Nonzero numbers give True, and null gives False.
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), System.Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If dr("No_Propriedade") IsNot DBNull.Value Then
                        .NoPropriedade = CType(dr("No_Propriedade"), Int32)
                    Else
                        .NoPropriedade = 0
                    End If

                    If dr("No_TipoCarroceria") IsNot DBNull.Value Then
                        .NoTipoCarroceria = CType(dr("No_TipoCarroceria"), Int32)
                    Else
                        .NoTipoCarroceria = 0
                    End If

                    If dr("No_TipoRodado") IsNot DBNull.Value Then
                        .NoTipoRodado = CType(dr("No_TipoRodado"), Int32)
                    Else
                        .NoTipoRodado = 0
                    End If

                    If dr("No_TipoVeiculo") IsNot DBNull.Value Then
                        .NoTipoVeiculo = CType(dr("No_TipoVeiculo"), Int32)
                    Else
                        .NoTipoVeiculo = 0
                    End If

                    If dr("Qt_CapacidadeKg") IsNot DBNull.Value Then
                        .QtCapacidadeKg = CType(dr("Qt_CapacidadeKg"), Int32)
                    Else
                        .QtCapacidadeKg = 0
                    End If

                    If dr("Qt_CapacidadeM3") IsNot DBNull.Value Then
                        .QtCapacidadeM3 = CType(dr("Qt_CapacidadeM3"), Int32)
                    Else
                        .QtCapacidadeM3 = 0
                    End If

                    If dr("Qt_TaraKg") IsNot DBNull.Value Then
                        .QtTaraKg = CType(dr("Qt_TaraKg"), Int32)
                    Else
                        .QtTaraKg = 0
                    End If

                    If dr("Ds_Propriedade") IsNot DBNull.Value Then
                        .DsPropriedade = CType(dr("Ds_Propriedade"), System.String)
                    Else
                        .DsPropriedade = String.Empty
                    End If

                    If dr("Ds_TipoCarroceria") IsNot DBNull.Value Then
                        .DsTipoCarroceria = CType(dr("Ds_TipoCarroceria"), System.String)
                    Else
                        .DsTipoCarroceria = String.Empty
                    End If

                    If dr("Ds_TipoRodado") IsNot DBNull.Value Then
                        .DsTipoRodado = CType(dr("Ds_TipoRodado"), System.String)
                    Else
                        .DsTipoRodado = String.Empty
                    End If

                    If dr("Ds_TipoVeiculo") IsNot DBNull.Value Then
                        .DsTipoVeiculo = CType(dr("Ds_TipoVeiculo"), System.String)
                    Else
                        .DsTipoVeiculo = String.Empty
                    End If

                    ' The checksum is copied as read, with 0 for null.
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            ' Errors reach the caller, and the connection is left as the caller had it.
            Throw ex
        Finally
            ' Fecha o DataReader
            If (Not dr Is Nothing) Then dr.Close()
        End Try

        ' Returns Nothing when no row matched the code.
        Return VeiculoTransportadorBO

    End Function

    ''' <summary>
    ''' Método resposável por salvar alterações em coleção de VeiculoTransportador
    ''' 
    ''' </summary>
    ''' 
    ''' <param name="VeiculoTransportadorBO">Objeto de Negócio VeiculoTransportador</param>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef VeiculoTransportadorBO As List(Of VeiculoTransportadorBO))

        ' The permission check runs on a short-lived connection. That connection is closed before
        ' the transaction starts and reopened inside it, so the writes happen on a connection
        ' opened while the scope is active.
        Try

            ' Abre conexão com o Banco de Dados
            BDados.AbrirConexao()


            ' Saving a list needs the Alterar permission. A refusal throws before any scope is
            ' created, so nothing is written.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Fecha a conexão com o Banco de Dados
            BDados.FecharConexao()

            ' RequiresNew always starts a fresh transaction, even inside a caller's ambient one.
            ' This list's saves commit or roll back on their own, separately from the caller's
            ' work.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Abre conexão com o Banco de Dados
                BDados.AbrirConexao()

                ' Only BOs whose FoiAtualizado is True are saved. With three items of which one
                ' changed, _salvar runs once. An empty list completes the scope having done
                ' nothing.
                For Each VeiculoTransportador As VeiculoTransportadorBO In VeiculoTransportadorBO
                    If VeiculoTransportador.FoiAtualizado Then
                        ' Each BO is pointed at this object's BancoDeDados before saving, so it
                        ' writes on the connection opened inside the scope.
                        VeiculoTransportador.DefinirBDados(Me.BDados)
                        VeiculoTransportador._salvar()
                    End If
                Next

                ' Complete runs only after every save returned. If any _salvar throws, the scope
                ' is disposed without Complete, and the transaction's work, including earlier
                ' saves in the loop, is rolled back.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Fecha a conexão com o Banco de Dados
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Método resposável por salvar alterações de um(a) VeiculoTransportador
    ''' 
    ''' </summary>
    ''' 
    ''' <param name="VeiculoTransportadorBO">Objeto de Negócio VeiculoTransportador</param>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef VeiculoTransportadorBO As VeiculoTransportadorBO)

        ' Same pattern as the list overload, but with no FoiAtualizado test: the single BO is
        ' saved unconditionally.
        Try

            ' Abre conexão com o Banco de Dados
            BDados.AbrirConexao()

            ' Needs the Alterar permission, checked before any transaction exists.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Fecha a conexão com o Banco de Dados
            BDados.FecharConexao()

            ' A new independent transaction wraps the single save, so the save commits only if
            ' _salvar returns normally.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Abre conexão com o Banco de Dados
                BDados.AbrirConexao()

                ' The BO is rebound to this object's BancoDeDados, replacing whatever handle it
                ' carried, before it writes.
                VeiculoTransportadorBO.DefinirBDados(Me.BDados)
                VeiculoTransportadorBO._salvar()

                ' Without this call, disposing the scope would roll the save back.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Fecha a conexão com o Banco de Dados
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Cria um(a) novo(a) VeiculoTransportador
    ''' </summary>
    ''' <returns>VeiculoTransportadorBO</returns> 
    ''' <remarks></remarks>
    Public Function Novo() As VeiculoTransportadorBO

        ' Creating a blank record requires the Alterar permission rather than Incluir. The BO is
        ' built but not stored in the database.
        Dim VeiculoTransportadorBO As VeiculoTransportadorBO

        ' The connection is opened only so the permission lookup can run. It is closed in Finally
        ' before the new object is returned.
        Try

            ' Abre conexão com o Banco de Dados
            BDados.AbrirConexao()

            ' A refusal throws before the BO is created, so the caller never receives an object.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Instancia um(a) VeiculoTransportador
            VeiculoTransportadorBO = New VeiculoTransportadorBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            ' Fecha a conexão com o Banco de Dados
            BDados.FecharConexao()
        End Try

        ' The BO comes back bound to this BancoDeDados, and the connection is already closed. It
        ' is persisted only by a later Incluir or Salvar.
        Return VeiculoTransportadorBO

    End Function

    ''' <summary>
    ''' Método resposável por incluir um(a) VeiculoTransportador
    ''' 
    ''' </summary>
    ''' 
    ''' <param name="VeiculoTransportador">Objeto de Negócio VeiculoTransportador</param>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef VeiculoTransportador As VeiculoTransportadorBO) As Integer


        ' Unlike Salvar and Excluir, the insert runs on the plain open connection with no
        ' TransactionScope created here.
        Try

            ' Abre conexão com o Banco de Dados
            BDados.AbrirConexao()

            ' Inserting requires the Incluir permission.
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The BO receives this object's BancoDeDados so that _incluir writes on the connection
            ' just opened.
            VeiculoTransportador.DefinirBDados(Me.BDados)

            ' The Integer from _incluir is returned as is. Finally closes the connection after
            ' that value has been computed and before the caller receives it.
            Return VeiculoTransportador._incluir

        Catch ex As Exception
            ' A failed insert reaches the caller after the connection is closed.
            Throw ex
        Finally
            ' Fecha a conexão com o Banco de Dados
            BDados.FecharConexao()
        End Try


    End Function

    ''' <summary>
    ''' Método resposável por alterar um(a) VeiculoTransportador
    ''' 
    ''' </summary>
    ''' 
    ''' <param name="VeiculoTransportador">Objeto de Negócio VeiculoTransportador</param>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef VeiculoTransportador As VeiculoTransportadorBO)

        ' The update runs on the open connection with no TransactionScope created here, unlike
        ' Salvar.
        Try

            ' Abre conexão com o Banco de Dados
            BDados.AbrirConexao()

            ' Updating requires the Alterar permission.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Rebinds the BO to this object's BancoDeDados before _alterar runs.
            VeiculoTransportador.DefinirBDados(Me.BDados)

            ' The update is delegated entirely to the BO. This method adds only the permission
            ' check and the connection handling.
            VeiculoTransportador._alterar()

        Catch ex As Exception
            ' Errors reach the caller after Finally closes the connection.
            Throw ex
        Finally
            ' Fecha a conexão com o Banco de Dados
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Método resposável por excluir coleção de VeiculoTransportador
    ''' 
    ''' </summary>
    ''' 
    ''' <param name="VeiculoTransportadorBO">Objeto de Negócio VeiculoTransportador</param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef VeiculoTransportadorBO As List(Of VeiculoTransportadorBO), Optional ByVal IcSincronizando As Boolean = False)

        ' The permission check runs on a short-lived connection, and the connection is reopened
        ' inside the transaction for the deletes.
        Try

            ' Abre conexão com o Banco de Dados
            BDados.AbrirConexao()

            ' Deleting requires the Excluir permission. A refusal throws before any delete runs.
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Fecha a conexão com o Banco de Dados
            BDados.FecharConexao()

            ' RequiresNew gives the deletes their own transaction, independent of any ambient one
            ' the caller has.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Abre conexão com o Banco de Dados
                BDados.AbrirConexao()

                ' Every item in the list is deleted, with no FoiAtualizado filter as there is in
                ' Salvar. Each BO is rebound to this BancoDeDados first.
                For Each VeiculoTransportador As VeiculoTransportadorBO In VeiculoTransportadorBO
                    VeiculoTransportador.DefinirBDados(Me.BDados)
                    VeiculoTransportador._excluir()
                Next

                ' If any _excluir throws, Complete is skipped and the scope's deletes, including
                ' earlier ones in the loop, are rolled back.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Fecha a conexão com o Banco de Dados
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Método resposável por excluir um(a) VeiculoTransportador
    ''' 
    ''' </summary>
    ''' 
    ''' <param name="VeiculoTransportadorBO">Objeto de Negócio VeiculoTransportador</param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef VeiculoTransportadorBO As VeiculoTransportadorBO, Optional ByVal IcSincronizando As Boolean = False)

        ' The same sequence as the list overload, applied to one BO.
        Try

            ' Abre conexão com o Banco de Dados
            BDados.AbrirConexao()

            ' Requires the Excluir permission before any transaction is created.
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Fecha a conexão com o Banco de Dados
            BDados.FecharConexao()

            ' A new independent transaction for the single delete.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Abre conexão com o Banco de Dados
                BDados.AbrirConexao()

                ' The BO writes through this object's BancoDeDados inside the scope.
                VeiculoTransportadorBO.DefinirBDados(Me.BDados)
                VeiculoTransportadorBO._excluir()

                ' The delete commits only when _excluir returns normally.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Fecha a conexão com o Banco de Dados
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Verifica se o usuário logado possui permissão para executar a rotina em questão
    ''' 
    ''' </summary>
    ''' <param name="dsMetodo">Nome do método a ser verificado</param>
    ''' <returns>Boolean indicando se o usuário possui acesso ou não</returns>
    ''' <remarks></remarks>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts at False. Every matched case sets it to True, and an unmatched name throws
        ' instead of returning.
        Dim Retorno As Boolean = False

        ' The user is loaded through Contexto with the stored user and the shared BancoDeDados on
        ' every call. The public callers open the connection just before this runs, and the Friend
        ' callers rely on the caller's open connection.
        Dim _UsuarioBO As UsuarioBO = _
           Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' The method name is matched against fixed literals: Consultar, Incluir, Alterar, Excluir
        ' and Imprimir.
        Select Case dsMetodo

            Case "Consultar"
                ' A read operation returns True.
                Retorno = True

            Case "Incluir"
                ' The insert operation returns True.
                Retorno = True

            Case "Alterar"
                ' Also reached by Salvar and Novo, which ask for Alterar.
                Retorno = True

            Case "Excluir"
                ' Both Excluir overloads ask for this name.
                Retorno = True

            ' No method in this class asks for Imprimir.
            Case "Imprimir"
                Retorno = True

            Case Else
                ' An unknown name throws ErroGenericoException instead of returning False. For
                ' example, passing Relatorio raises a message naming Relatorio.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        ' Returned only for one of the five known names.
        Return Retorno

    End Function

End Class
