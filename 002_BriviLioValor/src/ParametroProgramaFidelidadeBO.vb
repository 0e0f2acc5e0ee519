' Holds one loyalty-program parameter row, keyed by CdPessoaUsuaria, and moves it between memory
' and the database through the DAL object that FabricaDeDados creates. _consultar loads the row
' through the tracked setters and then clears the change flag. Callers edit properties, set
' NoEdicaoObjeto and call _salvar, which picks insert or update. An update first passes _validar,
' which compares the stored checksum with the one read earlier, and is written only if a fresh
' read of the row differs from the values in memory. Every DAL call uses the shared BancoDeDados
' handle held in _BDados.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.DAL

Public Class ParametroProgramaFidelidadeBO

#Region "Atributos"
    Private _conexao As Common.DbConnection
    Private _cdPessoaUsuaria As Integer
    Private _dsEmailContatoSite As String
    Private _dsTextoSobreDoSite As String
    Private _icIdentificarClienteBiometriaDigital As Boolean
    Private _icIdentificarClientePorCartaoCodBarras As Boolean
    Private _icIdentificarClientePorCartaoTarjaMagnetica As Boolean
    Private _icIdentificarClientePorCpfESenha As Boolean
    Private _icIdentificarClientePorEtiquetaRFID As Boolean
    Private _icSincronizado As Boolean
    Private _noTipoContaFidelidade As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag: set by any data setter whose value really changes and cleared at the end of
    ''' _consultar; FoiAtualizado reports it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region
    ''' <summary>
    ''' Stores the database handle that every DAL call of this object, and of the copies made by
    ''' _clonarObjeto, goes through.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#Region "Propriedades"
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' Assigning the same value leaves the change flag untouched, so loading a row whose
            ' values match the current ones does not mark the object as edited; the other data
            ' setters follow the same pattern.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsEmailContatoSite As String
        Get
            Return _dsEmailContatoSite
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so replacing one with
            ' the other does not count as a change.
            If _dsEmailContatoSite <> value Then
                _dsEmailContatoSite = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTextoSobreDoSite As String
        Get
            Return _dsTextoSobreDoSite
        End Get
        Set(value As String)
            If _dsTextoSobreDoSite <> value Then
                _dsTextoSobreDoSite = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcIdentificarClienteBiometriaDigital As Boolean
        Get
            Return _icIdentificarClienteBiometriaDigital
        End Get
        Set(value As Boolean)
            If _icIdentificarClienteBiometriaDigital <> value Then
                _icIdentificarClienteBiometriaDigital = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcIdentificarClientePorCartaoCodBarras As Boolean
        Get
            Return _icIdentificarClientePorCartaoCodBarras
        End Get
        Set(value As Boolean)
            If _icIdentificarClientePorCartaoCodBarras <> value Then
                _icIdentificarClientePorCartaoCodBarras = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcIdentificarClientePorCartaoTarjaMagnetica As Boolean
        Get
            Return _icIdentificarClientePorCartaoTarjaMagnetica
        End Get
        Set(value As Boolean)
            If _icIdentificarClientePorCartaoTarjaMagnetica <> value Then
                _icIdentificarClientePorCartaoTarjaMagnetica = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcIdentificarClientePorCpfESenha As Boolean
        Get
            Return _icIdentificarClientePorCpfESenha
        End Get
        Set(value As Boolean)
            If _icIdentificarClientePorCpfESenha <> value Then
                _icIdentificarClientePorCpfESenha = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcIdentificarClientePorEtiquetaRFID As Boolean
        Get
            Return _icIdentificarClientePorEtiquetaRFID
        End Get
        Set(value As Boolean)
            If _icIdentificarClientePorEtiquetaRFID <> value Then
                _icIdentificarClientePorEtiquetaRFID = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTipoContaFidelidade As Integer
        Get
            Return _noTipoContaFidelidade
        End Get
        Set(value As Integer)
            If _noTipoContaFidelidade <> value Then
                _noTipoContaFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' These three setters do not touch the change flag, so loading a checksum, choosing an edit
    ''' mode or switching synchronisation never makes FoiAtualizado return True.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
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
    ''' Writes the fields directly, bypassing the setters, so the change flag keeps its value;
    ''' NoEdicaoObjeto, IcSincronizando and the database handle are also left as they were. Nothing
    ''' stores 0 in the Integer fields and False in the Boolean ones.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _dsEmailContatoSite = String.Empty
        _dsTextoSobreDoSite = String.Empty
        _icIdentificarClienteBiometriaDigital = False
        _icIdentificarClientePorCartaoCodBarras = False
        _icIdentificarClientePorCartaoTarjaMagnetica = False
        _icIdentificarClientePorCpfESenha = False
        _icIdentificarClientePorEtiquetaRFID = False
        _noTipoContaFidelidade = Nothing
        _icSincronizado = Nothing
        _noCheckSum = Nothing

    End Sub
    ''' <summary>
    ''' True once any data property changed after the last _consultar; Limpar neither sets nor
    ''' clears it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle for later DAL calls; copies made afterwards by _clonarObjeto receive the
    ''' new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
       _BDados = BDados
    End Sub

#End Region


#Region "Métodos Internos"
    Friend Sub _consultar()

        ' For an Integer, Nothing is 0, so a key of 0, including the value left by Limpar, throws
        ' before any DAL object is created.
        If CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ParametroProgramaFidelidade, não foi informado o código para pesquisa")
        End If

        Dim _dAL As IParametroProgramaFidelidadeDAL = FabricaDeDados.FabricarParametroProgramaFidelidadeDAL
        Dim dr As Common.DbDataReader = Nothing
        Try
            dr = _dAL._consultar(BDados, CdPessoaUsuaria)
            ' Only the first row is read. If there is none, the properties keep their current
            ' values, yet the change flag is still cleared below; _registroFoiAlterado therefore
            ' sees equal values in that case.
            If dr.Read Then
                ' Each column goes through its public setter, with DBNull mapped to 0, False or
                ' String.Empty; Nothing assigned to a Boolean property is False.
                If dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = Nothing
                Else
                    CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                End If
                If dr("Ds_EmailContatoSite") Is DBNull.Value Then
                    DsEmailContatoSite = String.Empty
                Else
                    DsEmailContatoSite = CType(dr("Ds_EmailContatoSite"), String)
                End If
                If dr("Ds_TextoSobreDoSite") Is DBNull.Value Then
                    DsTextoSobreDoSite = String.Empty
                Else
                    DsTextoSobreDoSite = CType(dr("Ds_TextoSobreDoSite"), String)
                End If
                If dr("Ic_IdentificarClienteBiometriaDigital") Is DBNull.Value Then
                    IcIdentificarClienteBiometriaDigital = Nothing
                Else
                    IcIdentificarClienteBiometriaDigital = CType(dr("Ic_IdentificarClienteBiometriaDigital"), Boolean)
                End If
                If dr("Ic_IdentificarClientePorCartaoCodBarras") Is DBNull.Value Then
                    IcIdentificarClientePorCartaoCodBarras = Nothing
                Else
                    IcIdentificarClientePorCartaoCodBarras = CType(dr("Ic_IdentificarClientePorCartaoCodBarras"), Boolean)
                End If
                If dr("Ic_IdentificarClientePorCartaoTarjaMagnetica") Is DBNull.Value Then
                    IcIdentificarClientePorCartaoTarjaMagnetica = Nothing
                Else
                    IcIdentificarClientePorCartaoTarjaMagnetica = CType(dr("Ic_IdentificarClientePorCartaoTarjaMagnetica"), Boolean)
                End If
                If dr("Ic_IdentificarClientePorCpfESenha") Is DBNull.Value Then
                    IcIdentificarClientePorCpfESenha = Nothing
                Else
                    IcIdentificarClientePorCpfESenha = CType(dr("Ic_IdentificarClientePorCpfESenha"), Boolean)
                End If
                If dr("Ic_IdentificarClientePorEtiquetaRFID") Is DBNull.Value Then
                    IcIdentificarClientePorEtiquetaRFID = Nothing
                Else
                    IcIdentificarClientePorEtiquetaRFID = CType(dr("Ic_IdentificarClientePorEtiquetaRFID"), Boolean)
                End If
                If dr("No_TipoContaFidelidade") Is DBNull.Value Then
                    NoTipoContaFidelidade = Nothing
                Else
                    NoTipoContaFidelidade = CType(dr("No_TipoContaFidelidade"), Integer)
                End If
                If dr("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = Nothing
                Else
                    IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                End If
                ' The checksum read here is the value _validar later compares with the database
                ' before an update.
                If dr("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = Nothing
                Else
                    NoCheckSum = CType(dr("No_CheckSum"), Integer)
                End If

            End If
            ' The setters above raised the change flag for every loaded value that differed, so
            ' clearing it makes the freshly loaded state count as unedited.
            _icFoiAtualizado = False
        Catch ex As System.Exception
            Throw ex
        Finally
            ' The reader is closed even when a column read or cast throws; dr stays Nothing if the
            ' DAL call itself fails.
            If dr IsNot Nothing Then dr.Close()
        End Try

    End Sub


    Friend Sub _salvar()
        Try
            ' Incluir and Alterar go straight to the matching write. Any other mode asks the DAL
            ' whether a row with this key exists and then updates or inserts. On that path
            ' NoEdicaoObjeto is not Alterar, so _validar skips the checksum comparison.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                If FabricaDeDados.FabricarParametroProgramaFidelidadeDAL._existe(BDados, CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
    Friend Function _incluir() As Integer
        Try
            Dim _dAL As IParametroProgramaFidelidadeDAL = FabricaDeDados.FabricarParametroProgramaFidelidadeDAL
            _validar()
            ' _validar checks something only in Alterar mode, so on the Incluir path it returns
            ' without error and the DAL receives this whole object.
            _dAL._incluir(BDados, Me)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    Friend Function _alterar()
        Try
            ' The checksum check runs before the comparison, so an object loaded before the row
            ' changed is rejected even if its values now match the database. When the fresh row
            ' equals the values in memory, no write is issued.
            _validar()
            Dim _dAL As IParametroProgramaFidelidadeDAL = FabricaDeDados.FabricarParametroProgramaFidelidadeDAL
            If _registroFoiAlterado() Then
                _dAL._alterar(BDados, Me)

            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim _dAL As IParametroProgramaFidelidadeDAL = FabricaDeDados.FabricarParametroProgramaFidelidadeDAL
            ' Deletes by CdPessoaUsuaria alone; no validation or checksum comparison comes first.
            _dAL._excluir(BDados, CdPessoaUsuaria)
        Catch ex As System.Exception

            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Builds a copy that carries the current values, then lets _consultar overwrite the copy with
    ''' the stored row, leaving this object untouched. If no row exists, the copy keeps the
    ''' in-memory values, the comparison finds them equal, and the result is False. A key of 0 makes
    ''' _consultar throw.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim oBO As ParametroProgramaFidelidadeBO = _clonarObjeto()
        oBO._consultar()
        Return Not _objetoEIgual(oBO)
    End Function
    Friend Function _clonarObjeto() As ParametroProgramaFidelidadeBO
        ' The copy shares this object's database handle. NoCheckSum, NoEdicaoObjeto and
        ' IcSincronizando are not copied; the copy is only reloaded and compared.
        Dim oBO As New ParametroProgramaFidelidadeBO(BDados)
        With oBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DsEmailContatoSite = DsEmailContatoSite
            .DsTextoSobreDoSite = DsTextoSobreDoSite
            .IcIdentificarClienteBiometriaDigital = IcIdentificarClienteBiometriaDigital
            .IcIdentificarClientePorCartaoCodBarras = IcIdentificarClientePorCartaoCodBarras
            .IcIdentificarClientePorCartaoTarjaMagnetica = IcIdentificarClientePorCartaoTarjaMagnetica
            .IcIdentificarClientePorCpfESenha = IcIdentificarClientePorCpfESenha
            .IcIdentificarClientePorEtiquetaRFID = IcIdentificarClientePorEtiquetaRFID
            .NoTipoContaFidelidade = NoTipoContaFidelidade
            .IcSincronizado = IcSincronizado

        End With

        Return oBO
    End Function

    ''' <summary>
    ''' Compares the ten row fields one by one and stops at the first difference. NoCheckSum is left
    ''' out, so two objects whose only difference is the checksum count as equal. String fields use
    ''' VB comparison, in which Nothing equals String.Empty.
    ''' </summary>
    Friend Function _objetoEIgual(ParametroProgramaFidelidadeBO As ParametroProgramaFidelidadeBO) As Boolean
        With ParametroProgramaFidelidadeBO
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .DsEmailContatoSite <> DsEmailContatoSite Then Return False
            If .DsTextoSobreDoSite <> DsTextoSobreDoSite Then Return False
            If .IcIdentificarClienteBiometriaDigital <> IcIdentificarClienteBiometriaDigital Then Return False
            If .IcIdentificarClientePorCartaoCodBarras <> IcIdentificarClientePorCartaoCodBarras Then Return False
            If .IcIdentificarClientePorCartaoTarjaMagnetica <> IcIdentificarClientePorCartaoTarjaMagnetica Then Return False
            If .IcIdentificarClientePorCpfESenha <> IcIdentificarClientePorCpfESenha Then Return False
            If .IcIdentificarClientePorEtiquetaRFID <> IcIdentificarClientePorEtiquetaRFID Then Return False
            If .NoTipoContaFidelidade <> NoTipoContaFidelidade Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
        End With

        Return True
    End Function
#End Region
#Region "Métodos Privados"
    Private Function _consultarIdentificadorParametroProgramaFidelidade(ByRef dal As IParametroProgramaFidelidadeDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function
    Private Sub _validar()
        Dim _dAL As IParametroProgramaFidelidadeDAL = FabricaDeDados.FabricarParametroProgramaFidelidadeDAL
        Dim itens As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False
        ' While synchronising, validation is skipped entirely, including the checksum comparison.
        If IcSincronizando Then Return
        Dim noCheckSumAtual As Integer
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' Example: the object was loaded with checksum 17; if the stored value is now 18, the
            ' row changed after that read, and the save is refused with a validation item on
            ' CdPessoaUsuaria.
            noCheckSumAtual = _dAL._obterNoCheckSum(BDados, CdPessoaUsuaria)
            If noCheckSumAtual <> NoCheckSum Then
                itens.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        If existeErro Then
            ' All collected items are thrown together; for key 42 the message reads 'Erro na
            ' validação da 42'.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString()), Nothing, itens)
        End If
    End Sub

#End Region
End Class
