''' <summary>
''' Port dialog that SetPrinter shows when more than one DS620 is attached. It lists the DS620s of
''' the last scan and sets Printeridx to the port index of the one chosen.
''' </summary>
Public Class frmPortSetting
    Inherits Form

    Friend WithEvents lstPrinter As New ListBox With {.Location = New Point(12, 12), .Size = New Size(200, 95)}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(137, 115)}

    Public Sub New()
        Text = "Port Setting"
        ClientSize = New Size(224, 150)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Controls.AddRange({lstPrinter, btnOK})
        AcceptButton = btnOK
    End Sub

    Private Sub frmPortSetting_Load(sender As Object, e As EventArgs) Handles Me.Load
        lstPrinter.Items.Clear()
        For i = 0 To PrinterNum_DS - 1
            lstPrinter.Items.Add(New ComboItem(PrinterList(i).Name, PrinterList(i).Number))
        Next
        lstPrinter.SelectedIndex = 0
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Printeridx = CType(lstPrinter.SelectedItem, ComboItem).Number
        Close()
    End Sub
End Class
