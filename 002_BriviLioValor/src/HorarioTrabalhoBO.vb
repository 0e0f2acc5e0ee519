' Holds one work schedule record keyed by CdHorarioTrabalho together with CdPessoaUsuaria. It
' loads, saves and deletes that record through the DAL built by FabricaDeDados. Each data setter
' raises a dirty flag, _consultar clears it after a load, and FoiAtualizado reports it. _salvar
' chooses insert or update from NoEdicaoObjeto and falls back to an existence check on the key
' pair. Inserts and updates first run _validar, which requires both key parts and, in Alteracao
' mode, a matching checksum. An update then reloads a copy by the same key and writes only when
' the compared fields differ.
Imports System.Data.Common
Imports System.ServiceModel
Imports BriviLio.Valor.Comum.Enumerador

Public Class HorarioTrabalhoBO
    Private _conexao As DbConnection
    Private _cdHorarioTrabalho As Integer
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' When the column is DBNull, _consultar loads Nothing into each of the four Hr fields, and
    ''' Nothing is DateTime.MinValue.
    ''' </summary>
    Private _hrFinalAI As DateTime
    Private _hrFinalDI As DateTime
    Private _hrInicialAI As DateTime
    Private _hrInicialDI As DateTime
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' A Byte holds 0 to 255, so a database value outside that range makes the conversion in
    ''' _consultar throw an overflow.
    ''' </summary>
    Private _qtDivisaoDaJornadaDiaria As Byte
    Private _qtMinutosIntervaloDiluido As Integer
    Private _qtMinutosPermanenciaEmpresa As Integer
    Private _qtMinutosTrabalhado As Integer
    Private _dsHorarioTrabalho As String
    ''' <summary>
    ''' _validar compares this value with the one the DAL reports for the same key pair to detect a
    ''' stale record. Its setter does not raise the dirty flag.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' This is the dirty flag. Nothing for a Boolean is False, so a new object starts clean. Only
    ''' the data setters set it, and _consultar clears it after a load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer
#Region "Propriedades"
    ''' <summary>
    ''' The BancoDeDados kept here is passed to every DAL call, so it must be set before any
    ''' operation. DefinirBDados can replace it later.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
 
    Public Property CdHorarioTrabalho() As Integer
        Get
            Return Me._cdHorarioTrabalho
        End Get
        Set(ByVal Value As Integer)
            ' Assigning an equal value leaves the dirty flag unchanged. Each data setter below
            ' follows the same pattern.
            If Not Me._cdHorarioTrabalho = Value Then
                Me._cdHorarioTrabalho = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If Not Me._cdPessoaUsuaria = Value Then
                Me._cdPessoaUsuaria = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrFinalAI() As DateTime
        Get
            Return Me._hrFinalAI
        End Get
        Set(ByVal Value As DateTime)
            If Not Me._hrFinalAI = Value Then
                Me._hrFinalAI = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrFinalDI() As DateTime
        Get
            Return Me._hrFinalDI
        End Get
        Set(ByVal Value As DateTime)
            If Not Me._hrFinalDI = Value Then
                Me._hrFinalDI = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrInicialAI() As DateTime
        Get
            Return Me._hrInicialAI
        End Get
        Set(ByVal Value As DateTime)
            If Not Me._hrInicialAI = Value Then
                Me._hrInicialAI = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrInicialDI() As DateTime
        Get
            Return Me._hrInicialDI
        End Get
        Set(ByVal Value As DateTime)
            If Not Me._hrInicialDI = Value Then
                Me._hrInicialDI = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If Not Me._icSincronizado = Value Then
                Me._icSincronizado = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtDivisaoDaJornadaDiaria() As Byte
        Get
            Return Me._qtDivisaoDaJornadaDiaria
        End Get
        Set(ByVal Value As Byte)
            If Not Me._qtDivisaoDaJornadaDiaria = Value Then
                Me._qtDivisaoDaJornadaDiaria = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtMinutosIntervaloDiluido() As Integer
        Get
            Return Me._qtMinutosIntervaloDiluido
        End Get
        Set(ByVal Value As Integer)
            If Not Me._qtMinutosIntervaloDiluido = Value Then
                Me._qtMinutosIntervaloDiluido = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtMinutosPermanenciaEmpresa() As Integer
        Get
            Return Me._qtMinutosPermanenciaEmpresa
        End Get
        Set(ByVal Value As Integer)
            If Not Me._qtMinutosPermanenciaEmpresa = Value Then
                Me._qtMinutosPermanenciaEmpresa = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtMinutosTrabalhado() As Integer
        Get
            Return Me._qtMinutosTrabalhado
        End Get
        Set(ByVal Value As Integer)
            If Not Me._qtMinutosTrabalhado = Value Then
                Me._qtMinutosTrabalhado = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsHorarioTrabalho() As String
        Get
            Return Me._dsHorarioTrabalho
        End Get
        Set(ByVal Value As String)
            ' With VB string comparison, Nothing and an empty string compare equal, so switching
            ' between them does not raise the flag.
            If Not Me._dsHorarioTrabalho = Value Then
                Me._dsHorarioTrabalho = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

     ''' <summary>
     ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are control values whose setters never touch
     ''' the dirty flag.
     ''' </summary>
     Public Property NoCheckSum() As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal Value As Integer)
            Me._noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal Value As TipoEdicao)
            Me._noEdicaoObjeto = Value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            Me._icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
#End Region
#Region "Métodos"
    ''' <summary>
    ''' The fields are written directly, bypassing the setters, so the dirty flag keeps its value.
    ''' Both key parts become 0, so a following _consultar throws until CdHorarioTrabalho and
    ''' CdPessoaUsuaria are set again. NoEdicaoObjeto and IcSincronizando are not reset.
    ''' </summary>
    Public Sub Limpar()
        Me._cdHorarioTrabalho = Nothing
        Me._cdPessoaUsuaria = Nothing
        Me._hrFinalAI = Nothing
        Me._hrFinalDI = Nothing
        Me._hrInicialAI = Nothing
        Me._hrInicialDI = Nothing
        Me._icSincronizado = Nothing
        Me._qtDivisaoDaJornadaDiaria = Nothing
        Me._qtMinutosIntervaloDiluido = Nothing
        Me._qtMinutosPermanenciaEmpresa = Nothing
        Me._qtMinutosTrabalhado = Nothing
        Me._dsHorarioTrabalho = String.Empty
        Me._noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region
#Region "Operações"

    ''' <summary>
    ''' Both key parts must be non-zero, or this throws before any DAL is created. Example:
    ''' CdHorarioTrabalho 5 with CdPessoaUsuaria 0 throws at once.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdHorarioTrabalho = 0 OrElse Me.CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da HorarioTrabalho, não foi informado o código para pesquisa")
        Dim dal As IHorarioTrabalhoDAL = FabricaDeDados.FabricarHorarioTrabalhoDAL
        Dim dr As DbDataReader = Nothing
        Try
            ' The DAL is asked for the record matching both key parts. Each column is copied
            ' through the setters, and DBNull becomes 0, DateTime.MinValue, False or an empty
            ' string.
            dr = dal._consultar(BDados, Me.CdHorarioTrabalho, Me.CdPessoaUsuaria)
            ' If no row matches, every field keeps its current value.
            If dr.Read Then
                If Not dr("Cd_HorarioTrabalho")Is DBNull.Value Then
                    Me.CdHorarioTrabalho = (dr("Cd_HorarioTrabalho"))
                Else
                    Me.CdHorarioTrabalho = 0
                End If
                If Not dr("Cd_PessoaUsuaria")Is DBNull.Value Then
                    Me.CdPessoaUsuaria = (dr("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If Not dr("Hr_Final_AI")Is DBNull.Value Then
                    Me.HrFinalAI = (dr("Hr_Final_AI"))
                Else
                    Me.HrFinalAI = Nothing
                End If
                If Not dr("Hr_Final_DI")Is DBNull.Value Then
                    Me.HrFinalDI = (dr("Hr_Final_DI"))
                Else
                    Me.HrFinalDI = Nothing
                End If
                If Not dr("Hr_Inicial_AI")Is DBNull.Value Then
                    Me.HrInicialAI = (dr("Hr_Inicial_AI"))
                Else
                    Me.HrInicialAI = Nothing
                End If
                If Not dr("Hr_Inicial_DI")Is DBNull.Value Then
                    Me.HrInicialDI = (dr("Hr_Inicial_DI"))
                Else
                    Me.HrInicialDI = Nothing
                End If
                If Not dr("Ic_Sincronizado")Is DBNull.Value Then
                    Me.IcSincronizado = (dr("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = False
                End If
                If Not dr("Qt_DivisaoDaJornadaDiaria")Is DBNull.Value Then
                    ' The column value is converted to Byte at this assignment. A value above 255
                    ' or below 0 throws here and leaves the remaining fields unloaded.
                    Me.QtDivisaoDaJornadaDiaria = (dr("Qt_DivisaoDaJornadaDiaria"))
                Else
                    Me.QtDivisaoDaJornadaDiaria = 0
                End If
                If Not dr("Qt_MinutosIntervaloDiluido")Is DBNull.Value Then
                    Me.QtMinutosIntervaloDiluido = (dr("Qt_MinutosIntervaloDiluido"))
                Else
                    Me.QtMinutosIntervaloDiluido = 0
                End If
                If Not dr("Qt_MinutosPermanenciaEmpresa")Is DBNull.Value Then
                    Me.QtMinutosPermanenciaEmpresa = (dr("Qt_MinutosPermanenciaEmpresa"))
                Else
                    Me.QtMinutosPermanenciaEmpresa = 0
                End If
                If Not dr("Qt_MinutosTrabalhado")Is DBNull.Value Then
                    Me.QtMinutosTrabalhado = (dr("Qt_MinutosTrabalhado"))
                Else
                    Me.QtMinutosTrabalhado = 0
                End If
                If Not dr("Ds_HorarioTrabalho")Is DBNull.Value Then
                    Me.DsHorarioTrabalho = (dr("Ds_HorarioTrabalho"))
                Else
                    Me.DsHorarioTrabalho = String.Empty
                End If
                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' This runs even when no row was read, so the current values become the clean
            ' baseline. Without it, the setter calls above would leave the flag True.
            Me._icFoiAtualizado = False
        Catch e As Exception
            Throw e
        Finally
            ' The reader is closed whether the load succeeded or threw.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inclusao inserts and Alteracao updates. Any other mode checks whether the key pair exists
    ''' and then updates or inserts. On that fallback path _validar skips the checksum test, which
    ''' runs only in Alteracao mode.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = TipoEdicao.Inclusao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alteracao Then
                Me._alterar()
            Else
                Dim dal As IHorarioTrabalhoDAL = FabricaDeDados.FabricarHorarioTrabalhoDAL
                ' Existence is judged by both key parts, so changing either one can turn an update
                ' into an insert.
                If dal._existe(BDados, Me.CdHorarioTrabalho, Me.CdPessoaUsuaria) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch e As Exception
            Throw e
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim dal As IHorarioTrabalhoDAL = FabricaDeDados.FabricarHorarioTrabalhoDAL
            ' Validation runs before the insert. Because _validar requires both key parts, an
            ' insert with a zero key is refused unless IcSincronizando is True.
            Me._validar()
            dal._incluir(BDados, Me)
        Catch e As Exception
            Throw e
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' _validar runs first, so a stale checksum or a missing key stops the update before
            ' any reload or write happens.
            Me._validar()
            Dim dal As IHorarioTrabalhoDAL = FabricaDeDados.FabricarHorarioTrabalhoDAL
            'Verifica se o registro foi alterado após ser carregado
            If Me._registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch e As Exception
            Throw e
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IHorarioTrabalhoDAL = FabricaDeDados.FabricarHorarioTrabalhoDAL
            ' The delete uses the current key pair with no validation and no prior load.
            dal._excluir(BDados, Me.CdHorarioTrabalho, Me.CdPessoaUsuaria)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' The copy carries the same key pair, so its _consultar throws when either key is 0, and
    ''' _alterar rethrows that error. If the reload finds no row, the copy keeps the copied values
    ''' and compares equal, so nothing is written.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim orig As HorarioTrabalhoBO = Me._clonarObjeto
        orig._consultar()
        Return Not Me._objetoEIgual(orig)
    End Function

#End Region
#Region "Validações"
    ''' <summary>
    ''' DsHorarioTrabalho, NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied. The copy
    ''' shares this object's BancoDeDados and starts in the default edit mode.
    ''' </summary>
    Friend Function _clonarObjeto() As HorarioTrabalhoBO
        Dim obj As New HorarioTrabalhoBO(BDados)
        With obj
            .CdHorarioTrabalho = CdHorarioTrabalho
            .CdPessoaUsuaria = CdPessoaUsuaria
            .HrFinalAI = HrFinalAI
            .HrFinalDI = HrFinalDI
            .HrInicialAI = HrInicialAI
            .HrInicialDI = HrInicialDI
            .IcSincronizado = IcSincronizado
            .QtDivisaoDaJornadaDiaria = QtDivisaoDaJornadaDiaria
            .QtMinutosIntervaloDiluido = QtMinutosIntervaloDiluido
            .QtMinutosPermanenciaEmpresa = QtMinutosPermanenciaEmpresa
            .QtMinutosTrabalhado = QtMinutosTrabalhado
        End With
        Return obj
    End Function

    ''' <summary>
    ''' Eleven fields are compared, and DsHorarioTrabalho and NoCheckSum are not among them. If only
    ''' DsHorarioTrabalho differs, the objects compare equal and _alterar does not write.
    ''' </summary>
    Friend Function _objetoEIgual(HorarioTrabalho As HorarioTrabalhoBO) As Boolean
        With HorarioTrabalho
            If Not .CdHorarioTrabalho = CdHorarioTrabalho Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .HrFinalAI = HrFinalAI Then Return False
            If Not .HrFinalDI = HrFinalDI Then Return False
            If Not .HrInicialAI = HrInicialAI Then Return False
            If Not .HrInicialDI = HrInicialDI Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .QtDivisaoDaJornadaDiaria = QtDivisaoDaJornadaDiaria Then Return False
            If Not .QtMinutosIntervaloDiluido = QtMinutosIntervaloDiluido Then Return False
            If Not .QtMinutosPermanenciaEmpresa = QtMinutosPermanenciaEmpresa Then Return False
            If Not .QtMinutosTrabalhado = QtMinutosTrabalhado Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns the identifier the DAL gives for the current BancoDeDados, without passing this
    ''' object's key.
    ''' </summary>
    Private Function _consultarIdentificadorHorarioTrabalho(ByRef dal As IHorarioTrabalhoDAL) As Integer
            Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As IHorarioTrabalhoDAL = FabricaDeDados.FabricarHorarioTrabalhoDAL
        Dim errors As New List(Of ExceptionValidacaoVO)
        Dim possuiErros As Boolean = False
        ' While IcSincronizando is True every check is skipped, including the key checks and the
        ' checksum test.
        If Me.IcSincronizando Then Exit Sub
        If Me.NoEdicaoObjeto = TipoEdicao.Alteracao Then
            ' Example: the object was loaded with checksum 7 and the stored record now gives 8, so
            ' the update is refused with an error on CdHorarioTrabalho.
            If Not dal._obterNoCheckSum(BDados, Me.CdHorarioTrabalho, Me.CdPessoaUsuaria) = Me.NoCheckSum Then
                errors.Add(New ExceptionValidacaoVO("CdHorarioTrabalho", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                possuiErros = True
            End If
        End If
            ' Each missing key adds its own entry. With both keys at 0 and a stale checksum, the
            ' exception carries three errors.
            If Me.CdPessoaUsuaria = 0 Then
            errors.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            possuiErros = True
        End If
        If Me.CdHorarioTrabalho = 0 Then
            errors.Add(New ExceptionValidacaoVO("CdHorarioTrabalho", "Obrigatório"))
            possuiErros = True
        End If
            ' Errors are gathered before anything is thrown, so one exception reports every failed
            ' rule at once.
            If possuiErros Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Horario Trabalho {0}", Me.CdHorarioTrabalho.ToString), Nothing, errors)
        End If
    End Sub
#End Region
#Region "Operações customizadas"


#End Region


End Class
