Public Class Base32Tests
    <Fact>
    Public Sub Placeholder()
        Assert.True(True)
    End Sub
End Class
