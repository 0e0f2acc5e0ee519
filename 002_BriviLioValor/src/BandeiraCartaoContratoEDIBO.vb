' Holds one row keyed by four integer codes (administrator EDI, card brand, brand EDI and user
' person) and moves it between memory and the database through the DAL that FabricaDeDados builds,
' always passing the shared BDados handle. _consultar loads the row by those codes, _salvar picks
' insert, update or an existence-based choice from NoEdicaoObjeto, and _excluir deletes by the
' same codes. Updates run _validar first, which refuses an Alteracao whose stored checksum differs
' from NoCheckSum. They then write only if _registroFoiAlterado finds a difference against a
' freshly loaded clone. The code setters raise a change flag that a query clears.
Option Explicit On
Option Infer Off
Option Strict On
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Public Class BandeiraCartaoContratoEDIBO

    'SINCRONIZAÇÃO DO OBJETO - INICIO
    Private _conexao As DbConnection

    'EXTENDER REGISTRO AQUI
    '[ Não geramos câmpos está sessão pois existe uma interseção de vinculação com outra tabela ]
    '[ O Framework pode ser manualmente editado, porém não é recomendável.                      ]
    'EXTENDER REGISTRO AQUI

    Friend Sub New(ByRef BDados As BancoDeDados)
        ' Keeps the handle given by the caller; every DAL call and every clone made by
        ' _clonarObjeto reuses it.
        _BDados = BDados
    End Sub

#Region " PROPRIEDADES DO REGISTRO "

    Private _cdAdministradoraCartaoEDI As Integer
    Public Property CdAdministradoraCartaoEDI() As Integer
        Get
            Return _cdAdministradoraCartaoEDI
        End Get
        Set(ByVal value As Integer)
            ' The flag is raised only on a real change, so setting 7 over 7 leaves FoiAtualizado
            ' as it was; the other three code setters follow the same rule.
            If _cdAdministradoraCartaoEDI <> value Then
                _cdAdministradoraCartaoEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdBandeiraCartao As Integer
    Public Property CdBandeiraCartao() As Integer
        Get
            Return _cdBandeiraCartao
        End Get
        Set(ByVal value As Integer)
            If _cdBandeiraCartao <> value Then
                _cdBandeiraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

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

    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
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
            ' Stored without raising the change flag; it is the value _validar compares with the
            ' database checksum, so for an Alteracao to pass it must match what the database holds
            ' at save time.
            _noCheckSum = value
        End Set
    End Property

    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            ' Chooses the path taken by _salvar and whether _validar applies the checksum rule;
            ' Limpar does not reset it.
            _noEdicaoObjeto = value
        End Set
    End Property

    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            ' When True, _validar returns at once, so inserts and updates skip the checksum rule.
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
    ''' Writes the fields directly, so the change flag, NoEdicaoObjeto, IcSincronizando and BDados
    ''' keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdAdministradoraCartaoEDI = 0
        _cdBandeiraCartao = 0
        _cdBandeiraCartaoEDI = 0
        _cdPessoaUsuaria = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Raised by the code setters and cleared at the end of _consultar; nothing else here resets
    ''' it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Swaps the handle for later DAL calls; clones already made keep the handle they were built
    ''' with.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' Administrator EDI, card brand and user person must all be nonzero; the brand EDI code is
        ' not checked. Example: 3, 0, 5 gives Not (True AndAlso False) = True, so it throws before
        ' any DAL call.
        If Not (CdAdministradoraCartaoEDI <> 0 AndAlso CdBandeiraCartao <> 0) OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da BandeiraCartaoContratoEDI, não foi informado o código para pesquisa")
        End If

        Dim BandeiraCartaoContratoEDIDAL As IBandeiraCartaoContratoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoContratoEDIDAL()
        Dim _reader As DbDataReader = Nothing

        Try
            _reader = BandeiraCartaoContratoEDIDAL._consultar(BDados, CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI, CdPessoaUsuaria)
            ' Only the first row is read; if none comes back the properties keep the values used
            ' for the search. DBNull columns become 0.
            If _reader.Read Then

                If (_reader("Cd_AdministradoraCartaoEDI") IsNot System.DBNull.Value) Then
                    CdAdministradoraCartaoEDI = CInt(_reader("Cd_AdministradoraCartaoEDI"))
                Else
                    CdAdministradoraCartaoEDI = 0
                End If

                If (_reader("Cd_BandeiraCartao") IsNot System.DBNull.Value) Then
                    CdBandeiraCartao = CInt(_reader("Cd_BandeiraCartao"))
                Else
                    CdBandeiraCartao = 0
                End If

                If (_reader("Cd_BandeiraCartaoEDI") IsNot System.DBNull.Value) Then
                    CdBandeiraCartaoEDI = CInt(_reader("Cd_BandeiraCartaoEDI"))
                Else
                    CdBandeiraCartaoEDI = 0
                End If

                If (_reader("Cd_PessoaUsuaria") IsNot System.DBNull.Value) Then
                    CdPessoaUsuaria = CInt(_reader("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = 0
                End If

                If (_reader("No_CheckSum") IsNot System.DBNull.Value) Then
                    NoCheckSum = CInt(_reader("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If

            End If
            ' Runs whether or not a row was found, so the setters above do not leave the object
            ' marked as changed after a load.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed even when a column read or conversion fails.
            If _reader IsNot Nothing Then
                _reader.Close()
            End If
        End Try

    End Sub

#Region "SALVAR/ALTERAR/INCLUIR/EXCLUIR"
    Friend Sub _salvar()

        Try

            ' Any edit mode other than Inclusao or Alteracao asks the DAL whether the four codes
            ' exist and then updates or inserts; in that branch NoEdicaoObjeto is not Alteracao,
            ' so _validar skips the checksum rule.
            If (NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao) Then
                _incluir()
            ElseIf (NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
                _alterar()
            Else
                Dim BandeiraCartaoContratoEDIDAL As IBandeiraCartaoContratoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoContratoEDIDAL()
                If BandeiraCartaoContratoEDIDAL._existe(BDados, CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI, CdPessoaUsuaria) Then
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

            Dim BandeiraCartaoContratoEDIDAL As IBandeiraCartaoContratoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoContratoEDIDAL()

            '' valida o objeto antes da sua inclusão
            _validar()

            ' Validation has already run; for Inclusao it raises nothing, since the checksum rule
            ' applies only to Alteracao.
            BandeiraCartaoContratoEDIDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar() As Object

        Try

            '' valida o objeto antes da sua alteração
            _validar()

            Dim BandeiraCartaoContratoEDIDAL As IBandeiraCartaoContratoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoContratoEDIDAL()

            ' The write happens only when the freshly loaded row differs from this object, so an
            ' unchanged record causes no DAL update.
            If _registroFoiAlterado() Then
                BandeiraCartaoContratoEDIDAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try
            Dim BandeiraCartaoContratoEDIDAL As IBandeiraCartaoContratoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoContratoEDIDAL()

            ' Deletes by the same four codes; no validation or checksum check is made.
            BandeiraCartaoContratoEDIDAL._excluir(BDados, CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI, CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Copies the four codes into a clone, reloads it through _consultar and returns True when any
    ''' code differs. With no matching row the clone keeps the copied codes and the result is False;
    ''' if the copied codes fail the _consultar check, that exception propagates. NoCheckSum is
    ''' neither copied nor compared.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim vObj As BandeiraCartaoContratoEDIBO

        vObj = Me._clonarObjeto

        '' executa uma nova consulta do objeto utilizando a instância da conexão já consultada
        vObj._consultar()

        Return Not Me._objetoEIgual(vObj)

    End Function

    Friend Function _clonarObjeto() As BandeiraCartaoContratoEDIBO

        ' The clone shares BDados with this object, so its query runs on the same database handle.
        _clonarObjeto = New BandeiraCartaoContratoEDIBO(BDados)
        With _clonarObjeto
            .CdAdministradoraCartaoEDI = Me.CdAdministradoraCartaoEDI
            .CdBandeiraCartao = Me.CdBandeiraCartao
            .CdBandeiraCartaoEDI = Me.CdBandeiraCartaoEDI
            .CdPessoaUsuaria = Me.CdPessoaUsuaria

        End With

    End Function

    Friend Function _objetoEIgual(ByVal BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO) As Boolean

        With BandeiraCartaoContratoEDIBO

            ' Only the four codes are compared; NoCheckSum and the edit-mode fields play no part.
            If (.CdAdministradoraCartaoEDI <> Me.CdAdministradoraCartaoEDI) Then Return False
            If (.CdBandeiraCartao <> Me.CdBandeiraCartao) Then Return False
            If (.CdBandeiraCartaoEDI <> Me.CdBandeiraCartaoEDI) Then Return False
            If (.CdPessoaUsuaria <> Me.CdPessoaUsuaria) Then Return False

        End With

        Return True

    End Function

#Region "SUB-ROTINAS COM DAL"
    Private Function _consultarIdentificadorBandeiraCartaoContratoEDI(ByRef dal As IBandeiraCartaoContratoEDIDAL) As Integer

        ' Forwards to the given DAL with this object's BDados and returns its identifier.
        Return dal._consultarIdentificador(BDados)

    End Function

#End Region

    Private Sub _validar()

        'Instancia dos DALS para consultas auxiliares
        Dim BandeiraCartaoContratoEDIDAL As IBandeiraCartaoContratoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoContratoEDIDAL()

        'Monta uma lista com todas as mensagens de validação do objeto
        Dim lstValidacao As New List(Of ExceptionValidacaoVO)
        Dim FalhaValidacao As Boolean = False

        'CODIGO INCLUIDO PARA PERMITIR A SINCRONIZAO DO OBJETO SEM PASSAR PELA REGRA DE VALIDACAO
        If Me.IcSincronizando Then
            ' Nothing is thrown in this mode, whatever the edit mode or checksum.
            Exit Sub
        End If

        'Aplicando as regras específicas de Alteração
        If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then

            'A alteração não pode ocorrer em um registro desatualizado (COM CHECKSUM DIFERENTE)
            If (BandeiraCartaoContratoEDIDAL._obterNoCheckSum(BDados, CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI, CdPessoaUsuaria) <> Me.NoCheckSum) Then
                ' Example: the record was loaded with checksum 12 and the database now holds 13,
                ' so 13 <> 12 adds this message and the save is refused until the record is
                ' queried again.
                lstValidacao.Add(New ExceptionValidacaoVO("CdBandeiraCartaoContratoEDI", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                FalhaValidacao = True
            End If

        End If

        'Caso exista alguma validação a mensagem será mostrada ao usuário através do ErroValidacaoException
        If FalhaValidacao Then
            ' The message text names the card brand code, while the full list of messages travels
            ' inside the exception.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdBandeiraCartao.ToString()), Nothing, lstValidacao)
        End If

    End Sub

End Class
