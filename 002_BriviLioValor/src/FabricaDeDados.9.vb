' Creates SQL Server data-access objects and works out a connection string for a system module.
' Each factory function asks NoTipoBD with module Nenhum and builds its SQL Server implementation
' only when that type is SqlServer. The connection helpers either read an encrypted local .Config
' file named after the module, or query ConexaoBP with the computer name and the serial number of
' drive C. Both paths give back the text "DsConexao|NoTipoBD", or an empty string when nothing is
' found. The module-to-name mapping sets both the config file name and the support messages.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Partial Public Class FabricaDeDados

    ''' <summary>
    ''' Any database type other than SqlServer falls through the Select and returns Nothing, so
    ''' callers must check for Nothing. The five factories below follow the same pattern.
    ''' </summary>
    Public Shared Function FabricarFechamentoDiarioDAL() As IFechamentoDiarioDAL

        Select Case FabricaDeDados.NoTipoBD(Enumerador.ModuloSistema.Nenhum)
            Case Enumerador.TipoBD.SqlServer
                Return New FechamentoDiarioDALSqlServer()
        End Select

        Return Nothing

    End Function
    Public Shared Function FabricarLogFechamentoDiarioDAL() As ILogFechamentoDiarioDAL

        Select Case FabricaDeDados.NoTipoBD(Enumerador.ModuloSistema.Nenhum)
            Case Enumerador.TipoBD.SqlServer
                Return New LogFechamentoDiarioDALSqlServer()
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarLmcEmAndamentoDAL() As ILmcEmAndamentoDAL

        Select Case FabricaDeDados.NoTipoBD(Enumerador.ModuloSistema.Nenhum)
            Case Enumerador.TipoBD.SqlServer
                Return New LmcEmAndamentoDALSqlServer()
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarConciliacaoOFXDAL() As IConciliacaoOFXDAL

        Select Case FabricaDeDados.NoTipoBD(Enumerador.ModuloSistema.Nenhum)
            Case Enumerador.TipoBD.SqlServer
                Return New ConciliacaoOFXDALSqlServer()
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarFonteIncidenciaImpostoDAL() As IFonteIncidenciaImpostoDAL

        Select Case FabricaDeDados.NoTipoBD(Enumerador.ModuloSistema.Nenhum)
            Case Enumerador.TipoBD.SqlServer
                Return New FonteIncidenciaImpostoDALSqlServer()
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarImpostoFecombustiveisDAL() As IImpostoFecombustiveisDAL

        Select Case FabricaDeDados.NoTipoBD(Enumerador.ModuloSistema.Nenhum)
            Case Enumerador.TipoBD.SqlServer
                Return New ImpostoFecombustiveisDALSqlServer()
        End Select

        Return Nothing

    End Function

#Region "Conexão"

#Region "Funções privadas"

    ''' <summary>
    ''' Returns "connection|database type" for the module, or String.Empty when zero records match
    ''' or any SqlException is raised. More than one match throws a message that asks the user to
    ''' call support and gives the disk serial and computer name.
    ''' </summary>
    Private Shared Function _obterConexaoServidorBrivilio(ByVal IdConexao As Integer, ByVal NoModuloSistema As Enumerador.ModuloSistema) As String
        Try

            Dim ListaDeConexoes As New List(Of Controlador.ConexaoBO)

            If NoModuloSistema = Enumerador.ModuloSistema.SincronizadorLocal Or NoModuloSistema = Enumerador.ModuloSistema.SincronizadorServidor Then
                ' Synchronizer modules pass IdConexao as 0, so only the computer name and the
                ' drive C serial select the record.
                ListaDeConexoes = (ConexaoBP.ConsultarConexao(0, 0, NoModuloSistema,
                                                             0, My.Computer.Name, _obterNumeroDoSerieHd("C"), "", ""))

                If ListaDeConexoes.Count > 1 Then
                    Throw New Exception("Entre em contato com suporte tecnico e informa o numero :" + _obterNumeroDoSerieHd("C") + " ,computador :" + My.Computer.Name + " ,Modulo Sistema '" + _obterNomeModuloSistema(NoModuloSistema) + "' esta com mais de uma configuracao")
                End If

            Else
                'Esta sendo pego qualquer outro modulo posto, modulo do cliete ou maneger  
                If NoModuloSistema = Enumerador.ModuloSistema.ValorDispositivosMoveis OrElse NoModuloSistema = Enumerador.ModuloSistema.ValorFidelidade Then
                    ' Mobile and loyalty modules are looked up by IdConexao alone, without any
                    ' machine identity.
                    ListaDeConexoes = (ConexaoBP.ConsultarConexao(0, 0, NoModuloSistema, IdConexao, "", "", "", ""))
                Else

                    If NoModuloSistema = Enumerador.ModuloSistema.ValorPosSitef Then
                        Try
                            ' For ValorPosSitef the local file is tried first, and its result is
                            ' returned as is. Only the exact "file not found" message leads to the
                            ' server query. Any other error, such as several connections in the
                            ' file, is thrown again.
                            Return _obterConexaoDoArquivoLocal(IdConexao, NoModuloSistema)
                        Catch ex As Exception
                            If ex.Message = "Não encontrado arquivo de configuração:" + Constante.CAMIMHO_ARQUIVOS_COMUNS + "\ValorPosSitef.Config" Then
                                ListaDeConexoes = (ConexaoBP.ConsultarConexao(0, 0, NoModuloSistema,
                                                    IdConexao, My.Computer.Name, _obterNumeroDoSerieHd("C"), "", ""))
                            Else
                                Throw ex
                            End If
                        End Try

                    Else
                        ListaDeConexoes = (ConexaoBP.ConsultarConexao(0, 0, NoModuloSistema,
                                                    IdConexao, My.Computer.Name, _obterNumeroDoSerieHd("C"), "", ""))
                    End If

                End If

                ' This duplicate check covers every branch that is not a synchronizer, including
                ' the ValorPosSitef server fallback.
                If ListaDeConexoes.Count > 1 Then
                    Throw New Exception("Entre em contato com suporte tecnico e informa o numero :" + _obterNumeroDoSerieHd("C") + " ,computador :" + My.Computer.Name & " ,Modulo Sistema '" + _obterNomeModuloSistema(NoModuloSistema) + " ,IdConexao " + IdConexao.ToString + " esta com mais de uma configuracao")
                End If

            End If

            If ListaDeConexoes.Count = 1 Then

                ' Mobile and loyalty modules skip _gerarArquivoDeConfiguracao. Both branches
                ' return the same "DsConexao|NoTipoBD" text.
                If NoModuloSistema <> Enumerador.ModuloSistema.ValorDispositivosMoveis AndAlso NoModuloSistema <> Enumerador.ModuloSistema.ValorFidelidade Then
                    _gerarArquivoDeConfiguracao(ListaDeConexoes(0), NoModuloSistema)

                    Return ListaDeConexoes(0).DsConexao & "|" & ListaDeConexoes(0).NoTipoBD.ToString

                Else

                    Return ListaDeConexoes(0).DsConexao & "|" & ListaDeConexoes(0).NoTipoBD.ToString

                End If

            Else

                Return String.Empty

            End If


        Catch ex As SqlException
            ' Database errors from the lookup are turned into an empty result instead of being
            ' raised.
            Return String.Empty
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the first line of "&lt;module&gt;.Config" in the common folder and decrypts it. It
    ''' splits the text into records on CR, and each record into "key=value" items on "|".
    ''' </summary>
    Private Shared Function _obterConexaoDoArquivoLocal(ByVal IdConexao As Integer, ByVal NoModuloSistema As Enumerador.ModuloSistema) As String
        Dim NomemModuloSistema As String = _obterNomeModuloSistema(NoModuloSistema)
        Dim DsConexao As String = String.Empty
        Dim NoTipoBD As String = String.Empty

        Dim Caminho As String
        Dim NomeArquivoConfig As String

        Caminho = Constante.CAMIMHO_ARQUIVOS_COMUNS

        ' If _obterNomeModuloSistema returns an empty name for an unmapped module, the file looked
        ' for is "\.Config".
        NomeArquivoConfig = "\" + NomemModuloSistema + ".Config"


        If System.IO.File.Exists(Caminho + NomeArquivoConfig) = False Then

            ' The text of this message is matched by _obterConexaoServidorBrivilio to decide on
            ' the server fallback.
            Throw New ExecuteSqlException("Não encontrado arquivo de configuração:" & Caminho + NomeArquivoConfig)

        End If

        Dim LinhaEncriptada As String = _lerLinhaArquivoTexto(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\" + NomeArquivoConfig.ToString())

        Dim LinhaDesencriptada As String = Comum.Seguranca.Cripto.DesCriptografar(LinhaEncriptada, "CHAVE_CRIPTOGRAFIA")
        ' Records are split on CR only. The LF of a CRLF pair stays at the start of the next
        ' record and is removed from each item by Replace(vbLf, "").
        Dim DsConexoes() As String = LinhaDesencriptada.Split(Chr(13))

        Dim IdConexao_Linha As Integer


        Dim IdConexaoValor As String = String.Empty


        If NoModuloSistema = Enumerador.ModuloSistema.ValorPosSitef Then
            If DsConexoes.Length > 1 Then
                ' A ValorPosSitef file must hold exactly one record. More than one throws before
                ' any parsing.
                Throw New Exception("Foi encontrado mais de uma conexao no arquivo local para modulo sistema 'ValorPosSitef' por favor 'Entre em contato com suporte técnico é informa o número :" + _obterNumeroDoSerieHd("C") + " ,Computador :" + My.Computer.Name)
            End If
        End If

        For i As Integer = 0 To DsConexoes.Length - 1

            Dim str As String = DsConexoes(i)
            Dim DsItensConexao() As String = DsConexoes(i).Split("|"c)

            ' For these two modules IdConexao is ignored. The first record whose items give both
            ' DsConexao and NoTipoBD is returned at once.
            If NoModuloSistema = Enumerador.ModuloSistema.ValorPosSitef OrElse NoModuloSistema = Enumerador.ModuloSistema.SincronizadorServidor Then

                Dim DsItensConexao1() As String = DsConexoes(i).Split("|"c)

                For j As Integer = 0 To DsItensConexao1.Length - 1
                    Dim itemConexao As String = DsItensConexao1(j).Replace(vbLf, "")
                    If itemConexao.IndexOf("DsConexao") <> -1 Then
                        ' Only the text after the first "=" is kept, so values that contain "="
                        ' survive. For example, "DsConexao=Data Source=srv;Initial Catalog=db"
                        ' gives "Data Source=srv;Initial Catalog=db".
                        DsConexao = itemConexao.Substring(itemConexao.IndexOf("=") + 1)
                    End If
                    If itemConexao.IndexOf("NoTipoBD") <> -1 Then
                        NoTipoBD = itemConexao.Substring(itemConexao.IndexOf("=") + 1)
                    End If
                    If DsConexao <> String.Empty AndAlso NoTipoBD <> String.Empty Then

                        Return DsConexao & "|" & NoTipoBD

                    End If
                Next

            Else
                For j As Integer = 0 To DsItensConexao.Length - 1
                    Dim itemConexao As String = DsItensConexao(j).Replace(vbLf, "")

                    If itemConexao.IndexOf("IdConexao") <> -1 Then

                        IdConexaoValor = itemConexao.Substring(itemConexao.IndexOf("=") + 1)
                        Exit For
                    End If
                Next
            End If

            ' A string is compared with an Integer here, so VB converts it numerically: "5"
            ' matches IdConexao 5.
            If IdConexaoValor = IdConexao Then
                Dim DsItensConexao1() As String = DsConexoes(i).Split("|"c)
                For j As Integer = 0 To DsItensConexao1.Length - 1
                    Dim itemConexao As String = DsItensConexao1(j).Replace(vbLf, "")
                    If itemConexao.IndexOf("IdConexao") <> -1 Then
                        IdConexao_Linha = CInt(itemConexao.Substring(itemConexao.IndexOf("=") + 1))
                    End If
                    ' DsConexao and NoTipoBD are taken only after this record's IdConexao item has
                    ' set IdConexao_Linha. Within a record, the IdConexao item should therefore
                    ' come before them.
                    If IdConexao_Linha = IdConexao Then

                        If itemConexao.IndexOf("DsConexao") <> -1 Then
                            DsConexao = itemConexao.Substring(itemConexao.IndexOf("=") + 1)
                        End If
                        If itemConexao.IndexOf("NoTipoBD") <> -1 Then
                            NoTipoBD = itemConexao.Substring(itemConexao.IndexOf("=") + 1)
                        End If

                    End If
                Next

            End If
        Next

        ' IdConexao_Linha is only assigned inside a matching record, so a mismatch here means no
        ' record carried the requested IdConexao.
        If IdConexao <> IdConexao_Linha Then
            Throw New Exception("Não foi possivel encontrar a conexão que você selecionou no arquivo local 'Entre em contato com suporte técnico é informa o número :" + _obterNumeroDoSerieHd("C") + " ,Computador :" + My.Computer.Name + " ,Modulo Sistema " + NomemModuloSistema)
        Else

            Return DsConexao & "|" & NoTipoBD

        End If

    End Function

    ''' <summary>
    ''' Uses late-bound Scripting.FileSystemObject through COM. An empty Drive falls back to
    ''' fso.GetDriveName. The absolute value of the volume serial is returned as text, and a drive
    ''' that is not ready gives "-1".
    ''' </summary>
    Public Shared Function _obterNumeroDoSerieHd(ByVal Drive As String) As String
        Dim fso As Object = Nothing
        Dim d As Object = Nothing
        fso = CreateObject("Scripting.FileSystemObject")
        If Drive <> "" Then
            d = fso.GetDrive(Drive)
        Else
            d = fso.GetDrive(fso.GetDriveName)
        End If
        With d
            If .IsReady Then
                Return Math.Abs(.SerialNumber)
            Else
                Return -1
            End If
        End With
    End Function

    ''' <summary>
    ''' Maps a module to the base name of its config file. Modules not listed give String.Empty,
    ''' while Nenhum throws.
    ''' </summary>
    Private Shared Function _obterNomeModuloSistema(ByVal NoModuloSistema As Enumerador.ModuloSistema) As String
        Dim NomemModuloSistema As String = String.Empty
        If NoModuloSistema = Enumerador.ModuloSistema.Comercial Then
            NomemModuloSistema = "ValorWindowns"

        ElseIf NoModuloSistema = Enumerador.ModuloSistema.ValorFronteiro Then
            NomemModuloSistema = "ValorFrotaWindows"

        ElseIf NoModuloSistema = Enumerador.ModuloSistema.SincronizadorLocal Then
            NomemModuloSistema = "ValorSincronizadorLocal"

        ElseIf NoModuloSistema = Enumerador.ModuloSistema.SincronizadorServidor Then
            NomemModuloSistema = "ValorSincronizadorServidor"

        ElseIf NoModuloSistema = Enumerador.ModuloSistema.ValorPDVeGAB Then
            NomemModuloSistema = "ValorPDVeGAB"

        ElseIf NoModuloSistema = Enumerador.ModuloSistema.ValorDispositivosMoveis Then
            NomemModuloSistema = "ValorDispMovel"

        ElseIf NoModuloSistema = Enumerador.ModuloSistema.ValorFidelidade Then
            NomemModuloSistema = "ValorFidelidade"

        ElseIf NoModuloSistema = Enumerador.ModuloSistema.SatServico Then
            NomemModuloSistema = "SatServico"

        ElseIf NoModuloSistema = Enumerador.ModuloSistema.SatDispositivoMovel Then
            NomemModuloSistema = "SatDispositivoMovel"

        ElseIf NoModuloSistema = Enumerador.ModuloSistema.ValorPosSitef Then
            NomemModuloSistema = "ValorPosSitef"

        ElseIf NoModuloSistema = Enumerador.ModuloSistema.Nenhum Then
            Throw New Exception("Não foi definido o NoTipoBD")

        End If
        Return NomemModuloSistema
    End Function

    Private Shared Sub _gerarArquivoDeConfiguracao(ByVal Conexao As Controlador.ConexaoBO, ByVal NoModuloSistema As Enumerador.ModuloSistema)

    End Sub

    ''' <summary>
    ''' Writes the text as one line followed by a newline. Disposing the StreamWriter also closes
    ''' the underlying FileStream.
    ''' </summary>
    Private Shared Sub _gravaLinhaArquivoTexto(ByVal DsCaminhoArquivo As String, ByVal ArquivoTXT As String)

        Dim fs As New System.IO.FileStream(DsCaminhoArquivo, IO.FileMode.OpenOrCreate)

        Dim sw As New System.IO.StreamWriter(fs)
        sw.WriteLine(ArquivoTXT)
        sw.Flush()

        sw.Dispose()

    End Sub

    ''' <summary>
    ''' Returns only the first line of the file. A missing file gives String.Empty, and an empty
    ''' existing file gives Nothing from ReadLine.
    ''' </summary>
    Private Shared Function _lerLinhaArquivoTexto(ByVal arquivo As String) As String

        Dim objstream As System.IO.StreamReader

        Dim conteudo As String = String.Empty

        If System.IO.File.Exists(arquivo) Then
            objstream = New System.IO.StreamReader(arquivo)
            conteudo = objstream.ReadLine()
            objstream.Close()
        End If

        Return conteudo

    End Function

#End Region


#End Region
End Class
