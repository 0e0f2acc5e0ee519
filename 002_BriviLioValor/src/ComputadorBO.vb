' Represents one row of the Computador table and moves it between memory and the database through
' the IComputadorDAL returned by FabricaDeDados. Each data-property setter raises a shared dirty
' flag only when the value really changes, and _consultar clears that flag after loading a row.
' _salvar chooses between _incluir and _alterar from NoEdicaoObjeto, or asks the DAL whether the
' row exists when neither mode is set. _alterar runs _validar, which applies a checksum
' concurrency test in ALTERA mode, and then writes only if a clone re-read from the database
' differs from the current values. Every DAL call receives BDados, so it must be set through the
' constructor or DefinirBDados before any persistence method runs.
Imports BriviLio.Valor.Comum


''' <summary>
''' Classe de Negócio Que representa a tabela Computador do Banco de Dados
''' </summary>
Public Class ComputadorBO



    Private _conexao As System.Data.Common.DbConnection
    Private _cdPessoaUsuaria As Int32
    Private _dsCertificado As String
    Private _nmComputador As String
    Private _dsSerie As String
    Private _dtMaximaEnvioNfeOffLine As DateTime
    Private _noVersaoTLS As Int32
    Private _noModeloImpressora As Int32
    Private _dsPortaOuIP As String
    Private _noTipoImpresso As Int32
    Private _qtMinutoNfeOffLine As Int32
    Private _dsPortaSerial As String
    Private _dsCaminhoBaseGunnebo As String
    Private _dsIPServidorGunnebo As String
    Private _noPDVGunnebo As Int32
    Private _qtSegundosEntrarOffLine As Int32
    Private _icSincronizado As Boolean


    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag returned by FoiAtualizado. Nothing converts to False for a Boolean, so a new
    ''' object starts clean. Data-property setters raise the flag on a real change, and _consultar
    ''' clears it after a load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    ''' <summary>
    ''' Friend constructor, so instances are created inside this assembly. The BancoDeDados given
    ''' here is what every later DAL call receives, until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Every data property below follows this pattern. Assigning a value equal to the stored one
    ''' leaves the dirty flag untouched, so writing back a loaded value does not count as an edit.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Valor As Int32)
            If _cdPessoaUsuaria <> Valor Then
                _cdPessoaUsuaria = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' For String properties the VB &lt;&gt; operator treats Nothing and String.Empty as equal.
    ''' Replacing an unset field with "" therefore does not mark the object as changed.
    ''' </summary>
    Public Property DsCertificado() As String
        Get
            Return _dsCertificado
        End Get
        Set(ByVal Valor As String)
            If _dsCertificado <> Valor Then
                _dsCertificado = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmComputador() As String
        Get
            Return _nmComputador
        End Get
        Set(ByVal Valor As String)
            If _nmComputador <> Valor Then
                _nmComputador = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSerie() As String
        Get
            Return _dsSerie
        End Get
        Set(ByVal Valor As String)
            If _dsSerie <> Valor Then
                _dsSerie = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' DateTime properties compare by value. Assigning Nothing stores DateTime.MinValue, which is
    ''' what _consultar and Limpar use for an empty date.
    ''' </summary>
    Public Property DtMaximaEnvioNfeOffLine() As DateTime
        Get
            Return _dtMaximaEnvioNfeOffLine
        End Get
        Set(ByVal Valor As DateTime)
            If _dtMaximaEnvioNfeOffLine <> Valor Then
                _dtMaximaEnvioNfeOffLine = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoVersaoTLS() As Int32
        Get
            Return _noVersaoTLS
        End Get
        Set(ByVal Valor As Int32)
            If _noVersaoTLS <> Valor Then
                _noVersaoTLS = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoModeloImpressora() As Int32
        Get
            Return _noModeloImpressora
        End Get
        Set(ByVal Valor As Int32)
            If _noModeloImpressora <> Valor Then
                _noModeloImpressora = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsPortaOuIP() As String
        Get
            Return _dsPortaOuIP
        End Get
        Set(ByVal Valor As String)
            If _dsPortaOuIP <> Valor Then
                _dsPortaOuIP = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoImpresso() As Int32
        Get
            Return _noTipoImpresso
        End Get
        Set(ByVal Valor As Int32)
            If _noTipoImpresso <> Valor Then
                _noTipoImpresso = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtMinutoNfeOffLine() As Int32
        Get
            Return _qtMinutoNfeOffLine
        End Get
        Set(ByVal Valor As Int32)
            If _qtMinutoNfeOffLine <> Valor Then
                _qtMinutoNfeOffLine = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsPortaSerial() As String
        Get
            Return _dsPortaSerial
        End Get
        Set(ByVal Valor As String)
            If _dsPortaSerial <> Valor Then
                _dsPortaSerial = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DsCaminhoBaseGunnebo() As String
        Get
            Return _dsCaminhoBaseGunnebo
        End Get
        Set(ByVal Valor As String)
            If _dsCaminhoBaseGunnebo <> Valor Then
                _dsCaminhoBaseGunnebo = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsIPServidorGunnebo() As String
        Get
            Return _dsIPServidorGunnebo
        End Get
        Set(ByVal Valor As String)
            If _dsIPServidorGunnebo <> Valor Then
                _dsIPServidorGunnebo = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoPDVGunnebo() As Int32
        Get
            Return _noPDVGunnebo
        End Get
        Set(ByVal Valor As Int32)
            If _noPDVGunnebo <> Valor Then
                _noPDVGunnebo = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtSegundosEntrarOffLine() As Int32
        Get
            Return _qtSegundosEntrarOffLine
        End Get
        Set(ByVal Valor As Int32)
            If _qtSegundosEntrarOffLine <> Valor Then
                _qtSegundosEntrarOffLine = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Valor As Boolean)
            If _icSincronizado <> Valor Then
                _icSincronizado = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando assign directly and never touch the dirty
    ''' flag. They carry concurrency and editing state rather than row data.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Valor As Int32)
            _noCheckSum = Valor
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Valor As Enumerador.TipoEdicao)
            _noEdicaoObjeto = Valor
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Valor As Boolean)
            _icSincronizando = Valor
        End Set
    End Property

    ''' <summary>
    ''' Passed as the first argument to every DAL call in this class.
    ''' </summary>
    ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the fields directly and bypasses the setters. The dirty flag, NoEdicaoObjeto and
    ''' IcSincronizando keep their current values, and the date goes back to DateTime.MinValue.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _dsCertificado = String.Empty
        _dsSerie = String.Empty
        _dsPortaOuIP = String.Empty
        _nmComputador = String.Empty
        _noModeloImpressora = 0
        _icSincronizado = False
        _dtMaximaEnvioNfeOffLine = Nothing
        _noVersaoTLS = 0
        _noTipoImpresso = 0
        _qtMinutoNfeOffLine = 0
        _dsPortaSerial = String.Empty
        _dsCaminhoBaseGunnebo = String.Empty
        _dsIPServidorGunnebo = String.Empty
        _noPDVGunnebo = 0
        _qtSegundosEntrarOffLine = 0
        'Atributos de Controle
        _noCheckSum = 0

    End Sub

    ''' <summary>
    ''' True after any setter changed a data value since construction or since the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function


    ''' <summary>
    ''' Replaces the BancoDeDados used by later DAL calls and leaves loaded values untouched.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Função que serve para consultar a Computador pela chave primária.
    ''' </summary>
    Friend Sub _consultar()

        ' Both key parts are required. A CdPessoaUsuaria of 0 or an empty NmComputador throws
        ' before any database access; Nothing counts as empty here. DsSerie plays no part in this
        ' lookup, and the DAL receives "" and two zeros for its remaining arguments.
        If Me.CdPessoaUsuaria = 0 OrElse Me.NmComputador = String.Empty Then Throw New Exception("Erro na consulta da Computador, não foi informado o código para pesquisa")
        Dim fabricaDados As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL
        Dim reader As System.Data.Common.DbDataReader = Nothing

        Try

            With fabricaDados

                ' Only the first row is read. If the reader has no row, every field keeps its
                ' current value.
                reader = ._consultar(BDados, Me.CdPessoaUsuaria, Me.NmComputador, "", 0, 0)
                If reader.Read Then

                    ' A null column maps to a default. Nothing becomes 0 for Int32, False for
                    ' Boolean and DateTime.MinValue for DateTime, and string columns become
                    ' String.Empty.
                    If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then Me.CdPessoaUsuaria = reader("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                    If reader("Ds_Certificado") IsNot DBNull.Value Then Me.DsCertificado = reader("Ds_Certificado") Else Me.DsCertificado = String.Empty
                    If reader("Ds_Serie") IsNot DBNull.Value Then Me.DsSerie = reader("Ds_Serie") Else Me.DsSerie = String.Empty
                    If reader("Nm_Computador") IsNot DBNull.Value Then Me.NmComputador = reader("Nm_Computador") Else Me.NmComputador = String.Empty
                    If reader("Dt_MaximaEnvioNfeOffLine") IsNot DBNull.Value Then Me.DtMaximaEnvioNfeOffLine = reader("Dt_MaximaEnvioNfeOffLine") Else Me.DtMaximaEnvioNfeOffLine = Nothing
                    If reader("No_VersaoTLS") IsNot DBNull.Value Then Me.NoVersaoTLS = reader("No_VersaoTLS") Else Me.NoVersaoTLS = Nothing
                    If reader("Ds_PortaOuIP") IsNot DBNull.Value Then Me.DsPortaOuIP = reader("Ds_PortaOuIP") Else Me.DsPortaOuIP = String.Empty
                    If reader("No_ModeloImpressora") IsNot DBNull.Value Then Me.NoModeloImpressora = reader("No_ModeloImpressora") Else Me.NoModeloImpressora = Nothing
                    If reader("No_TipoImpresso") IsNot DBNull.Value Then Me.NoTipoImpresso = reader("No_TipoImpresso") Else Me.NoTipoImpresso = Nothing
                    If reader("Qt_MinutoNfeOffLine") IsNot DBNull.Value Then Me.QtMinutoNfeOffLine = reader("Qt_MinutoNfeOffLine") Else Me.QtMinutoNfeOffLine = Nothing
                    If reader("Ds_PortaSerial") IsNot DBNull.Value Then Me.DsPortaSerial = reader("Ds_PortaSerial") Else Me.DsPortaSerial = String.Empty
                    If reader("Ds_CaminhoBaseGunnebo") IsNot DBNull.Value Then Me.DsCaminhoBaseGunnebo = reader("Ds_CaminhoBaseGunnebo") Else Me.DsCaminhoBaseGunnebo = String.Empty
                    If reader("Ds_IPServidorGunnebo") IsNot DBNull.Value Then Me.DsIPServidorGunnebo = reader("Ds_IPServidorGunnebo") Else Me.DsIPServidorGunnebo = String.Empty
                    If reader("No_PDVGunnebo") IsNot DBNull.Value Then Me.NoPDVGunnebo = reader("No_PDVGunnebo") Else Me.NoPDVGunnebo = Nothing
                    If reader("Qt_SegundosEntrarOffLine") IsNot DBNull.Value Then Me.QtSegundosEntrarOffLine = reader("Qt_SegundosEntrarOffLine") Else Me.QtSegundosEntrarOffLine = Nothing
                    If reader("Ic_Sincronizado") IsNot DBNull.Value Then Me.IcSincronizado = reader("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                    ' The checksum loaded here is the baseline that _validar later compares with
                    ' the database value in ALTERA mode.
                    If reader("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = reader("No_CheckSum") Else Me.NoCheckSum = 0


                End If

            End With
            ' This must come after the assignments. Loading goes through the setters, which raise
            ' the dirty flag, so it is cleared last to leave a freshly loaded object clean. It is
            ' also cleared when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally, so it is released on a failed read as well as on
            ' success.
            If reader IsNot Nothing Then reader.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Função persistência que grava o objeto de forma incremental.
    ''' </summary>
    Friend Sub _salvar()
        ' Explicit modes take priority: INCLUI always inserts and ALTERA always updates. Any other
        ' mode falls through to the existence check.
        Try
            'Testa se a edição da classe é de inclusão da Computador!
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.INCLUI Then

                'Como o objeto foi identificado com inclusão, chama a função de inclusão no banco
                _incluir()

            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.ALTERA Then

                'Como o objeto foi identificado com alteração, chama a função de alteração no banco
                _alterar()

            Else

                'Cria instância da fabrica de dados DAL  
                Dim fabricaDados As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL

                'Executa função para determinar se esta classe já existe no banco de dados.
                'Caso já exista, será alterada, caso contrário será incluída
                With fabricaDados
                    ' The existence check uses the three-part key CdPessoaUsuaria, DsSerie and
                    ' NmComputador. On this path NoEdicaoObjeto is not ALTERA, so the _validar run
                    ' inside _alterar skips the checksum test.
                    If ._existe(BDados, Me.CdPessoaUsuaria, Me.DsSerie, Me.NmComputador) Then

                        'Como o objeto já existe no banco de dados, chama a função de alteração no banco
                        _alterar()

                    Else

                        'Como o objeto não existe no banco de dados, chama a função de inclusão no banco
                        _incluir()

                    End If
                End With

            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Função que serve para incluir a Computador do banco de dados.
    ''' </summary>
    Friend Function _incluir() As Int32

        ' Exceptions from validation or from the DAL insert are rethrown to the caller of _salvar.
        Try
            'Cria instância da fabrica de dados DAL  
            Dim fabricaDados As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL

            'Testa se as validações para inclusão estão prontas
            _validar()

            'Executa a consulta para incluir o registro da Computador no banco
            fabricaDados._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Função que serve para alterar a Computador do banco de dados.
    ''' </summary>
    Friend Function _alterar()
        ' Validation runs first, so a stale checksum throws before any database read or write.
        Try
            'Testa se as validações para alteração estão prontas
            _validar()

            'Cria instância da fabrica de dados DAL
            Dim fabricaDados As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL

            'Executa a consulta para alterar o registro da Computador no banco
            If (_registroFoiAlterado()) Then fabricaDados._alterar(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Função que serve para excluir a Computador no banco de dados
    ''' </summary>
    Friend Sub _excluir()

        ' Deletes by the same three-part key that _existe uses. Neither validation nor the
        ' checksum test is applied.
        Try
            'Cria instância da fabrica de dados DAL
            Dim fabricaDados As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL

            'Executa a consulta para excluir o registro da Computador no banco
            fabricaDados._excluir(BDados, Me.CdPessoaUsuaria, Me.DsSerie, Me.NmComputador)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Função que serve para verificar se o registro foi alterado
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' Works on a copy so that the re-read from the database does not overwrite the caller's
        ' pending edits.
        Dim ComputadorTemp = _clonarObjeto()
        ' Reloads the copy by CdPessoaUsuaria and NmComputador. If no row exists, the copy keeps
        ' the current values and the comparison below finds no change.
        ComputadorTemp._consultar()

        ' Example: if the caller changed DsPortaSerial from "COM1" to "COM3" and the database
        ' still holds "COM1", the objects differ and this returns True.
        Return Not _objetoEIgual(ComputadorTemp)

    End Function


    ''' <summary>
    ''' The copy takes the 16 data properties and BDados. It does not take NoCheckSum,
    ''' NoEdicaoObjeto or IcSincronizando, which the comparison ignores anyway.
    ''' </summary>
    Friend Function _clonarObjeto() As ComputadorBO
        Dim novo As New ComputadorBO(BDados)
        With novo
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsCertificado = Me.DsCertificado
            .NmComputador = Me.NmComputador
            .DsSerie = Me.DsSerie

            .DtMaximaEnvioNfeOffLine = Me.DtMaximaEnvioNfeOffLine
            .NoVersaoTLS = Me.NoVersaoTLS
            .NoModeloImpressora = Me.NoModeloImpressora
            .DsPortaOuIP = Me.DsPortaOuIP
            .NoTipoImpresso = Me.NoTipoImpresso
            .IcSincronizado = Me.IcSincronizado
            .QtMinutoNfeOffLine = Me.QtMinutoNfeOffLine
            .DsPortaSerial = Me.DsPortaSerial
            .DsCaminhoBaseGunnebo = Me.DsCaminhoBaseGunnebo
            .DsIPServidorGunnebo = Me.DsIPServidorGunnebo
            .NoPDVGunnebo = Me.NoPDVGunnebo
            .QtSegundosEntrarOffLine = Me.QtSegundosEntrarOffLine
        End With
        Return novo
    End Function

    ''' <summary>
    ''' Checks the same 16 data properties that the clone copies, stopping at the first difference.
    ''' NoCheckSum is excluded, so a changed checksum alone never makes a record count as altered.
    ''' </summary>
    Friend Function _objetoEIgual(ComputadorBO As ComputadorBO) As Boolean
        With ComputadorBO

            ' Int32, Boolean and DateTime fields compare by value. String fields follow VB rules,
            ' so Nothing and "" are treated as equal.
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .DsCertificado <> Me.DsCertificado Then Return False
            If .NmComputador <> Me.NmComputador Then Return False
            If .DsSerie <> Me.DsSerie Then Return False
            If .NoModeloImpressora <> Me.NoModeloImpressora Then Return False
            If .DsPortaOuIP <> Me.DsPortaOuIP Then Return False
            If .DtMaximaEnvioNfeOffLine <> Me.DtMaximaEnvioNfeOffLine Then Return False
            If .NoVersaoTLS <> Me.NoVersaoTLS Then Return False
            If .NoTipoImpresso <> Me.NoTipoImpresso Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .QtMinutoNfeOffLine <> Me.QtMinutoNfeOffLine Then Return False
            If .DsPortaSerial <> Me.DsPortaSerial Then Return False
            If .DsCaminhoBaseGunnebo <> Me.DsCaminhoBaseGunnebo Then Return False
            If .DsIPServidorGunnebo <> Me.DsIPServidorGunnebo Then Return False
            If .NoPDVGunnebo <> Me.NoPDVGunnebo Then Return False
            If .QtSegundosEntrarOffLine <> Me.QtSegundosEntrarOffLine Then Return False


        End With
        Return True
    End Function

    ''' <summary>
    ''' Função que retorna o identificador do Computador
    ''' </summary>
    Private Function _consultarIdentificadorComputador(ByRef dal As IComputadorDAL) As Int32
        With dal
            Return ._consultarIdentificador(BDados)
        End With
    End Function

#Region " Métodos de Validação "

    ''' <summary>
    ''' Função que testa as abaixo validações do objeto ComputadorBO antes da inclusao do banco de dados:
    ''' </summary>
    Private Sub _validar()
        'Cria instância da fabrica de dados DAL
        Dim fabricaDados As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL

        ' Collects one ExceptionValidacaoVO per failed rule, and all of them are thrown together
        ' in one ErroValidacaoException.
        Dim excecoes As New List(Of ExceptionValidacaoVO)
        Dim encontrouErro As Boolean = False

        ' During synchronization every rule is skipped, including the concurrency test, so the
        ' write goes ahead whatever the stored checksum is.
        If IcSincronizando Then Exit Sub

        'Teste validação de concorrencia
        If NoEdicaoObjeto = Enumerador.TipoEdicao.ALTERA Then

            'Compara o checksum inicial do objeto com que foi obtido no momento da edição para verificar modificação
            Dim checksum = fabricaDados._obterNoCheckSum(BDados, Me.CdPessoaUsuaria, Me.NmComputador, Me.DsSerie)

            ' Example: a row loaded with NoCheckSum 5 whose database value has since become 6
            ' fails here, and the alteration is refused until the object is consulted again.
            If Not checksum = NoCheckSum Then
                excecoes.Add(New ExceptionValidacaoVO("CdComputador", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                encontrouErro = True
            End If

        End If

        ' Only the checksum rule exists, so this throws exactly when that rule failed. The message
        ' carries CdPessoaUsuaria, and the list carries the field-level detail.
        If encontrouErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, excecoes)
        End If

    End Sub

#End Region

End Class
