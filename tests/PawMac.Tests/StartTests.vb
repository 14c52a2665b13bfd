Public Class StartTests

    <Fact>
    Public Sub StartShowsTitleAndFunctions()
        Using h As New Harness()
            Dim functions = h.Ctl(Of ComboBox)("cmbFunction")
            Assert.Equal("PawMac 1.9.0.0", h.Form.Text)
            Assert.Equal({"Create Map File", "Convert to PAW", "Convert to Adventuron"}, functions.Items.Cast(Of String)())
            Assert.Equal("Convert to PAW", functions.Text)
        End Using
    End Sub

End Class
