' Holds one card brand EDI row (code, name and sync flag) and moves it between memory and the
' database through the DAL that FabricaDeDados builds, always passing the shared BDados handle.
' _consultar loads by code, _salvar chooses insert, update or an existence-based choice from
' NoEdicaoObjeto, and _excluir deletes by code. Updates pass _validar, which rejects an Alteracao
' whose stored checksum no longer matches NoCheckSum. They then write only when a freshly loaded
' clone differs in code, name or sync flag. The setters of those three fields raise a change flag
' that a query clears.
Option Explicit On
Option Infer Off
Option Strict On
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Public Class BandeiraCartaoEDIBO

    'SINCRONIZAÇÃO DO OBJETO - INICIO
    Private _conexao As DbConnection

    'EXTENDER REGISTRO AQUI
    '[ Não geramos câmpos está sessão pois existe uma interseção de vinculação com outra tabela ]
    '[ O Framework pode ser manualmente editado, porém não é recomendável.                      ]
    'EXTENDER REGISTRO AQUI

    Friend Sub New(ByRef BDados As BancoDeDados)
        ' Every DAL call and every clone from _clonarObjeto uses this handle.
        _BDados = BDados
    End Sub

#Region " PROPRIEDADES DO REGISTRO "

    Private _cdBandeiraCartaoEDI As Integer
    Public Property CdBandeiraCartaoEDI() As Integer
        Get
            Return _cdBandeiraCartaoEDI
        End Get
        Set(ByVal value As Integer)
            If _cdBandeiraCartaoEDI <> value Then
                _cdBandeiraCartaoEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icSincronizado As Boolean
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            ' IcSincronizado is a data column that takes part in change detection, unlike
            ' IcSincronizando, which only switches validation off.
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _nmBandeiraCartaoEDI As String
    Public Property NmBandeiraCartaoEDI() As String
        Get
            Return _nmBandeiraCartaoEDI
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and "" as equal, so setting "" on a fresh object
            ' does not raise the change flag.
            If _nmBandeiraCartaoEDI <> value Then
                _nmBandeiraCartaoEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noCheckSum As Integer
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Not tracked by the change flag; _validar compares it with the database checksum on
            ' Alteracao.
            _noCheckSum = value
        End Set
    End Property

    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            ' When True, _validar returns at once and no rule is applied.
            _icSincronizando = value
        End Set
    End Property

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Fields are written directly, so FoiAtualizado, NoEdicaoObjeto and BDados keep their values;
    ''' the name becomes an empty string rather than Nothing.
    ''' </summary>
    Public Sub Limpar()
        _cdBandeiraCartaoEDI = 0
        _icSincronizado = False
        _nmBandeiraCartaoEDI = String.Empty
        _noCheckSum = 0
    End Sub

    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Clones made earlier keep the handle they were built with.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' Only -1 is refused; a code of 0 reaches the DAL. The second argument passed to the DAL
        ' query is always an empty string here.
        If (CdBandeiraCartaoEDI = -1) Then
            Throw New Exception("Erro na consulta da BandeiraCartaoEDI, não foi informado o código para pesquisa")
        End If

        Dim BandeiraCartaoEDIDAL As IBandeiraCartaoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoEDIDAL()
        Dim _reader As DbDataReader = Nothing

        Try
            _reader = BandeiraCartaoEDIDAL._consultar(BDados, CdBandeiraCartaoEDI, "")
            ' First row only; with no row the object keeps its search values. DBNull gives 0,
            ' False or an empty string.
            If _reader.Read Then

                If (_reader("Cd_BandeiraCartaoEDI") IsNot System.DBNull.Value) Then
                    CdBandeiraCartaoEDI = CInt(_reader("Cd_BandeiraCartaoEDI"))
                Else
                    CdBandeiraCartaoEDI = 0
                End If

                If (_reader("Ic_Sincronizado") IsNot System.DBNull.Value) Then
                    IcSincronizado = CBool(_reader("Ic_Sincronizado"))
                Else
                    IcSincronizado = False
                End If

                If (_reader("Nm_BandeiraCartaoEDI") IsNot System.DBNull.Value) Then
                    NmBandeiraCartaoEDI = CStr(_reader("Nm_BandeiraCartaoEDI"))
                Else
                    NmBandeiraCartaoEDI = String.Empty
                End If

                If (_reader("No_CheckSum") IsNot System.DBNull.Value) Then
                    NoCheckSum = CInt(_reader("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If

            End If
            ' Cleared whether or not a row was found, so loading does not count as a change.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If _reader IsNot Nothing Then
                _reader.Close()
            End If
        End Try

    End Sub

#Region "SALVAR/ALTERAR/INCLUIR/EXCLUIR"
    Friend Sub _salvar()

        Try

            ' Other edit modes ask the DAL whether the code exists; the chosen _alterar then skips
            ' the checksum rule because NoEdicaoObjeto is not Alteracao.
            If (NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao) Then
                _incluir()
            ElseIf (NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
                _alterar()
            Else
                Dim BandeiraCartaoEDIDAL As IBandeiraCartaoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoEDIDAL()
                If BandeiraCartaoEDIDAL._existe(BDados, CdBandeiraCartaoEDI) Then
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

            Dim BandeiraCartaoEDIDAL As IBandeiraCartaoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoEDIDAL()

            '' valida o objeto antes da sua inclusão
            _validar()

            ' Insert never checks the checksum; _validar can fail only for Alteracao.
            BandeiraCartaoEDIDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar() As Object

        Try

            '' valida o objeto antes da sua alteração
            _validar()

            Dim BandeiraCartaoEDIDAL As IBandeiraCartaoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoEDIDAL()

            ' Writes only if reloading the record shows a different code, name or sync flag.
            If _registroFoiAlterado() Then
                BandeiraCartaoEDIDAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try
            Dim BandeiraCartaoEDIDAL As IBandeiraCartaoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoEDIDAL()

            ' Deletes by code alone, without validation.
            BandeiraCartaoEDIDAL._excluir(BDados, CdBandeiraCartaoEDI)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' The clone reloads by code; if no row exists it keeps the copied values and the result is
    ''' False. If the code is -1, the query's exception propagates.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim vObj As BandeiraCartaoEDIBO

        vObj = Me._clonarObjeto

        '' executa uma nova consulta do objeto utilizando a instância da conexão já consultada
        vObj._consultar()

        Return Not Me._objetoEIgual(vObj)

    End Function

    Friend Function _clonarObjeto() As BandeiraCartaoEDIBO

        ' The clone shares BDados; NoCheckSum and the edit mode are not copied.
        _clonarObjeto = New BandeiraCartaoEDIBO(BDados)
        With _clonarObjeto
            .CdBandeiraCartaoEDI = Me.CdBandeiraCartaoEDI
            .IcSincronizado = Me.IcSincronizado
            .NmBandeiraCartaoEDI = Me.NmBandeiraCartaoEDI

        End With

    End Function

    Friend Function _objetoEIgual(ByVal BandeiraCartaoEDIBO As BandeiraCartaoEDIBO) As Boolean

        With BandeiraCartaoEDIBO

            If (.CdBandeiraCartaoEDI <> Me.CdBandeiraCartaoEDI) Then Return False
            If (.IcSincronizado <> Me.IcSincronizado) Then Return False
            ' Uses VB string comparison, so a Nothing name and an empty name count as equal.
            If (.NmBandeiraCartaoEDI <> Me.NmBandeiraCartaoEDI) Then Return False

        End With

        Return True

    End Function

#Region "SUB-ROTINAS COM DAL"
    Private Function _consultarIdentificadorBandeiraCartaoEDI(ByRef dal As IBandeiraCartaoEDIDAL) As Integer

        ' Forwards to the given DAL with this object's BDados and returns its identifier.
        Return dal._consultarIdentificador(BDados)

    End Function

#End Region

    Private Sub _validar()

        'Instancia dos DALS para consultas auxiliares
        Dim BandeiraCartaoEDIDAL As IBandeiraCartaoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoEDIDAL()

        'Monta uma lista com todas as mensagens de validação do objeto
        Dim lstValidacao As New List(Of ExceptionValidacaoVO)
        Dim FalhaValidacao As Boolean = False

        'CODIGO INCLUIDO PARA PERMITIR A SINCRONIZAO DO OBJETO SEM PASSAR PELA REGRA DE VALIDACAO
        If Me.IcSincronizando Then
            Exit Sub
        End If

        'Aplicando as regras específicas de Alteração
        If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then

            'A alteração não pode ocorrer em um registro desatualizado (COM CHECKSUM DIFERENTE)
            If (BandeiraCartaoEDIDAL._obterNoCheckSum(BDados, CdBandeiraCartaoEDI) <> Me.NoCheckSum) Then
                ' Example: the record was loaded with checksum 4 and the database now holds 5, so
                ' the save fails with this message until the record is queried again.
                lstValidacao.Add(New ExceptionValidacaoVO("CdBandeiraCartaoEDI", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                FalhaValidacao = True
            End If

        End If

        'Caso exista alguma validação a mensagem será mostrada ao usuário através do ErroValidacaoException
        If FalhaValidacao Then
            ' The message text names the brand EDI code; the message list travels inside the
            ' exception.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdBandeiraCartaoEDI.ToString()), Nothing, lstValidacao)
        End If

    End Sub

End Class
