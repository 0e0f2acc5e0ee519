' Holds one Tarefa record made of a description, a title, an id and a checksum. It persists the
' record through the ITarefaDAL that FabricaDeDados provides, using the BancoDeDados set at
' construction or later. _consultar fills the object by IdTarefa and records the stored checksum,
' _salvar sends it to _incluir or _alterar from NoEdicaoObjeto or from whether the row exists, and
' _excluir deletes by id. Both write paths run _validar, which requires an id and a title and, in
' Alterar mode, rejects the save when the stored checksum no longer matches the one loaded.
' _alterar then writes only if a fresh read differs from the object in description, title or id.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class TarefaBO
#Region "Atributos"

    Private _conexao As DbConnection

    Private _dsTarefa As String

    Private _dsTituloTarefa As String

    Private _idTarefa As Integer

    Private _noCheckSum As Integer

    Private _noEdicaoObjeto As Enumerador.TipoEdicao

    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
#End Region

#Region "Propriedade"
    '		Propriedade: DsTarefa

    Public Property DsTarefa As String
        Get
            Return Me._dsTarefa
        End Get
        Set(ByVal value As String)
            If Me._dsTarefa = value Then Exit Property
            Me._dsTarefa = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    '		Propriedade: DsTituloTarefa

    Public Property DsTituloTarefa As String
        Get
            Return Me._dsTituloTarefa
        End Get
        Set(ByVal value As String)
            ' String equality treats Nothing and "" alike, so assigning "" to a title that was
            ' never set is ignored and raises no flag.
            If Me._dsTituloTarefa = value Then Exit Property
            Me._dsTituloTarefa = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    '		Propriedade: IdTarefa

    Public Property IdTarefa As Integer
        Get
            Return Me._idTarefa
        End Get
        Set(ByVal value As Integer)
            If Me._idTarefa = value Then Exit Property
            Me._idTarefa = value
            Me._icFoiAtualizado = True
        End Set
    End Property

    '		Propriedade: No_CheckSum

    Public Property NoCheckSum As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' The caller or _consultar sets this value without raising the changed flag, and in
            ' Alterar mode _validar compares it with the stored checksum.
            Me._noCheckSum = value
        End Set
    End Property

    '		Propriedade: NoEdicaoObjeto

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    '		Propriedade: Conexão com o banco

    Public Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
        Set(ByVal value As BancoDeDados)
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

        ' Fields are written directly, so clearing does not raise the changed flag; the id and the
        ' checksum become 0.
        Me._dsTarefa = String.Empty
        Me._dsTituloTarefa = String.Empty
        Me._idTarefa = Nothing
        Me._noCheckSum = Nothing

    End Sub

#End Region

#Region "Metodos DAO"

    Private _icFoiAtualizado As Boolean = Nothing

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' An id of 0 counts as not informed, so the call fails here before any database access.
        If Me.IdTarefa = Nothing Then
            Throw New Exception("Erro na consulta da Tarefa, não foi informado o código para pesquisa")
        End If

        Dim TarefaDAL As ITarefaDAL
        TarefaDAL = FabricaDeDados.FabricarTarefaDAL

        Dim Rst As DbDataReader = Nothing

        Try

            'Pesquisa o regir utilizando o DAL
            Rst = TarefaDAL._consultar(Me._BDados, Me.IdTarefa, "", "")

            'Efetua o preenchimento do objeto de dados com os valores do objeto de acesso a dados
            If Rst.Read Then
                If Not Rst("DsTarefa") Is DBNull.Value Then
                    Me.DsTarefa = Rst("DsTarefa")
                Else
                    Me.DsTarefa = String.Empty
                End If
                If Not Rst("DsTituloTarefa") Is DBNull.Value Then
                    Me.DsTituloTarefa = Rst("DsTituloTarefa")
                Else
                    Me.DsTituloTarefa = String.Empty
                End If
                If Not Rst("IdTarefa") Is DBNull.Value Then
                    Me.IdTarefa = Rst("IdTarefa")
                Else
                    Me.IdTarefa = Nothing
                End If
                If Not Rst("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = Rst("No_CheckSum")
                Else
                    ' A null checksum becomes 0, and _validar later compares that 0 with the
                    ' stored value.
                    Me.NoCheckSum = 0
                End If
            End If

            'Define o objeto como sendo não alterado
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on failure; it stays Nothing if the DAL call
            ' threw first.
            If Not Rst Is Nothing Then
                Rst.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()

        Try
            'Efetua a chamada do metodo de salvar de acordo com a ação do usuário neste objeto
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                ' With no explicit mode, the existence of the row chooses the path. NoEdicaoObjeto
                ' stays unchanged, so _validar does not run the checksum comparison on an update
                ' reached this way.
                Dim Dal As ITarefaDAL
                Dal = FabricaDeDados.FabricarTarefaDAL
                If Dal._existe(Me._BDados, Me.IdTarefa) Then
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
            Dim TarefaDAL As ITarefaDAL
            TarefaDAL = FabricaDeDados.FabricarTarefaDAL
            ' An id of 0 is replaced by the next number from the DAL before validation, so the
            ' required-id check in _validar fails only if that number is 0.
            If Me.IdTarefa = 0 Then Me.IdTarefa = Me._consultarIdentificadorTarefa(TarefaDAL)

            '			Efetua a validacao dos dados
            Me._validar()

            '			Inclui os registros no banco de dados
            TarefaDAL._incluir(Me._BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
        Return Me.IdTarefa
    End Function

    Friend Function _alterar()

        Try
            '			Efetua a validacao dos dados
            Me._validar()

            '			Obtem o objeto de acesso a dados
            Dim TarefaDAL As ITarefaDAL
            TarefaDAL = FabricaDeDados.FabricarTarefaDAL

            '			Verifica se o registro foi alterado
            If Me._registroFoiAlterado Then

                '				Altera os registros no banco de dados
                TarefaDAL._alterar(Me._BDados, Me)

            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim TarefaDAL As ITarefaDAL
            TarefaDAL = FabricaDeDados.FabricarTarefaDAL

            TarefaDAL._excluir(Me._BDados, Me.IdTarefa)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        Dim OBJ As TarefaBO

        ' The clone carries the current values and is then refilled from the database by id, so
        ' any difference in description, title or id marks the record as changed.
        OBJ = Me._clonarObjeto
        OBJ._consultar()

        Return Not Me._objetoEIgual(OBJ)

    End Function

    Friend Function _clonarObjeto() As TarefaBO
        Dim ObjetoCopia As TarefaBO

        ObjetoCopia = New TarefaBO(Me._BDados)
        With ObjetoCopia
            .DsTarefa = Me.DsTarefa
            .DsTituloTarefa = Me.DsTituloTarefa
            .IdTarefa = Me.IdTarefa

        End With

        Return ObjetoCopia

    End Function

    Friend Function _objetoEIgual(ByVal TarefaBO As TarefaBO) As Boolean

        With TarefaBO
            If Not .DsTarefa = Me.DsTarefa Then
                Return False
            End If
            If Not .DsTituloTarefa = Me.DsTituloTarefa Then
                Return False
            End If
            If Not .IdTarefa = Me.IdTarefa Then
                Return False
            End If

        End With

        Return True

    End Function

    Private Function _consultarIdentificadorTarefa(ByRef dal As ITarefaDAL) As Integer

        Return dal._consultarIdentificador(Me._BDados)

    End Function

    Private Sub _validar()

        Dim objDAL As ITarefaDAL

        objDAL = FabricaDeDados.FabricarTarefaDAL

        Dim ex As List(Of ExceptionValidacaoVO)
        ex = New List(Of ExceptionValidacaoVO)()

        Dim isErroValidacao As Boolean = False

        ' The checksum held since the last load must equal the one now stored. Example: the object
        ' loaded 5 and storage now holds 6, so an error is added against IdTarefa.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            If objDAL._obterNoCheckSum(Me._BDados, Me.IdTarefa) <> Me.NoCheckSum Then
                ex.Add(New ExceptionValidacaoVO("IdTarefa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                isErroValidacao = True
            End If
        End If
        ' Every failing rule is collected before the throw, so one ErroValidacaoException can
        ' carry several entries, such as a stale checksum and a missing title together.
        If Me.IdTarefa = Nothing Then
            ex.Add(New ExceptionValidacaoVO("IdTarefa", "Obrigatório"))
            isErroValidacao = True
        End If
        ' Under VB string equality, String.Empty also matches Nothing, so an unset title fails
        ' this check.
        If Me.DsTituloTarefa = String.Empty Then
            ex.Add(New ExceptionValidacaoVO("DsTituloTarefa", "Obrigatório"))
            isErroValidacao = True
        End If
        If isErroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdTarefa.ToString), Nothing, ex)
        End If

    End Sub
#End Region
End Class
