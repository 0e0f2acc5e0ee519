' Holds one NFeCTe record in memory and moves it to and from the database through the INFeCTeDAL
' that FabricaDeDados builds for each operation. The record is identified by CdPessoaEmitente,
' CdPessoaUsuaria, CdTipoCTe, DsChaveNFe and NoCTe together. The data setters mark the object as
' changed, and _consultar loads a row and then clears that mark. _salvar uses NoEdicaoObjeto to
' choose between _incluir and _alterar. Before an update, _alterar checks the stored checksum
' against NoCheckSum and re-reads the stored row to see whether anything differs, so _consultar
' should run first to load the checksum the edit is based on.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador

Imports BriviLio.Valor.DAL

Public Class NFeCTeBO

#Region "Atributos da NFeCTe BO"

    Private _conexao As DbConnection

    ''' <summary>
    ''' _cdPessoaEmitente, _cdPessoaUsuaria, _cdTipoCTe, _dsChaveNFe and _noCTe together form the
    ''' key passed to the DAL's _consultar, _existe, _excluir and _obterNoCheckSum calls.
    ''' </summary>
    Private _cdPessoaEmitente As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdTipoCTe As Integer
    Private _dsChaveNFe As String
    Private _icSincronizado As Boolean
    Private _noCTe As Integer
    Private _vlNFe As Decimal
    ''' <summary>
    ''' Filled from No_CheckSum by _consultar; in Editar mode, _validar requires it to equal the
    ''' checksum stored now.
    ''' </summary>
    Private _noCheckSum As Integer

    ''' <summary>
    ''' Chooses the insert or update path in _salvar, and turns on the checksum check in _validar
    ''' when it is Editar.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and none of its checks run.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Stores the database handle that every DAL call made by this object receives.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades da NFeCTe BO"

    ''' <summary>
    ''' Set by the seven data setters and cleared at the end of _consultar; Limpar writes the fields
    ''' directly and leaves it unchanged.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False

    Public Property CdPessoaEmitente As Integer
        Get
            Return _cdPessoaEmitente
        End Get
        Set(ByVal Value As Integer)
            ' The change mark is raised only when the value really differs, so assigning 10 over
            ' 10 leaves FoiAtualizado as it was.
            If _cdPessoaEmitente <> Value Then
                _cdPessoaEmitente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoCTe As Integer
        Get
            Return _cdTipoCTe
        End Get
        Set(ByVal Value As Integer)
            If _cdTipoCTe <> Value Then
                _cdTipoCTe = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsChaveNFe As String
        Get
            Return _dsChaveNFe
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so switching between
            ' the two does not mark the object as changed.
            If _dsChaveNFe <> Value Then
                _dsChaveNFe = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCTe As Integer
        Get
            Return _noCTe
        End Get
        Set(ByVal Value As Integer)
            If _noCTe <> Value Then
                _noCTe = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlNFe As Decimal
        Get
            Return _vlNFe
        End Get
        Set(ByVal Value As Decimal)
            If _vlNFe <> Value Then
                _vlNFe = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are control state, and their setters never
    ''' touch the change mark.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            _noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos da NFeCTe BO"

    ''' <summary>
    ''' Resets only the data fields and the checksum; the edit mode, the sync flag and the database
    ''' handle keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaEmitente = 0
        _cdPessoaUsuaria = 0
        _cdTipoCTe = 0
        _dsChaveNFe = String.Empty
        _icSincronizado = False
        _noCTe = 0
        _vlNFe = 0
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        Dim NFeCTeResultado As DbDataReader = Nothing
        ' All five key values must be set; because of VB string comparison, a DsChaveNFe of
        ' Nothing also fails the check.
        If (Me.CdPessoaEmitente = 0 OrElse Me.CdPessoaUsuaria = 0) OrElse (Me.CdTipoCTe = 0 OrElse Me.DsChaveNFe = String.Empty) OrElse Me.NoCTe = 0 Then
            Throw New Exception("Erro na consulta da NFeCTe, não foi informado o código para pesquisa")
        End If

        Dim dalNFeCTe As INFeCTeDAL = FabricaDeDados.FabricarNFeCTeDAL()

        Try

            ' Only the first row of the returned reader is used.
            NFeCTeResultado = dalNFeCTe._consultar(Me.BDados, Me.CdPessoaEmitente, Me.CdPessoaUsuaria, Me.CdTipoCTe, Me.DsChaveNFe, Me.NoCTe, 0)

            ' If no row matches, the fields keep the values used for the lookup, and the change
            ' mark is still cleared below.
            If NFeCTeResultado.Read() Then
                If Not NFeCTeResultado.Item("Cd_PessoaEmitente") Is DBNull.Value Then
                    Me.CdPessoaEmitente = CInt(NFeCTeResultado.Item("Cd_PessoaEmitente"))
                Else
                    ' Assigning Nothing gives the type's default, so a NULL column becomes 0,
                    ' False or 0D.
                    Me.CdPessoaEmitente = Nothing
                End If
                If Not NFeCTeResultado.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(NFeCTeResultado.Item("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not NFeCTeResultado.Item("Cd_TipoCTe") Is DBNull.Value Then
                    Me.CdTipoCTe = CInt(NFeCTeResultado.Item("Cd_TipoCTe"))
                Else
                    Me.CdTipoCTe = Nothing
                End If
                If Not NFeCTeResultado.Item("Ds_ChaveNFe") Is DBNull.Value Then
                    Me.DsChaveNFe = CStr(NFeCTeResultado.Item("Ds_ChaveNFe"))
                Else
                    Me.DsChaveNFe = String.Empty
                End If
                If Not NFeCTeResultado.Item("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CBool(NFeCTeResultado.Item("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not NFeCTeResultado.Item("No_CTe") Is DBNull.Value Then
                    Me.NoCTe = CInt(NFeCTeResultado.Item("No_CTe"))
                Else
                    Me.NoCTe = Nothing
                End If
                If Not NFeCTeResultado.Item("Vl_NFe") Is DBNull.Value Then
                    Me.VlNFe = CDec(NFeCTeResultado.Item("Vl_NFe"))
                Else
                    Me.VlNFe = Nothing
                End If
                If Not NFeCTeResultado.Item("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CInt(NFeCTeResultado.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' The setters above raised the change mark while loading, so it is cleared to make the
            ' loaded state the unchanged baseline.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block closes the reader whether reading succeeded or threw.
            If Not NFeCTeResultado Is Nothing Then NFeCTeResultado.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Editar Then
                _alterar()
            Else
                ' With neither mode set, the DAL's existence check by key decides the path;
                ' NoEdicaoObjeto is not Editar here, so the checksum check in _validar is skipped.
                Dim dalNFeCTe As INFeCTeDAL = FabricaDeDados.FabricarNFeCTeDAL()
                If dalNFeCTe._existe(Me.BDados, Me.CdPessoaEmitente, Me.CdPessoaUsuaria, Me.CdTipoCTe, Me.DsChaveNFe, Me.NoCTe) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim dalNFeCTe As INFeCTeDAL = FabricaDeDados.FabricarNFeCTeDAL()
            ' _validar raises errors only in Editar mode or when none apply, so an insert normally
            ' passes straight to the DAL.
            _validar()
            dalNFeCTe._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation runs first, so a stale checksum aborts before any comparison read or
            ' write. The DAL update is skipped when the stored row matches on every compared
            ' field.
            _validar()
            Dim dalNFeCTe As INFeCTeDAL = FabricaDeDados.FabricarNFeCTeDAL()
            If _registroFoiAlterado() Then
                    dalNFeCTe._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dalNFeCTe As INFeCTeDAL = FabricaDeDados.FabricarNFeCTeDAL()
            ' Deletes by key alone, with no validation or checksum check.
            dalNFeCTe._excluir(Me.BDados, Me.CdPessoaEmitente, Me.CdPessoaUsuaria, Me.CdTipoCTe, Me.DsChaveNFe, Me.NoCTe)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone keeps the key, and _consultar overwrites it with the stored row before the
    ''' comparison. For example, VlNFe is 150 in memory and 100 stored, so this returns True. If no
    ''' stored row exists, the clone keeps the in-memory values and this returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim NFeCTeBOBase As NFeCTeBO = _clonarObjeto()
        NFeCTeBOBase._consultar()
        Return Not _objetoEIgual(NFeCTeBOBase)
    End Function

    ''' <summary>
    ''' Copies the seven data fields and the database handle; NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando stay at their defaults on the copy.
    ''' </summary>
    Friend Function _clonarObjeto() As NFeCTeBO
        Dim Objeto As NFeCTeBO
        With Me
            Objeto = New NFeCTeBO(Me.BDados)
            Objeto.CdPessoaEmitente = .CdPessoaEmitente
            Objeto.CdPessoaUsuaria = .CdPessoaUsuaria
            Objeto.CdTipoCTe = .CdTipoCTe
            Objeto.DsChaveNFe = .DsChaveNFe
            Objeto.IcSincronizado = .IcSincronizado
            Objeto.NoCTe = .NoCTe
            Objeto.VlNFe = .VlNFe
        End With
        Return Objeto
    End Function

    ''' <summary>
    ''' Returns False at the first field that differs; NoCheckSum is not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal NFeCTeBO As NFeCTeBO) As Boolean
        With NFeCTeBO
            If Not .CdPessoaEmitente = Me.CdPessoaEmitente Then
                Return False
            ElseIf Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdTipoCTe = Me.CdTipoCTe Then
                Return False
            ElseIf Not .DsChaveNFe = Me.DsChaveNFe Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf Not .NoCTe = Me.NoCTe Then
                Return False
            ElseIf Not .VlNFe = Me.VlNFe Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    Private Function _consultarIdentificadorNFeCTe(ByRef dal As INFeCTeDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region "Validação"

    Private Sub _validar()
        Dim dalNFeCTe As INFeCTeDAL = FabricaDeDados.FabricarNFeCTeDAL()
        Dim validacoes As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim gerarException As Boolean = False

        If Me.IcSincronizando Then
            Return
        End If

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Editar Then
            ' The empty first Case accepts a matching checksum. For example, the object was loaded
            ' with 5 and another save stored 6, so 6 falls to Case Else and the edit is refused.
            Select Case dalNFeCTe._obterNoCheckSum(Me.BDados, Me.CdPessoaEmitente, Me.CdPessoaUsuaria, Me.CdTipoCTe, Me.DsChaveNFe, Me.NoCTe)
                Case Me.NoCheckSum
                Case Else
                    validacoes.Add(New ExceptionValidacaoVO("CdNFeCTe", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    gerarException = True
            End Select
        End If

        If gerarException Then
            ' Every collected entry is thrown in one ErroValidacaoException, whose message
            ' includes CdPessoaUsuaria.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString()), Nothing, validacoes)
        End If
    End Sub

#End Region

End Class
