''' <summary>
''' Opens a case file into the main form, appends a line, saves it to another file, then checks the
''' saved text and that the application's FileName follows each open and save.
''' </summary>
<Collection("Forms")>
Public Class CaseEditorTests

    <Fact>
    Public Sub OpenEditSave_KeepsTheTextAndTheFileName()
        ' GetTempFileName creates both files empty before the test uses them.
        Dim aFile As String = IO.Path.GetTempFileName
        Dim bFile As String = IO.Path.GetTempFileName
        IO.File.WriteAllText(aFile, "AREA A1 0,0 10,0 10,10 0,10")
        Using Main As New frmMain
            Main.OpenCase(aFile)
            Assert.Equal("AREA A1 0,0 10,0 10,10 0,10", Main.txt_Input.Text)
            Assert.Equal(aFile, Global.TTAM.My.MyProject.Application.FileName)
            Main.txt_Input.AppendText(vbCrLf & "FIRE F1")
            Main.SaveCase(bFile)
        End Using
        Assert.Equal("AREA A1 0,0 10,0 10,10 0,10" & vbCrLf & "FIRE F1", IO.File.ReadAllText(bFile))
        Assert.Equal(bFile, Global.TTAM.My.MyProject.Application.FileName)
        IO.File.Delete(aFile) : IO.File.Delete(bFile)
    End Sub

End Class
