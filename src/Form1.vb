' Builds, solves and reports a three-variable linear program on each button click, using a fresh
' Cplex model every time. Bounded variables, a maximised objective and two ≤ constraints are
' added, then solved. Only if Solve succeeds are values, reduced costs, duals and slacks printed
' to the solver's output and x2's value shown.
Imports ILOG.Concert
Imports ILOG.CPLEX

Public Class Form1

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click

        Dim solver As Cplex = New Cplex()
        Dim x As INumVar()() = New INumVar(1)() {}
        Dim range As IRange()() = New IRange(1)() {}

        ' Create range of non-negative numeric variables
        Dim lb() As Double = {0.0, 0.0, 0.0}
        ' Double.MaxValue leaves x2 and x3 effectively unbounded above, so only x1 is capped at
        ' 40.
        Dim ub() As Double = {40.0, Double.MaxValue, Double.MaxValue}
        Dim varname() As String = {"x1", "x2", "x3"}
        x(0) = solver.NumVarArray(3, lb, ub, varname)
        Dim objvals() As Double = {1.0, 2.0, 3.0}
        ' ScalProd pairs coefficients by position, so the objective is x1 + 2·x2 + 3·x3.
        Dim obj As IMaximize = solver.AddMaximize(solver.ScalProd(x(0), objvals))

        ' c1 is -x1 + x2 + x3 <= 20 and c2 is x1 - 3·x2 + x3 <= 30, and this order sets their row
        ' indexes in cvals and slacks.
        range(0) = New IRange() {solver.AddLe(solver.Sum(solver.Prod(-1.0, x(0)(0)), solver.Prod(1.0, x(0)(1)), solver.Prod(1.0, x(0)(2))), 20.0, "c1"), solver.AddLe(solver.Sum(solver.Prod(1.0, x(0)(0)), solver.Prod(-3.0, x(0)(1)), solver.Prod(1.0, x(0)(2))), 30.0, "c2")}

        ' Optimize the problem and print results
        If solver.Solve() Then
            Dim varvals() As Double = solver.GetValues(x(0))
            Dim redcosts() As Double = solver.GetReducedCosts(x(0))
            Dim cvals() As Double = solver.GetDuals(range(0))
            Dim slacks() As Double = solver.GetSlacks(range(0))
            solver.Output().WriteLine("Solution status = " + solver.GetStatus().ToString())
            solver.Output().WriteLine("Solution value  = " + solver.ObjValue.ToString())

            Dim nvars As Integer = solver.Ncols
            ' Ncols is 3 here and Nrows is 2, matching the lengths of the arrays indexed in both
            ' loops.
            For j As Integer = 0 To nvars - 1
                solver.Output().WriteLine("Column: " & j & " Value = " & varvals(j) & " Reduced cost = " & redcosts(j))
            Next j

            MessageBox.Show(varvals(1))
            Dim ncons As Integer = solver.Nrows
            For i As Integer = 0 To ncons - 1
                solver.Output().WriteLine("Row   : " & i & " Slack = " & slacks(i) & " Pi = " & cvals(i))
            Next i
        End If
        ' End releases the model and runs whether or not Solve succeeded.
        solver.[End]()
    End Sub
End Class
