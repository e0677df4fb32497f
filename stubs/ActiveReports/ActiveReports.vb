' Stand-in for the ActiveReports report engine and its style sheet library, which no package
' registry serves. It holds only what ReportLayout and its callers use: sections and controls
' placed in inches, a DataSource, Run() and the pages that Run lays out. It draws nothing: each
' page lists its controls with their positions on the paper and their text.
Namespace DataDynamics.ActiveReports

    Public MustInherit Class ARControl
        Implements System.ComponentModel.ISupportInitialize
        Public Name As String
        Public Left, Top, Width, Height As Single

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class TextBox
        Inherits ARControl
        ''' <summary>The field of the current record shown instead of Text, when set.</summary>
        Public DataField, Text As String
        Public MultiLine As Boolean = True
        Public CanGrow As Boolean = True
    End Class

    Public Class Picture
        Inherits ARControl
        Public ImageData As System.IO.Stream
        Public LineColor As System.Drawing.Color
    End Class

    Public MustInherit Class Section
        Public Name As String
        Public Height As Single
        Public ReadOnly Controls As New List(Of ARControl)
    End Class

    Public Class Detail
        Inherits Section
        Public ColumnSpacing As Single
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    Public Class Margins
        Public Top, Bottom, Left, Right As Single
    End Class

    Public Class PageSettings
        Public ReadOnly Margins As New Margins
        Public PaperHeight As Single = 11
        Public PaperWidth As Single = 8.5
    End Class

    ''' <summary>A control as laid out on a page: its place on the paper in inches and its text.</summary>
    Public Class PageItem
        Public Name, Text As String
        Public Left, Top, Width, Height As Single
    End Class

    Public Class Page
        Public ReadOnly Items As New List(Of PageItem)
    End Class

    Public Class ActiveReport
        Implements System.ComponentModel.ISupportInitialize
        Public MasterReport As Boolean
        Public PrintWidth As Single
        Public ReadOnly PageSettings As New PageSettings
        Public ReadOnly Sections As New List(Of Section)
        Public ReadOnly StyleSheet As New List(Of DDCssLib.StyleSheetRule)
        Public DataSource As DataTable
        Public ReadOnly Pages As New List(Of Page)

        ''' <summary>Lays the Detail section out once per record of DataSource, starting a new page
        ''' when the next one no longer fits between the page header and the page footer.</summary>
        Public Sub Run()
            Pages.Clear()
            Dim header As Section = Sections.OfType(Of PageHeader)().FirstOrDefault()
            Dim footer As Section = Sections.OfType(Of PageFooter)().FirstOrDefault()
            Dim detail As Section = Sections.OfType(Of Detail)().First()
            Dim top As Single = PageSettings.Margins.Top + If(header Is Nothing, 0, header.Height)
            Dim bottom As Single = PageSettings.PaperHeight - PageSettings.Margins.Bottom - If(footer Is Nothing, 0, footer.Height)
            Dim page As Page = Nothing
            Dim y As Single
            For Each row As DataRow In DataSource.Rows
                If page Is Nothing OrElse (y > top AndAlso y + detail.Height > bottom) Then
                    page = New Page
                    Pages.Add(page)
                    Place(page, header, PageSettings.Margins.Top, Nothing)
                    Place(page, footer, bottom, Nothing)
                    y = top
                End If
                Place(page, detail, y, row)
                y += detail.Height
            Next
        End Sub

        Private Sub Place(page As Page, section As Section, y As Single, row As DataRow)
            If section Is Nothing Then Return
            For Each control As ARControl In section.Controls
                Dim item As New PageItem With {.Name = control.Name, .Left = PageSettings.Margins.Left + control.Left,
                                               .Top = y + control.Top, .Width = control.Width, .Height = control.Height}
                Dim box As TextBox = TryCast(control, TextBox)
                If box IsNot Nothing Then
                    If row IsNot Nothing AndAlso Not String.IsNullOrEmpty(box.DataField) AndAlso row.Table.Columns.Contains(box.DataField) Then
                        item.Text = Convert.ToString(row(box.DataField))
                    Else
                        item.Text = box.Text
                    End If
                End If
                page.Items.Add(item)
            Next
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace DDCssLib

    Public Class StyleSheetRule
        Public ReadOnly Text, Name, BaseName As String

        Public Sub New(text As String, name As String, Optional baseName As String = Nothing)
            Me.Text = text
            Me.Name = name
            Me.BaseName = baseName
        End Sub
    End Class

End Namespace
