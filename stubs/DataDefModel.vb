' Stand-in for the report engine: the data definition types that the report document fills from
' its file (see README.md).

Namespace CrystalDecisions.ReportAppServer.DataDefModel

    Public Enum CrConnectionInfoKindEnum
        crConnectionInfoKindUndefined
        crConnectionInfoKindDBFile
        crConnectionInfoKindSQL
        crConnectionInfoKindCRQE
    End Enum

    Public Class Database
        Public ReadOnly Property Tables As New Tables
    End Class

    ''' <summary>The report's tables, in file order.</summary>
    Public Class Tables
        Inherits System.Collections.ObjectModel.Collection(Of Table)
    End Class

    Public Class Table
        Public Property ClassName As String
        Public Property Name As String
        Public Property QualifiedName As String
        Public Property [Alias] As String
        Public Property ConnectionInfo As New ConnectionInfo
    End Class

    Public Class CommandTable
        Inherits Table
        Public Property CommandText As String
    End Class

    Public Class ConnectionInfo
        Public Property Attributes As New PropertyBag
        Public Property Kind As CrConnectionInfoKindEnum
    End Class

    ''' <summary>Named values, whose names PropertyIDs gives in file order.</summary>
    Public Class PropertyBag
        Private ReadOnly values As New Dictionary(Of String, Object)

        Public ReadOnly Property PropertyIDs As New Strings

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return values(name)
            End Get
        End Property

        Friend Sub Add(ByVal name As String, ByVal value As Object)
            values(name) = value
            PropertyIDs.Add(name)
        End Sub
    End Class

    Public Class Strings
        Inherits List(Of String)
    End Class

End Namespace
