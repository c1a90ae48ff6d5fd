' Stand-in for the report engine: a report document that reads a report's data definition from
' a plain XML file (see README.md). It is not the engine and reads no binary report.

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument

        Public ReadOnly Property ReportClientDocument As New ReportAppServer.ClientDoc.ReportClientDocument
        Public ReadOnly Property ParameterFields As New [Shared].ParameterFields

        ''' <summary>
        ''' Replaces the tables and parameters held before with those of the report in fileName.
        ''' </summary>
        Public Sub Load(ByVal fileName As String)
            Dim report As XElement = XElement.Load(fileName)
            Dim tables As ReportAppServer.DataDefModel.Tables = ReportClientDocument.DatabaseController.Database.Tables

            tables.Clear()
            ParameterFields.Clear()

            For Each tableElement As XElement In report.Elements("Table")
                Dim table As ReportAppServer.DataDefModel.Table
                If tableElement.@ClassName = "CrystalReports.CommandTable" Then
                    ' An XML reader hands line breaks over as LF; a report saved on Windows holds CR+LF.
                    table = New ReportAppServer.DataDefModel.CommandTable With {
                        .CommandText = tableElement.<CommandText>.Value.Replace(vbLf, vbCrLf)}
                Else
                    table = New ReportAppServer.DataDefModel.Table
                End If
                table.ClassName = tableElement.@ClassName
                table.Name = tableElement.@Name
                table.QualifiedName = tableElement.@QualifiedName
                table.Alias = tableElement.@Alias
                table.ConnectionInfo.Attributes = ReadBag(tableElement)
                If tableElement.@Kind IsNot Nothing Then
                    table.ConnectionInfo.Kind = [Enum].Parse(GetType(ReportAppServer.DataDefModel.CrConnectionInfoKindEnum), tableElement.@Kind)
                End If
                tables.Add(table)
            Next

            For Each parameterElement As XElement In report.Elements("ParameterField")
                ParameterFields.Add(New [Shared].ParameterField With {
                    .Name = parameterElement.@Name,
                    .ReportParameterType = [Enum].Parse(GetType([Shared].ParameterType), parameterElement.@ReportParameterType)})
            Next
        End Sub

        ''' <summary>
        ''' A Property element that holds Property elements is a nested bag; any other holds its text.
        ''' </summary>
        Private Function ReadBag(ByVal element As XElement) As ReportAppServer.DataDefModel.PropertyBag
            Dim bag As New ReportAppServer.DataDefModel.PropertyBag
            For Each propertyElement As XElement In element.Elements("Property")
                If propertyElement.Elements("Property").Any Then
                    bag.Add(propertyElement.@Name, ReadBag(propertyElement))
                Else
                    bag.Add(propertyElement.@Name, propertyElement.Value)
                End If
            Next
            Return bag
        End Function

    End Class

End Namespace

Namespace CrystalDecisions.ReportAppServer.ClientDoc

    Public Class ReportClientDocument
        Public ReadOnly Property DatabaseController As New Controllers.DatabaseController
    End Class

End Namespace

Namespace CrystalDecisions.ReportAppServer.Controllers

    Public Class DatabaseController
        Public ReadOnly Property Database As New DataDefModel.Database
    End Class

End Namespace
