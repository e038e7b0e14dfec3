''' <summary>
''' Checks how SetPrinter chooses a DS620 and how GetPrinterName builds names from the printer lines
''' that Attach writes, each line holding a model code, a port number and firmware text. SetPrinter
''' leaves Printeridx at -1 when no DS620 is attached, and takes the port index of the only one when
''' there is one. With several it shows frmPortSetting.
''' </summary>
Public Class ScanTests
    <Fact>
    Sub OneDs620AmongOtherModelsIsChosenByItsPortIndex()
        ' Code 21 is not a DS620, so the DS620 on the second line gives index 1, and port 4 is
        ' padded to "04".
        Attach("21 2 DS620H 1.05", "20 4 DS620 1.10")
        SetPrinter()
        Assert.Equal(1S, Printeridx)
        Assert.Equal("DS620-04", GetPrinterName(Printeridx))
    End Sub

    <Fact>
    Sub NoDs620GivesMinusOne()
        Attach("21 2 DS620H 1.05", "30 1 DS820 1.00")
        Assert.False(GetPrinterList())
        SetPrinter()
        Assert.Equal(-1S, Printeridx)
    End Sub

    <Fact>
    Sub TwoDs620ShowThePortDialogAndTheChoiceGivesItsPortIndex()
        Attach("20 1 DS620 1.10", "21 2 DS620H 1.05", "20 3 DS620 1.10")
        Dim listed As String() = Nothing
        ' The Shown handler selects the second entry and clicks OK, which closes the dialog, so
        ' the test goes on without a user.
        Dim dialog = My.MyProject.Forms.frmPortSetting
        AddHandler dialog.Shown,
            Sub()
                listed = dialog.lstPrinter.Items.Cast(Of Object).Select(Function(item) item.ToString()).ToArray()
                dialog.lstPrinter.SelectedIndex = 1
                dialog.btnOK.PerformClick()
            End Sub
        SetPrinter()
        Assert.Equal({"DS620-01", "DS620-03"}, listed)
        ' The second entry is the DS620 on the third line, so the result is port index 2 and not
        ' list position 1.
        Assert.Equal(2S, Printeridx)
    End Sub

    <Theory>
    <InlineData("20 3 DS620 1.10", "DS620-03")>
    <InlineData("3 7 DS40 1.00", "DS40-07")>
    <InlineData("3 7 CXM_1.00", "CXM-07")>
    <InlineData("3 7 1.00", "CX-07")>
    <InlineData("10 5 TOWER 1.00", "TOWER_CTRL-")>
    <InlineData("22 5 UNKNOWN 1.00", "")>
    <InlineData("20 3", "")>
    Sub GetPrinterNameFollowsModelCodeAndFirmwarePrefix(line As String, expected As String)
        ' A DS40 or CXM prefix names code 3, and without one the name is "CX". Code 10 gives
        ' "TOWER_CTRL-" with no port, and an unknown code or missing firmware gives "".
        Attach(line)
        GetPrinterList()
        Assert.Equal(expected, GetPrinterName(0))
    End Sub

    <Fact>
    Sub GetPrinterNameIsEmptyAboveMaxArraySize()
        Attach("20 3 DS620 1.10")
        GetPrinterList()
        ' An index past MAX_ARRAY_SIZE gives "" and does not throw.
        Assert.Equal("", GetPrinterName(MAX_ARRAY_SIZE + 1))
    End Sub
End Class
