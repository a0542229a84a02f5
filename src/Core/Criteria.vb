Namespace Cylaza.Sysatro.CAS.Core

    ' One search condition: Field Op Value, joined to the one before it by Conjunction.
    Public Class Criterion
        Public Field As String
        Public Op As String
        Public Value As Object
        Public Conjunction As String
    End Class

    ' The ordered search conditions.
    Public Class Criteria
        Inherits List(Of Criterion)

        Public Overloads Sub Add(ByVal sField As String, ByVal sOp As String, ByVal oValue As Object, ByVal sConjunction As String)
            Add(New Criterion With {.Field = sField, .Op = sOp, .Value = oValue, .Conjunction = sConjunction})
        End Sub

    End Class

End Namespace
