Imports CrystalDecisions.CrystalReports.Engine

Public Class CodeBuilderTests

    ''' <summary>
    ''' Load reads this file with XElement.Load, so it must be XML with Table and ParameterField
    ''' elements under its root. The tests expect it to hold at least two tables, a command table
    ''' and a table aliased Customers, with a QE_LogonProperties bag.
    ''' </summary>
    Private Shared ReadOnly ExampleReport As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sales.rpt")

    ''' <summary>
    ''' Does what the Load Report button does once a file is chosen: loads it into the form's
    ''' document and builds both codes from it.
    ''' </summary>
    Private Shared Sub Scan(ByVal form As frmRasConnectionInfo, ByVal reportFile As String)
        ' Both the document field and the two builder methods are private members of the form,
        ' reached by name through reflection. If any of them is renamed, GetField or GetMethod
        ' returns Nothing and the test fails with a NullReferenceException rather than an
        ' assertion.
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim document As ReportDocument = GetType(frmRasConnectionInfo).GetField("boReportDocument", flags).GetValue(form)
        ' Load clears the tables and parameters held before, so scanning twice into the same
        ' form's document leaves only the second report.
        document.Load(reportFile)
        For Each builder As String In {"VBConnectionCode", "CSConnectionCode"}
            GetType(frmRasConnectionInfo).GetMethod(builder, flags).Invoke(form, {document})
        Next
    End Sub

    Private Shared Function Box(ByVal form As frmRasConnectionInfo, ByVal name As String) As String()
        ' A missing control name gives Nothing, so the Lines call throws. Lines splits the box
        ' text at its line breaks, which lets asserts match whole generated lines.
        Return CType(form.Controls(name), TextBox).Lines
    End Function

    Private Shared Function ReportFile(ByVal ParamArray parts As XElement()) As String
        ' GetTempFileName creates an empty file and returns its path. The Save below overwrites it
        ' with a Report root that holds the given parts as direct children, as Load expects.
        Dim path As String = IO.Path.GetTempFileName()
        Call <Report><%= parts %></Report>.Save(path)
        Return path
    End Function

    Private Shared Function Table(ByVal className As String, Optional ByVal commandText As String = "") As XElement
        ' A CommandText child is always written, but Load reads it only when ClassName is
        ' CrystalReports.CommandTable. No Kind attribute is written, so Kind keeps the enum's
        ' first member. The nested Property becomes an inner PropertyBag under QE_LogonProperties.
        Return <Table ClassName=<%= className %> Name="T" QualifiedName="dbo.T" Alias="T">
                   <Property Name="QE_LogonProperties">
                       <Property Name="Provider">SQLOLEDB</Property>
                   </Property>
                   <CommandText><%= commandText %></CommandText>
               </Table>
    End Function

    <Fact>
    Public Sub StartRunsTheForm()
        ' The assembly's entry point is declared in the form class, so starting the program runs
        ' this form.
        Assert.Equal(GetType(frmRasConnectionInfo), GetType(frmRasConnectionInfo).Assembly.EntryPoint.DeclaringType)
        Using form As New frmRasConnectionInfo
            Assert.Equal("Create RAS Connection Info Code", form.Text)
            Assert.Equal("Load Report to Scan", form.Controls("btnLoadReport").Text)
        End Using
    End Sub

    <Fact>
    Public Sub LoadReportReplacesTheReportScannedBefore()
        Using form As New frmRasConnectionInfo
            ' The first scan holds a single table named T. After the example report is scanned, no
            ' line naming T may survive.
            Scan(form, ReportFile(Table("CrystalReports.Table")))
            Scan(form, ExampleReport)
            Dim vb As String() = Box(form, "txtVBCode")
            Assert.DoesNotContain("boTable.Name = ""T""", vb)
            Assert.Contains("boTable.Name = ""Customers""", vb)
        End Using
    End Sub

    <Fact>
    Public Sub VBCodeRebuildsEveryTable()
        Using form As New frmRasConnectionInfo
            Scan(form, ExampleReport)
            Dim vb As String() = Box(form, "txtVBCode")
            Assert.Equal("'Add these required Crystal Assemblies to your project", vb.First)
            Assert.Equal("End Function", vb.Last)
            Assert.Contains("Dim boTable As New CrystalDecisions.ReportAppServer.DataDefModel.CommandTable", vb)
            Assert.Contains("boInnerPropertyBag.Add(""Data Source"", ""C:\data\sales.mdb"")", vb)
            Assert.Contains("boMainPropertyBag.Add(""QE_LogonProperties"", boInnerPropertyBag)", vb)
            Assert.Contains("boMainPropertyBag.Add(""SSO Enabled"", ""False"")", vb)
            Assert.Contains("boConnectionInfo.Kind = CrConnectionInfoKindEnum.crConnectionInfoKindCRQE", vb)
            Assert.Contains("boTable.Alias = ""Customers""", vb)
            Assert.Contains("boReportDocument.ReportClientDocument.DatabaseController.SetTableLocation(boTables(0), boTable)", vb)
            Assert.Contains("boReportDocument.ReportClientDocument.DatabaseController.SetTableLocation(boTables(1), boTable)", vb)
            ' Repeat yields the same XElement twelve times. LINQ to XML clones an element that
            ' already has a parent when it is added again, so the report gets twelve Table
            ' elements. The last index, 11, checks that two-digit indexes are written.
            Scan(form, ReportFile(Enumerable.Repeat(Table("CrystalReports.Table"), 12).ToArray()))
            Assert.Contains("boReportDocument.ReportClientDocument.DatabaseController.SetTableLocation(boTables(11), boTable)", Box(form, "txtVBCode"))
        End Using
    End Sub

    <Fact>
    Public Sub CSCodeRebuildsEveryTable()
        Using form As New frmRasConnectionInfo
            Scan(form, ExampleReport)
            Dim cs As String() = Box(form, "txtCSCode")
            Assert.Equal("//Add these required Crystal Assemblies to your project", cs.First)
            Assert.Equal("}", cs.Last)
            Assert.Contains("new CrystalDecisions.ReportAppServer.DataDefModel.CommandTable();", cs)
            Assert.Contains("boInnerPropertyBag.Add(""Data Source"", @""C:\data\sales.mdb"");", cs)
            Assert.Contains("boMainPropertyBag.Add(""QE_LogonProperties"", boInnerPropertyBag);", cs)
            Assert.Contains("boConnectionInfo.Kind = CrConnectionInfoKindEnum.crConnectionInfoKindCRQE;", cs)
            Assert.Contains("boTable.Alias = ""Customers"";", cs)
            Assert.Contains("boReportDocument.ReportClientDocument.DatabaseController.SetTableLocation(boTables[0], boTable);", cs)
            Assert.Contains("boReportDocument.ReportClientDocument.DatabaseController.SetTableLocation(boTables[1], boTable);", cs)
            Scan(form, ReportFile(Enumerable.Repeat(Table("CrystalReports.Table"), 12).ToArray()))
            Assert.Contains("boReportDocument.ReportClientDocument.DatabaseController.SetTableLocation(boTables[11], boTable);", Box(form, "txtCSCode"))
        End Using
    End Sub

    <Theory>
    <InlineData("CrystalReports.Procedure", "Procedure")>
    <InlineData("CrystalReports.Table", "Table")>
    Public Sub FirstTableClassGivesTheReplacementTable(ByVal className As String, ByVal type As String)
        Using form As New frmRasConnectionInfo
            ' The replacement table's type follows the first table only. A CommandTable in second
            ' place adds no command-text section to the generated code.
            Scan(form, ReportFile(Table(className), Table("CrystalReports.CommandTable", "SELECT 1")))
            Dim vb As String() = Box(form, "txtVBCode")
            Assert.Contains("Dim boTable As New CrystalDecisions.ReportAppServer.DataDefModel." & type, vb)
            Assert.DoesNotContain("' - Set the Command table's command text.", vb)
            Assert.Contains("new CrystalDecisions.ReportAppServer.DataDefModel." & type & "();", Box(form, "txtCSCode"))
        End Using
    End Sub

    <Fact>
    Public Sub CommandTextKeepsItsQuotesAndSpreadsOverLines()
        Dim longText As String = "SELECT OrderID, CustomerID, OrderDate," & vbLf &
            "ShipName, ShipCity FROM Orders WHERE ShipRegion = 'West' ORDER BY OrderDate"
        ' Past the first break neither a quote nor a space is left to split at.
        Dim quotedFirst As String = "SELECT ""ID"" FROM Orders WHERE ShipRegion = 'West' AND ShipCity = 'Seattle' ORDER BY OrderDate"
        Dim noSpaces As String = "SELECT * FROM Orders WHERE OrderID IN (" & String.Join(",", Enumerable.Range(1, 30)) & ")"
        Using form As New frmRasConnectionInfo
            Scan(form, ReportFile(Table("CrystalReports.CommandTable", "SELECT * FROM ""Orders"""),
                                  Table("CrystalReports.CommandTable", longText),
                                  Table("CrystalReports.CommandTable", quotedFirst),
                                  Table("CrystalReports.CommandTable", noSpaces)))
            ' Lines are joined with LF so an expected statement can span two lines. A trailing LF
            ' in each expectation shows the statement ends its line.
            Dim vb As String = String.Join(vbLf, Box(form, "txtVBCode"))
            ' Each double quote in the text leaves the string and is written as Chr(34) joined
            ' with +. For example, SELECT * FROM "Orders" gives "SELECT * FROM " + Chr(34) +
            ' "Orders" + Chr(34).
            Assert.Contains("boTable.CommandText = ""SELECT * FROM "" + Chr(34) + ""Orders"" + Chr(34)" & vbLf, vb)
            ' Load turns the LF in longText into CR+LF, and the generated code shows that break as
            ' a single space. The long text is then split before FROM: the first piece keeps its
            ' trailing space and ends in " + _" so the VB statement continues on the next line.
            Assert.Contains("boTable.CommandText = ""SELECT OrderID, CustomerID, OrderDate, ShipName, ShipCity "" + _" & vbLf &
                            """FROM Orders WHERE ShipRegion = 'West' ORDER BY OrderDate""" & vbLf, vb)
            Assert.Contains("boTable.CommandText = """ & quotedFirst.Replace("""ID""", """ + Chr(34) + ""ID"" + Chr(34) + """) & """" & vbLf, vb)
            ' The text of 1 to 30 joined by commas has no space to break at, so it is expected on
            ' one line unchanged.
            Assert.Contains("boTable.CommandText = """ & noSpaces & """" & vbLf, vb)
            Dim cs As String = String.Join(vbLf, Box(form, "txtCSCode"))
            ' The C# form uses (char)34 for each quote. A split line ends in " + " with no
            ' continuation mark, and the statement ends in a semicolon.
            Assert.Contains("boTable.CommandText = ""SELECT * FROM "" + (char)34 + ""Orders"" + (char)34;" & vbLf, cs)
            Assert.Contains("boTable.CommandText = ""SELECT OrderID, CustomerID, OrderDate, ShipName, ShipCity "" + " & vbLf &
                            """FROM Orders WHERE ShipRegion = 'West' ORDER BY OrderDate"";" & vbLf, cs)
            Assert.Contains("boTable.CommandText = """ & quotedFirst.Replace("""ID""", """ + (char)34 + ""ID"" + (char)34 + """) & """;" & vbLf, cs)
            Assert.Contains("boTable.CommandText = """ & noSpaces & """;" & vbLf, cs)
        End Using
    End Sub

    <Fact>
    Public Sub OnlyStoredProcedureParametersGetPlaceholders()
        Using form As New frmRasConnectionInfo
            ' Load parses ReportParameterType with Enum.Parse, so these values must match the enum
            ' names exactly.
            Scan(form, ReportFile(Table("CrystalReports.Procedure"),
                                  <ParameterField Name="@Region" ReportParameterType="StoreProcedureParameter"/>,
                                  <ParameterField Name="Title" ReportParameterType="ReportParameter"/>))
            Dim vb As String() = Box(form, "txtVBCode")
            ' Only the stored procedure parameter gets a SetParameterValue call, with the
            ' placeholder text "Parameter Value". The report parameter Title must appear on no
            ' line in either language.
            Assert.Contains("boReportDocument.SetParameterValue(""@Region"", ""Parameter Value"")", vb)
            Assert.DoesNotContain(vb, Function(line) line.Contains("Title"))
            Dim cs As String() = Box(form, "txtCSCode")
            Assert.Contains("boReportDocument.SetParameterValue(""@Region"", ""Parameter Value"");", cs)
            Assert.DoesNotContain(cs, Function(line) line.Contains("Title"))
        End Using
    End Sub

    <Fact>
    Public Sub CSCodeWritesValuesWithABackslashVerbatim()
        Dim report As String = ReportFile(
            <Table ClassName="CrystalReports.Table" Name="T" QualifiedName="T" Alias="T">
                <Property Name="QE_LogonProperties">
                    <Property Name="Provider">SQLOLEDB</Property>
                    <Property Name="Data Source">\sales.mdb</Property>
                </Property>
                <Property Name="Report Folder">\Reports</Property>
            </Table>)
        Using form As New frmRasConnectionInfo
            Scan(form, report)
            Dim cs As String() = Box(form, "txtCSCode")
            ' A value without a backslash stays a plain C# string. A value with one gets the @
            ' verbatim prefix, whether it sits in the inner bag (Data Source) or at the top level
            ' (Report Folder). The VB code writes the same value as a plain string.
            Assert.Contains("boInnerPropertyBag.Add(""Provider"", ""SQLOLEDB"");", cs)
            Assert.Contains("boInnerPropertyBag.Add(""Data Source"", @""\sales.mdb"");", cs)
            Assert.Contains("boMainPropertyBag.Add(""Report Folder"", @""\Reports"");", cs)
            Assert.Contains("boInnerPropertyBag.Add(""Data Source"", ""\sales.mdb"")", Box(form, "txtVBCode"))
        End Using
    End Sub

End Class
