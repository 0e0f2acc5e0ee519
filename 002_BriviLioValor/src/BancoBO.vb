' Holds one Banco record in memory and moves it to and from the database. It does this through the
' IBancoDAL that FabricaDeDados builds, using the BancoDeDados given at construction. The data
' setters raise a change flag, and _consultar clears it after loading a row by CdBanco. _salvar
' picks insert or update from NoEdicaoObjeto, or asks the DAL whether the key exists. An update
' first validates, which includes a checksum comparison with the stored row. It then reloads a
' clone from the database and writes only when a compared field differs.
#Region "Imports"

Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

#End Region

Public Class BancoBO


#Region "Propriedades"

    Private _conexao As DbConnection

    Private _cdBanco As Integer

    ''' <summary>
    ''' Like the other data setters, this raises the change flag only when the value really differs,
    ''' so assigning the same code again leaves FoiAtualizado unchanged.
    ''' </summary>
    Public Property CdBanco() As Integer
        Get
            Return _cdBanco
        End Get
        Set(ByVal value As Integer)
            If _cdBanco <> value Then
                _cdBanco = value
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
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _nmBanco As String

    Public Property NmBanco() As String
        Get
            Return _nmBanco
        End Get
        Set(ByVal value As String)
            If _nmBanco <> value Then
                _nmBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noCheckSum As Integer

    ''' <summary>
    ''' There is no change flag here, because the checksum is not a data field: _consultar reads it
    ''' and _validar compares it with the stored one.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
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

    ''' <summary>
    ''' When True, _validar returns at once, so neither the checksum check nor the required-field
    ''' check runs.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property


#Region "Conta Conexao"

    Private _BDados As BancoDeDados

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region 'Conta Conexao

#End Region 'Propriedades

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region 'Construtores


#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes the fields directly instead of through the setters, so it does not raise the change
    ''' flag and leaves the flag's current value as it is.
    ''' </summary>
    Public Sub Limpar()
        _cdBanco = 0
        _icSincronizado = False
        _nmBanco = String.Empty
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' The data setters set this on any real change and _consultar clears it at its end;
    ''' FoiAtualizado reports it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region 'Métodos Públicos

#Region "Métodos Friend"

#Region "CRUD"

    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' Needs a nonzero CdBanco. When no row matches, the properties keep their values, but the
    ''' change flag is still cleared.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdBanco = 0 Then Throw New Exception("Erro na consulta da Banco, não foi informado o código para pesquisa")

        Dim dal As IBancoDAL = FabricaDeDados.FabricarBancoDAL()
        Dim rd As DbDataReader = Nothing
        Try
            rd = dal._consultar(Me.BDados, Me.CdBanco, "")

            If rd.Read() Then
                'objeto Banco
                If rd.Item("Cd_Banco") IsNot DBNull.Value Then
                    Me.CdBanco = CType(rd.Item("Cd_Banco"), Integer)
                Else
                    ' Assigning Nothing to an Integer gives 0, so a NULL column reads as 0; the
                    ' Boolean below likewise becomes False.
                    Me.CdBanco = Nothing
                End If
                If rd.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CType(rd.Item("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = Nothing
                End If
                If rd.Item("Nm_Banco") IsNot DBNull.Value Then
                    Me.NmBanco = CType(rd.Item("Nm_Banco"), String)
                Else
                    Me.NmBanco = String.Empty
                End If
                If rd.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CType(rd.Item("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            'reseta as alterações
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If rd IsNot Nothing Then
                ' Closed in Finally so the reader is released whether the read succeeds or throws.
                rd.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
                Me._alterar()
            Else
                ' Any other edit mode decides by whether the key exists. NoEdicaoObjeto is not
                ' changed here, so _validar skips the checksum check on this path.
                Dim dal As IBancoDAL = FabricaDeDados.FabricarBancoDAL()

                If dal._existe(Me.BDados, Me.CdBanco) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim dal As IBancoDAL = FabricaDeDados.FabricarBancoDAL()

            ' No identifier is generated here, so CdBanco must already be nonzero or validation
            ' throws.
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As IBancoDAL = FabricaDeDados.FabricarBancoDAL()

            ' Validation runs first, so a stale checksum throws before the database is read for
            ' the comparison.
            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IBancoDAL = FabricaDeDados.FabricarBancoDAL()

            dal._excluir(Me.BDados, Me.CdBanco)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region 'CRUD

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key and the compared fields, and then _consultar overwrites them
        ' with the stored row. If no row matches, the copied values stay, the objects compare
        ' equal and nothing counts as changed.
        Dim BancoBOtmp As BancoBO = Me._clonarObjeto()

        BancoBOtmp._consultar()

        Return Not Me._objetoEIgual(BancoBOtmp)
    End Function

    Friend Function _clonarObjeto() As BancoBO
        Dim BancoBOtmp As New BancoBO(BDados)

        With BancoBOtmp
            .CdBanco = Me.CdBanco
            .IcSincronizado = Me.IcSincronizado
            .NmBanco = Me.NmBanco
        End With

        Return BancoBOtmp
    End Function

    ''' <summary>
    ''' Only CdBanco, IcSincronizado and NmBanco are compared; NoCheckSum plays no part. The VB
    ''' string &lt;&gt; treats Nothing and an empty string as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal BancoBO As BancoBO) As Boolean
        With BancoBO
            If .CdBanco <> Me.CdBanco Then
                Return False
            End If
            If .IcSincronizado <> Me.IcSincronizado Then
                Return False
            End If
            If .NmBanco <> Me.NmBanco Then
                Return False
            End If
        End With

        Return True
    End Function

#End Region

#Region "Métodos Privados"

    Private Function _consultarIdentificadorBanco(ByRef dal As IBancoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function


    Private Sub _validar()
        Dim dal As IBancoDAL = FabricaDeDados.FabricarBancoDAL()
        Dim excecoes As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim icExisteExcecao As Boolean = False

        If IcSincronizando Then
            Return
        End If

        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
            ' validação da alteração de csum
            Dim noCheckSumAux As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdBanco)
            ' Example: the object was loaded with checksum 5 and the stored row now has 6, so the
            ' edit is rejected as based on outdated data.
            If noCheckSumAux <> Me.NoCheckSum Then
                excecoes.Add(New ExceptionValidacaoVO("CdBanco", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icExisteExcecao = True
            End If
        End If

        If Me.CdBanco = 0 Then
            excecoes.Add(New ExceptionValidacaoVO("CdBanco", "Obrigatório"))
            icExisteExcecao = True
        End If


        ' The errors are gathered first so that the single exception carries every failed rule at
        ' once.
        If icExisteExcecao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Banco {0}", Me.CdBanco.ToString()), Nothing, excecoes)
        End If
    End Sub

#End Region 'Métodos Privados

End Class
