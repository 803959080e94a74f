Public Class EnvTests
    <Fact>
    Public Sub Where()
        Using closer As New MessageBoxCloser
            Assert.False(Execute("/nonexistent/file.txt"))
            Console.WriteLine(String.Join("|", closer.Captions))
            Assert.Equal(1, closer.Captions.Count)
        End Using
    End Sub
End Class
