' Applies deletions that arrive through synchronization to the local database, with one private
' function per table, all sharing LocalBDados, usuarioVO and the Andamento event from the rest of
' the partial class. Each function splits the record's DsChave on semicolons into that table's key
' fields and converts them implicitly to the declared types. It then looks the row up through the
' table's BP object and, if it is found, binds it to the local database, consults it, flags it as
' synchronizing and deletes it. Afterwards it removes the synchronization entry on the server. Any
' exception is reported through Andamento and the text log, and the function returns False;
' otherwise it returns True.
Imports System.ServiceModel
Imports BriviLio.Valor.Comum.ValidacaoFormulario
Imports System.Xml.Serialization
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum.Enumerador
Imports FirebirdSql.Data.Common
Imports FirebirdSql.Data.FirebirdClient
Imports FirebirdSql.Data.Isql
Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Deletes the local CFOP row named by a synchronization record and then clears that record on
    ''' the server. The two counters are not changed here; they are only forwarded to Andamento when
    ''' something fails, so the caller keeps ownership of progress counting. Returns True when both
    ''' steps finish, even if no local row existed, and False after any exception.
    ''' </summary>
    Private Function _excluirCFOPLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CFOPBP As New CFOPBP(LocalBDados, usuarioVO)
            Dim CFOPBO As New CFOPBO(LocalBDados)

            ' DsChave holds the key fields separated by semicolons in the order the _obter
            ' overload expects. A key without a semicolon yields a one-element array, and a
            ' Nothing DsChave throws here and lands in the Catch.
            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim CdCFOP As Integer

            ' The string is converted to Integer by Visual Basic's implicit conversion. For
            ' example, "5102" gives 5102, while a non-numeric value throws InvalidCastException,
            ' which the Catch turns into a False result.
            CdCFOP = arrChave(0)

            ' The instance created just above is replaced by whatever _obter returns, and Nothing
            ' here means the row is not present locally.
            CFOPBO = CFOPBP._obter(CdCFOP)

            ' A missing local row is not an error: the deletion is skipped, but the server entry
            ' is still removed, so an already-deleted row does not stay pending.
            If CFOPBO IsNot Nothing Then
                With CFOPBO
                    ' The object from _obter is rebound to LocalBDados so that _consultar and
                    ' _excluir act on the local database. IcSincronizando is the only property
                    ' changed between the consultation and the deletion.
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            ' This runs only after the local deletion has returned normally. If _excluir throws,
            ' control jumps to the Catch, and the server entry is left in place.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The operation label names the table so the progress listener can tell which deletion
            ' failed. The message of the exception is passed as the detail, and the status is set
            ' to ProcessamentoComErros.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CFOP", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            ' The full exception is also written to the text log under the "Sincronizacao"
            ' category, which keeps the stack trace that the Andamento message omits.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the CFOP deletion, keyed by the single field CfMercosur. That field is kept as
    ''' a String, so no numeric conversion can fail here.
    ''' </summary>
    Private Function _excluirCESTLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CESTBP As New CESTBP(LocalBDados, usuarioVO)
            Dim CESTBO As New CESTBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim CfMercosur As String

            ' Only the first field is read, and any further semicolon-separated fields are
            ' ignored.
            CfMercosur = arrChave(0)

            CESTBO = CESTBP._obter(CfMercosur)

            If CESTBO IsNot Nothing Then
                With CESTBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CEST", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the local Certificado row identified by a two-field key, Cnpj and Modelo, in that
    ''' order.
    ''' </summary>
    Private Function _excluirCertificadoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CertificadoBP As New CertificadoBP(LocalBDados, usuarioVO)
            Dim CertificadoBO As New CertificadoBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim Cnpj As Integer
            Dim Modelo As String

            ' Both fields are required: a DsChave with no semicolon has no arrChave(1), so the
            ' next line throws IndexOutOfRangeException and the method returns False.
            Cnpj = arrChave(0)
            Modelo = arrChave(1)

            CertificadoBO = CertificadoBP._obter(Cnpj, Modelo)

            If CertificadoBO IsNot Nothing Then
                With CertificadoBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Certificado", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the local CEP row. NrCEP stays a String, so the key text is passed to _obter exactly
    ''' as received, leading zeros included.
    ''' </summary>
    Private Function _excluirCEPLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CEPBP As New CEPBP(LocalBDados, usuarioVO)
            Dim CEPBO As New CEPBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim NrCEP As String

            NrCEP = arrChave(0)

            CEPBO = CEPBP._obter(NrCEP)

            If CEPBO IsNot Nothing Then
                With CEPBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CEP", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local CentroDeResultado row whose key is scoped by company. For example, "2;15"
    ''' gives IdEmpresa 2 and IdCentroDeResultado 15.
    ''' </summary>
    Private Function _excluirCentroDeResultadoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CentroDeResultadoBP As New CentroDeResultadoBP(LocalBDados, usuarioVO)
            Dim CentroDeResultadoBO As New CentroDeResultadoBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim IdEmpresa As Integer
            Dim IdCentroDeResultado As Integer

            IdEmpresa = arrChave(0)
            IdCentroDeResultado = arrChave(1)

            CentroDeResultadoBO = CentroDeResultadoBP._obter(IdEmpresa, IdCentroDeResultado)

            If CentroDeResultadoBO IsNot Nothing Then
                With CentroDeResultadoBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CentroDeResultado", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local CentroDeCustoCliente row identified by company, cost center and client user.
    ''' For example, "1;5;42" gives IdEmpresa 1, IdCentroDeCusto 5 and IdUsuarioCliente 42; a key
    ''' with fewer than three fields fails at the array index and returns False.
    ''' </summary>
    Private Function _excluirCentroDeCustoClienteLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CentroDeCustoClienteBP As New CentroDeCustoClienteBP(LocalBDados, usuarioVO)
            Dim CentroDeCustoClienteBO As New CentroDeCustoClienteBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim IdEmpresa As Integer
            Dim IdCentroDeCusto As Integer
            Dim IdUsuarioCliente As Integer

            IdEmpresa = arrChave(0)
            IdCentroDeCusto = arrChave(1)
            IdUsuarioCliente = arrChave(2)

            CentroDeCustoClienteBO = CentroDeCustoClienteBP._obter(IdEmpresa, IdCentroDeCusto, IdUsuarioCliente)

            If CentroDeCustoClienteBO IsNot Nothing Then
                With CentroDeCustoClienteBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CentroDeCustoCliente", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local CarteiraBoleto row using a five-field key whose order must match the _obter
    ''' parameters.
    ''' </summary>
    Private Function _excluirCarteiraBoletoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CarteiraBoletoBP As New CarteiraBoletoBP(LocalBDados, usuarioVO)
            Dim CarteiraBoletoBO As New CarteiraBoletoBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim IdEstabelecimento As Integer
            Dim IdCliente As Integer
            Dim Matriz As Integer
            Dim QtBanco As Integer
            Dim Sequencia As Integer

            ' For example, "3;10;1;2;7" gives IdEstabelecimento 3, IdCliente 10, Matriz 1, QtBanco
            ' 2 and Sequencia 7. Any field that is missing or non-numeric makes the method return
            ' False, and the server entry is kept.
            IdEstabelecimento = arrChave(0)
            IdCliente = arrChave(1)
            Matriz = arrChave(2)
            QtBanco = arrChave(3)
            Sequencia = arrChave(4)

            CarteiraBoletoBO = CarteiraBoletoBP._obter(IdEstabelecimento, IdCliente, Matriz, QtBanco, Sequencia)

            If CarteiraBoletoBO IsNot Nothing Then
                With CarteiraBoletoBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CarteiraBoleto", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local CartaoRfId row keyed by company and card number. The card number stays a
    ''' String, so only IdEmpresa goes through numeric conversion.
    ''' </summary>
    Private Function _excluirCartaoRfIdLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CartaoRfIdBP As New CartaoRfIdBP(LocalBDados, usuarioVO)
            Dim CartaoRfIdBO As New CartaoRfIdBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim IdEmpresa As Integer
            Dim NrCartao As String

            IdEmpresa = arrChave(0)
            NrCartao = arrChave(1)

            CartaoRfIdBO = CartaoRfIdBP._obter(IdEmpresa, NrCartao)

            If CartaoRfIdBO IsNot Nothing Then
                With CartaoRfIdBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CartaoRfId", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local CartaoFidelidade row by card number alone. Here NrCartao is converted to
    ''' Integer, unlike the RFID card, so a value that is non-numeric or beyond the Integer range
    ''' fails the method.
    ''' </summary>
    Private Function _excluirCartaoFidelidadeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CartaoFidelidadeBP As New CartaoFidelidadeBP(LocalBDados, usuarioVO)
            Dim CartaoFidelidadeBO As New CartaoFidelidadeBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim NrCartao As Integer

            NrCartao = arrChave(0)

            CartaoFidelidadeBO = CartaoFidelidadeBP._obter(NrCartao)

            If CartaoFidelidadeBO IsNot Nothing Then
                With CartaoFidelidadeBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CartaoFidelidade", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local Cartao row identified by company, card user and part, in that order. For
    ''' example, "1;8;300" gives IdEmpresa 1, IdUsuarioCartao 8 and IdPeca 300.
    ''' </summary>
    Private Function _excluirCartaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CartaoBP As New CartaoBP(LocalBDados, usuarioVO)
            Dim CartaoBO As New CartaoBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim IdEmpresa As Integer
            Dim IdUsuarioCartao As Integer
            Dim IdPeca As Integer

            IdEmpresa = arrChave(0)
            IdUsuarioCartao = arrChave(1)
            IdPeca = arrChave(2)

            CartaoBO = CartaoBP._obter(IdEmpresa, IdUsuarioCartao, IdPeca)

            If CartaoBO IsNot Nothing Then
                With CartaoBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Cartao", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local CartaFrete row keyed by company and freight letter id, with both fields
    ''' converted to Integer.
    ''' </summary>
    Private Function _excluirCartaFreteLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CartaFreteBP As New CartaFreteBP(LocalBDados, usuarioVO)
            Dim CartaFreteBO As New CartaFreteBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim IdEmpresa As Integer
            Dim IdCartaFrete As Integer

            IdEmpresa = arrChave(0)
            IdCartaFrete = arrChave(1)

            CartaFreteBO = CartaFreteBP._obter(IdEmpresa, IdCartaFrete)

            If CartaFreteBO IsNot Nothing Then
                With CartaFreteBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CartaFrete", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local CargaFila row keyed by company and queue id. For example, "7;3;9" uses 7 and
    ''' 3, and the third field is ignored.
    ''' </summary>
    Private Function _excluirCargaFilaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CargaFilaBP As New CargaFilaBP(LocalBDados, usuarioVO)
            Dim CargaFilaBO As New CargaFilaBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim IdEmpresa As Integer
            Dim IdCargaFila As Integer

            IdEmpresa = arrChave(0)
            IdCargaFila = arrChave(1)

            CargaFilaBO = CargaFilaBP._obter(IdEmpresa, IdCargaFila)

            If CargaFilaBO IsNot Nothing Then
                With CargaFilaBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CargaFila", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local CarCob row keyed by company and NrCarCob, with both fields converted to
    ''' Integer.
    ''' </summary>
    Private Function _excluirCarCobLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CarCobBP As New CarCobBP(LocalBDados, usuarioVO)
            Dim CarCobBO As New CarCobBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim IdEmpresa As Integer
            Dim NrCarCob As Integer

            IdEmpresa = arrChave(0)
            NrCarCob = arrChave(1)

            CarCobBO = CarCobBP._obter(IdEmpresa, NrCarCob)

            If CarCobBO IsNot Nothing Then
                With CarCobBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela CarCob", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local Caixa row keyed by company, establishment, cash date and cash number, which
    ''' makes it the only key here that includes a date.
    ''' </summary>
    Private Function _excluirCaixaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CaixaBP As New CaixaBP(LocalBDados, usuarioVO)
            Dim CaixaBO As New CaixaBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim IdEmpresa As Integer
            Dim IdEstabelecimento As Integer
            Dim DtCaixa As Date
            Dim NrCaixa As Byte

            IdEmpresa = arrChave(0)
            IdEstabelecimento = arrChave(1)
            ' The text is converted to Date by Visual Basic's implicit conversion, which follows
            ' the current culture, so the sender's date format must parse on this machine or the
            ' method returns False.
            DtCaixa = arrChave(2)
            ' NrCaixa is a Byte, so a value above 255 or below 0 raises OverflowException and is
            ' handled by the Catch.
            NrCaixa = arrChave(3)

            CaixaBO = CaixaBP._obter(IdEmpresa, IdEstabelecimento, DtCaixa, NrCaixa)

            If CaixaBO IsNot Nothing Then
                With CaixaBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Caixa", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a local BrindeFidelidade row by its single Integer id. Like the other functions, it
    ''' still clears the server entry when no local row is found.
    ''' </summary>
    Private Function _excluirBrindeFidelidadeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BrindeFidelidadeBP As New BrindeFidelidadeBP(LocalBDados, usuarioVO)
            Dim BrindeFidelidadeBO As New BrindeFidelidadeBO(LocalBDados)

            Dim arrChave() As String = SincronizacaoBO.DsChave.Split(New Char() {";"c})
            Dim IdBrindeFidelidade As Integer

            IdBrindeFidelidade = arrChave(0)

            BrindeFidelidadeBO = BrindeFidelidadeBP._obter(IdBrindeFidelidade)

            If BrindeFidelidadeBO IsNot Nothing Then
                With BrindeFidelidadeBO
                    .DefinirBDados(LocalBDados)
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela BrindeFidelidade", ex.Message, AndamentoProcessamento.ProcessamentoComErros, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

End Class
