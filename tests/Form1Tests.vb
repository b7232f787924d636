Public Class Form1Tests
    Private Shared Function Find(f As Form, name As String) As Control
        Return f.Controls.Find(name, True)(0)
    End Function

    <Fact>
    Public Sub StartOffersAddressesAndPortsWithTransferGroupsDisabled()
        Using f As New MpcipPointLoader.Form1
            f.Show()
            Dim addresses = CType(Find(f, "ComboBox1"), ComboBox)
            Dim ports = CType(Find(f, "ComboBox2"), ComboBox)
            Assert.Equal({"192.168.0.110", "192.168.0.117"}, addresses.Items.Cast(Of String)())
            Assert.Equal({"50001", "50002"}, ports.Items.Cast(Of String)())
            Assert.False(Find(f, "GroupBox1").Enabled)
            Assert.False(Find(f, "GroupBox2").Enabled)
        End Using
    End Sub
End Class
