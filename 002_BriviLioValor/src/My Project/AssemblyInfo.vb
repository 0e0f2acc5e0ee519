Imports System.Reflection

' The revision is the database version of the newest structure script: ParametroBP.AtualizarEstruturaDoBanco
' reads the running program's version (My.Application.Info: the entry assembly, this one where there is none,
' as under the web host) from the seventh character of the version text ("5.0.0.1674" gives 1674).
<Assembly: AssemblyTitle("BriviLio.Valor")>
<Assembly: AssemblyVersion("5.0.0.1674")>
<Assembly: AssemblyFileVersion("5.0.0.1674")>
