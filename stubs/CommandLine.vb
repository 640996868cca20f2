' Stand-in for Microsoft.VisualBasic's Command(), which under Mono drops the quotes around each
' argument without a space. This one returns the arguments each in double quotes, as the calling
' program passes them, so that Sub Main finds its five quoted values.
Module CommandLine
    Public Function Command() As String
        Return String.Join(" ", Environment.GetCommandLineArgs().Skip(1).Select(Function(arg) """" & arg & """"))
    End Function
End Module
