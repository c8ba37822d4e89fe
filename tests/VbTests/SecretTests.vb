Imports Secret

Public Class SecretTests
    <Fact>
    Public Sub EncriptaThenDecriptaOnThisMachineGivesTheInputBack()
        Dim c As New Cripto()
        Dim cifrado = c.Encripta("senha do servidor")
        Assert.NotEqual("", cifrado)
        Assert.NotEqual("senha do servidor", cifrado)
        Assert.Equal("senha do servidor", c.Decripta(My.Computer.Name, cifrado))
    End Sub

    <Fact>
    Public Sub DecriptaWithAnotherKeyOrBadInputGivesEmpty()
        Dim c As New Cripto()
        Assert.Equal("", c.Decripta(My.Computer.Name & "x", c.Encripta("abc")))
        Assert.Equal("", c.Decripta(My.Computer.Name, "not base64!"))
    End Sub
End Class
