' Reads and saves a table over ODBC (SQLite) through a BusinessObject checked by a BusinessRule,
' exports it to an Excel file and mails the file.
Imports System.IO
Imports Base.Business

Module Program

    Private Class clsPartRules
        Inherits BusinessRule
        Public Sub New()
            RequiredFields.Add("Name, Part name")
        End Sub
    End Class

    Private Class clsParts
        Inherits BusinessObject
        Public Sub New(ByVal sConnectionString As String)
            MyBase.New(sConnectionString, "DataAccessOdbc")
            TableName = "Parts"
            BusinessRuleObject = New clsPartRules
        End Sub
        Public Function GetParts() As DataSet
            Return GetDataSet()
        End Function
    End Class

    Sub Main()
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "BaseExample")
        ' CreateDirectory leaves an existing folder alone, and the folder must exist before
        ' File.Delete, which ignores a missing file.
        Directory.CreateDirectory(sFolder)
        Dim sDb As String = Path.Combine(sFolder, "parts.db")
        Dim sXls As String = Path.Combine(sFolder, "parts.xls")
        ' Removing the previous run's database lets CREATE TABLE succeed on every run.
        File.Delete(sDb)
        Dim oParts As New clsParts("Driver=SQLite3;Database=" & sDb)
        oParts.ExecuteNonQuery("CREATE TABLE Parts (ID INTEGER PRIMARY KEY, Name TEXT, Qty INTEGER)")
        Console.WriteLine("Database: " & sDb)

        Dim ds As DataSet = oParts.GetParts()
        Dim dt As DataTable = ds.Tables(0)
        ' Nothing leaves ID empty, so SQLite fills the INTEGER PRIMARY KEY; the empty Name is
        ' there to break the required-field rule.
        dt.Rows.Add(Nothing, "", 4)
        dt.Rows.Add(Nothing, "Bolt", 12)
        dt.Rows.Add(Nothing, "Washer", 30)
        ' The same DataSet is saved twice: first with the empty name, which prints the result and
        ' broken rule 0, then after the name is filled.
        Console.WriteLine("Save with an empty name: " & oParts.SaveDataSet(ds) & " (" & oParts.BusinessRuleObject.GetBrokenRule(0) & ")")
        dt.Rows(0)("Name") = "Bracket"
        Console.WriteLine("Save: " & oParts.SaveDataSet(ds) & " rows")

        ' Reading again gives the rows as stored, and this table is the one exported.
        dt = oParts.GetParts().Tables(0)
        Console.WriteLine("Read: " & dt.Rows.Count & " rows")
        AddHandler Base.clsDataTable_To_XLS.DataTableToXLSEvent, AddressOf Console.WriteLine
        Base.clsDataTable_To_XLS.WriteDataTableToXLS_COM(dt, Nothing, sXls)

        Dim ex As Exception = New Base.clsOutlookRedemption().Send_Mail("stores@example.com", "", "", "Parts", "The parts list is attached.", sXls)
        ' Send_Mail returns Nothing on success; the outbox shown is MAIL_OUTBOX, or the temp
        ' folder when that variable is unset.
        Console.WriteLine(If(ex Is Nothing, "Mailed to the outbox: " & If(Environment.GetEnvironmentVariable("MAIL_OUTBOX"), Path.GetTempPath()), "Mail failed: " & ex.Message))
    End Sub

End Module
