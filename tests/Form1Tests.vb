' Runs the program's two jobs under Xvfb: its start opens Form1, and a click on Button1 solves the
' linear program and reports it.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class Form1Tests

    ' The start, as the program is run: My.Application opens Form1 with Button1; closing it ends Run.
    <Test>
    Public Sub StartOpensForm1WithButton1()
        Dim seen As Form = Nothing
        Dim hasButton1 As Boolean = False
        Dim onIdle As EventHandler = Sub()
                                         If Application.OpenForms.Count = 0 Then Return
                                         seen = Application.OpenForms(0)
                                         hasButton1 = seen.Controls.ContainsKey("Button1")
                                         seen.Close()
                                     End Sub
        AddHandler Application.Idle, onIdle
        Try
            GetType(WindowsApplication1.Form1).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}})
        Finally
            RemoveHandler Application.Idle, onIdle
        End Try
        Assert.That(seen, [Is].InstanceOf(Of WindowsApplication1.Form1)())
        Assert.That(hasButton1)
    End Sub

    ' A click solves max x1 + 2·x2 + 3·x3 and writes its status, objective, columns and rows.
    <Test>
    Public Sub ClickSolvesAndReports()
        Dim output As New IO.StringWriter()
        Dim console As IO.TextWriter = System.Console.Out
        Dim form As New WindowsApplication1.Form1()
        ' The message box is modal: close it once it opens.
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each open As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                        If open IsNot form Then open.Close()
                                    Next
                                End Sub
        form.Show()
        System.Console.SetOut(output)
        Try
            closer.Start()
            CType(form.Controls("Button1"), Button).PerformClick()
        Finally
            closer.Stop()
            System.Console.SetOut(console)
            form.Close()
        End Try
        Dim text As String = output.ToString()
        StringAssert.Contains("Solution status = Optimal", text)
        StringAssert.Contains("Solution value  = 202.5", text)
        StringAssert.Contains("Column: 0 Value = 40 Reduced cost = 3.5", text)
        StringAssert.Contains("Column: 1 Value = 17.5 Reduced cost = 0", text)
        StringAssert.Contains("Column: 2 Value = 42.5 Reduced cost = 0", text)
        StringAssert.Contains("Row   : 0 Slack = 0 Pi = 2.75", text)
        StringAssert.Contains("Row   : 1 Slack = 0 Pi = 0.25", text)
    End Sub
End Class
