' Loads a Crystal Reports file chosen by the user and writes out, as text, a VB and a C# routine
' that rebuilds the report's connection settings from the values stored in it. The button handler
' loads the report into the shared ReportDocument field and passes it to both generators in turn.
' Each generator reads the first database table's connection attributes, walks every table and,
' for stored procedures, the parameters. It fills a growing string array line by line and then
' shows it in its text box. Command tables have their SQL text turned into a quoted literal by a
' per-language helper that splits long text into pieces of about fifty characters.
Option Explicit On

Imports CrystalDecisions.ReportAppServer.DataDefModel
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


''' <summary>
''' Form whose only state is the report document below; everything else is produced on demand from
''' it when a report is loaded.
''' </summary>
Public Class frmRasConnectionInfo
#Region "Declarations"

    ''' <summary>
    ''' Created once with the form and reused, so every load replaces the previously loaded report
    ''' in the same object, and both generators read from it.
    ''' </summary>
    Dim boReportDocument As New ReportDocument

#End Region

#Region "Button Events"

    ''' <summary>
    ''' Both text boxes are cleared before generation, so each load shows only the code for the
    ''' newly chosen report.
    ''' </summary>
    Private Sub btnLoadReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadReport.Click

        With OpenFileDialog1
            .Filter = "Crystal Reports | *.rpt"
            ' FileName is reset before the dialog opens, so if the user cancels it stays empty and
            ' the check below skips loading rather than reloading the previous file.
            .FileName = ""
            .InitialDirectory = Application.StartupPath
            .ShowDialog()

            If Trim(.FileName) <> "" Then
                boReportDocument.Load(.FileName)
                txtVBCode.Text = ""
                txtCSCode.Text = ""
                ' The VB text is built before the C# text; the two methods share no state apart
                ' from the loaded report passed in.
                VBConnectionCode(boReportDocument)
                CSConnectionCode(boReportDocument)

            End If
        End With
    End Sub

#End Region

#Region "VBCode"
    ''' <summary>
    ''' Emits a VB function named ChangeConnectionInfo into txtVBCode. The function loads a report,
    ''' builds one replacement table of the same kind as the report's first table, and copies its
    ''' current connection property bags into it as literal values. It then applies that table to
    ''' every table location by index, verifies the database and, for stored procedures, stubs the
    ''' parameter values.
    ''' </summary>
    Private Sub VBConnectionCode(ByVal boReportDocument As ReportDocument)

        Dim boMainPropertyBag As PropertyBag,
            boInnerPropertyBag As PropertyBag

        Dim boConnectionInfo As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo,
            boTable As CrystalDecisions.ReportAppServer.DataDefModel.Table

        Dim iCount As Integer,
            iTableNumber As Integer,
            sPropertyName As String,
            oProperties As CrystalDecisions.ReportAppServer.DataDefModel.Strings,
            code(100) As String,
            sMainBOName As String

        ' iCount is the index of the last line written; each step increments it before writing,
        ' except the very first line, which goes to slot 0.
        iCount = 0

        ' The report must contain at least one database table, since the first one decides the
        ' table class, the connection kind and the property bags that are copied.
        boTable = CType(boReportDocument.ReportClientDocument.DatabaseController.Database.Tables.Item(0), CrystalDecisions.ReportAppServer.DataDefModel.Table)

        code(iCount) = "'Add these required Crystal Assemblies to your project"
        iCount = iCount + 1
        code(iCount) = "CrystalDecisions.ReportAppServer.DataDefModel"
        iCount = iCount + 1
        code(iCount) = "CrystalDecisions.ReportAppServer.ClientDoc"
        iCount = iCount + 1
        code(iCount) = "CrystalDecisions.ReportAppServer.Controllers"
        iCount = iCount + 1
        code(iCount) = "CrystalDecisions.CrystalReports.Engine"
        iCount = iCount + 1
        code(iCount) = "CrystalDecisions.Shared"
        iCount = iCount + 1
        code(iCount) = ""
        iCount = iCount + 1
        code(iCount) = "'Add these Crystal Assemblies to the top of your code page"
        iCount = iCount + 1
        code(iCount) = "Imports CrystalDecisions.ReportAppServer.DataDefModel"
        iCount = iCount + 1
        code(iCount) = "Imports CrystalDecisions.CrystalReports.Engine"
        iCount = iCount + 1
        code(iCount) = "Imports CrystalDecisions.Shared"
        iCount = iCount + 1
        code(iCount) = ""
        iCount = iCount + 1
        code(iCount) = "Public Function ChangeConnectionInfo() as ReportDocument"
        iCount = iCount + 1
        code(iCount) = "Dim boReportDocument as New ReportDocument"
        iCount = iCount + 1
        code(iCount) = "'**EDIT** Change the path and report name to the report you want to change."
        iCount = iCount + 1
        code(iCount) = "boReportDocument.Load(""c:\reports\yourreport.rpt"", OpenReportMethod.OpenReportByTempCopy)"
        iCount = iCount + 1
        code(iCount) = ""

        ' With evaluates boTable once, so the dot-members inside this block keep referring to the
        ' first table even after the later For Each reassigns the boTable variable.
        With boTable
            ' Only these three class names emit a declaration; any other class leaves the
            ' generated code without a boTable declaration, while later lines still refer to it.
            Select Case .ClassName
                Case "CrystalReports.Procedure"
                    iCount = iCount + 1
                    code(iCount) = "'Create a new Stored Procedure Table to replace the reports current table."
                    iCount = iCount + 1
                    code(iCount) = "Dim boTable As New CrystalDecisions.ReportAppServer.DataDefModel.Procedure"
                Case "CrystalReports.CommandTable"
                    iCount = iCount + 1
                    code(iCount) = "'Create a new Command Table to replace the reports current table."
                    iCount = iCount + 1
                    code(iCount) = "Dim boTable As New CrystalDecisions.ReportAppServer.DataDefModel.CommandTable"
                Case "CrystalReports.Table"
                    iCount = iCount + 1
                    code(iCount) = "'Create a new Database Table to replace the reports current table."
                    iCount = iCount + 1
                    code(iCount) = "Dim boTable As New CrystalDecisions.ReportAppServer.DataDefModel.Table"
            End Select
            iCount = iCount + 1
            code(iCount) = "  "

            iCount = iCount + 1
            code(iCount) = "'boMainPropertyBag: These hold the attributes of the tables ConnectionInfo object"
            iCount = iCount + 1
            code(iCount) = "Dim boMainPropertyBag As New PropertyBag"
            iCount = iCount + 1
            code(iCount) = "'boInnerPropertyBag: These hold the attributes for the QE_LogonProperties"
            iCount = iCount + 1
            code(iCount) = "'In the main property bag (boMainPropertyBag)"
            iCount = iCount + 1
            code(iCount) = "Dim boInnerPropertyBag As New PropertyBag"
            iCount = iCount + 1
            code(iCount) = "  "
            iCount = iCount + 1
            code(iCount) = "'Set the attributes for the boInnerPropertyBag"

            ' The connection attributes are a property bag whose QE_LogonProperties entry is
            ' itself a nested property bag holding the logon settings; both levels are read here.
            boConnectionInfo = .ConnectionInfo
            boMainPropertyBag = boConnectionInfo.Attributes
            ' Assumes the first table's attributes contain a QE_LogonProperties entry that can be
            ' cast to a PropertyBag; the property list on the next line is read from it.
            boInnerPropertyBag = CType(boMainPropertyBag.Item("QE_LogonProperties"), PropertyBag)
            oProperties = boInnerPropertyBag.PropertyIDs

            ' Each logon property becomes one Add call with its current value written as a string
            ' literal, so the generated code reproduces the report's present settings.
            For Each sPropertyName In oProperties
                ' Keeps 100 free slots beyond the current line before writing, so the loop never
                ' has to count how many properties remain.
                ReDim Preserve code(iCount + 100)
                iCount = iCount + 1
                code(iCount) = "boInnerPropertyBag.Add(""" & sPropertyName & _
                    """, """ & boInnerPropertyBag.Item(sPropertyName).ToString & """)"
            Next
            iCount = iCount + 1
            code(iCount) = "  "
            iCount = iCount + 1
            code(iCount) = "'Set the attributes for the boMainPropertyBag"

            'Set the remaining properties for the main property bag
            oProperties = boMainPropertyBag.PropertyIDs
            ' The name of the generated inner bag variable, emitted unquoted so the generated code
            ' adds the bag object itself rather than a string.
            sMainBOName = "boInnerPropertyBag"

            For Each sPropertyName In oProperties
                ReDim Preserve code(iCount + 100)
                iCount = iCount + 1
                ' The QE_LogonProperties entry holds a property bag, and its ToString would not
                ' reproduce the settings, so the generated line links the inner bag built above
                ' instead of a literal value.
                If sPropertyName = "QE_LogonProperties" Then
                    code(iCount) = "'Add the QE_LogonProperties we set in the boInnerPropertyBag Object"
                    iCount = iCount + 1
                    code(iCount) = "boMainPropertyBag.Add(""" & sPropertyName & """, " & sMainBOName & ")"
                Else
                    code(iCount) = "boMainPropertyBag.Add(""" & sPropertyName & _
                        """, """ & boMainPropertyBag.Item(sPropertyName).ToString & """)"
                End If
            Next

            iCount = iCount + 1
            code(iCount) = ""
            iCount = iCount + 1
            code(iCount) = "'Create a new ConnectionInfo object"
            iCount = iCount + 1
            code(iCount) = "Dim boConnectionInfo As New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo"
            iCount = iCount + 1
            code(iCount) = "'Pass the database properties to a connection info object"
            iCount = iCount + 1
            code(iCount) = "boConnectionInfo.Attributes = boMainPropertyBag"
            iCount = iCount + 1
            code(iCount) = "'Set the connection kind"
            iCount = iCount + 1
            ' Kind.ToString yields the enum member's name, which is appended to the enum type name
            ' to form a valid enum reference in the generated code.
            code(iCount) = "boConnectionInfo.Kind = CrConnectionInfoKindEnum." & .ConnectionInfo.Kind.ToString
            iCount = iCount + 1
            code(iCount) = "'**EDIT** Set the User Name and Password if required."
            iCount = iCount + 1
            code(iCount) = "boConnectionInfo.UserName = ""UserName"""
            iCount = iCount + 1
            code(iCount) = "boConnectionInfo.Password = ""Password"""
            iCount = iCount + 1
            code(iCount) = "'Pass the connection information to the table"
            iCount = iCount + 1
            code(iCount) = "boTable.ConnectionInfo = boConnectionInfo"

            iCount = iCount + 1
            code(iCount) = ""
            iCount = iCount + 1
            code(iCount) = "'Get the Database Tables Collection for your report"
            iCount = iCount + 1
            code(iCount) = "Dim boTables As CrystalDecisions.ReportAppServer.DataDefModel.Tables = _"
            iCount = iCount + 1
            code(iCount) = "boReportDocument.ReportClientDocument.DatabaseController.Database.Tables"
            iCount = iCount + 1
            code(iCount) = ""

            iCount = iCount + 1
            code(iCount) = "'For each table in the report:"
            iCount = iCount + 1
            code(iCount) = "' - Set the Table Name properties."

            ' Uses the first table's class, through the With target, to decide whether the
            ' generated summary mentions command text.
            If .ClassName = "CrystalReports.CommandTable" Then
                iCount = iCount + 1
                code(iCount) = "' - Set the Command table's command text."
            End If
            iCount = iCount + 1
            code(iCount) = "' - Set the table location in the report to use the new modified table"

            ' Counts tables in enumeration order, so each generated SetTableLocation call targets
            ' the same index in the report's table collection; for example, the third table yields
            ' boTables(2).
            iTableNumber = 0
            ' Reassigns the local boTable to each table in turn. The generated code sets the names
            ' of one shared replacement table before each SetTableLocation call, so every location
            ' receives that same table with that location's names.
            For Each boTable In boReportDocument.ReportClientDocument.DatabaseController.Database.Tables
                ReDim Preserve code(iCount + 100)
                iCount = iCount + 1
                code(iCount) = "boTable.Name = """ & boTable.Name & """"
                iCount = iCount + 1
                code(iCount) = "boTable.QualifiedName = """ & boTable.QualifiedName & """"
                iCount = iCount + 1
                code(iCount) = "boTable.Alias = """ & boTable.Alias & """"
                If boTable.ClassName = "CrystalReports.CommandTable" Then
                    iCount = iCount + 1
                    code(iCount) = ""
                    iCount = iCount + 1
                    ' The helper returns the literal without its opening quote; the quote that
                    ' ends this string supplies it.
                    code(iCount) = "boTable.CommandText = """ & _
                        GetCommandTextVB(CType(boTable, CommandTable))
                End If
                iCount = iCount + 1
                code(iCount) = ""
                iCount = iCount + 1
                code(iCount) = "boReportDocument.ReportClientDocument." & _
                    "DatabaseController.SetTableLocation(boTables(" & _
                    iTableNumber.ToString & "), boTable)"
                iCount = iCount + 1
                code(iCount) = ""
                iTableNumber = iTableNumber + 1
            Next

            iCount = iCount + 1
            code(iCount) = "'Verify the database after adding substituting the new table."
            iCount = iCount + 1
            code(iCount) = "'To ensure that the table updates properly when adding Command tables or Stored Procedures."
            iCount = iCount + 1
            code(iCount) = "boReportDocument.VerifyDatabase()"

            ' This reads the variable, not the With target, so after the loop it is the last
            ' enumerated table that decides whether stored procedure parameters are emitted.
            If boTable.ClassName = "CrystalReports.Procedure" Then
                Dim paramField As CrystalDecisions.Shared.ParameterField
                iCount = iCount + 1
                code(iCount) = ""
                iCount = iCount + 1
                code(iCount) = "'**EDIT** Set the value for the Stored Procedure parameters."
                ' Only parameters typed as stored procedure parameters get a SetParameterValue
                ' line, each with a placeholder value the user must replace.
                For Each paramField In boReportDocument.ParameterFields
                    ReDim Preserve code(iCount + 100)
                    If paramField.ReportParameterType = CrystalDecisions.Shared.ParameterType.StoreProcedureParameter Then
                        iCount = iCount + 1
                        code(iCount) = "boReportDocument.SetParameterValue(""" & _
                            paramField.Name & """, ""Parameter Value"")"
                    End If
                Next
            End If

            iCount = iCount + 1
            code(iCount) = ""
            iCount = iCount + 1
            code(iCount) = "Return boReportDocument"
            iCount = iCount + 1
            code(iCount) = "End Function"

            ' Shrinks the buffer to the lines written, so the unused entries are not
            ' shown as blank lines.
            ReDim Preserve code(iCount)
            txtVBCode.Lines = code
        End With
    End Sub

    ''' <summary>
    ''' Turns a command table's SQL into the remainder of a VB string expression: everything after
    ''' the opening quote, with embedded double quotes rewritten as Chr(34) joins. Text over 100
    ''' characters is broken into lines of roughly 50 characters joined by VB line continuations.
    ''' </summary>
    Private Function GetCommandTextVB(ByVal cmTbl As CommandTable) As String

        Dim i As Integer,
            iStart As Integer,
            sCommandText As String = "",
            sText As String = ""

        iStart = 0
        ' i is the search position for the next break and starts 50 characters in; iStart marks
        ' where the next piece begins.
        i = 50

        sCommandText = cmTbl.CommandText.Trim
        ' Line breaks are replaced with spaces so the SQL fits inside one quoted literal and the
        ' splitting below controls where lines end.
        sCommandText = sCommandText.Replace(vbCrLf, " ")

        ' A double quote cannot appear raw inside a VB literal, so each one becomes a close quote,
        ' a Chr(34) join and a reopening quote.
        If sCommandText.Contains(Chr(34)) Then
            ' A trailing quote is handled apart so the expression ends with Chr(34) instead of an
            ' empty literal. Example: SELECT "a" becomes SELECT " + Chr(34) + "a" + Chr(34), and
            ' the caller's leading quote completes it.
            If sCommandText.EndsWith(Chr(34)) = True Then
                sCommandText = sCommandText.Remove(sCommandText.Length - 1, 1)
                sCommandText = sCommandText.Replace(Chr(34), Chr(34) & " + Chr(34) + " & Chr(34))
                sCommandText += Chr(34) & " + Chr(34)"
            Else
                sCommandText = sCommandText.Replace(Chr(34), Chr(34) & " + Chr(34) + " & Chr(34))
            End If
        End If

        ' Text of 100 characters or fewer is returned in one piece.
        If sCommandText.Length > 100 Then
            ' The upper bound is only a cap on the number of pieces; the loop normally leaves
            ' through Exit For once the remainder is short. Example: 130 characters gives
            ' Round(2.6) - 1 = 2, so iterations 0 to 2 at most.
            For iLine As Integer = 0 To Math.Round(sCommandText.Length / 50) - 1

                ' When the text has quote joins, breaks are made only at a join so a Chr(34)
                ' expression is never split; otherwise breaks are made at the next space after i.
                If sCommandText.IndexOf(If(sCommandText.Contains(Chr(34)), " + Chr(34) + ", " "), i + 1) < 0 Then
                    ' No joint or space is left past i, so the rest follows in one piece.
                    i = sCommandText.Length
                ElseIf sCommandText.Contains(Chr(34)) Then
                    ' IndexOf finds the start of the 13-character " + Chr(34) + " joint, and +12
                    ' moves to its trailing space. The chunk therefore ends in a space, which is
                    ' what lets the "_" that follows act as a VB line continuation. Example: a
                    ' joint found at 60 gives i = 72, so characters iStart..72 are taken.
                    i = sCommandText.IndexOf(" + Chr(34) + ", i + 1) + 12  'lenght of Chr(34) + Chr(34) & 2 extra
                    sText = sText & sCommandText.Substring(iStart, i - iStart + 1) & "_" & vbCrLf
                    iStart = (i + 1)
                    i = (i + 50)
                Else
                    ' Without quotes, the break falls at the first space after position i. The
                    ' piece keeps that space, closes the literal, adds a + and a continuation, and
                    ' reopens the literal on the next line. Example: 130 characters with a space
                    ' at 55 gives characters 0 to 55 on the first line, then iStart = 56 and i =
                    ' 105.
                    i = sCommandText.IndexOf(" "c, i + 1)
                    sText = sText & sCommandText.Substring(iStart, i - iStart + 1) & Chr(34) & " + _" & vbCrLf & Chr(34)
                    iStart = (i + 1)
                    ' The next break is searched from about 50 characters past this one.
                    i = (i + 50)
                End If

                ' Once 50 or fewer characters lie past i, the rest goes on the last line. In the
                ' 130-character example, 130 - 105 = 25, so characters 56 to 129 finish the
                ' literal.
                If (sCommandText.Length - i) <= 50 Then
                    ' A text ending in Chr(34) was already closed by the quote handling above, so
                    ' no closing quote is added; otherwise one closes the literal.
                    If sCommandText.EndsWith("Chr(34)") Then
                        sText &= sCommandText.Substring(iStart, sCommandText.Length - iStart)
                    Else
                        sText = sText & sCommandText.Substring(iStart, sCommandText.Length - iStart) & Chr(34)
                    End If
                    Exit For
                End If
            Next

        Else
            ' Same closing rule as the long path, applied to the whole short text.
            If sCommandText.EndsWith("Chr(34)") Then
                sText = sCommandText
            Else
                sText = sCommandText & Chr(34)
            End If
        End If

        Return sText
    End Function

#End Region

#Region "CSCode"
    ''' <summary>
    ''' C# counterpart of VBConnectionCode that writes into txtCSCode. It follows the same steps and
    ''' line order, but ends statements with semicolons, writes declarations as type then name,
    ''' wraps the body in braces and indexes with square brackets.
    ''' </summary>
    Private Sub CSConnectionCode(ByVal boReportDocument As ReportDocument)

        Dim boMainPropertyBag As PropertyBag,
            boInnerPropertyBag As PropertyBag

        Dim boConnectionInfo As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo,
            boTable As CrystalDecisions.ReportAppServer.DataDefModel.Table

        Dim iCount As Integer,
            iTableNumber As Integer,
            sPropertyName As String,
            oProperties As CrystalDecisions.ReportAppServer.DataDefModel.Strings,
            code(100) As String,
            sMainBOName As String

        iCount = 0

        ' The first table again decides the table class, connection kind and property bags, so the
        ' report needs at least one table.
        boTable = CType(boReportDocument.ReportClientDocument.DatabaseController.Database.Tables.Item(0), CrystalDecisions.ReportAppServer.DataDefModel.Table)

        code(iCount) = "//Add these required Crystal Assemblies to your project"
        iCount = iCount + 1
        code(iCount) = "CrystalDecisions.ReportAppServer.DataDefModel"
        iCount = iCount + 1
        code(iCount) = "CrystalDecisions.ReportAppServer.ClientDoc"
        iCount = iCount + 1
        code(iCount) = "CrystalDecisions.ReportAppServer.Controllers"
        iCount = iCount + 1
        code(iCount) = "CrystalDecisions.CrystalReports.Engine"
        iCount = iCount + 1
        code(iCount) = "CrystalDecisions.Shared"
        iCount = iCount + 1
        code(iCount) = ""
        iCount = iCount + 1
        code(iCount) = "//Add these Crystal Assemblies to the top of your code page"
        iCount = iCount + 1
        code(iCount) = "using CrystalDecisions.ReportAppServer.DataDefModel;"
        iCount = iCount + 1
        code(iCount) = "using CrystalDecisions.CrystalReports.Engine;"
        iCount = iCount + 1
        code(iCount) = "using CrystalDecisions.Shared;"
        iCount = iCount + 1
        code(iCount) = ""
        iCount = iCount + 1
        code(iCount) = "private ReportDocument ChangeConnectionInfo()"
        iCount = iCount + 1
        code(iCount) = "{"
        iCount = iCount + 1
        code(iCount) = "ReportDocument boReportDocument = new ReportDocument();"
        iCount = iCount + 1
        code(iCount) = "//**EDIT** Change the path and report name to the report you want to change."
        iCount = iCount + 1
        ' The @ prefix makes the sample path a verbatim C# string so its backslashes are taken
        ' literally.
        code(iCount) = "boReportDocument.Load(@""c:\reports\yourreport.rpt"", OpenReportMethod.OpenReportByTempCopy);"
        iCount = iCount + 1
        code(iCount) = ""


        ' As in the VB generator, the With target stays bound to the first table while the loop
        ' below reassigns the variable.
        With boTable

            Select Case .ClassName
                Case "CrystalReports.Procedure"
                    iCount = iCount + 1
                    code(iCount) = "//Create a new Stored Procedure Table to replace the reports current table."
                    iCount = iCount + 1
                    ' The C# declaration is split over two generated lines: the typed variable,
                    ' then its constructor call.
                    code(iCount) = "CrystalDecisions.ReportAppServer.DataDefModel.Procedure boTable = "
                    iCount = iCount + 1
                    code(iCount) = "new CrystalDecisions.ReportAppServer.DataDefModel.Procedure();"
                Case "CrystalReports.CommandTable"
                    iCount = iCount + 1
                    code(iCount) = "//Create a new Command Table to replace the reports current table."
                    iCount = iCount + 1
                    code(iCount) = "CrystalDecisions.ReportAppServer.DataDefModel.CommandTable boTable = "
                    iCount = iCount + 1
                    code(iCount) = "new CrystalDecisions.ReportAppServer.DataDefModel.CommandTable();"
                Case "CrystalReports.Table"
                    iCount = iCount + 1
                    code(iCount) = "//Create a new Database Table to replace the reports current table."
                    iCount = iCount + 1
                    code(iCount) = "CrystalDecisions.ReportAppServer.DataDefModel.Table boTable = "
                    iCount = iCount + 1
                    code(iCount) = "new CrystalDecisions.ReportAppServer.DataDefModel.Table();"
            End Select
            iCount = iCount + 1
            code(iCount) = "  "
            iCount = iCount + 1
            code(iCount) = "//boMainPropertyBag: These hold the attributes of the tables ConnectionInfo object"
            iCount = iCount + 1
            code(iCount) = "PropertyBag boMainPropertyBag = new PropertyBag();"
            iCount = iCount + 1
            code(iCount) = "//boInnerPropertyBag: These hold the attributes for the QE_LogonProperties"
            iCount = iCount + 1
            code(iCount) = "//In the main property bag (boMainPropertyBag)"
            iCount = iCount + 1
            code(iCount) = "PropertyBag boInnerPropertyBag = new PropertyBag();"
            iCount = iCount + 1
            code(iCount) = "  "
            iCount = iCount + 1
            code(iCount) = "//Set the attributes for the boInnerPropertyBag"

            boConnectionInfo = .ConnectionInfo
            boMainPropertyBag = boConnectionInfo.Attributes
            boInnerPropertyBag = CType(boMainPropertyBag.Item("QE_LogonProperties"), PropertyBag)
            oProperties = boInnerPropertyBag.PropertyIDs

            ' Each logon property becomes one Add call; the value is a C# string literal, made
            ' verbatim when needed.
            For Each sPropertyName In oProperties
                ReDim Preserve code(iCount + 100)
                iCount = iCount + 1
                code(iCount) = "boInnerPropertyBag.Add(""" & sPropertyName & _
                    """, "
                ' A value containing a backslash is written as a C# verbatim string (@"..."), so
                ' paths are not read as escape sequences.
                If boInnerPropertyBag.Item(sPropertyName).ToString.LastIndexOf("\") >= 0 Then
                    ' Appended between the comma and the opening quote, so the literal reads
                    ' @"...".
                    code(iCount) &= "@"
                End If
                code(iCount) &= """" & boInnerPropertyBag.Item(sPropertyName).ToString & """);"
            Next
            iCount = iCount + 1
            code(iCount) = "  "
            iCount = iCount + 1
            code(iCount) = "//Set the attributes for the boMainPropertyBag"


            'Set the remaining properties for the main property bag
            oProperties = boMainPropertyBag.PropertyIDs
            sMainBOName = "boInnerPropertyBag"

            ' The QE_LogonProperties entry again refers to the generated inner bag; every other
            ' entry is written as a literal value.
            For Each sPropertyName In oProperties
                ReDim Preserve code(iCount + 100)
                iCount = iCount + 1
                If sPropertyName = "QE_LogonProperties" Then
                    code(iCount) = "//Add the QE_LogonProperties we set in the boInnerPropertyBag Object"
                    iCount = iCount + 1
                    code(iCount) = "boMainPropertyBag.Add(""" & sPropertyName & """, " & sMainBOName & ");"
                Else
                    code(iCount) = "boMainPropertyBag.Add(""" & sPropertyName & _
                        """, "

                    ' Same verbatim rule as the inner bag: a value containing a backslash gets an
                    ' @ before its opening quote.
                    If boMainPropertyBag.Item(sPropertyName).ToString.LastIndexOf("\") >= 0 Then
                        code(iCount) &= "@"
                    End If
                    code(iCount) &= """" & boMainPropertyBag.Item(sPropertyName).ToString & """);"
                End If
            Next

            iCount = iCount + 1
            code(iCount) = ""
            iCount = iCount + 1
            code(iCount) = "//Create a new ConnectionInfo object"
            iCount = iCount + 1
            code(iCount) = "CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo boConnectionInfo = "
            iCount = iCount + 1
            code(iCount) = "new CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo();"
            iCount = iCount + 1
            code(iCount) = "//Pass the database properties to a connection info object"
            iCount = iCount + 1
            code(iCount) = "boConnectionInfo.Attributes = boMainPropertyBag;"
            iCount = iCount + 1
            code(iCount) = "//Set the connection kind"
            iCount = iCount + 1
            ' The enum member name from ToString is prefixed with its type, as in the VB output.
            code(iCount) = "boConnectionInfo.Kind = CrConnectionInfoKindEnum." & .ConnectionInfo.Kind.ToString & ";"
            iCount = iCount + 1
            code(iCount) = "//**EDIT** Set the User Name and Password if required."
            iCount = iCount + 1
            code(iCount) = "boConnectionInfo.UserName = ""UserName"";"
            iCount = iCount + 1
            code(iCount) = "boConnectionInfo.Password = ""Password"";"
            iCount = iCount + 1
            code(iCount) = "//Pass the connection information to the table"
            iCount = iCount + 1
            code(iCount) = "boTable.ConnectionInfo = boConnectionInfo;"

            iCount = iCount + 1
            code(iCount) = ""
            iCount = iCount + 1
            code(iCount) = "//Get the Database Tables Collection for your report"
            iCount = iCount + 1
            code(iCount) = "CrystalDecisions.ReportAppServer.DataDefModel.Tables boTables;"
            iCount = iCount + 1
            code(iCount) = "boTables = boReportDocument.ReportClientDocument.DatabaseController.Database.Tables;"
            iCount = iCount + 1
            code(iCount) = ""

            iCount = iCount + 1
            code(iCount) = "//For each table in the report:"
            iCount = iCount + 1
            code(iCount) = "// - Set the Table Name properties."

            If .ClassName = "CrystalReports.CommandTable" Then
                iCount = iCount + 1
                code(iCount) = "// - Set the Command table's command text."
            End If
            iCount = iCount + 1
            code(iCount) = "// - Set the table location in the report to use the new modified table"

            iTableNumber = 0
            ' Each table emits its names and, for command tables, its text, followed by a
            ' SetTableLocation call that uses the table's position in enumeration order as the
            ' index.
            For Each boTable In boReportDocument.ReportClientDocument.DatabaseController.Database.Tables
                ReDim Preserve code(iCount + 100)
                iCount = iCount + 1
                code(iCount) = "boTable.Name = """ & boTable.Name & """;"
                iCount = iCount + 1
                code(iCount) = "boTable.QualifiedName = """ & boTable.QualifiedName & """;"
                iCount = iCount + 1
                code(iCount) = "boTable.Alias = """ & boTable.Alias & """;"

                If boTable.ClassName = "CrystalReports.CommandTable" Then
                    iCount = iCount + 1
                    code(iCount) = ""
                    iCount = iCount + 1
                    ' GetCommandTextCS supplies everything after the opening quote, including the
                    ' closing semicolon.
                    code(iCount) = "boTable.CommandText = """ & _
                        GetCommandTextCS(CType(boTable, CommandTable))
                End If
                iCount = iCount + 1
                code(iCount) = ""
                iCount = iCount + 1
                code(iCount) = "boReportDocument.ReportClientDocument." & _
                    "DatabaseController.SetTableLocation(boTables[" & _
                    iTableNumber.ToString & "], boTable);"
                iCount = iCount + 1
                code(iCount) = ""
                iTableNumber = iTableNumber + 1
            Next

            iCount = iCount + 1
            code(iCount) = "//Verify the database after adding substituting the new table."
            iCount = iCount + 1
            code(iCount) = "//To ensure that the table updates properly when adding Command tables or Stored Procedures."
            iCount = iCount + 1
            code(iCount) = "boReportDocument.VerifyDatabase();"

            ' As in the VB generator, the last enumerated table decides whether stored procedure
            ' parameter lines are added.
            If boTable.ClassName = "CrystalReports.Procedure" Then
                Dim paramField As CrystalDecisions.Shared.ParameterField
                iCount = iCount + 1
                code(iCount) = ""
                iCount = iCount + 1
                code(iCount) = "//**EDIT** Set the value for the Stored Procedure parameters."
                For Each paramField In boReportDocument.ParameterFields
                    ReDim Preserve code(iCount + 100)
                    If paramField.ReportParameterType = CrystalDecisions.Shared.ParameterType.StoreProcedureParameter Then
                        iCount = iCount + 1
                        code(iCount) = "boReportDocument.SetParameterValue(""" & _
                            paramField.Name & """, ""Parameter Value"");"
                    End If
                Next
            End If

            iCount = iCount + 1
            code(iCount) = ""
            iCount = iCount + 1
            code(iCount) = "return boReportDocument;"
            iCount = iCount + 1
            code(iCount) = "}"

            ' Shrinks the buffer to the lines written so the text box shows no trailing blank
            ' lines.
            ReDim Preserve code(iCount)
            txtCSCode.Lines = code
        End With
    End Sub

    ''' <summary>
    ''' Builds the C# form of a command table's SQL, with embedded quotes rewritten as (char)34
    ''' joins. Pieces are joined by + at line ends, since C# needs no continuation character, and a
    ''' semicolon ends the statement.
    ''' </summary>
    Private Function GetCommandTextCS(ByVal cmTbl As CommandTable) As String

        Dim i As Integer,
            iStart As Integer,
            sCommandText As String = "",
            sText As String = ""

        iStart = 0
        i = 50

        sCommandText = cmTbl.CommandText.Trim
        ' Line breaks become spaces so the SQL sits inside quoted pieces and only this method
        ' decides where lines end.
        sCommandText = sCommandText.Replace(vbCrLf, " ")

        If sCommandText.Contains(Chr(34)) Then
            ' Example: SELECT "a" becomes SELECT " + (char)34 + "a" + (char)34; the caller's
            ' leading quote makes it a full C# expression.
            If sCommandText.EndsWith(Chr(34)) = True Then
                sCommandText = sCommandText.Remove(sCommandText.Length - 1, 1)
                sCommandText = sCommandText.Replace(Chr(34), Chr(34) & " + (char)34 + " & Chr(34))
                sCommandText += Chr(34) & " + (char)34"
            Else
                sCommandText = sCommandText.Replace(Chr(34), Chr(34) & " + (char)34 + " & Chr(34))
            End If
        End If

        ' Text of 100 characters or fewer is returned in one piece.
        If sCommandText.Length > 100 Then
            For iLine As Integer = 0 To Math.Round(sCommandText.Length / 50) - 1
                ' With quotes present, breaks are made only at (char)34 joins; otherwise at the
                ' next space after position i.
                If sCommandText.IndexOf(If(sCommandText.Contains(Chr(34)), " + (char)34 + ", " "), i + 1) < 0 Then
                    i = sCommandText.Length
                ElseIf sCommandText.Contains(Chr(34)) Then
                    ' The offset of 12 lands on the join's closing + sign. The piece therefore
                    ' ends with the operator, and the next piece starts with the space and the
                    ' reopening quote.
                    i = sCommandText.IndexOf(" + (char)34 + ", i + 1) + 12 'lenght of (char)34 + Chr(34) & 2 extra
                    sText = sText & sCommandText.Substring(iStart, i - iStart + 1) & vbCrLf
                    iStart = (i + 1)
                    i = (i + 50)
                Else
                    i = sCommandText.IndexOf(" "c, i + 1)
                    ' Without quotes, the piece keeps the space it breaks at, closes the literal,
                    ' appends +, and reopens the literal on the next line.
                    sText = sText & sCommandText.Substring(iStart, i - iStart + 1) & Chr(34) & " + " & vbCrLf & Chr(34)
                    iStart = (i + 1)
                    i = (i + 50)
                End If

                ' Once 50 or fewer characters remain past i, the rest is appended with the closing
                ' semicolon and the loop stops.
                If (sCommandText.Length - i) <= 50 Then
                    ' Text already ending in (char)34 needs no closing quote, only the semicolon.
                    If sCommandText.EndsWith("(char)34") Then
                        sText = sText & sCommandText.Substring(iStart, sCommandText.Length - iStart) & ";"
                    Else
                        sText = sText & sCommandText.Substring(iStart, sCommandText.Length - iStart) & Chr(34) & ";"
                    End If
                    Exit For
                End If
            Next

        Else
            ' Same closing rule for short text: add a quote only when the text does not already
            ' end with the (char)34 join.
            If sCommandText.EndsWith("(char)34") Then
                sText = sCommandText & ";"
            Else
                sText = sCommandText & Chr(34) & ";"
            End If
        End If

        Return sText
    End Function

#End Region


End Class
