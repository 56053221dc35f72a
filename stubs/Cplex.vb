' Stand-in for IBM's ILOG.CPLEX.Cplex, which can't be had here: the members that Form1 calls, in the
' forms it calls them. The model is handed to Google.OrTools' GLOP linear solver, which solves it.
Imports Google.OrTools.LinearSolver
Imports ILOG.Concert

Namespace ILOG.CPLEX

    Public Class Cplex

        ' Bounds of 1e20 and beyond count as infinite, as in CPLEX; GLOP takes only real infinities.
        Private Const Infinity As Double = 1.0E+20

        Private ReadOnly _solver As Solver = Solver.CreateSolver("GLOP")
        Private _status As Solver.ResultStatus = Solver.ResultStatus.NOT_SOLVED

        ' A sum of coefficients times variables.
        Private Class LinearExpr
            Implements INumExpr

            Public ReadOnly Coefficients As New Dictionary(Of Variable, Double)

            Public Sub Add(expr As INumExpr, factor As Double)
                For Each term In CType(expr, LinearExpr).Coefficients
                    Dim sum As Double = 0.0
                    Coefficients.TryGetValue(term.Key, sum)
                    Coefficients(term.Key) = sum + factor * term.Value
                Next
            End Sub
        End Class

        Private Class NumVar
            Inherits LinearExpr
            Implements INumVar

            Public ReadOnly Variable As Variable

            Public Sub New(variable As Variable)
                Me.Variable = variable
                Coefficients(variable) = 1.0
            End Sub
        End Class

        Private Class Range
            Implements IRange

            Public ReadOnly Constraint As Constraint

            Public Sub New(constraint As Constraint)
                Me.Constraint = constraint
            End Sub
        End Class

        Private Class Maximize
            Implements IMaximize
        End Class

        Private Shared Function Bound(value As Double) As Double
            If value >= Infinity Then Return Double.PositiveInfinity
            If value <= -Infinity Then Return Double.NegativeInfinity
            Return value
        End Function

        Public Function NumVarArray(n As Integer, lb() As Double, ub() As Double, names() As String) As INumVar()
            Dim vars(n - 1) As INumVar
            For j As Integer = 0 To n - 1
                vars(j) = New NumVar(_solver.MakeNumVar(Bound(lb(j)), Bound(ub(j)), names(j)))
            Next
            Return vars
        End Function

        Public Function ScalProd(vars() As INumVar, values() As Double) As INumExpr
            Dim expr As New LinearExpr()
            For j As Integer = 0 To vars.Length - 1
                expr.Add(vars(j), values(j))
            Next
            Return expr
        End Function

        Public Function Prod(value As Double, var As INumVar) As INumExpr
            Dim expr As New LinearExpr()
            expr.Add(var, value)
            Return expr
        End Function

        Public Function Sum(ParamArray exprs() As INumExpr) As INumExpr
            Dim total As New LinearExpr()
            For Each expr In exprs
                total.Add(expr, 1.0)
            Next
            Return total
        End Function

        Public Function AddMaximize(expr As INumExpr) As IMaximize
            Dim objective As Objective = _solver.Objective()
            For Each term In CType(expr, LinearExpr).Coefficients
                objective.SetCoefficient(term.Key, term.Value)
            Next
            objective.SetMaximization()
            Return New Maximize()
        End Function

        ' Adds the row expr <= rhs.
        Public Function AddLe(expr As INumExpr, rhs As Double, name As String) As IRange
            Dim constraint As Constraint = _solver.MakeConstraint(Double.NegativeInfinity, Bound(rhs), name)
            For Each term In CType(expr, LinearExpr).Coefficients
                constraint.SetCoefficient(term.Key, term.Value)
            Next
            Return New Range(constraint)
        End Function

        ' True when a feasible solution was found.
        Public Function Solve() As Boolean
            _status = _solver.Solve()
            Return _status = Solver.ResultStatus.OPTIMAL OrElse _status = Solver.ResultStatus.FEASIBLE
        End Function

        ' The solver's status as a word, such as "Optimal" or "Infeasible".
        Public Function GetStatus() As String
            ' Unlike CPLEX's GetStatus, which returns a Cplex.Status value, this stub returns a
            ' String built from GLOP's status name, so MODEL_INVALID reads "Model Invalid" and
            ' NOT_SOLVED, before any Solve, reads "Not Solved".
            Return StrConv(_status.ToString().Replace("_", " "), VbStrConv.ProperCase)
        End Function

        Public ReadOnly Property ObjValue As Double
            Get
                ' CPLEX throws when no solution is available, but this stub returns whatever value
                ' GLOP's objective holds, even before Solve or after an infeasible one.
                Return _solver.Objective().Value()
            End Get
        End Property

        Public ReadOnly Property Ncols As Integer
            Get
                Return _solver.NumVariables()
            End Get
        End Property

        Public ReadOnly Property Nrows As Integer
            Get
                Return _solver.NumConstraints()
            End Get
        End Property

        Public Function GetValues(vars() As INumVar) As Double()
            ' Likewise, CPLEX throws for values with no solution available, whereas this stub
            ' returns each GLOP variable's solution value without checking the status.
            Return Array.ConvertAll(vars, Function(v) CType(v, NumVar).Variable.SolutionValue())
        End Function

        ' A basic column's reduced cost is zero by definition; GLOP leaves rounding noise there.
        Public Function GetReducedCosts(vars() As INumVar) As Double()
            Return Array.ConvertAll(vars, Function(v)
                                              Dim variable As Variable = CType(v, NumVar).Variable
                                              Return If(variable.BasisStatus() = Solver.BasisStatus.BASIC, 0.0, variable.ReducedCost())
                                          End Function)
        End Function

        Public Function GetDuals(ranges() As IRange) As Double()
            Return Array.ConvertAll(ranges, Function(r) CType(r, Range).Constraint.DualValue())
        End Function

        ' A row's slack is its upper bound less its value at the solution, and zero when the row is
        ' nonbasic, that is at its bound.
        Public Function GetSlacks(ranges() As IRange) As Double()
            Dim activities() As Double = _solver.ComputeConstraintActivities()
            Return Array.ConvertAll(ranges, Function(r)
                                                Dim constraint As Constraint = CType(r, Range).Constraint
                                                Return If(constraint.BasisStatus() = Solver.BasisStatus.BASIC, constraint.Ub() - activities(constraint.Index()), 0.0)
                                            End Function)
        End Function

        Public Function Output() As IO.TextWriter
            Return Console.Out
        End Function

        Public Sub [End]()
            _solver.Dispose()
        End Sub
    End Class
End Namespace
