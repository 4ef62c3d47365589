' Placeholder: the host stand-in's console script runner (written with [engine]).
Module Program
    Sub Main()
    End Sub
End Module
