Imports BriviLio.Valor.Comum

''' <summary>
''' Classe de negócio que representa o objeto LocalRelatorioMostrado
''' </summary> 
Public Class LocalRelatorioMostradoBO
    Private _conexao As System.Data.Common.DbConnection
    ''' <summary>
    ''' Armazena o valor da propriedade CdPessoaUsuaria
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' Armazena o valor da propriedade CdRelatorio
    ''' </summary>
    Private _cdRelatorio As Integer
    ''' <summary>
    ''' Armazena o valor da propriedade DsLocalRelatorio
    ''' </summary>
    Private _dsLocalRelatorio As String
    ''' <summary>
    ''' Armazena o valor da propriedade DsRelatorio
    ''' </summary>
    Private _dsRelatorio As String
    ''' <summary>
    ''' Armazena o valor da propriedade IcUtilizadoSistema01
    ''' </summary>
    Private _icUtilizadoSistema01 As Boolean
    ''' <summary>
    ''' Armazena o valor da propriedade IcUtilizadoSistema05
    ''' </summary>
    Private _icUtilizadoSistema05 As Boolean
    ''' <summary>
    ''' Armazena o valor da propriedade NoCheckSum
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Armazena o valor da propriedade NoEdicaoObjeto
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' Armazena o valor da propriedade IcSincronizando
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados


    ''' <summary>
    ''' Nothing here makes the flag start as False.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#Region "Construtor"
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
#End Region

#Region "[PROPRIEDADES]"
    ''' <summary>
    ''' Obtém ou define o valor de CdPessoaUsuaria
    ''' </summary>
    ''' <value>Um valor do tipo Integer</value>
    ''' <returns>Um valor do tipo Integer</returns>
    Public Property CdPessoaUsuaria As Integer
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' The change flag is raised only when the value actually differs, so assigning the
            ' same value leaves FoiAtualizado unchanged.
            If Me._cdPessoaUsuaria = value Then Exit Property
            Me._cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Obtém ou define o valor de CdRelatorio
    ''' </summary>
    ''' <value>Um valor do tipo Integer</value>
    ''' <returns>Um valor do tipo Integer</returns>
    Public Property CdRelatorio As Integer
        Get
            Return Me._cdRelatorio
        End Get
        Set(value As Integer)
            If Me._cdRelatorio = value Then Exit Property
            Me._cdRelatorio = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Obtém ou define o valor de DsLocalRelatorio
    ''' </summary>
    ''' <value>Um valor do tipo String</value>
    ''' <returns>Um valor do tipo String</returns>
    Public Property DsLocalRelatorio As String
        Get
            Return Me._dsLocalRelatorio
        End Get
        Set(value As String)
            If Me._dsLocalRelatorio = value Then Exit Property
            Me._dsLocalRelatorio = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Obtém ou define o valor de DsRelatorio
    ''' </summary>
    ''' <value>Um valor do tipo String</value>
    ''' <returns>Um valor do tipo String</returns>
    Public Property DsRelatorio As String
        Get
            Return Me._dsRelatorio
        End Get
        Set(value As String)
            If Me._dsRelatorio = value Then Exit Property
            Me._dsRelatorio = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Obtém ou define o valor de IcUtilizadoSistema01
    ''' </summary>
    ''' <value>Um valor do tipo Boolean</value>
    ''' <returns>Um valor do tipo Boolean</returns>
    Public Property IcUtilizadoSistema01 As Boolean
        Get
            Return Me._icUtilizadoSistema01
        End Get
        Set(value As Boolean)
            If Me._icUtilizadoSistema01 = value Then Exit Property
            Me._icUtilizadoSistema01 = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Obtém ou define o valor de IcUtilizadoSistema05
    ''' </summary>
    ''' <value>Um valor do tipo Boolean</value>
    ''' <returns>Um valor do tipo Boolean</returns>
    Public Property IcUtilizadoSistema05 As Boolean
        Get
            Return Me._icUtilizadoSistema05
        End Get
        Set(value As Boolean)
            If Me._icUtilizadoSistema05 = value Then Exit Property
            Me._icUtilizadoSistema05 = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Obtém ou define o valor de NoCheckSum
    ''' </summary>
    ''' <value>Um valor do tipo &lt;c&gt;Integer&lt;/c&gt;</value>
    ''' <returns>Um valor do tipo &lt;c&gt;Integer&lt;/c&gt;</returns>
    Public Property NoCheckSum As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(value As Integer)
            ' Unlike the data fields, the checksum, edit mode and sync flag do not raise the
            ' change flag.
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Obtém ou define o valor de NoEdicaoObjeto
    ''' </summary>
    ''' <value>Um valor do tipo &lt;c&gt;Enumerador.TipoEdicao&lt;/c&gt;</value>
    ''' <returns>Um valor do tipo &lt;c&gt;Enumerador.TipoEdicao&lt;/c&gt;</returns>
    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Obtém ou define o valor de IcSincronizando
    ''' </summary>
    ''' <value>Um valor do tipo &lt;c&gt;Boolean&lt;/c&gt;</value>
    ''' <returns>Um valor do tipo &lt;c&gt;Boolean&lt;/c&gt;</returns>
    Public Property IcSincronizando As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Obtém o objeto BDados utilizado pelo objeto
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Limpa as propriedades do objeto LocalRelatorioMostradoBO
    ''' </summary>
    Public Sub Limpar()
        ' Nothing gives 0 for the Integer fields and False for the Boolean ones. The change
        ' flag, edit mode, sync flag and BDados are left as they were.
        Me._cdPessoaUsuaria = Nothing
        Me._cdRelatorio = Nothing
        Me._dsLocalRelatorio = String.Empty
        Me._dsRelatorio = String.Empty
        Me._icUtilizadoSistema01 = Nothing
        Me._icUtilizadoSistema05 = Nothing
        Me._noCheckSum = Nothing
    End Sub


    ''' <summary>
    ''' Indica se alguma propriedade do objeto foi alterada desde a última consulta
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        ' True after any data setter changed a value since construction or since the last
        ' _consultar.
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Utilizado quando o objeto foi carrego sem o objeto BDados (alguns delegates é feito assim)
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Every internal method passes BDados to the data layer, so an object created without
        ' it needs this call first.
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos Internos"
    Friend Sub _consultar()
        ' With Integer keys, Nothing means 0. With the String key, VB comparison treats
        ' Nothing and "" as equal. So a zero code or an empty location stops the lookup before
        ' any database call.
        If Me.CdPessoaUsuaria = Nothing OrElse Me.CdRelatorio = Nothing OrElse Me.DsLocalRelatorio = Nothing Then Throw New Exception("Erro na consulta da LocalRelatorioMostrado, não foi informado o código para pesquisa")

        Dim dal As ILocalRelatorioMostradoDAL = FabricaDeDados.FabricarLocalRelatorioMostradoDAL()
        Dim dr As Common.DbDataReader = Nothing

        Try
            With dal
                dr = ._consultar(BDados, Me.CdPessoaUsuaria, Me.CdRelatorio, Me.DsLocalRelatorio)
                ' When no row matches, the properties keep their previous values.
                If dr.Read Then

                    ' These go through the property setters, which raise the change flag, so
                    ' the flag is reset only after all fields are read.
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                    If dr("Cd_Relatorio") IsNot DBNull.Value Then Me.CdRelatorio = dr("Cd_Relatorio") Else Me.CdRelatorio = Nothing
                    If dr("Ds_LocalRelatorio") IsNot DBNull.Value Then Me.DsLocalRelatorio = dr("Ds_LocalRelatorio") Else Me.DsLocalRelatorio = String.Empty
                    If dr("Ds_Relatorio") IsNot DBNull.Value Then Me.DsRelatorio = dr("Ds_Relatorio") Else Me.DsRelatorio = String.Empty
                    If dr("Ic_UtilizadoSistema01") IsNot DBNull.Value Then Me.IcUtilizadoSistema01 = dr("Ic_UtilizadoSistema01") Else Me.IcUtilizadoSistema01 = Nothing
                    If dr("Ic_UtilizadoSistema05") IsNot DBNull.Value Then Me.IcUtilizadoSistema05 = dr("Ic_UtilizadoSistema05") Else Me.IcUtilizadoSistema05 = Nothing
                    If dr("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = dr("No_CheckSum") Else Me.NoCheckSum = Nothing

                End If

                ' The flag is cleared even when no row was found.
                _icFoiAtualizado = False
            End With
        Catch Ex As Exception
            Throw Ex
        Finally
            ' The reader is closed in Finally so it is released on both success and failure.
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Sub
    Friend Sub _salvar()
        Try
            ' Explicit Incluir or Alterar modes are trusted as given. Any other mode asks the
            ' database whether the key exists and picks insert or update from that.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim locaRelatorioMostradoDAL As ILocalRelatorioMostradoDAL = FabricaDeDados.FabricarLocalRelatorioMostradoDAL()
                If locaRelatorioMostradoDAL._existe(BDados, Me.CdPessoaUsuaria, Me.CdRelatorio, Me.DsLocalRelatorio) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub
    Friend Function _incluir() As Integer
        Try
            Dim locaRelatorioMostradoDAL As ILocalRelatorioMostradoDAL = FabricaDeDados.FabricarLocalRelatorioMostradoDAL()
            ' Validation runs before the insert. Outside Alterar mode it checks nothing,
            ' unless synchronising, in which case it also checks nothing.
            _validar()
            locaRelatorioMostradoDAL._incluir(BDados, Me)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    ''' <summary>
    ''' Validation comes before the comparison, so a stale checksum is rejected even when the
    ''' values would otherwise be unchanged.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim locaRelatorioMostradoDAL As ILocalRelatorioMostradoDAL = FabricaDeDados.FabricarLocalRelatorioMostradoDAL()
            ' When the stored row already equals these values, no update is issued and no
            ' error is raised.
            If _registroFoiAlterado() Then locaRelatorioMostradoDAL._alterar(BDados, Me)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim locaRelatorioMostradoDAL As ILocalRelatorioMostradoDAL = FabricaDeDados.FabricarLocalRelatorioMostradoDAL()
            locaRelatorioMostradoDAL._excluir(BDados, Me.CdPessoaUsuaria, Me.CdRelatorio, Me.DsLocalRelatorio)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub
    ''' <summary>
    ''' Reloads a copy of this object from the database and compares it with the values in
    ''' memory. True means the stored row differs, so there is something to write. If no row is
    ''' found, the copy keeps the copied values, compares equal, and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim LocalRelatorioMostradoBO As LocalRelatorioMostradoBO = _clonarObjeto()
        LocalRelatorioMostradoBO._consultar()

        Return Not Me._objetoEIgual(LocalRelatorioMostradoBO)
    End Function
    ''' <summary>
    ''' The copy shares this object's BDados. NoCheckSum, NoEdicaoObjeto and IcSincronizando are
    ''' not copied, so the copy starts with a checksum of 0.
    ''' </summary>
    Friend Function _clonarObjeto() As LocalRelatorioMostradoBO
        Dim ClonarLocalRelatorioMostrado As New LocalRelatorioMostradoBO(BDados)
        With ClonarLocalRelatorioMostrado
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdRelatorio = Me.CdRelatorio
            .DsLocalRelatorio = Me.DsLocalRelatorio
            .DsRelatorio = Me.DsRelatorio
            .IcUtilizadoSistema01 = Me.IcUtilizadoSistema01
            .IcUtilizadoSistema05 = Me.IcUtilizadoSistema05
        End With
        Return ClonarLocalRelatorioMostrado
    End Function
    ''' <summary>
    ''' Only the six data fields are compared, not the checksum. String comparison treats
    ''' Nothing and "" as equal.
    ''' </summary>
    Friend Function _objetoEIgual(LocalRelatorioMostradoBO As LocalRelatorioMostradoBO) As Boolean
        With LocalRelatorioMostradoBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdRelatorio <> Me.CdRelatorio Then Return False
            If .DsLocalRelatorio <> Me.DsLocalRelatorio Then Return False
            If .DsRelatorio <> Me.DsRelatorio Then Return False
            If .IcUtilizadoSistema01 <> Me.IcUtilizadoSistema01 Then Return False
            If .IcUtilizadoSistema05 <> Me.IcUtilizadoSistema05 Then Return False
            Return True
        End With
    End Function

    Private Function _consultarIdentificadorLocalRelatorioMostrado(ByRef dal As ILocalRelatorioMostradoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

#End Region

#Region "Métodos privados"
    ''' <summary>
    ''' The checksum check runs only in Alterar mode. When _salvar reaches _alterar through the
    ''' _existe lookup, the mode is neither, so no checksum comparison takes place.
    ''' </summary>
    Private Sub _validar()
        Dim locaRelatorioMostradoDAL As ILocalRelatorioMostradoDAL = FabricaDeDados.FabricarLocalRelatorioMostradoDAL()
        Dim listaDeValidacoes As New List(Of ExceptionValidacaoVO)
        Dim icValidacoesCriticadas As Boolean = False


        ' While synchronising, every validation is skipped, including the stale-record check.
        If Me.IcSincronizando Then Exit Sub

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' The stored checksum must match the one read by _consultar. A mismatch means the
            ' row changed after this object was loaded. An object that was never loaded, or
            ' was reset by Limpar, holds 0 here.
            Dim noCheckSum As Integer = locaRelatorioMostradoDAL._obterNoCheckSum(BDados, Me.CdPessoaUsuaria, Me.CdRelatorio, Me.DsLocalRelatorio)
            If noCheckSum <> Me.NoCheckSum Then
                listaDeValidacoes.Add(New ExceptionValidacaoVO("CdLocalRelatorioMostrado", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icValidacoesCriticadas = True
            End If

        End If


        ' Failures are collected first and thrown together as one ErroValidacaoException.
        If icValidacoesCriticadas Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, listaDeValidacoes)

    End Sub

#End Region

End Class
