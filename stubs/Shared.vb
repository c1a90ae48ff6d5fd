' Stand-in for the report engine: the report's parameter fields (see README.md).

Namespace CrystalDecisions.Shared

    Public Enum ParameterType
        ReportParameter
        StoreProcedureParameter
    End Enum

    Public Class ParameterField
        Public Property Name As String
        Public Property ReportParameterType As ParameterType
    End Class

    Public Class ParameterFields
        Inherits List(Of ParameterField)
    End Class

End Namespace
