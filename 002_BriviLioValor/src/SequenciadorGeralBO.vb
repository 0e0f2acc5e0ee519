' Holds one sequence counter keyed by the attribute name NmAtributo and tracks whether its data
' changed since the last load. Load, save and delete go through the ISequenciadorGeralDAL that
' FabricaDeDados builds, on the connection kept in _BDados. _consultar fills IcSincronizado,
' NmAtributo, NoSequencial and NoCheckSum from the first returned row and clears the change flag.
' _salvar chooses insert or update from NoEdicaoObjeto, or asks the DAL whether the name exists
' when neither mode is set. Writes go through _validar first, and an update is sent only when a
' fresh reload of the same name differs from the current values.
Imports System.Xml.Serialization
Imports System.ServiceModel
Imports BriviLio.Valor.Comum


''' <summary>
''' Classe de controle da Entidade SequenciadorGeral.
''' </summary>
Public Class SequenciadorGeralBO

    Dim _icSincronizado As Boolean
    ''' <summary>
    ''' The only key: the lookup, existence, checksum and delete calls here pass this name alone.
    ''' </summary>
    Dim _nmAtributo As String
    Dim _noSequencial As Integer
    Dim _noCheckSum As Integer
    Dim _noEdicaoObjeto As Enumerador.TipoEdicao
    Dim _icSincronizando As Boolean
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Starts False. The IcSincronizado, NmAtributo and NoSequencial setters turn it on when the
    ''' value really changes, and only the end of _consultar clears it.
    ''' </summary>
    Dim _icFoiAtualizado As New Boolean
    Dim _idConexaoCarregada As Integer

    ''' <summary>
    ''' Inicializa uma nova instância da classe <see cref="SequenciadorGeralBO" />.
    ''' </summary>
    ''' <param name="BDados">The bados.</param>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados

    End Sub

#Region "Propriedades"

    ''' <summary>
    ''' Gets or sets the ic sincronizado.
    ''' </summary>
    ''' <value>
    ''' The ic sincronizado.
    ''' </value>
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

    ''' <summary>
    ''' Gets or sets the nm atributo.
    ''' </summary>
    ''' <value>
    ''' The nm atributo.
    ''' </value>
    Public Property NmAtributo() As String
        Get
            Return _nmAtributo
        End Get
        Set(ByVal value As String)
            ' Visual Basic string rules make Nothing equal to an empty string here, so replacing
            ' one with the other is not counted as a change.
            If _nmAtributo <> value Then
                _nmAtributo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the no sequencial.
    ''' </summary>
    ''' <value>
    ''' The no sequencial.
    ''' </value>
    Public Property NoSequencial() As Integer
        Get
            Return _noSequencial
        End Get
        Set(ByVal value As Integer)
            If _noSequencial <> value Then
                _noSequencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the no check sum.
    ''' </summary>
    ''' <value>
    ''' The no check sum.
    ''' </value>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Set without touching the change flag, so loading a checksum is not counted as an
            ' edit.
            _noCheckSum = value
        End Set
    End Property


    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property


    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property


    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Limpar valores do objeto
    ''' </summary>
    Public Sub Limpar()

        ' Assigns the fields directly, bypassing the setters, so the change flag, edit mode, sync
        ' flag and connection stay as they were.
        _icSincronizado = Nothing
        _nmAtributo = String.Empty
        _noSequencial = Nothing
        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' Foi atualizado.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean

        Return _icFoiAtualizado

    End Function

    ''' <summary>
    ''' Defini a Conexão com o Banco de dados.
    ''' </summary>
    ''' <param name="BDados">The bados.</param>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados

    End Sub

    ''' <summary>
    ''' Consutar do SequenciadorGeral.
    ''' </summary>
    Friend Sub _consultar()

        ' Nothing also equals String.Empty in this comparison, so an unset name throws before the
        ' DAL is created.
        If NmAtributo = String.Empty Then
            Throw New Exception("Erro na consulta da SequenciadorGeral, não foi informado o código para pesquisa")
        End If

        Dim cmd As ISequenciadorGeralDAL = FabricaDeDados.FabricarSequenciadorGeralDAL()

        Dim dr As Common.DbDataReader = Nothing

        Try

            dr = cmd._consultar(BDados, NmAtributo)
            ' Only the first row is used. With no row, the properties keep their values, but the
            ' flag is still cleared below.
            If (dr.Read()) Then


             If Not dr("Ic_Sincronizado") Is System.DBNull.Value Then
                 IcSincronizado = dr("Ic_Sincronizado")
             Else
                 IcSincronizado = Nothing
             End If

             If Not dr("Nm_Atributo") Is System.DBNull.Value Then
                 NmAtributo = dr("Nm_Atributo")
             Else
                 NmAtributo = String.Empty
             End If

             If Not dr("No_Sequencial") Is System.DBNull.Value Then
                 NoSequencial = dr("No_Sequencial")
             Else
                 NoSequencial = Nothing
             End If

                If Not dr("No_CheckSum") Is System.DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If

            End If

            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader whether the mapping succeeded or threw.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Preparar e chamar Incluir/Alterar
    ''' </summary>
    Friend Sub _salvar()

        Try

            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()

            ElseIf (NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar) Then
                _alterar()

            Else
                Dim cmd As ISequenciadorGeralDAL = FabricaDeDados.FabricarSequenciadorGeralDAL()

                ' Neither mode is set here, so whether the name exists decides between update and
                ' insert. The _validar that follows then skips the checksum test.
                If (cmd._existe(BDados, NmAtributo)) Then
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
    ''' Incluir do SequenciadorGeral.
    ''' </summary>
    Friend Function _incluir() As Integer

        ' No number is generated here, so NmAtributo must already be filled for _validar to pass.
        ' No value is assigned to the result, so callers receive 0.
        Try
            Dim cmd As ISequenciadorGeralDAL = FabricaDeDados.FabricarSequenciadorGeralDAL()

            _validar()

            cmd._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Alterar do SequenciadorGeral.
    ''' </summary>
    Friend Function _alterar()

        Try
            _validar()

            Dim cmd As ISequenciadorGeralDAL = FabricaDeDados.FabricarSequenciadorGeralDAL()

            ' Sends the update only when the stored row differs. The function has no declared type
            ' and returns Nothing either way.
            If (_registroFoiAlterado()) Then
                cmd._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Excluir do SequenciadorGeral.
    ''' </summary>
    Friend Sub _excluir()

        Try
            Dim cmd As ISequenciadorGeralDAL = FabricaDeDados.FabricarSequenciadorGeralDAL()
            cmd._excluir(BDados, NmAtributo)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Método responsável por verificar se o registro foi alterado
    ''' </summary>
    ''' <returns>booleano</returns>
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone carries the name, so its _consultar reloads the stored row. If none exists,
        ' the copied values remain and the comparison reports no change.
        Dim OBJTemp As SequenciadorGeralBO = _clonarObjeto()
        OBJTemp._consultar()

        Return Not _objetoEIgual(OBJTemp)

    End Function

    ''' <summary>
    ''' Método responsável por clonar um objeto para verificação de alteração
    ''' </summary>
    ''' <returns>Objeto Clonado</returns>
    Friend Function _clonarObjeto() As SequenciadorGeralBO

        ' Copies the three data properties. NoCheckSum and the edit settings are neither copied
        ' nor compared.
        Dim OBJClone As New SequenciadorGeralBO(BDados)

        With OBJClone
           .IcSincronizado = IcSincronizado
           .NmAtributo = NmAtributo
           .NoSequencial = NoSequencial
        End With

        Return OBJClone

    End Function

    ''' <summary>
    ''' Método responsável por verificar se o objeto enviado é igual a ele mesmo
    ''' </summary>
    ''' <returns>booleano</returns>
    Friend Function _objetoEIgual(ByVal SequenciadorGeralBO As SequenciadorGeralBO) As Boolean


        With SequenciadorGeralBO
            ' Example: with NoSequencial 41 stored and 42 in memory, the chain is False and the
            ' method returns False, which _registroFoiAlterado turns into an update.
            If Not ( _
               .IcSincronizado = IcSincronizado AndAlso _
               .NmAtributo = NmAtributo AndAlso _
               .NoSequencial = NoSequencial) Then
                Return False
            End If
        End With

        Return True

    End Function

    ''' <summary>
    ''' Consultar Identificador do SequenciadorGeral.
    ''' </summary>
    Private Function _consultarIdentificadorSequenciadorGeral(ByRef dal As ISequenciadorGeralDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Validar a SequenciadorGeral.
    ''' </summary>
    Private Sub _validar()

        Dim cmd As ISequenciadorGeralDAL = FabricaDeDados.FabricarSequenciadorGeralDAL()

        Dim exs As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        ' Objects being synchronized skip both the checksum test and the required-name test.
        If IcSincronizando Then Exit Sub


        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' Refuses an Alterar save when the checksum stored for this name differs from the one
            ' loaded. Example: loaded 3 and stored 4.
            If cmd._obterNoCheckSum(BDados, NmAtributo) <> NoCheckSum Then
                exs.Add(New ExceptionValidacaoVO("NmAtributo", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        ' Failures are collected first and then thrown together in one ErroValidacaoException
        ' whose message includes the name.
        If NmAtributo = String.Empty Then
            exs.Add(New ExceptionValidacaoVO("NmAtributo", "Obrigatório"))
            erro = True
        End If

        If erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Sequenciador Geral {0}", NmAtributo), Nothing, exs)
        End If

    End Sub

End Class
