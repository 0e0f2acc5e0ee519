Imports System.Data.Common
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

Namespace Conversor

    ''' <summary>
    ''' Conversões para texto usadas pelas camadas de acesso a dados.
    ''' </summary>
    Public Module ParaString

        ''' <summary>
        ''' Texto do erro de um comando SQL: a mensagem do erro seguida do comando com o valor de
        ''' cada parâmetro posto no lugar do seu nome, para que o comando que falhou possa ser lido
        ''' e executado de novo como está. Chamado como ParaString.MergeSqlEParametro(comando, ex)
        ''' ou comando.MergeSqlEParametro(ex).
        ''' </summary>
        <Extension()>
        Public Function MergeSqlEParametro(ByVal Comando As DbCommand, ByVal Excecao As Exception) As String
            Dim DsComando As String = Comando.CommandText
            ' Nomes mais longos primeiro, para que @Id não troque o início de @IdCliente.
            Dim Parametros As List(Of DbParameter) = Comando.Parameters.Cast(Of DbParameter)().OrderByDescending(Function(P) P.ParameterName.Length).ToList()
            For Each Parametro As DbParameter In Parametros
                Dim NmParametro As String = Parametro.ParameterName
                If Not NmParametro.StartsWith("@") AndAlso Not NmParametro.StartsWith(":") Then NmParametro = "@" & NmParametro
                Dim DsValor As String = _valorSQL(Parametro.Value)
                DsComando = Regex.Replace(DsComando, Regex.Escape(NmParametro) & "(?![\w@#$])", Function(M) DsValor, RegexOptions.IgnoreCase)
            Next
            Return Excecao.Message & vbCrLf & DsComando
        End Function

        Private Function _valorSQL(ByVal Valor As Object) As String
            If Valor Is Nothing OrElse Valor Is DBNull.Value Then Return "NULL"
            If TypeOf Valor Is String OrElse TypeOf Valor Is Char OrElse TypeOf Valor Is Guid Then Return "'" & Valor.ToString().Replace("'", "''") & "'"
            If TypeOf Valor Is DateTime Then Return "'" & CDate(Valor).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture) & "'"
            If TypeOf Valor Is Boolean Then Return If(CBool(Valor), "1", "0")
            If TypeOf Valor Is IFormattable Then Return DirectCast(Valor, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
            Return "'" & Valor.ToString().Replace("'", "''") & "'"
        End Function

        ''' <summary>
        ''' Só os dígitos do texto (CPF/CNPJ sem pontos, barras e traços); Nothing dá String.Empty.
        ''' </summary>
        Public Function RetirarCaracteresNaoNumericos(ByVal DsTexto As String) As String
            If DsTexto Is Nothing Then Return String.Empty
            Return New String(DsTexto.Where(Function(C) Char.IsDigit(C)).ToArray())
        End Function

    End Module

End Namespace
