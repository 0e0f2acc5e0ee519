' Represents one TarefaBD record and persists it through the BancoDeDados it holds. The record has
' an id, a description, a title, a completion date and flag, an IdBD value, a nickname and a task
' type. Reads and the existence check in _salvar build a TarefaBDDALSqlServer directly, while
' inserts, updates, deletes and id numbering use the ITarefaBDDAL from FabricaDeDados. _salvar
' chooses between _incluir and _alterar from NoEdicaoObjeto or, when that is neither, from whether
' the row exists. _alterar reloads a clone through _consultar and writes only if one of the seven
' compared fields differs, while setters raise a changed flag that _consultar clears after
' filling.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class TarefaBDBO

#Region "Atributos"

    Private _TarefaBDDAL As TarefaBDDALSqlServer
    ''' <summary>
    ''' Creates the SQL Server data-access object on the first call and returns that same instance
    ''' afterwards; the persistence methods below create their own instances instead of using this
    ''' one.
    ''' </summary>
    Public Function TarefaBDDAL() As TarefaBDDALSqlServer
        If _TarefaBDDAL Is Nothing Then
            _TarefaBDDAL = New TarefaBDDALSqlServer
        End If
        Return _TarefaBDDAL
    End Function

    Private _idTarefaBD As Integer

    Private _dsTarefaBD As String

    Private _dsTituloTarefaBD As String

    Private _dtConclusao As DateTime

    Private _icConcluido As Boolean

    Private _idBD As Integer

    Private _NmApelido As String

    Private _noTipoTarefa As Integer

    Private _noCheckSum As Integer

    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao

    Private _BDados As BancoDeDados
#End Region

#Region "Propriedade"
    '		Propriedade: IdTarefaBD

    Public Property IdTarefaBD As Integer
        Get
            Return Me._idTarefaBD
        End Get
        Set(ByVal value As Integer)
            ' The setters store a value and raise the flag only on a real change, so reassigning
            ' the same value keeps FoiAtualizado False.
            If Me._idTarefaBD = value Then Exit Property
            Me._idTarefaBD = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    '		Propriedade: DsTarefaBD

    Public Property DsTarefaBD As String
        Get
            Return Me._dsTarefaBD
        End Get
        Set(ByVal value As String)
            ' Nothing and an empty string compare equal here, so switching between them does not
            ' count as a change.
            If Me._dsTarefaBD = value Then Exit Property
            Me._dsTarefaBD = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    '		Propriedade: DsTituloTarefaBD

    Public Property DsTituloTarefaBD As String
        Get
            Return Me._dsTituloTarefaBD
        End Get
        Set(ByVal value As String)
            If Me._dsTituloTarefaBD = value Then Exit Property
            Me._dsTituloTarefaBD = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    '		Propriedade: DtConclusao

    Public Property DtConclusao As DateTime
        Get
            Return Me._dtConclusao
        End Get
        Set(ByVal value As DateTime)
            ' Nothing becomes DateTime.MinValue for a DateTime, so clearing a date that was never
            ' set is a no-op and raises no flag.
            If Me._dtConclusao = value Then Exit Property
            Me._dtConclusao = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    '		Propriedade: IcConcluido

    Public Property IcConcluido As Boolean
        Get
            Return Me._icConcluido
        End Get
        Set(ByVal value As Boolean)
            If Me._icConcluido = value Then Exit Property
            Me._icConcluido = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    '		Propriedade: IdBD

    Public Property IdBD As Integer
        Get
            Return Me._idBD
        End Get
        Set(ByVal value As Integer)
            If Me._idBD = value Then Exit Property
            Me._idBD = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    '		Propriedade: NmApelido

    Public Property NmApelido As String
        Get
            Return Me._NmApelido
        End Get
        Set(ByVal value As String)
            If Me._NmApelido = value Then Exit Property
            Me._NmApelido = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    '		Propriedade: NoTipoTarefa

    Public Property NoTipoTarefa As Integer
        Get
            Return Me._noTipoTarefa
        End Get
        Set(ByVal value As Integer)
            If Me._noTipoTarefa = value Then Exit Property
            Me._noTipoTarefa = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    '		Propriedade: No_CheckSum

    Public Property NoCheckSum As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' The checksum setter never raises the changed flag.
            Me._noCheckSum = value
        End Set
    End Property

    '		Propriedade: NoEdicaoObjeto

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    '		Propriedade: Conexão com o banco

    Public Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
        Set(ByVal value As BancoDeDados)
            ' Replaces the database context that every later persistence call in this class uses,
            ' as DefinirBDados also does.
            Me._BDados = value
        End Set
    End Property
#End Region

#Region "Includes"
    '		Inclui os metodos de persistencia BO

    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Metodos de Classe"
    '		Limpa conteudo da classe

    Public Sub Limpar()

        ' Fields are written directly, so clearing leaves the changed flag untouched; Nothing
        ' becomes 0, False and DateTime.MinValue for the numeric, Boolean and date fields.
        Me._idTarefaBD = Nothing
        Me._dsTarefaBD = String.Empty
        Me._dsTituloTarefaBD = String.Empty
        Me._dtConclusao = Nothing
        Me._icConcluido = Nothing
        Me._idBD = Nothing

    End Sub

#End Region

#Region "Metodos DAO"

    ''' <summary>
    ''' Changed flag. Every property setter except NoCheckSum, NoEdicaoObjeto and BDados raises it,
    ''' and the end of _consultar lowers it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' An id of 0 counts as not informed, so the lookup is refused before it touches the
        ' database.
        If Me.IdTarefaBD = Nothing Then
            Throw New Exception("Erro na consulta da TarefaBD, não foi informado o código para pesquisa")
        End If

        Dim TarefaBDDAL As New TarefaBDDALSqlServer
        Dim Rst As DbDataReader = Nothing

        Try

            'Pesquisa o regir utilizando o DAL
            Rst = TarefaBDDAL._consultar(Me._BDados, Me.IdTarefaBD, DateTime.MinValue, -1, 0, 0)

            'Efetua o preenchimento do objeto de dados com os valores do objeto de acesso a dados
            If Rst.Read Then

                If Not Rst("IdTarefaBD") Is DBNull.Value Then
                    Me.IdTarefaBD = Rst("IdTarefaBD")
                Else
                    Me.IdTarefaBD = Nothing
                End If


                If Not Rst("DsTarefaBD") Is DBNull.Value Then
                    Me.DsTarefaBD = Rst("DsTarefaBD")
                Else
                    Me.DsTarefaBD = String.Empty
                End If


                If Not Rst("DsTituloTarefaBD") Is DBNull.Value Then
                    Me.DsTituloTarefaBD = Rst("DsTituloTarefaBD")
                Else
                    Me.DsTituloTarefaBD = String.Empty
                End If


                ' A null completion date is stored as Nothing, that is DateTime.MinValue, and a
                ' null IcConcluido is stored as False, so afterwards a null cannot be told apart
                ' from those defaults.
                If Not Rst("DtConclusao") Is DBNull.Value Then
                    Me.DtConclusao = Rst("DtConclusao")
                Else
                    Me.DtConclusao = Nothing
                End If


                If Not Rst("IcConcluido") Is DBNull.Value Then
                    Me.IcConcluido = Rst("IcConcluido")
                Else
                    Me.IcConcluido = Nothing
                End If


                If Not Rst("IdBD") Is DBNull.Value Then
                    Me.IdBD = Rst("IdBD")
                Else
                    Me.IdBD = Nothing
                End If


                If Not Rst("NmApelido") Is DBNull.Value Then
                    Me.NmApelido = Rst("NmApelido")
                Else
                    Me.NmApelido = String.Empty
                End If

                If Not Rst("NoTipoTarefa") Is DBNull.Value Then
                    Me.NoTipoTarefa = Rst("NoTipoTarefa")
                Else
                    Me.NoTipoTarefa = Nothing
                End If

                If Not Rst("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = Rst("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If

            'Define o objeto como sendo não alterado
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on failure; it stays Nothing if the DAL call
            ' threw before returning.
            If Not Rst Is Nothing Then
                Rst.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()

        Try
            'Efetua a chamada do metodo de salvar de acordo com a ação do usuário neste objeto
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                ' Neither Incluir nor Alterar was requested, so whether IdTarefaBD exists in the
                ' database decides between update and insert.
                Dim Dal As TarefaBDDALSqlServer
                Dal = New TarefaBDDALSqlServer
                If Dal._existe(Me._BDados, Me.IdTarefaBD) Then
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
            Dim TarefaBDDAL As ITarefaBDDAL
            TarefaBDDAL = FabricaDeDados.FabricarTarefaBDDAL

            '			Chama o metodo para obter a numeração automatica
            If Me.IdTarefaBD = Nothing Then
                Me.IdTarefaBD = Me._consultarIdentificadorTarefaBD(TarefaBDDAL)
            End If

            '			Efetua a validacao dos dados
            Me._validar()

            '			Inclui os registros no banco de dados
            TarefaBDDAL._incluir(Me._BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return Me.IdTarefaBD

    End Function

    Friend Function _alterar()

        Try
            '			Efetua a validacao dos dados
            Me._validar()

            '			Obtem o objeto de acesso a dados
            Dim TarefaBDDAL As ITarefaBDDAL
            TarefaBDDAL = FabricaDeDados.FabricarTarefaBDDAL

            '			Verifica se o registro foi alterado
            If Me._registroFoiAlterado Then

                '				Altera os registros no banco de dados
                TarefaBDDAL._alterar(Me._BDados, Me)

            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return Me.IdTarefaBD

    End Function

    Friend Sub _excluir()
        Try
            Dim TarefaBDDAL As ITarefaBDDAL
            TarefaBDDAL = FabricaDeDados.FabricarTarefaBDDAL

            TarefaBDDAL._excluir(Me._BDados, Me.IdTarefaBD)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        '		Verifica se existe alteração no objeto comparando com sua base de dados
        '		Obtem uma copia do objeto sem as alterações feitas
        Dim OBJ As TarefaBDBO
        ' The clone first takes this object's values and is then refilled from the database by id.
        ' If no row is found, the clone keeps those values, the two compare equal, and no update
        ' follows. Example: IcConcluido is True here and False in storage, so the clone ends with
        ' False and the result is True.
        OBJ = Me._clonarObjeto
        '		Obtem o objeto da base de dados para comparar com a copia
        OBJ._consultar()

        Return Not Me._objetoEIgual(OBJ)

    End Function

    Friend Function _clonarObjeto() As TarefaBDBO
        '		Clona o objeto
        Dim ObjetoCopia As TarefaBDBO

        ObjetoCopia = New TarefaBDBO(Me._BDados)
        With ObjetoCopia
            ' NmApelido and NoCheckSum are not copied, and _objetoEIgual does not check them
            ' either, so a change to the nickname alone does not make _registroFoiAlterado return
            ' True.
            .IdTarefaBD = Me.IdTarefaBD
            .DsTarefaBD = Me.DsTarefaBD
            .DsTituloTarefaBD = Me.DsTituloTarefaBD
            .DtConclusao = Me.DtConclusao
            .IcConcluido = Me.IcConcluido
            .IdBD = Me.IdBD
            .NoTipoTarefa = Me.NoTipoTarefa

        End With

        Return ObjetoCopia

    End Function

    Friend Function _objetoEIgual(ByVal TarefaBDBO As TarefaBDBO) As Boolean
        '		Verifica se o objeto comparado é igual a este
        '		Caso exista alguma diferença retorna Falso
        With TarefaBDBO
            If Not .IdTarefaBD = Me.IdTarefaBD Then
                Return False
            End If
            If Not .DsTarefaBD = Me.DsTarefaBD Then
                Return False
            End If
            If Not .DsTituloTarefaBD = Me.DsTituloTarefaBD Then
                Return False
            End If
            ' DateTime equality compares the full value, so a stored date that differs only in the
            ' time of day still counts as a change.
            If Not .DtConclusao = Me.DtConclusao Then
                Return False
            End If
            If Not .IcConcluido = Me.IcConcluido Then
                Return False
            End If
            If Not .IdBD = Me.IdBD Then
                Return False
            End If
            If Not .NoTipoTarefa = Me.NoTipoTarefa Then
                Return False
            End If

        End With

        Return True

    End Function

    Private Function _consultarIdentificadorTarefaBD(ByRef dal As ITarefaBDDAL) As Integer

        Return dal._consultarIdentificador(Me._BDados)

    End Function

    Private Sub _validar()
        Dim ex As List(Of ExceptionValidacaoVO)
        ex = New List(Of ExceptionValidacaoVO)()

        Dim isErroValidacao As Boolean = False

        If isErroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdTarefaBD.ToString), Nothing, ex)
        End If

    End Sub
#End Region
End Class
