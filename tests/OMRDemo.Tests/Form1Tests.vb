Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Drives Form1 end to end: shows it, reads its private session number by reflection, clicks
''' Button1 and checks the four result lines, then closes the form and expects loading the image on
''' that session to return 0.
''' </summary>
Public Class Form1Tests
    <Fact>
    Public Sub ButtonListsTheFourBoxesOfOmrtestAndClosingEndsTheSession()
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Dim form As New Form1()
        form.Show()
        Dim session As Integer = CInt(GetType(Form1).GetField("OMRSession", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form))
        Assert.NotEqual(0, session)

        CType(form.Controls("Button1"), Button).PerformClick()
        ' StringSplitOptions.None keeps empty entries, so a trailing CRLF would give five elements
        ' and fail the count.
        Dim lines = form.Controls("TextBox1").Text.Split(New String() {vbCrLf}, StringSplitOptions.None)
        Assert.Equal(4, lines.Length)
        Assert.StartsWith("#1 CHECKED (", lines(0))
        Assert.Equal("#2 UNCHECKED (0/0)", lines(1))
        Assert.StartsWith("#3 Unknown (", lines(2))
        Assert.StartsWith("#4 Unknown (", lines(3))

        form.Close()
        Assert.Equal(0, OMRDemo.OMRDemo.OMR_LoadImage(session, ".\omrtest.tif"))
    End Sub
End Class
