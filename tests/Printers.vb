<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Attaches printers to the stand-in library through the file that CSPSTAT_PRINTERS names.
''' </summary>
Module Printers
    Sub Attach(ParamArray lines As String())
        Dim path = System.IO.Path.GetTempFileName()
        File.WriteAllLines(path, lines)
        Environment.SetEnvironmentVariable("CSPSTAT_PRINTERS", path)
    End Sub
End Module
