' Keeps one holiday record in memory, keyed by its date DtFeriado, and reads, inserts, updates and
' deletes it through the IFeriadoDAL from FabricaDeDados. _salvar chooses insert or update from
' NoEdicaoObjeto or, failing that, from whether the date already exists. Both paths run _validar
' first. An update is sent only when _registroFoiAlterado, which reloads the stored row into a
' clone, finds a difference in description, date or sync flag. No log entries are written for
' holidays.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

Public Class FeriadoBO

#Region "Propriedades"

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' The DsFeriado, DtFeriado and IcSincronizado setters raise this on a real change, and
    ''' _consultar clears it at the end.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Private _idConexaoCarregada As Integer

    Private _dsFeriado As String

    Public    Property DsFeriado As String
        Get
            Return _dsFeriado
        End Get
        Set(Value As String)
            If _dsFeriado <> Value Then
                _dsFeriado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _dtFeriado As Date

    Public    Property DtFeriado As Date
        Get
            Return _dtFeriado
        End Get
        Set(Value As Date)
            If _dtFeriado <> Value Then
                _dtFeriado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icSincronizado As Boolean

    Public    Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Row version from No_CheckSum. Before an Alterando save, _validar checks it against the value
    ''' in the database.
    ''' </summary>
    Private _noCheckSum As Integer
    Public    Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(Value As Integer)
            _noCheckSum = Value
        End Set
    End Property

    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Public    Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(Value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property


    Private _icSincronizando As Boolean
    Public    Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

#End Region

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#Region "Métodos"

    ''' <summary>
    ''' Writes fields directly, so the change flag is left as it is. The description becomes empty,
    ''' the date its default value and the sync flag False.
    ''' </summary>
    Public Sub Limpar()
        _dsFeriado = String.Empty
        _dtFeriado = Nothing
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "CRUD"

    ''' <summary>
    ''' Método para consulta de Feriado
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()
        Dim dal As IFeriadoDAL
        'Mensagem de erro
        If (Me.DtFeriado = Nothing) Then Throw New Exception("Erro na consulta da Feriado, não foi informado o código para pesquisa")

        ' Because the date is the key, the default Date value counts as not set, and the check
        ' above stops the query with an exception.
        dal = FabricaDeDados.FabricarFeriadoDAL

        'Chamado da consulta
        Dim leitor As DbDataReader = Nothing

        Try
            leitor = dal._consultar(Me.BDados, Me.DtFeriado)

            If leitor.Read Then

                ' Columns pass through the setters: a null Ds_Feriado becomes an empty string, a
                ' null date the default Date, a null sync flag False and a null checksum 0.
                ' Without a matching row, only the flag reset below takes effect.
                If (leitor("Ds_Feriado") IsNot DBNull.Value) Then Me.DsFeriado = CType(leitor("Ds_Feriado"), String) Else Me.DsFeriado = String.Empty
                If (leitor("Dt_Feriado") IsNot DBNull.Value) Then Me.DtFeriado = CType(leitor("Dt_Feriado"), Date) Else Me.DtFeriado = Nothing
                If (leitor("Ic_Sincronizado") IsNot DBNull.Value) Then Me.IcSincronizado = CType(leitor("Ic_Sincronizado"), Boolean) Else Me.IcSincronizado = Nothing
                If (leitor("No_CheckSum") IsNot DBNull.Value) Then Me.NoCheckSum = CType(leitor("No_CheckSum"), Integer) Else Me.NoCheckSum = 0

            End If

            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            If Not leitor Is Nothing Then
                leitor.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Dim dal As IFeriadoDAL

        Try
            ' Incluindo inserts and Alterando updates; in any other state, whether a row exists
            ' for DtFeriado decides.
            If (Me.NoEdicaoObjeto = TipoEdicao.Incluindo) Then
                Me._incluir()
            Else
                If (Me.NoEdicaoObjeto = TipoEdicao.Alterando) Then
                    Me._alterar()
                Else
                    dal = FabricaDeDados.FabricarFeriadoDAL()

                    If dal._existe(Me.BDados, Me.DtFeriado) Then
                        Me._alterar()
                    Else
                        Me._incluir()
                    End If

                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Dim dal As IFeriadoDAL
        Try
            dal = FabricaDeDados.FabricarFeriadoDAL()
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

        ' Returns Nothing, which for this Integer function is 0, not a key.
        Return Nothing
    End Function

    ''' <summary>
    ''' Has no return type and no Return, so the result is Nothing whether or not an update ran.
    ''' </summary>
    Friend Function _alterar()
        Dim dal As IFeriadoDAL
        Try
            ' REGRA: nao alterar se nao tiver mudancas da versao em banco.
            Me._validar()

            dal = FabricaDeDados.FabricarFeriadoDAL()

            ' The update is skipped when the stored row matches this object in all three compared
            ' fields.
            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Dim dal As IFeriadoDAL

        Try
            dal = FabricaDeDados.FabricarFeriadoDAL()
            ' Deletes by date, with no validation.
            dal._excluir(Me.BDados, Me.DtFeriado)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "Métodos auxiliares"

    ''' <summary>
    ''' Método que verifica se o objeto carregado é diferente da versão atualmente salva no banco
    ''' </summary>
    ''' <remarks>
    ''' Carrega a versão salva no banco em um clone e a compara com o objeto atual
    ''' </remarks> 
    Friend Function _registroFoiAlterado() As Boolean
        Dim clone As FeriadoBO

        clone = Me._clonarObjeto()
        ' If no row exists for the date, the clone keeps the copied values and the method returns
        ' False. After DtFeriado has been changed, the clone loads the row stored under the new
        ' date.
        clone._consultar()

        Return Not Me._objetoEIgual(clone)
    End Function


    Friend Function _clonarObjeto() As FeriadoBO
        Dim clone As FeriadoBO
        clone = New FeriadoBO(Me.BDados)

        With clone
            .DsFeriado = Me.DsFeriado
            .DtFeriado = Me.DtFeriado
            ' NoCheckSum is not copied, and it plays no part in the comparison.
            .IcSincronizado = Me.IcSincronizado
        End With

        Return clone
    End Function

    Friend Function _objetoEIgual(FeriadoBO As FeriadoBO) As Boolean
        With FeriadoBO

            ' The Visual Basic string comparison treats Nothing and an empty string as equal, so a
            ' null description against an empty one does not count as a change.
            If (.DsFeriado <> Me.DsFeriado) Then
                Return False
            ElseIf (.DtFeriado <> Me.DtFeriado) Then
                Return False
            ElseIf (.IcSincronizado <> Me.IcSincronizado) Then
                Return False
            Else
                Return True
            End If

        End With

    End Function

#End Region

#Region "Validações"

    Private Function _consultarIdentificadorFeriado(ByRef dal As IFeriadoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim dal As IFeriadoDAL

        dal = FabricaDeDados.FabricarFeriadoDAL()

        Dim cols As New List(Of BriviLio.Valor.ExceptionValidacaoVO)
        Dim temErro As Boolean = False
        Dim NoCheckSumBanco As Integer


        'Validações
        If (IcSincronizando) Then Exit Sub

        ' Example: a loaded checksum of 4 against a stored 5 adds an error on DtFeriado.
        If (Me.NoEdicaoObjeto = TipoEdicao.Alterando) Then
            NoCheckSumBanco = dal._obterNoCheckSum(Me.BDados, Me.DtFeriado)

            If (Not NoCheckSumBanco = Me.NoCheckSum) Then
                cols.Add(New BriviLio.Valor.ExceptionValidacaoVO("DtFeriado", _
                                                         "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temErro = True
            End If
        End If

        ' Checked in every mode. With a checksum error as well, both messages go into the same
        ' exception.
        If (Me.DtFeriado = Nothing) Then
            cols.Add(New BriviLio.Valor.ExceptionValidacaoVO("DtFeriado", "Obrigatório"))
            temErro = True
        End If

        ' The message includes DtFeriado as text, and the collected errors travel with the
        ' exception.
        If (temErro) Then Throw New BriviLio.Valor.ErroValidacaoException(String.Format("Erro na validação da Feriado {0}", Me.DtFeriado.ToString), Nothing, cols)
    End Sub

#End Region

End Class
