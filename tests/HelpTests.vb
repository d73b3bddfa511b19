Imports Xunit

Public Class HelpTests
    <Fact>
    Public Sub HelpFileStandsBesideTheProgram()
        ' CodeBase is where the assembly was loaded from, before any shadow copy.
        Dim Folder As String = IO.Path.GetDirectoryName(New Uri(GetType(clsSettings).Assembly.CodeBase).LocalPath)
        Assert.True(IO.File.Exists(IO.Path.Combine(Folder, "NotInDb.chm")))
    End Sub
End Class
