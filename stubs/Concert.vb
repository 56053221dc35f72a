' Stand-in for IBM's ILOG.Concert modelling interfaces, which can't be had here: only the types that
' Form1 uses. Cplex (Cplex.vb) makes them and reads them.
Namespace ILOG.Concert

    ' A linear expression, as Cplex.Prod, Cplex.ScalProd and Cplex.Sum return it.
    Public Interface INumExpr
    End Interface

    Public Interface INumVar
        Inherits INumExpr
    End Interface

    Public Interface IRange
    End Interface

    Public Interface IMaximize
    End Interface
End Namespace
