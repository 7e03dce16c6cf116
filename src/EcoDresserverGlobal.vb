''' <summary>
''' Holds the one EcoDresserverApp that MyApplication_Startup creates for all other code.
''' </summary>
Public Module EcoDresserverGlobal
    Public theApp As EcoDresserverApp
End Module
