''' <summary>The main form, for the classes that log or read its settings.</summary>
Public Class formid
    Public Shared fm As formMain
End Class
