' Example host for the GeneralMessage library. "donation timer" shows the appeal that closes
' itself, "donation close" the one with a Close button; "report FILE" runs the letter report over
' a tab- or comma-separated file whose header row names the fields, and prints each page.
Module Program

    Function Main(args As String()) As Integer
        Select Case If(args.Length = 2, args(0), "")
            Case "donation"
                Dim form As New GeneralMessage.frmDonation
                form.parmEnableTimer = args(1) <> "close"
                System.Windows.Forms.Application.Run(form)
            Case "report"
                Dim report As New GeneralMessage.ReportLayout
                report.DataSource = ReadTable(args(1))
                report.Run()
                For i As Integer = 0 To report.Pages.Count - 1
                    Console.WriteLine("Page " & (i + 1))
                    For Each item In report.Pages(i).Items.Where(Function(p) p.Text IsNot Nothing)
                        Console.WriteLine("  {0} at {1} in, {2} in: {3}", item.Name, item.Left, item.Top, item.Text)
                    Next
                Next
            Case Else
                Console.Error.WriteLine("usage: GeneralMessageExample.exe donation timer|close  |  report FILE")
                Return 2
        End Select
        Return 0
    End Function

    Private Function ReadTable(path As String) As DataTable
        Dim lines As String() = IO.File.ReadAllLines(path)
        Dim separator As Char = If(lines(0).Contains(vbTab), vbTab, ",")
        Dim table As New DataTable
        For Each name As String In lines(0).Split(separator)
            table.Columns.Add(name.Trim())
        Next
        For Each line As String In lines.Skip(1).Where(Function(l) l.Trim() <> "")
            table.Rows.Add(line.Split(separator))
        Next
        Return table
    End Function

End Module
