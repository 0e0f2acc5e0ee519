' Holds one route row of an MDFe in memory, keyed by city code, user-person code and MDFe number,
' and moves it to and from the database through a data-access object from FabricaDeDados. Property
' setters record whether any data value changed. _consultar fills the object from the first row
' found and then clears that change flag. _salvar chooses between insert and update based on
' NoEdicaoObjeto. Updates run a checksum validation first, then a comparison against a fresh read,
' so a row is written only when its stored values differ.
Imports BriviLio.Valor.Comum
Public Class PercursoMDFeBO
    Private _conexao As Common.DbConnection
    Private _cdCidade As Integer
    Private _cdPessoaUsuaria As Integer
    Private _noMDFe As Integer
    Private _noSequenciaPercursoEntrega As Integer
    Private _nmCidade As String
    Private _cdCidadeIBGE As Integer
    Private _nmUF As String
    Private _dsSiglaUF As String
    Private _cdUfIBGE As Integer
	Private _noCheckSum As Integer
    ''' <summary>
    ''' Drives _salvar and _validar; it is never set by the load or clear methods, so callers must
    ''' set it before saving.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and skips the checksum check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag raised by the nine data setters when a new value differs from the old one;
	''' NoCheckSum, NoEdicaoObjeto and IcSincronizando never raise it.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Friend constructor, so instances are created only inside this assembly; clones made by
    ''' _clonarObjeto reuse the same BancoDeDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#Region "Propriedades/Atributos/Campos"
    Public Property CdCidade As Integer
        Get
            Return _cdCidade
        End Get
        Set(value As Integer)
            If (_cdCidade <> value) Then
                _cdCidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If (_cdPessoaUsuaria <> value) Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoMDFe As Integer
        Get
            Return _noMDFe
        End Get
        Set(value As Integer)
            If (_noMDFe <> value) Then
                _noMDFe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoSequenciaPercursoEntrega As Integer
        Get
            Return _noSequenciaPercursoEntrega
        End Get
        Set(value As Integer)
            If (_noSequenciaPercursoEntrega <> value) Then
                _noSequenciaPercursoEntrega = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmCidade As String
        Get
            Return _nmCidade
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so a change from
            ' Nothing to "" does not mark the object as updated.
            If (_nmCidade <> value) Then
                _nmCidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCidadeIBGE As Integer
        Get
            Return _cdCidadeIBGE
        End Get
        Set(value As Integer)
            If (_cdCidadeIBGE <> value) Then
                _cdCidadeIBGE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmUF As String
        Get
            Return _nmUF
        End Get
        Set(value As String)
            If (_nmUF <> value) Then
                _nmUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsSiglaUF As String
        Get
            Return _dsSiglaUF
        End Get
        Set(value As String)
            If (_dsSiglaUF <> value) Then
                _dsSiglaUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdUfIBGE As Integer
        Get
            Return _cdUfIBGE
        End Get
        Set(value As Integer)
            If (_cdUfIBGE <> value) Then
                _cdUfIBGE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	''' <summary>
	''' Holds the checksum read by _consultar; _validar compares it with the database value to
	''' reject updates made on stale data.
	''' </summary>
	Public Property NoCheckSum As Integer
		Get
			Return _noCheckSum
		End Get
		Set(value As Integer)
			_noCheckSum = value
		End Set
	End Property
    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Writes the fields directly instead of using the setters, so the dirty flag keeps its state,
    ''' and NoEdicaoObjeto, IcSincronizando and BDados are not reset.
    ''' </summary>
    Public Sub Limpar()
        _cdCidade = 0
        _cdPessoaUsuaria = 0
        _noMDFe = 0
        _noSequenciaPercursoEntrega = 0
        _nmCidade = String.Empty
        _cdCidadeIBGE = 0
        _cdUfIBGE = 0
        _nmUF = String.Empty
        _dsSiglaUF = String.Empty
		_noCheckSum = 0
	End Sub
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function
    ''' <summary>
    ''' Replaces the database handle used by every later query, and by any clone made after this
    ''' call.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    ''' <summary>
    ''' All three key parts must be nonzero, otherwise the method throws before any database access;
    ''' the last argument passed to the data layer is always 0.
    ''' </summary>
    Friend Sub _consultar()
        If ((CdCidade = 0 OrElse CdPessoaUsuaria = 0) OrElse NoMDFe = 0) Then
            Throw New Exception("Erro na consulta da PercursoMDFe, não foi informado o código para pesquisa")
        End If
        Dim dal As IPercursoMDFeDal
        dal = FabricaDeDados.FabricarPercursoMDFeDAL()
        Dim reader As Common.DbDataReader = Nothing
        Try
            reader = dal._consultar(BDados, CdCidade, CdPessoaUsuaria, NoMDFe, 0)
            ' Only the first row is read; if no row exists, every property keeps its current
            ' value.
            If reader.Read() Then
                ' Each DBNull column maps to 0 or String.Empty, so an absent value and a stored
                ' zero or empty string look the same.
                If (reader("Cd_Cidade") IsNot System.DBNull.Value) Then
                    CdCidade = reader("Cd_Cidade")
                Else
                    CdCidade = 0
                End If
                If (reader("Cd_PessoaUsuaria") IsNot System.DBNull.Value) Then
                    CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If (reader("No_MDFe") IsNot System.DBNull.Value) Then
                    NoMDFe = reader("No_MDFe")
                Else
                    NoMDFe = 0
                End If
                If (reader("No_SequenciaPercursoEntrega") IsNot System.DBNull.Value) Then
                    NoSequenciaPercursoEntrega = reader("No_SequenciaPercursoEntrega")
                Else
                    NoSequenciaPercursoEntrega = 0
                End If
                If (reader("Nm_Cidade") IsNot System.DBNull.Value) Then
                    NmCidade = reader("Nm_Cidade")
                Else
                    NmCidade = String.Empty
                End If
                If (reader("Cd_CidadeIBGE") IsNot System.DBNull.Value) Then
                    CdCidadeIBGE = reader("Cd_CidadeIBGE")
                Else
                    CdCidadeIBGE = 0
                End If
                If (reader("Nm_UF") IsNot System.DBNull.Value) Then
                    NmUF = reader("Nm_UF")
                Else
                    NmUF = String.Empty
                End If
                If (reader("Ds_SiglaUF") IsNot System.DBNull.Value) Then
                    DsSiglaUF = reader("Ds_SiglaUF")
                Else
                    DsSiglaUF = String.Empty
                End If
                If (reader("Cd_UfIBGE") IsNot System.DBNull.Value) Then
                    CdUfIBGE = reader("Cd_UfIBGE")
                Else
                    CdUfIBGE = 0
                End If
				If (reader("No_CheckSum") IsNot System.DBNull.Value) Then
					NoCheckSum = reader("No_CheckSum")
				Else
					NoCheckSum = 0
				End If
			End If
			' Cleared even when no row was found, so right after a consult FoiAtualizado reports
			' False although the setters above may have raised it.
			_icFoiAtualizado = False
		Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader in every case, including when Read or a column cast throws.
            If (reader IsNot Nothing) Then
                reader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' A TipoEdicao other than Inclusao or Alteracao falls back to checking whether the key exists:
    ''' an existing row is updated, a new one inserted. On that path _validar skips the checksum
    ''' check, because it only runs for Alteracao.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If (NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao) Then
                _incluir()
            ElseIf (NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
                _alterar()
            Else
                Dim dal As IPercursoMDFeDal
                dal = FabricaDeDados.FabricarPercursoMDFeDAL()
                If (dal._existe(BDados, CdCidade, CdPessoaUsuaria, NoMDFe)) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Friend Function _incluir() As Integer
        Try
            Dim dal As IPercursoMDFeDal
            dal = FabricaDeDados.FabricarPercursoMDFeDAL()
            ' Validation runs before the insert, so a validation error stops the write.
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Friend Function _alterar()
        Try
            _validar()
            Dim dal As IPercursoMDFeDal
            dal = FabricaDeDados.FabricarPercursoMDFeDAL()
            ' When the fresh read shows no difference, the update is skipped without any error.
            If (_registroFoiAlterado()) Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim dal As IPercursoMDFeDal
            dal = FabricaDeDados.FabricarPercursoMDFeDAL()
            dal._excluir(BDados, CdCidade, CdPessoaUsuaria, NoMDFe)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The clone carries only the four key and sequence fields, and _consultar then overwrites them
    ''' with the stored row. Example: this object has NoSequenciaPercursoEntrega 3 and the stored
    ''' row has 2, so the clone holds 2, the comparison fails and True is returned. If no row
    ''' exists, the clone keeps the copied values and False is returned.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoClone As PercursoMDFeBO
        objetoClone = _clonarObjeto()
        objetoClone._consultar()
        Return Not (_objetoEIgual(objetoClone))
    End Function
    Friend Function _clonarObjeto() As PercursoMDFeBO
        Dim objetoClone As PercursoMDFeBO = New PercursoMDFeBO(BDados)
        With objetoClone
            .CdCidade = CdCidade
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoMDFe = NoMDFe
            .NoSequenciaPercursoEntrega = NoSequenciaPercursoEntrega
        End With
        Return objetoClone
    End Function

    ''' <summary>
    ''' Compares only CdCidade, CdPessoaUsuaria, NoMDFe and NoSequenciaPercursoEntrega; differences
    ''' in city name, UF fields or IBGE codes do not make the objects unequal.
    ''' </summary>
    Friend Function _objetoEIgual(PercursoMDFeBO As PercursoMDFeBO) As Boolean
        With PercursoMDFeBO
            If (.CdCidade <> CdCidade) Then
                Return False
            ElseIf (.CdPessoaUsuaria <> CdPessoaUsuaria) Then
                Return False
            ElseIf (.NoMDFe <> NoMDFe) Then
                Return False
            ElseIf (.NoSequenciaPercursoEntrega <> NoSequenciaPercursoEntrega) Then
                Return False
            End If
        End With
        Return True
    End Function
    Private Function _consultarIdentificadorPercursoMDFe(ByRef dal As IPercursoMDFeDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function
    ''' <summary>
    ''' All problems are collected in a list and thrown together as one ErroValidacaoException;
    ''' currently the only rule is the checksum check.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IPercursoMDFeDal
        dal = FabricaDeDados.FabricarPercursoMDFeDAL()
        Dim listaDeExceptionValidacao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim isErro As Boolean = False
        If (IcSincronizando) Then
            Return
        End If
		' Optimistic concurrency: if the stored checksum differs from the one loaded by
		' _consultar, the row changed after it was read. Example: loaded checksum 5, stored
		' checksum 6, so the update is rejected.
		If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
			Dim noCheckSumBanco As Integer = dal._obterNoCheckSum(BDados, CdCidade, CdPessoaUsuaria, NoMDFe)
			If (noCheckSumBanco <> Me.NoCheckSum) Then
				listaDeExceptionValidacao.Add(New ExceptionValidacaoVO("CdPercursoMDFe", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				isErro = True
			End If
		End If
		If (isErro) Then
            ' The message includes NoMDFe, and the list carries the field key and the text for
            ' each failure.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", NoMDFe.ToString()), Nothing, listaDeExceptionValidacao)
        End If
    End Sub
End Class
