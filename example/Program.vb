' The host's part, and no more: it sets the connection strings, loads the module and installs it.
Imports LORVAVEX.MINETRA.Satelites.GuardataValnolix.Core.BusinessLayer
Imports LORVAVEX.PROCNASA.GLOBAL

Module Program
    Sub Main()
        CONFIG.SystemConnectionString = Environment.GetEnvironmentVariable("GUARDATA_DB")
        CONFIG.EstuderConnectionString = CONFIG.SystemConnectionString
        Dim Guardata As New CLS_Guardata
        Console.WriteLine("{0}: {1}", Guardata.GetAssemblyName(), Guardata.ExecuteAssemblyBookStructure())
    End Sub
End Module
