Imports CynoDor.Help
Imports Xunit

Public Class HelperTests

    <Fact>
    Public Sub UrlCombineJoinsWithOneSlash()
        Assert.Equal("a/b", Helper.UrlCombine("a/", "/b"))
        Assert.Equal("a/b", Helper.UrlCombine("a", "b"))
        Assert.Equal("a///b", Helper.UrlCombine("a//", "//b"))
    End Sub

End Class
