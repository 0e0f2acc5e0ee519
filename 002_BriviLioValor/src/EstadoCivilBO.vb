' Loads, saves and deletes one civil-status record identified by the Byte CdEstadoCivil, using a
' DAL that FabricaDeDados builds on each call. _salvar dispatches on NoEdicaoObjeto to _incluir or
' _alterar, or otherwise uses an existence check to choose. Both run _validar, which requires a
' non-zero code and, on edits, a NoCheckSum matching the stored one. _alterar writes only when
' _registroFoiAlterado finds that a clone reloaded through _consultar differs from this object.
' The setters of the three data properties raise a change flag that _consultar clears.
Imports BriviLio.Valor.Controlador.Fabrica
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador

Public Class EstadoCivilBO

#Region "Atributos"

    Private _cdEstadoCivil As Byte
    Private _icSincronizado As Boolean
    Private _nmEstadoCivil As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean


    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Raised by the setters of CdEstadoCivil, IcSincronizado and NmEstadoCivil on a real change,
    ''' and cleared only at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#End Region

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)

        _BDados = BDados

    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' A Byte key covers 0 to 255. Both _consultar and _validar treat 0 as "not informed".
    ''' </summary>
    Public Property CdEstadoCivil() As Byte
        Get
            Return _cdEstadoCivil
        End Get
        Set(ByVal value As Byte)
            If _cdEstadoCivil <> value _
            Then
                _cdEstadoCivil = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value _
            Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstadoCivil() As String
        Get
            Return _nmEstadoCivil
        End Get
        Set(ByVal value As String)
            ' Nothing and String.Empty compare equal in VB, so swapping one for the other does not
            ' raise the flag.
            If _nmEstadoCivil <> value _
            Then
                _nmEstadoCivil = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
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

#Region "Métodos"

    ''' <summary>
    ''' Nothing assigned to the Byte and Integer fields yields 0. The setters are bypassed, so
    ''' FoiAtualizado is unchanged.
    ''' </summary>
    Public Sub Limpar()

        _cdEstadoCivil = Nothing

        _icSincronizado = False

        _nmEstadoCivil = String.Empty

        _noCheckSum = Nothing

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

#End Region

#Region "Metodos da BDados"

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region


#Region "Metodos de persistência com o banco de dados"
    Friend Sub _consultar()

        ' Example: a new object has CdEstadoCivil 0 and throws here without contacting the
        ' database.
        If (CdEstadoCivil = 0) _
        Then
            Throw New Exception("Erro na consulta da EstadoCivil, não foi informado o código para pesquisa")
        End If

        Dim _dal As IEstadoCivilDAL = FabricaDeDados.FabricarEstadoCivilDAL()

        Dim oDr As System.Data.Common.DbDataReader = Nothing

        Try

            oDr = _dal._consultar(BDados, CdEstadoCivil)

            If oDr.Read() _
            Then
                If Not oDr("Cd_EstadoCivil") Is DBNull.Value _
                Then
                    ' The reader value is converted implicitly to Byte, so a stored code above 255
                    ' would raise an OverflowException.
                    CdEstadoCivil = oDr("Cd_EstadoCivil")
                Else
                    CdEstadoCivil = Nothing
                End If

                If Not oDr("Ic_Sincronizado") Is DBNull.Value _
                Then
                    IcSincronizado = oDr("Ic_Sincronizado")
                Else
                    ' Nothing converted to Boolean is False, so a NULL column reads as not
                    ' synchronised.
                    IcSincronizado = Nothing
                End If

                If Not oDr("Nm_EstadoCivil") Is DBNull.Value _
                Then
                    NmEstadoCivil = oDr("Nm_EstadoCivil")
                Else
                    NmEstadoCivil = String.Empty
                End If


                If Not oDr("No_CheckSum") Is DBNull.Value _
                Then
                    NoCheckSum = oDr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If

            ' Cleared after the copy, so a freshly loaded object reports no change even though its
            ' setters ran.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex

        Finally
            ' Closes the reader on both success and failure. oDr is still Nothing when the DAL
            ' call failed.
            If Not oDr Is Nothing _
            Then
                oDr.Close()

            End If
        End Try

    End Sub

    Friend Sub _salvar()

        Try

            If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir _
            Then
                _incluir()

            ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar _
            Then
                _alterar()

            Else

                'Tenta buscar dados da EstadoCivilBO pois é possível que o objeto nao tenha sido carregado.
                'E tambem para saber se é inclusão ou alteração.

                Dim _dal As IEstadoCivilDAL = FabricaDeDados.FabricarEstadoCivilDAL()

                ' In this path NoEdicaoObjeto is not Alterar, so _validar checks only the
                ' mandatory code, not the checksum.
                If _dal._existe(BDados, CdEstadoCivil) _
                Then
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
    ''' Validation runs first, so a code of 0 stops the insert with an ErroValidacaoException before
    ''' the DAL is called.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            Dim _dal As IEstadoCivilDAL = FabricaDeDados.FabricarEstadoCivilDAL()

            'Valida o objeto
            _validar()

            _dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    Friend Function _alterar()

        Try
            'Valida o objeto
            _validar()

            Dim _dal As IEstadoCivilDAL = FabricaDeDados.FabricarEstadoCivilDAL()


            ' Only a real difference from the stored row leads to the DAL update.
            If _registroFoiAlterado _
            Then
                _dal._alterar(BDados, Me)

            End If

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    Friend Sub _excluir()

        Try

            Dim _dal As IEstadoCivilDAL = FabricaDeDados.FabricarEstadoCivilDAL()

            _dal._excluir(BDados, CdEstadoCivil)


        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' The clone keeps its key, so _consultar replaces its data with the stored values. A missing
    ''' row leaves the clone equal to this object, which gives False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        'Carrega objeto original do banco
        Dim objOriginal As EstadoCivilBO = _clonarObjeto()

        objOriginal._consultar()

        Return Not _objetoEIgual(objOriginal)

    End Function


#End Region


#Region "Metodos privados da classe"
    ''' <summary>
    ''' Copies only the three compared fields. NoCheckSum and the edit modes keep their defaults,
    ''' and the clone shares BDados.
    ''' </summary>
    Friend Function _clonarObjeto() As EstadoCivilBO

        Dim obj As New EstadoCivilBO(BDados)

        With obj
            .CdEstadoCivil = CdEstadoCivil
            .IcSincronizado = IcSincronizado
            .NmEstadoCivil = NmEstadoCivil            
        End With

        Return obj

    End Function

    ''' <summary>
    ''' NoCheckSum is not compared, so a checksum difference alone does not count as a change.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal EstadoCivilBO As EstadoCivilBO) As Boolean

        With EstadoCivilBO
            If .CdEstadoCivil <> CdEstadoCivil _
            Then
                Return False
            End If

            If .IcSincronizado <> IcSincronizado _
            Then
                Return False
            End If

            If .NmEstadoCivil <> NmEstadoCivil _
            Then
                Return False
            End If

        End With

        Return True

    End Function

    Private Function _consultarIdentificadorEstadoCivil(ByRef dal As IEstadoCivilDAL) As Integer

        Return dal._consultarIdentificador(BDados)

    End Function

    Private Sub _validar()

        Dim _dal As IEstadoCivilDAL = FabricaDeDados.FabricarEstadoCivilDAL()

        Dim _exceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim _retorno As Boolean = False

        ' Synchronisation skips every check, including the mandatory code.
        If IcSincronizando Then Return


        If (NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar) _
        Then

            ' Example: loaded checksum 12 with stored checksum 13 adds the "desatualizado" entry
            ' and sets _retorno.
            If (_dal._obterNoCheckSum(BDados, CdEstadoCivil) <> NoCheckSum) _
            Then
                _exceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdEstadoCivil", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _retorno = True
            End If
        End If

        ' Runs after the checksum test, so an edit can report both problems in one exception. For
        ' an insert with code 0, only this entry is added.
        If CdEstadoCivil = 0 _
        Then
            _exceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdEstadoCivil", "Obrigatório"))
            _retorno = True
        End If
        If _retorno _
        Then
            ' All collected entries travel in one ErroValidacaoException, whose message includes
            ' the code.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Estado Civil {0}", CdEstadoCivil.ToString), Nothing, _exceptionValidacaoVO)
        End If

    End Sub

#End Region

End Class
