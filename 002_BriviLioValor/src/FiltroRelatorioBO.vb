' Business object for one report-filter record (code, description, name, sync flag, checksum) that
' tracks its own edits and loads, saves and deletes itself through an IFiltroRelatorioDAL obtained
' from FabricaDeDados, always passing the BancoDeDados it holds. _salvar picks insert or update
' from NoEdicaoObjeto, falling back to an existence check on the code. _incluir fills in a new
' identifier when the code is 0. _alterar writes only after cloning itself, re-reading the stored
' row into the clone and finding a difference. A BancoDeDados must be supplied through the
' constructor or DefinirBDados before any database method runs.
Imports System
Imports BriviLio.Valor.Comum.Enumerador

Public Class FiltroRelatorioBO

    ' Atributos privados
    Private _cdFiltroRelatorio As Integer
    Private _dsFiltroRelatorio As String
    Private _icSincronizado As Boolean
    Private _nmFiltroRelatorio As String

    ''' <summary>
    ''' Checksum, edit mode and the syncing flag are not tracked: their setters never raise
    ''' _icFoiAtualizado.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    ' Banco de dados
    Private _BDados As BancoDeDados
    ' Autom?tico
    Private _icFoiAtualizado As Boolean = False
    

    ' Construtor
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub


    ' Estado dos atributos do objeto
    Public Property CdFiltroRelatorio() As Integer
        Get
            Return Me._cdFiltroRelatorio
        End Get

        Set(ByVal value As Integer)
            ' Assigning the same value leaves the dirty flag alone; the next three setters follow
            ' the same rule.
            If Me._cdFiltroRelatorio <> value Then
                Me._cdFiltroRelatorio = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsFiltroRelatorio() As String
        Get
            Return Me._dsFiltroRelatorio
        End Get

        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so switching between
            ' them does not mark the object as changed.
            If Me._dsFiltroRelatorio <> value Then
                Me._dsFiltroRelatorio = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get

        Set(ByVal value As Boolean)
            If Me._icSincronizado <> value Then
                Me._icSincronizado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFiltroRelatorio() As String
        Get
            Return Me._nmFiltroRelatorio
        End Get

        Set(ByVal value As String)
            If Me._nmFiltroRelatorio <> value Then
                Me._nmFiltroRelatorio = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return Me._noCheckSum
        End Get

        Set(ByVal value As Integer)
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get

        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    
    ' Métodos

    ' Limpar atributos do objeto (seta todos atributos para valores vazios)
    Public Sub Limpar()
        Me._cdFiltroRelatorio = Nothing
        Me._dsFiltroRelatorio = String.Empty
        Me._icSincronizado = Nothing
        Me._nmFiltroRelatorio = String.Empty
        Me._noCheckSum = Nothing
    End Sub

    ' Verifica se o objeto foi atualizado
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ' Define um banco de dados para o objeto
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
    
    ' Recupera os dados do objeto FiltroRelatorio a partir do banco de dados
    Friend Sub _consultar()

        ' The code is the lookup key; 0 (also what Nothing gives) means "not informed".
        If (Me.CdFiltroRelatorio = 0) Then
            Throw New Exception("Erro na consulta da FiltroRelatorio, não foi informado o código para pesquisa")
        End If

        Dim FiltroRelatorioDAL As IFiltroRelatorioDAL = FabricaDeDados.FabricarFiltroRelatorioDAL
        Dim FiltroRelatorio As Common.DbDataReader = Nothing
        Try

            ' Only the code is used as a filter; the two extra arguments are passed empty.
            FiltroRelatorio = FiltroRelatorioDAL._consultar(BDados,Me.CdFiltroRelatorio,"","")

            ' Only the first row is read. If no row comes back, every field keeps its previous
            ' value, yet the dirty flag is still cleared below.
            If FiltroRelatorio.Read Then
                ' Each DB NULL is mapped to the type's empty value: 0, False or String.Empty.
                If FiltroRelatorio.Item("Cd_FiltroRelatorio") Is DBNull.Value Then
                    Me.CdFiltroRelatorio = Nothing
                Else
                    Me.CdFiltroRelatorio = FiltroRelatorio.Item("Cd_FiltroRelatorio")
                End If
                If FiltroRelatorio.Item("Ds_FiltroRelatorio") Is DBNull.Value Then
                    Me.DsFiltroRelatorio = String.Empty
                Else
                    Me.DsFiltroRelatorio = FiltroRelatorio.Item("Ds_FiltroRelatorio")
                End If
                If FiltroRelatorio.Item("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = Nothing
                Else
                    Me.IcSincronizado = FiltroRelatorio.Item("Ic_Sincronizado")
                End If
                If FiltroRelatorio.Item("Nm_FiltroRelatorio") Is DBNull.Value Then
                    Me.NmFiltroRelatorio = String.Empty
                Else
                    Me.NmFiltroRelatorio = FiltroRelatorio.Item("Nm_FiltroRelatorio")
                End If
                If FiltroRelatorio.Item("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = Nothing
                Else
                    Me.NoCheckSum = FiltroRelatorio.Item("No_CheckSum")
                End If
            End If
            ' The setters above raised the dirty flag while loading; clearing it here makes a
            ' freshly loaded object count as unchanged.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on success and on failure alike; it is still Nothing if the DAL
            ' call itself threw.
            If FiltroRelatorio IsNot Nothing Then
                FiltroRelatorio.Close()
            End If

        End Try
    End Sub
    
    ''' <summary>
    ''' An explicit Incluir or Alterar mode is trusted as given. Any other mode asks the DAL whether
    ''' the code already exists and updates or inserts accordingly.
    ''' </summary>
    Friend Sub _salvar()
        Try

            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then
                Me._incluir()

            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
                Me._alterar()

            Else
                Dim filtroRelatorioDAL As IFiltroRelatorioDAL = FabricaDeDados.FabricarFiltroRelatorioDAL
                If filtroRelatorioDAL._existe(Me.BDados,Me.CdFiltroRelatorio) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ' Incluir
    Friend Function _incluir() As Integer
        Try
            Dim FiltroRelatorioDAL As IFiltroRelatorioDAL = FabricaDeDados.FabricarFiltroRelatorioDAL

            ' Pega o valor autoincremento da Primary Key
            If Me.CdFiltroRelatorio = Nothing Then
                ' A code of 0 is treated as unset and replaced with the next identifier from the
                ' DAL before validation and insert, so the DAL receives the object with its code
                ' already filled.
                Me.CdFiltroRelatorio = Me._consultarIdentificadorFiltroRelatorio(FiltroRelatorioDAL)
            End If
            ' Validar
            Me._validar()

            FiltroRelatorioDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ' Alterar
    Friend Function _alterar()
        Try

            ' Validar
            Me._validar()

            Dim FiltroRelatorioDAL As IFiltroRelatorioDAL = FabricaDeDados.FabricarFiltroRelatorioDAL
            ' Skips the database write when the stored row already matches the four compared
            ' fields.
            If Me._registroFoiAlterado() Then
                FiltroRelatorioDAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ' Excluir
    Friend Sub _excluir()

        Try

            Dim FiltroRelatorioDAL As IFiltroRelatorioDAL = FabricaDeDados.FabricarFiltroRelatorioDAL
            ' Deletion is keyed by the code alone; the other fields are not consulted.
            FiltroRelatorioDAL._excluir(BDados, Me.CdFiltroRelatorio)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ' Verificar se o registro foi alterado
    Friend Function _registroFoiAlterado() As Boolean
        ' Compares the in-memory state with what is stored now, without touching this object's own
        ' fields or dirty flag.
        Dim FiltroRelatorioBOAuxiliar As FiltroRelatorioBO

        ' Consultar FiltroRelatorio (registro do banco de dados) 
        FiltroRelatorioBOAuxiliar = Me._clonarObjeto
        FiltroRelatorioBOAuxiliar._consultar()

        Return Not Me._objetoEIgual(FiltroRelatorioBOAuxiliar)
    End Function

    ' Clonar o objeto
    Friend Function _clonarObjeto() As FiltroRelatorioBO
        ' The clone shares this object's BancoDeDados. Checksum and edit mode are not copied.
        Dim FiltroRelatorioBOClone As New FiltroRelatorioBO(Me.BDados)
        With FiltroRelatorioBOClone
            .CdFiltroRelatorio = Me.CdFiltroRelatorio
            .DsFiltroRelatorio = Me.DsFiltroRelatorio
            .IcSincronizado = Me.IcSincronizado
            .NmFiltroRelatorio = Me.NmFiltroRelatorio
        End With

        Return FiltroRelatorioBOClone

    End Function

    ' Verificar igualdade com outro objeto
    Friend Function _objetoEIgual(ByVal FiltroRelatorioBO As FiltroRelatorioBO) As Boolean

        ' Compares code, description, sync flag and name only; NoCheckSum is ignored, so a
        ' checksum-only difference counts as equal.
        With FiltroRelatorioBO

            If .CdFiltroRelatorio <> Me.CdFiltroRelatorio Then
                Return False
            End If
            If .DsFiltroRelatorio <> Me.DsFiltroRelatorio Then
                Return False
            End If
            If .IcSincronizado <> Me.IcSincronizado Then
                Return False
            End If
            If .NmFiltroRelatorio <> Me.NmFiltroRelatorio Then
                Return False
            End If

        End With

        Return True
    End Function

    ''' <summary>
    ''' Thin wrapper so _incluir reads the new key on this object's database.
    ''' </summary>
    Private Function _consultarIdentificadorFiltroRelatorio(ByRef dal As IFiltroRelatorioDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ' Validacao lógica do Objeto
    Private Sub _validar()
        Dim FiltroRelatorioDAL As IFiltroRelatorioDAL = FabricaDeDados.FabricarFiltroRelatorioDAL
        Dim excecoes As New List(Of ExceptionValidacaoVO)
        Dim houveRetorno = False
        ' While the object is being synchronized, validation is skipped entirely.
        If (Me.IcSincronizando = True) Then
            Return
        End If

        If houveRetorno Then
            ' The message embeds the code; for code 7 it reads "Erro na validação da 7", with the
            ' collected excecoes list attached.
            Throw New Valor.ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdFiltroRelatorio.ToString), Nothing, excecoes)
        End If
    End Sub

End Class
