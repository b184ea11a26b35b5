Public Class Form1Tests
    Public Sub New()
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
    End Sub

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub StartFillsEachLoggersSettingsFromInitCfg()
        Using form As New Form1()
            form.Show()
            Dim table = Find(Of ListView)(form, "lvwComm")
            Assert.Equal(8, table.Items.Count)
            For row = 0 To 7
                For logger = 1 To 3
                    Assert.Equal("0000" & logger & (row + 1), table.Items(row).SubItems(logger).Text)
                Next
            Next
        End Using
    End Sub
End Class
