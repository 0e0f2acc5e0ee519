''' <summary>
''' Holds one record keyed by CdTipoContaAPagar and reads, inserts, updates and deletes it through
''' the ITipoContaAPagarDAL that FabricaDeDados builds, handing each DAL call the BancoDeDados set
''' by the constructor or DefinirBDados. The code, description and IcSincronizado setters raise
''' _icFoiAtualizado only on a real change, and _consultar clears that flag after copying a row in.
''' _salvar picks insert or update from NoEdicaoObjeto, or from a DAL existence check for the code
''' when the mode is anything else. Both paths run _validar first, and it compares the NoCheckSum
''' read at load time with the stored one while editing. An update writes only when a freshly
''' queried copy of the row differs from this object.
''' </summary>
Public Class TipoContaAPagarBO

    ''' <summary>
    ''' Key for every DAL call; Int32 Nothing is 0, so 0 is what _consultar and _validar reject as
    ''' not informed.
    ''' </summary>
    Dim _cdTipoContaAPagar As Int32
    Dim _dsContaAPagar As String
    Dim _icSincronizado As Boolean
    ''' <summary>
    ''' Filled by _consultar and compared with the stored value in _validar while editing; its
    ''' setter never raises _icFoiAtualizado.
    ''' </summary>
    Dim _noCheckSum As Int32
    Dim _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any check.
    ''' </summary>
    Dim _icSincronizando As Boolean

    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Starts False; raised by the three data setters, cleared at the end of _consultar, and left
    ''' untouched by Limpar.
    ''' </summary>
    Dim _icFoiAtualizado As New Boolean
    Dim _idConexaoCarregada As Int32

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdTipoContaAPagar() As Int32
        Set(ByVal pCdTipoContaAPagar As Int32)
            ' Comparing first keeps the flag down when the same code is assigned again, e.g. 7
            ' over 7.
            If _cdTipoContaAPagar <> pCdTipoContaAPagar Then
                _cdTipoContaAPagar = pCdTipoContaAPagar
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdTipoContaAPagar
        End Get
    End Property

    Public Property DsContaAPagar() As String
        Set(ByVal pDsContaAPagar As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so swapping one for
            ' the other is not a change.
            If _dsContaAPagar <> pDsContaAPagar Then
                _dsContaAPagar = pDsContaAPagar
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _dsContaAPagar
        End Get
    End Property

    Public Property IcSincronizado() As Boolean
        Set(ByVal pIcSincronizado As Boolean)
            If _icSincronizado <> pIcSincronizado Then
                _icSincronizado = pIcSincronizado
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _icSincronizado
        End Get
    End Property

    Public Property NoCheckSum() As Int32
        Set(ByVal pNoCheckSum As Int32)
            _noCheckSum = pNoCheckSum
        End Set
        Get
            Return _noCheckSum
        End Get
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Set(ByVal pNoEdicaoObjeto As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = pNoEdicaoObjeto
        End Set
        Get
            Return _noEdicaoObjeto
        End Get
    End Property

    Public Property IcSincronizando() As Boolean
        Set(ByVal pIcSincronizando As Boolean)
            _icSincronizando = pIcSincronizando
        End Set
        Get
            Return _icSincronizando
        End Get
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public Sub Limpar()
        ' Writes fields directly, bypassing the setters, so FoiAtualizado, NoEdicaoObjeto and
        ' BDados keep their values; Nothing gives 0 and False.
        _cdTipoContaAPagar = Nothing
        _dsContaAPagar = String.Empty
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Code 0 throws here before any DAL is built.
        If CdTipoContaAPagar = Nothing Then
            Throw New Exception("Erro na consulta da TipoContaAPagar, não foi informado o código para pesquisa")
        End If

        Dim dal As ITipoContaAPagarDAL = FabricaDeDados.FabricarTipoContaAPagarDAL()
        Dim reader As Data.Common.DbDataReader = Nothing

        Try
            reader = dal._consultar(BDados, CdTipoContaAPagar)
            ' Only the first row is read; with no row the properties keep their current values and
            ' the flag is still cleared.
            If reader.Read() Then
                If reader("Cd_TipoContaAPagar") IsNot DBNull.Value Then
                    ' Each DBNull column falls back to 0, False or String.Empty through the
                    ' setter.
                    CdTipoContaAPagar = CType(reader("Cd_TipoContaAPagar"), Int32)
                Else
                    CdTipoContaAPagar = Nothing
                End If
                If reader("Ds_ContaAPagar") IsNot DBNull.Value Then
                    DsContaAPagar = CType(reader("Ds_ContaAPagar"), String)
                Else
                    DsContaAPagar = String.Empty
                End If
                If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = CType(reader("Ic_Sincronizado"), Boolean)
                Else
                    IcSincronizado = Nothing
                End If
                If reader("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CType(reader("No_CheckSum"), Int32)
                Else
                    NoCheckSum = Nothing
                End If
            End If

            ' Cleared last because the setters above raise it whenever a loaded value differs from
            ' what the object held.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then
                ' Closing in Finally releases the reader whether the copy succeeded or a
                ' conversion threw.
                reader.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Editando Then
                _alterar()
            Else
                ' Any other mode lets the existence of the code in the database decide between
                ' update and insert.
                Dim dal = FabricaDeDados.FabricarTipoContaAPagarDAL()

                If dal._existe(BDados, CdTipoContaAPagar) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try
            Dim dal = FabricaDeDados.FabricarTipoContaAPagarDAL()

            _validar()

            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Runs before the comparison, so a stale NoCheckSum is reported even when nothing
            ' differs.
            _validar()

            Dim dal = FabricaDeDados.FabricarTipoContaAPagarDAL()

            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal = FabricaDeDados.FabricarTipoContaAPagarDAL()

            ' Deletes by code with no validation or mode check.
            dal._excluir(BDados, CdTipoContaAPagar)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone starts with this object's values and _consultar overwrites them with the
        ' stored row; if no row comes back it keeps the copied values, compares equal, and
        ' _alterar skips the write.
        Dim TipoContaAPagarConsulta As TipoContaAPagarBO = _clonarObjeto()

        TipoContaAPagarConsulta._consultar()

        Return Not _objetoEIgual(TipoContaAPagarConsulta)
    End Function

    Friend Function _clonarObjeto() As TipoContaAPagarBO
        Dim ObjetoClone As New TipoContaAPagarBO(BDados)

        With ObjetoClone
            .CdTipoContaAPagar = CdTipoContaAPagar
            .DsContaAPagar = DsContaAPagar
            .IcSincronizado = IcSincronizado
        End With

        Return ObjetoClone
    End Function

    ''' <summary>
    ''' Only code, description and IcSincronizado are compared; NoCheckSum and the modes are
    ''' ignored.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal TipoContaAPagarBO As TipoContaAPagarBO) As Boolean
        With TipoContaAPagarBO

            If .CdTipoContaAPagar <> CdTipoContaAPagar Then
                Return False
            End If
            If .DsContaAPagar <> DsContaAPagar Then
                Return False
            End If
            If .IcSincronizado <> IcSincronizado Then
                Return False
            End If
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorTipoContaAPagar(ByRef dal As ITipoContaAPagarDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim dal = FabricaDeDados.FabricarTipoContaAPagarDAL()

        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        If IcSincronizando Then Return

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Editando Then
            ' Example: NoCheckSum 17 read earlier against 18 now stored adds this error.
            If dal._obterNoCheckSum(BDados, CdTipoContaAPagar) <> NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("CdTipoContaAPagar", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If
        ' Errors are collected, so a stale edit with code 0 throws once carrying two entries.
        If CdTipoContaAPagar = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdTipoContaAPagar", "Obrigatório"))
            existeErro = True
        End If

        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Conta A Pagar {0}", CdTipoContaAPagar.ToString()), Nothing, erros)
        End If
    End Sub
End Class
