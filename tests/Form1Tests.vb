Imports WindowsApplication1

Public Class Form1Tests

    ' The program's own start, up to the form it shows.
    Private Class Start
        Inherits WindowsApplication1.My.MyApplication

        Function MakeMainForm() As Form
            OnCreateMainForm()
            Return MainForm
        End Function
    End Class

    <Fact>
    Sub StartMakesForm1WithItsResources()
        Dim form As Form = New Start().MakeMainForm()
        Assert.IsType(Of Form1)(form)
        form.Show()
        Application.DoEvents()
        Assert.NotNull(form.BackgroundImage)
        Assert.Equal(16, form.Icon.Width)
        Assert.Equal("● Запись", CType(form, Form1).Button1.Text)
        form.Close()
    End Sub

End Class
