' Keeps one GrupoTributacaoPIS record in memory with its code, name, sync flag and three numeric
' codes (NoCstEntrada, NoCstSaida, NoNaturezaReceita), and persists it through a data-access
' object created by FabricaDeDados for each call. _consultar loads the row for the current key and
' clears the update flag. _salvar routes to _incluir or _alterar by edit mode, or checks for an
' existing key, and _excluir deletes by key. Both write paths run _validar first, which requires a
' nonzero code and, when altering, a checksum matching the stored row. _alterar also re-reads the
' row through a copy and writes only when a compared field differs.
Imports BriviLio.Valor.DAL
Imports System.Data.Common

Public Class GrupoTributacaoPISBO

#Region "Propriedades Private"

    Private _cdGrupoTributacaoPIS As Int32
    Private _icSincronizado As Boolean
    Private _nmGrupoTributacaoPIS As String
    Private _noCstEntrada As Int32
    Private _noCstSaida As Int32
    Private _noNaturezaReceita As Int32
    ''' <summary>
    ''' Set only from the database by _consultar. _validar compares it with the stored value when
    ''' altering, and its setter leaves the update flag untouched.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Chosen by the caller before _salvar. Incluindo and Alterando force a path, and any other
    ''' value lets the key's existence decide.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' True while synchronising. _validar then performs no checks at all.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Starts False, because Nothing for a Boolean is False. Tracked setters raise it and
    ''' _consultar clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer

#End Region

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades Públicas"


    Public Property CdGrupoTributacaoPIS As Int32
        Get
            Return _cdGrupoTributacaoPIS
        End Get
        Set(ByVal pValor As Int32)
            ' The flag rises only when the value really changes. The setters for NoCheckSum,
            ' NoEdicaoObjeto and IcSincronizando never raise it.
            If _cdGrupoTributacaoPIS <> pValor Then
                _cdGrupoTributacaoPIS = pValor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal pValor As Boolean)
            If _icSincronizado <> pValor Then
                _icSincronizado = pValor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmGrupoTributacaoPIS As String
        Get
            Return _nmGrupoTributacaoPIS
        End Get
        Set(ByVal pValor As String)
            ' Nothing and an empty string compare equal under VB string rules, so such a swap is
            ' not a change.
            If _nmGrupoTributacaoPIS <> pValor Then
                _nmGrupoTributacaoPIS = pValor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCstEntrada As Int32
        Get
            Return _noCstEntrada
        End Get
        Set(ByVal pValor As Int32)
            ' Same change-tracking rule as the other data setters. Setting 0 over 0 does nothing.
            If _noCstEntrada <> pValor Then
                _noCstEntrada = pValor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCstSaida As Int32
        Get
            Return _noCstSaida
        End Get
        Set(ByVal pValor As Int32)
            If _noCstSaida <> pValor Then
                _noCstSaida = pValor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoNaturezaReceita As Int32
        Get
            Return _noNaturezaReceita
        End Get
        Set(ByVal pValor As Int32)
            If _noNaturezaReceita <> pValor Then
                _noNaturezaReceita = pValor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal pValor As Int32)
            _noCheckSum = pValor
        End Set
    End Property
    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal pValor As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = pValor
        End Set
    End Property
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal pValor As Boolean)
            _icSincronizando = pValor
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Puts every data field back to 0, an empty string or False. The update flag, edit mode, sync
    ''' flag and BDados are left as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdGrupoTributacaoPIS = Nothing
        _icSincronizado = Nothing
        _nmGrupoTributacaoPIS = String.Empty
        _noCstEntrada = Nothing
        _noCstSaida = Nothing
        _noNaturezaReceita = Nothing
        _noCheckSum = Nothing
    End Sub


''' <summary>
''' Reports whether a tracked setter changed a value since construction or the last _consultar.
''' </summary>
Public Function FoiAtualizado() As Boolean
    Return _icFoiAtualizado
End Function


Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    _BDados = BDados
End Sub

    ''' <summary>
    ''' Efetua a consulta de um objeto GrupoTributacaoPIS existente
    ''' </summary>
    Friend Sub _consultar()

        ' The code is an Int32, so Nothing here means 0. A record with code 0 cannot be queried.
        If Me.CdGrupoTributacaoPIS = Nothing Then
            Throw New Exception("Erro na consulta da GrupoTributacaoPIS, não foi informado o código para pesquisa")
        End If
        Dim DAL As IGrupoTributacaoPISDAL = FabricaDeDados.FabricarGrupoTributacaoPISDAL()
        Dim dataReader As DbDataReader = Nothing
        Try

            dataReader = DAL._consultar(Me.BDados, Me.CdGrupoTributacaoPIS)
            ' At most one row is consumed. With no row, the properties are not overwritten, yet
            ' the update flag is still cleared below.
            If dataReader.Read Then
                If dataReader("Cd_GrupoTributacaoPIS") IsNot DBNull.Value Then
                    ' Each column is copied through its property setter. DBNull becomes 0, False
                    ' or an empty string, matching Limpar.
                    Me.CdGrupoTributacaoPIS = dataReader("Cd_GrupoTributacaoPIS")
                Else
                    Me.CdGrupoTributacaoPIS = Nothing
                End If
                If dataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = dataReader("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If dataReader("Nm_GrupoTributacaoPIS") IsNot DBNull.Value Then
                    Me.NmGrupoTributacaoPIS = dataReader("Nm_GrupoTributacaoPIS")
                Else
                    Me.NmGrupoTributacaoPIS = String.Empty
                End If
                If dataReader("No_CstEntrada") IsNot DBNull.Value Then
                    Me.NoCstEntrada = dataReader("No_CstEntrada")
                Else
                    Me.NoCstEntrada = Nothing
                End If
                If dataReader("No_CstSaida") IsNot DBNull.Value Then
                    Me.NoCstSaida = dataReader("No_CstSaida")
                Else
                    Me.NoCstSaida = Nothing
                End If
                If dataReader("No_NaturezaReceita") IsNot DBNull.Value Then
                    Me.NoNaturezaReceita = dataReader("No_NaturezaReceita")
                Else
                    Me.NoNaturezaReceita = Nothing
                End If
                If dataReader("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = dataReader("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If
            End If
            ' Clearing after the setters ran means a fresh load never counts as an edit, even if
            ' every value differed from before.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader whether the read succeeded or threw.
            If dataReader IsNot Nothing Then
                dataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Efetua o Salvamento (seja inclusão ou alteração) de um objeto GrupoTributacaoPIS no banco de dados.
    ''' </summary>
    Friend Sub _salvar()

        Try
            ' With Incluindo or Alterando the choice is fixed. Otherwise _existe on the key picks
            ' the path, and in that case _validar does not compare checksums because the mode is
            ' not Alterando.
            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterando Then
                _alterar()
            Else
                Dim DAL As IGrupoTributacaoPISDAL = FabricaDeDados.FabricarGrupoTributacaoPISDAL()
                If (DAL._existe(Me.BDados, Me.CdGrupoTributacaoPIS)) Then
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
    ''' Efetua a inclusão de um objeto GrupoTributacaoPIS
    ''' </summary>
    Friend Function _incluir() As Int32

        Try

            Dim DAL As IGrupoTributacaoPISDAL = FabricaDeDados.FabricarGrupoTributacaoPISDAL()
            ' The object is validated before the insert is sent, so validation errors stop the
            ' insert.
            Me._validar()
            DAL._incluir(Me.BDados, Me)


        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Efetua a alteração de um objeto GrupoTributacaoPIS
    ''' </summary>
    Friend Function _alterar()

        Try

            Me._validar()
            Dim DAL As IGrupoTributacaoPISDAL = FabricaDeDados.FabricarGrupoTributacaoPISDAL()
            ' Compares with a fresh copy of the stored row. When they match, the data layer is not
            ' called at all.
            If _registroFoiAlterado() Then
                DAL._alterar(Me.BDados, Me)
            End If


        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Efetua a exclusão de um objeto GrupoTributacaoPIS
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim DAL As IGrupoTributacaoPISDAL = FabricaDeDados.FabricarGrupoTributacaoPISDAL()
            DAL._excluir(Me.BDados, Me.CdGrupoTributacaoPIS)


        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Verifica se o registro foi alterado
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' The copy reuses BDados and the key; its _consultar replaces the copied values with the
        ' stored ones. A missing row leaves the copy equal to this object, so no update is sent.
        Dim objTempGrupoTributacaoPIS As GrupoTributacaoPISBO = _clonarObjeto()
        objTempGrupoTributacaoPIS._consultar()

        Return Not (_objetoEIgual(objTempGrupoTributacaoPIS))

    End Function

    ''' <summary>
    ''' Copies the key, the sync flag, the name and the three numeric codes, which are exactly the
    ''' fields _objetoEIgual tests. NoCheckSum and NoEdicaoObjeto are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As GrupoTributacaoPISBO
        Dim GrupoTributacaoPIS As New GrupoTributacaoPISBO(Me.BDados)
        With GrupoTributacaoPIS
            .CdGrupoTributacaoPIS = Me.CdGrupoTributacaoPIS
            .IcSincronizado = Me.IcSincronizado
            .NmGrupoTributacaoPIS = Me.NmGrupoTributacaoPIS
            .NoCstEntrada = Me.NoCstEntrada
            .NoCstSaida = Me.NoCstSaida
            .NoNaturezaReceita = Me.NoNaturezaReceita
        End With

        Return GrupoTributacaoPIS

    End Function

    ''' <summary>
    ''' Verifica se os dados de dois objetos GrupoTributacaoPIS são iguais
    ''' </summary>
    Friend Function _objetoEIgual(ByVal GrupoTributacaoPISBO As GrupoTributacaoPISBO) As Boolean

        ' Stops at the first differing field. Example: the stored NoCstSaida is 50 and this object
        ' holds 51, so the method returns False and _alterar writes.
        With GrupoTributacaoPISBO
            If .CdGrupoTributacaoPIS <> CdGrupoTributacaoPIS Then
                Return False
            End If
            If .IcSincronizado <> IcSincronizado Then
                Return False
            End If
            If .NmGrupoTributacaoPIS <> NmGrupoTributacaoPIS Then
                Return False
            End If
            If .NoCstEntrada <> NoCstEntrada Then
                Return False
            End If
            If .NoCstSaida <> NoCstSaida Then
                Return False
            End If
            If .NoNaturezaReceita <> NoNaturezaReceita Then
                Return False
            End If
        End With

        Return True

    End Function

    ''' <summary>
    ''' Consulta as chaves do GrupoTributacaoPIS
    ''' </summary>
    Private Function _consultarIdentificadorGrupoTributacaoPIS(ByRef dal As IGrupoTributacaoPISDAL) As Int32
        ' Returns whatever the data layer reports for the current database. No property is set.
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Efetua a validação do objeto
    ''' </summary>
    Private Sub _validar()


        Dim DAL As IGrupoTributacaoPISDAL = FabricaDeDados.FabricarGrupoTributacaoPISDAL()
        Dim listaErros As New List(Of ExceptionValidacaoVO)
        Dim possuiErro As Boolean = False

        ' Synchronisation bypasses every rule below, including the required code.
        If IcSincronizando Then
            Exit Sub
        End If

        ' Only in Alterando mode is the stored checksum fetched. Example: loaded with 7, the row
        ' now holds 8, so the edit is refused and a new query is needed.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
            Dim CheckSum = DAL._obterNoCheckSum(Me.BDados, CdGrupoTributacaoPIS)
            If CheckSum <> Me.NoCheckSum Then
                listaErros.Add(New ExceptionValidacaoVO("CdGrupoTributacaoPIS", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                possuiErro = True
            End If
        End If

        ' A code of 0 counts as missing. This error is added next to any checksum error, so both
        ' appear in the same exception.
        If Me.CdGrupoTributacaoPIS = Nothing Then
            listaErros.Add(New ExceptionValidacaoVO("CdGrupoTributacaoPIS", "Obrigatório"))
            possuiErro = True
        End If

        ' One ErroValidacaoException carries the whole list. Its message ends with the code as
        ' text, for example "0" when the code is missing.
        If possuiErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Grupo Tributação PIS {0}", Me.CdGrupoTributacaoPIS.ToString), Nothing, listaErros)
        End If

    End Sub

#End Region

End Class
