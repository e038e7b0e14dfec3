''' <summary>
''' Sends commands and data to the DS620 on port 0 and reads them back from the stand-in's
''' CSPSTAT_LOG and from its echoed replies.
''' </summary>
Public Class CommandTests
    ''' <summary>
    ''' GetTempFileName creates a new empty file, and xUnit builds a new instance for each test, so
    ''' every test's log starts empty.
    ''' </summary>
    Private ReadOnly log As String = Path.GetTempFileName()

    Public Sub New()
        ' Only one printer is attached, so it sits at port index 0 and index 1 stays empty.
        Attach("20 1 DS620 1.10")
        ' Each call appends one line to this log: the function name, the port, the length and the
        ' bytes as hex, so "ABC" becomes 414243.
        Environment.SetEnvironmentVariable("CSPSTAT_LOG", log)
    End Sub

    <Fact>
    Sub CommandTextAndRawDataArriveWithTheirBytes()
        Assert.Equal(3, SetCommand(0, "ABC", 3))
        Assert.Equal(3, CvSetCommand(0, "XYZ", 3))
        ' CvSetData is logged under the CvSetCommand name.
        Assert.Equal(3, CvSetData(0, {1, 2, 255}, 3))
        Assert.Equal({"SetCommand 0 3 414243", "CvSetCommand 0 3 58595A", "CvSetCommand 0 3 0102FF"}, File.ReadAllLines(log))
    End Sub

    <Fact>
    Sub QueryRepliesComeBackIntoTheCallersBufferWithTheirLength()
        ' The reply echoes the command into the null-filled buffer, and the return value is its
        ' length.
        Dim rb As String = New String(vbNullChar, 16)
        Dim ret = GetCommandEX(0, "STATUS", 6, rb, 16)
        Assert.Equal("STATUS", rb.Substring(0, ret))

        rb = New String(vbNullChar, 16)
        ret = CvGetCommandEX(0, "MEDIA", 5, rb, 16)
        Assert.Equal("MEDIA", rb.Substring(0, ret))

        Dim dwRetLen As Integer
        rb = New String(vbNullChar, 4)
        ' The 7-character command has to fit a 4-character buffer, so the reply is cut to "COUN"
        ' and dwRetLen reports 4.
        CvGetCommand(0, "COUNTER", 7, rb, 4, dwRetLen)
        Assert.Equal(4, dwRetLen)
        Assert.Equal("COUN", rb.Substring(0, dwRetLen))
    End Sub

    <Fact>
    Sub FirmwareArrivesOnceForThePrinterAndTheDuplexUnit()
        ' The Cv call is logged as SetFirmwDataWrite.
        Assert.Equal(2, CvSetFirmwDataWrite(0, {&HAA, &HBB}, 2))
        Assert.Equal(2, SetFirmwDataWrite(0, {&HCC, &HDD}, 2))
        Assert.Equal(1, SetDunitFirmwDataWrite(0, {&HEE}, 1))
        Assert.Equal({"SetFirmwDataWrite 0 2 AABB", "SetFirmwDataWrite 0 2 CCDD", "SetDunitFirmwDataWrite 0 1 EE"}, File.ReadAllLines(log))
    End Sub

    <Fact>
    Sub ColourDataVersionAndDataArrive()
        SetColorDataVersion(0, "V1", 2)
        CvSetColorDataVersion(0, "V2", 2)
        SetColorDataWrite(0, {&H10}, 1)
        CvSetColorDataWrite(0, {&H20}, 1)
        ' The Cv version call keeps its own name, but the Cv data write is logged as
        ' SetColorDataWrite.
        Assert.Equal({"SetColorDataVersion 0 2 5631", "CvSetColorDataVersion 0 2 5632", "SetColorDataWrite 0 1 10", "SetColorDataWrite 0 1 20"}, File.ReadAllLines(log))
    End Sub

    <Fact>
    Sub PortWithNoPrinterTakesNothing()
        ' With no printer at index 1, the call sends nothing and returns 0.
        Assert.Equal(0, SetCommand(1, "ABC", 3))
        Assert.Empty(File.ReadAllLines(log))
    End Sub
End Class
