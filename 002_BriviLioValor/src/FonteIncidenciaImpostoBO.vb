' Holds one tax incidence source record (code, name, priority, checksum) and loads, validates,
' saves and deletes it through a DAL from FabricaDeDados, passing the stored BancoDeDados handle
' on every call. The setters for code, name and priority raise a changed flag only when the value
' really differs, and _consultar clears that flag after loading. _salvar picks insert or update
' from NoEdicaoObjeto, or from an existence check when neither mode is set. Updates are checked
' against the stored checksum and are skipped when a freshly read clone matches the in-memory
' fields.
Imports System.Data.Common

Public class FonteIncidenciaImpostoBO

#Region "Atributos"


Private _conexao As DbConnection

Private _cdFonteIncidenciaImposto As Integer
Private _nmFonteIncidenciaImposto As String
Private _noPrioridade As Integer
Private _noCheckSum As Integer
Private _noEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
Private _icSincronizando As Boolean
Private _BDados As Valor.Comum.BancoDeDados
''' <summary>
''' Only the code, name and priority setters set this, and only _consultar resets it; Limpar leaves
''' it as it is.
''' </summary>
Private _icFoiAtualizado As Boolean = False

#End Region

#Region "Propriedades"

Friend Sub New(ByRef BDados As BancoDeDados)
    _BDados = BDados
End Sub

Public Property CdFonteIncidenciaImposto As Integer
    Get
        Return Me._cdFonteIncidenciaImposto
    End Get
    Set(value As Integer)
        If _cdFonteIncidenciaImposto <> value Then
            _cdFonteIncidenciaImposto = value
            _icFoiAtualizado = True
        End If
    End Set
End Property
Public Property NmFonteIncidenciaImposto As String
    Get
        Return Me._nmFonteIncidenciaImposto
    End Get
    Set(value As String)
        ' VB string comparison treats Nothing and an empty string as equal, so assigning
        ' String.Empty to a Nothing name does not mark the record as changed.
        If _nmFonteIncidenciaImposto <> value Then
            _nmFonteIncidenciaImposto = value
            _icFoiAtualizado = True
        End If
    End Set
End Property
Public Property NoPrioridade As Integer
    Get
        Return Me._noPrioridade
    End Get
    Set(value As Integer)
        If _noPrioridade <> value Then
            _noPrioridade = value
            _icFoiAtualizado = True
        End If
    End Set
End Property
''' <summary>
''' This setter does not raise the changed flag, because the checksum is a concurrency token read
''' from the database, not user data.
''' </summary>
Public Property NoCheckSum As Integer
    Get
        Return Me._noCheckSum
    End Get
    Set(value As Integer)
        _noCheckSum = value
    End Set
End Property
Public Property NoEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
    Get
        Return Me._noEdicaoObjeto
    End Get
    Set(value As Valor.Comum.Enumerador.TipoEdicao)
        Me._noEdicaoObjeto = value
    End Set
End Property
Public Property IcSincronizando As Boolean
    Get
        Return Me._icSincronizando
    End Get
    Set(value As Boolean)
        Me._icSincronizando = value
    End Set
End Property
Public ReadOnly Property BDados As Valor.Comum.BancoDeDados
    Get
        Return _BDados
    End Get
End Property

#End Region

#Region "Metodos"

''' <summary>
''' Clears only the data fields; the edit mode, the sync flag, the database handle and the changed
''' flag keep their values.
''' </summary>
Public Sub Limpar()

    _cdFonteIncidenciaImposto = 0
    _nmFonteIncidenciaImposto = String.Empty
    _noPrioridade = 0
    _noCheckSum = 0

End Sub

Public Function FoiAtualizado() As Boolean
    Return _icFoiAtualizado
End Function

''' <summary>
''' Replaces the handle that every later DAL call in this object uses.
''' </summary>
Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    _BDados = BDados
End Sub

Friend Sub _consultar()

    ' An Integer compared with Nothing is compared with 0, so this throws whenever the code is 0.
    If Not Me.CdFonteIncidenciaImposto <> Nothing Then
        Throw New Exception("Erro na consulta da FonteIncidenciaImposto, não foi informado o código para pesquisa")
    End If
    Dim FonteIncidenciaImpostoDAL = FabricaDeDados.FabricarFonteIncidenciaImpostoDAL()
    Dim dr As DbDataReader = Nothing
    Try
        ' Only the code is given; the name and numeric arguments are passed as empty and zero.
        dr = FonteIncidenciaImpostoDAL._consultar(BDados, Me.CdFonteIncidenciaImposto, "", 0)
        ' When no row comes back, the properties keep their current values.
        If dr.Read Then

            If dr("Cd_FonteIncidenciaImposto") IsNot DBNull.Value Then
               Me.CdFonteIncidenciaImposto = CInt(dr("Cd_FonteIncidenciaImposto"))
            Else
                Me.CdFonteIncidenciaImposto = 0
            End If
            If dr("Nm_FonteIncidenciaImposto") IsNot DBNull.Value Then
               Me.NmFonteIncidenciaImposto = CStr(dr("Nm_FonteIncidenciaImposto"))
            Else
                Me.NmFonteIncidenciaImposto = String.Empty
            End If
            If dr("No_Prioridade") IsNot DBNull.Value Then
               Me.NoPrioridade = CInt(dr("No_Prioridade"))
            Else
                Me.NoPrioridade = 0
            End If
            If dr("No_CheckSum") IsNot DBNull.Value Then
               Me.NoCheckSum = CInt(dr("No_CheckSum"))
            Else
                Me.NoCheckSum = 0
            End If

        End If
        ' Runs even when no row was read, so loaded values never count as pending edits.
        _icFoiAtualizado = False
    Catch ex As Exception
        Throw ex
    Finally
        ' The reader is closed on both the success path and the error path.
        If dr IsNot Nothing Then
            dr.Close()
        End If
    End Try
End Sub

Friend Sub _salvar()

    Try
        If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Incluir Then
            Me._incluir()
        ElseIf Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
            Me._alterar()
        Else
            ' With no explicit mode, the existence of the code in the database decides between
            ' update and insert.
            Dim FonteIncidenciaImpostoDAL = FabricaDeDados.FabricarFonteIncidenciaImpostoDAL()
            Dim existe As Boolean = FonteIncidenciaImpostoDAL._existe(BDados,Me.CdFonteIncidenciaImposto)
            If existe Then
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
        Dim FonteIncidenciaImpostoDAL = FabricaDeDados.FabricarFonteIncidenciaImpostoDAL()
        'Não passível de inclusao se os dados forem invalidos
        Me._validar()

        FonteIncidenciaImpostoDAL._incluir(BDados, Me)

    Catch ex As Exception
        Throw ex
    End Try


End Function

Friend Function _alterar()

    Try
        Me._validar()
        Dim FonteIncidenciaImpostoDAL = FabricaDeDados.FabricarFonteIncidenciaImpostoDAL()
        ' The update is sent only when the stored code, name or priority differ from this object;
        ' a checksum-only difference sends nothing.
        If Me._registroFoiAlterado() Then
            FonteIncidenciaImpostoDAL._alterar(BDados, Me)
        End If
    Catch ex As Exception
        Throw ex
    End Try
End Function

Friend Sub _excluir()

    Try
        Dim FonteIncidenciaImpostoDAL = FabricaDeDados.FabricarFonteIncidenciaImpostoDAL()
        FonteIncidenciaImpostoDAL._excluir(bDados,Me.CdFonteIncidenciaImposto)
    Catch ex As Exception
        Throw ex
    End Try

End Sub

''' <summary>
''' The clone starts with this object's values and _consultar overwrites them from the database. If
''' no row exists, the clone keeps these values and compares equal, so no update is sent. A code of
''' 0 makes the clone's query throw.
''' </summary>
Friend Function _registroFoiAlterado() As Boolean

    Dim FonteIncidenciaImpostoSql = Me._clonarObjeto
    FonteIncidenciaImpostoSql._consultar()
    Return Not Me._objetoEIgual(FonteIncidenciaImpostoSql)
End Function

''' <summary>
''' Copies only code, name and priority and shares the same database handle; the checksum and edit
''' mode stay at their defaults.
''' </summary>
Friend Function _clonarObjeto() As FonteIncidenciaImpostoBO

    Dim _FonteIncidenciaImpostoBO As New FonteIncidenciaImpostoBO(bDados)

    With _FonteIncidenciaImpostoBO
        .CdFonteIncidenciaImposto = Me.CdFonteIncidenciaImposto
        .NmFonteIncidenciaImposto    = Me.NmFonteIncidenciaImposto
        .NoPrioridade    = Me.NoPrioridade
    End With

    Return _FonteIncidenciaImpostoBO

End Function
''' <summary>
''' Compares the same three fields the clone carries; the checksum is not compared.
''' </summary>
Friend Function _objetoEIgual(FonteIncidenciaImpostoBO As FonteIncidenciaImpostoBO) As Boolean

    With FonteIncidenciaImpostoBO
        If .CdFonteIncidenciaImposto <> Me.CdFonteIncidenciaImposto Then Return False
        If .NmFonteIncidenciaImposto <> Me.NmFonteIncidenciaImposto Then Return False
        If .NoPrioridade <> Me.NoPrioridade Then Return False
    End With

    _objetoEIgual = True

End Function

Private Function _consultarIdentificadorFonteIncidenciaImposto(ByRef dal As IFonteIncidenciaImpostoDAL) As Integer

    Return dal._consultarIdentificador(BDados)

End Function

Private Sub _validar()

    Dim FonteIncidenciaImpostoDAL = FabricaDeDados.FabricarFonteIncidenciaImpostoDAL()
    'Lista de Exception
    Dim listaDeExcecao As New List(Of ExceptionValidacaoVO)
    'Flag de Validação
    Dim temErro As Boolean = False

    ' In sync mode every check is skipped, including the checksum check.
    If Me.IcSincronizando Then
        Exit Sub
    End If

    Dim noCheckSumBanco As Integer
    ' The check runs only in Alterar mode. For example, a record loaded with checksum 5 whose row
    ' now holds 6 is rejected. When _salvar reaches _alterar through the existence check, the mode
    ' is not Alterar, so this step does not run.
    If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
        'Verifica se o dado já foi atualizado
        noCheckSumBanco = FonteIncidenciaImpostoDAL._obterNoCheckSum(bDados,Me.CdFonteIncidenciaImposto)
        If noCheckSumBanco <> Me.NoCheckSum Then
            listaDeExcecao.Add(New ExceptionValidacaoVO("CdFonteIncidenciaImposto", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            temErro = True
        End If
    End If

    'Se contiver algum erro na validação, levanta uma exceção
    If temErro Then
        ' The message carries the record code, and the list holds one entry for each failed rule.
        Throw New ErroValidacaoException(String.Format("Erro na validação da {0}",Me.CdFonteIncidenciaImposto.ToString), Nothing, listaDeExcecao)
    End If

End Sub

#End Region

End Class
