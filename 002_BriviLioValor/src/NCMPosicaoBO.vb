' Holds one NCM position row, keyed by chapter and position, and reads and writes it through the
' INCMPosicaoDAL that FabricaDeDados supplies on each call. The key and IcSincronizado setters
' raise a dirty flag only on a real change, and _consultar clears it once the row is loaded.
' _salvar inserts or updates according to NoEdicaoObjeto, or else by asking the DAL whether the
' key pair exists. An update validates first, then reloads the stored row into a clone and writes
' only if chapter, position or the sync flag differ.
Imports BriviLio.Valor.Comum.Utilidade
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador

Public Class NCMPosicaoBO
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Private _cdNCMCapitulo As Integer
    Private _cdNCMPosicao As Integer
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' The checksum setter does not raise the dirty flag, and the checksum is neither cloned nor
    ''' compared.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Set by the key and IcSincronizado setters when a value changes, and reset only after
    ''' _consultar loads.
    ''' </summary>
    Private _icFoiAtualizado As Boolean

    Public Property CdNCMCapitulo As Integer
        Get
            Return _cdNCMCapitulo
        End Get
        Set(ByVal value As Integer)
            If _cdNCMCapitulo <> value Then
                _cdNCMCapitulo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdNCMPosicao As Integer
        Get
            Return _cdNCMPosicao
        End Get
        Set(ByVal value As Integer)
            If _cdNCMPosicao <> value Then
                _cdNCMPosicao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the fields directly to 0 and False without going through the setters. The dirty flag,
    ''' edit mode and database handle are left unchanged.
    ''' </summary>
    Public Sub Limpar()
        _cdNCMCapitulo = Nothing
        _cdNCMPosicao = Nothing
        _icSincronizado = Nothing
        _noCheckSum = Nothing

    End Sub

    Public Function FoiAtualizado() As Boolean

        Return Me._icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()

        ' Only the exact pair (-1, -1) is refused. A fresh object still holding 0, 0 passes and is
        ' queried with those values, as does one with a single key at -1.
        If Me.CdNCMCapitulo = -1 AndAlso Me.CdNCMPosicao = -1 Then
            Throw New Exception("Erro na consulta da NCMPosicao, não foi informado o código para pesquisa")
        End If

        Dim INCMPosicaoDAL As INCMPosicaoDAL = FabricaDeDados.FabricarNCMPosicaoDAL
        Dim drDadosGerais As Common.DbDataReader = Nothing

        Try
            drDadosGerais = INCMPosicaoDAL._consultar(Me.BDados, Me.CdNCMCapitulo, Me.CdNCMPosicao)

            ' Only the first row is used. When none is returned, the search keys stay in place and
            ' the dirty flag is still cleared.
            If drDadosGerais.Read Then
                ' DBNull maps to 0 for the keys and checksum and to False for the sync flag.
                If (drDadosGerais("Cd_NCMCapitulo") IsNot DBNull.Value) Then Me.CdNCMCapitulo = drDadosGerais("Cd_NCMCapitulo") Else Me.CdNCMCapitulo = Nothing
                If (drDadosGerais("Cd_NCMPosicao") IsNot DBNull.Value) Then Me.CdNCMPosicao = drDadosGerais("Cd_NCMPosicao") Else Me.CdNCMPosicao = Nothing
                If (drDadosGerais("Ic_Sincronizado") IsNot DBNull.Value) Then Me.IcSincronizado = drDadosGerais("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                If (drDadosGerais("No_CheckSum") IsNot DBNull.Value) Then Me.NoCheckSum = drDadosGerais("No_CheckSum") Else Me.NoCheckSum = Nothing

            End If

            ' Loading through the setters marks the object dirty, so the flag is reset afterwards
            ' to report an unchanged, freshly read object.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether reading succeeds or fails. It stays Nothing, and is
            ' skipped, when the DAL call itself throws.
            If drDadosGerais IsNot Nothing Then
                drDadosGerais.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try

            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
                _alterar()
            Else
                ' Example: with NoEdicaoObjeto neither Incluir nor Alterar and chapter 1, position
                ' 2 already stored, _existe returns True and the row is updated. Otherwise it is
                ' inserted.
                If FabricaDeDados.FabricarNCMPosicaoDAL._existe(Me.BDados, Me.CdNCMCapitulo, Me.CdNCMPosicao) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _incluir() As Integer

        Try
            Dim INCMPosicaoDAL As INCMPosicaoDAL = FabricaDeDados.FabricarNCMPosicaoDAL

            ' Validation precedes the DAL call, so a validation error blocks the insert.
            _validar()

            INCMPosicaoDAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _alterar()

        Try
            _validar()
            Dim INCMPosicaoDAL As INCMPosicaoDAL = FabricaDeDados.FabricarNCMPosicaoDAL

            ' Example: Me has IcSincronizado True and the stored row False. The reloaded clone
            ' differs and the update runs. A change only in NoCheckSum writes nothing.
            If _registroFoiAlterado() Then
                INCMPosicaoDAL._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _excluir()
        Try
            Dim INCMPosicaoDAL As INCMPosicaoDAL = FabricaDeDados.FabricarNCMPosicaoDAL
            INCMPosicaoDAL._excluir(Me.BDados, Me.CdNCMCapitulo, Me.CdNCMPosicao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone gets this object's values and is then overwritten by the stored row. With no
        ' stored row, it keeps the copied values and compares equal.
        Dim objetoClone As NCMPosicaoBO = Me._clonarObjeto()

        objetoClone._consultar()

        Return Not (Me._objetoEIgual(objetoClone))
    End Function

    Friend Function _clonarObjeto() As NCMPosicaoBO
        Dim clone As New NCMPosicaoBO(Me.BDados)

        With clone
            .CdNCMCapitulo = Me.CdNCMCapitulo
            .CdNCMPosicao = Me.CdNCMPosicao
            ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied. The dirty flag these
            ' setters raise on the clone is cleared by its _consultar.
            .IcSincronizado = Me.IcSincronizado
        End With

        Return clone
    End Function

    Friend Function _objetoEIgual(ByVal NCMPosicaoBO As NCMPosicaoBO) As Boolean
        With NCMPosicaoBO

            ' Checks chapter, position and sync flag in turn and stops at the first mismatch.
            If Not (.CdNCMCapitulo = Me.CdNCMCapitulo) Then
                Return False
            End If
            If Not (.CdNCMPosicao = Me.CdNCMPosicao) Then
                Return False
            End If
            If Not (.IcSincronizado = Me.IcSincronizado) Then
                Return False
            End If

            Return True
        End With
    End Function

    Private Function _consultarIdentificadorNCMPosicao(ByRef dal As INCMPosicaoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)

    End Function

    Private Sub _validar()

        Dim INCMPosicaoDAL As INCMPosicaoDAL = FabricaDeDados.FabricarNCMPosicaoDAL
        Dim exValidacoes As New List(Of ExceptionValidacaoVO)
        Dim icErroEncontrado As Boolean = False

        ' Synchronisation skips every check.
        If IcSincronizando Then
            Return
        End If

        If icErroEncontrado Then
            ' The message carries the position code, and the exception carries the exValidacoes
            ' list.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdNCMPosicao.ToString), Nothing, exValidacoes)
        End If
    End Sub

End Class
