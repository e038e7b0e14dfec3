Module Program
    ''' <summary>
    ''' Scans for DS620 printers, lets the user pick one, and prints the chosen printer's name.
    ''' </summary>
    <STAThread>
    Sub Main()
        SetPrinter()
        If Printeridx = -1 Then
            Console.WriteLine("No DS620 printer was found.")
        Else
            Console.WriteLine(GetPrinterName(Printeridx))
        End If
    End Sub
End Module
