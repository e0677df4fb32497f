''' <summary>
''' Lays out a single ActiveReports page that prints bound record fields over a full-page background
''' image. The constructor runs InitializeReport, which creates each section and control, brackets
''' their property setup with BeginInit/EndInit, places every control in the Detail section, and
''' sets paper size, margins and styles. Data reaches the page only through each text box's
''' DataField, so the data source a caller assigns must expose columns with those names. The image
''' and the Normal style are loaded from the class's embedded resources.
''' </summary>
Public NotInheritable Class ReportLayout
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Once New returns, all sections and controls exist, so a caller can assign a data source and
    ''' run the report straight away.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Designer.
        InitializeReport()

    End Sub

#Region " ActiveReports Designer generated code "

    ''' <summary>
    ''' The sections are declared WithEvents so format-time handlers can be attached with Handles
    ''' clauses. The controls below are plain fields, reached through the Detail section.
    ''' </summary>
    Private WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter
    Private Picture As DataDynamics.ActiveReports.Picture
    Private TextBox1 As DataDynamics.ActiveReports.TextBox
    Private TextBox2 As DataDynamics.ActiveReports.TextBox
    Private TextBox20 As DataDynamics.ActiveReports.TextBox
    Private TextBox3 As DataDynamics.ActiveReports.TextBox
    Private TextBox4 As DataDynamics.ActiveReports.TextBox
    Private TextBox5 As DataDynamics.ActiveReports.TextBox
    Private TextBox6 As DataDynamics.ActiveReports.TextBox
    Private TextBox7 As DataDynamics.ActiveReports.TextBox
    Private TextBox8 As DataDynamics.ActiveReports.TextBox
    Private TextBox9 As DataDynamics.ActiveReports.TextBox
    Private TextBox10 As DataDynamics.ActiveReports.TextBox
    Private TextBox17 As DataDynamics.ActiveReports.TextBox
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeReport()
        ' Resources are looked up under this type's name. Renaming the class without renaming its
        ' resource file would make the image and Normal style lookups fail.
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportLayout))
        Me.Detail = New DataDynamics.ActiveReports.Detail
        Me.PageHeader = New DataDynamics.ActiveReports.PageHeader
        Me.PageFooter = New DataDynamics.ActiveReports.PageFooter
        Me.Picture = New DataDynamics.ActiveReports.Picture
        Me.TextBox1 = New DataDynamics.ActiveReports.TextBox
        Me.TextBox2 = New DataDynamics.ActiveReports.TextBox
        Me.TextBox20 = New DataDynamics.ActiveReports.TextBox
        Me.TextBox3 = New DataDynamics.ActiveReports.TextBox
        Me.TextBox4 = New DataDynamics.ActiveReports.TextBox
        Me.TextBox5 = New DataDynamics.ActiveReports.TextBox
        Me.TextBox6 = New DataDynamics.ActiveReports.TextBox
        Me.TextBox7 = New DataDynamics.ActiveReports.TextBox
        Me.TextBox8 = New DataDynamics.ActiveReports.TextBox
        Me.TextBox9 = New DataDynamics.ActiveReports.TextBox
        Me.TextBox10 = New DataDynamics.ActiveReports.TextBox
        Me.TextBox17 = New DataDynamics.ActiveReports.TextBox
        ' BeginInit holds back each control's reaction to property changes until the matching
        ' EndInit at the end of this method. The report itself is begun last and ended last, so it
        ' finishes after all its children.
        CType(Me.Picture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        ' Every control sits in Detail, so the whole layout repeats once per record. The Picture
        ' is listed first, and each text box lies inside its area, so the text prints over the
        ' image.
        Me.Detail.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.Picture, Me.TextBox1, Me.TextBox2, Me.TextBox20, Me.TextBox3, Me.TextBox4, Me.TextBox5, Me.TextBox6, Me.TextBox7, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox17})
        ' The top and bottom margins are zero, so an 11-inch page leaves 10.75 inches after the
        ' 0.25 footer. Two 8.55-inch details would need 17.1 inches, so each record takes its own
        ' page.
        Me.Detail.Height = 8.55!
        Me.Detail.Name = "Detail"
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.25!
        Me.PageFooter.Name = "PageFooter"
        '
        'Picture
        '
        Me.Picture.Height = 8.491667!
        Me.Picture.ImageData = CType(resources.GetObject("Picture.ImageData"), System.IO.Stream)
        Me.Picture.Left = 0.0625!
        Me.Picture.LineColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Picture.Name = "Picture"
        Me.Picture.Top = 0.0!
        Me.Picture.Width = 8.0!
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "Name"
        Me.TextBox1.Height = 0.2!
        Me.TextBox1.Left = 0.5!
        Me.TextBox1.MultiLine = False
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Text = "TextBox1"
        Me.TextBox1.Top = 0.8125!
        Me.TextBox1.Width = 3.75!
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "CityStateZip"
        Me.TextBox2.Height = 0.2!
        Me.TextBox2.Left = 0.5!
        Me.TextBox2.MultiLine = False
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Text = "TextBox1"
        Me.TextBox2.Top = 1.125!
        Me.TextBox2.Width = 3.75!
        '
        'TextBox20
        '
        Me.TextBox20.DataField = "CityStateZip2"
        Me.TextBox20.Height = 0.2!
        Me.TextBox20.Left = 0.5!
        Me.TextBox20.MultiLine = False
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.Text = "TextBox1"
        Me.TextBox20.Top = 1.4375!
        Me.TextBox20.Width = 3.75!
        '
        'TextBox3
        '
        Me.TextBox3.DataField = "EditDate"
        Me.TextBox3.Height = 0.2!
        ' The right-hand column starts at 5.0625. With a width of 2.875 it ends at 7.9375, inside
        ' the 8.0 print width.
        Me.TextBox3.Left = 5.0625!
        Me.TextBox3.MultiLine = False
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Text = "TextBox1"
        Me.TextBox3.Top = 0.875!
        Me.TextBox3.Width = 2.875!
        '
        'TextBox4
        '
        Me.TextBox4.DataField = "EditAttn"
        Me.TextBox4.Height = 0.2!
        Me.TextBox4.Left = 5.0625!
        Me.TextBox4.MultiLine = False
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Text = "TextBox1"
        Me.TextBox4.Top = 1.1875!
        Me.TextBox4.Width = 2.875!
        '
        'TextBox5
        '
        Me.TextBox5.DataField = "EditPhone"
        Me.TextBox5.Height = 0.2!
        ' This box spans 6.5 to 8.0, so it ends exactly at PrintWidth.
        Me.TextBox5.Left = 6.5!
        Me.TextBox5.MultiLine = False
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Text = "TextBox1"
        Me.TextBox5.Top = 1.5!
        Me.TextBox5.Width = 1.5!
        '
        'TextBox6
        '
        Me.TextBox6.CanGrow = False
        Me.TextBox6.DataField = "Text1"
        Me.TextBox6.Height = 2.8125!
        Me.TextBox6.Left = 0.5625!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Text = "TextBox1"
        Me.TextBox6.Top = 1.8125!
        Me.TextBox6.Width = 7.3125!
        '
        'TextBox7
        '
        Me.TextBox7.DataField = "EditName"
        Me.TextBox7.Height = 0.2!
        Me.TextBox7.Left = 1.0!
        Me.TextBox7.MultiLine = False
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Text = "TextBox1"
        Me.TextBox7.Top = 4.8125!
        Me.TextBox7.Width = 3.75!
        '
        'TextBox8
        '
        Me.TextBox8.CanGrow = False
        Me.TextBox8.DataField = "Text4"
        Me.TextBox8.Height = 2.5!
        Me.TextBox8.Left = 0.5!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Text = "TextBox1"
        Me.TextBox8.Top = 5.125!
        Me.TextBox8.Width = 7.3125!
        '
        'TextBox9
        '
        Me.TextBox9.DataField = "GroupCode"
        Me.TextBox9.Height = 0.2!
        Me.TextBox9.Left = 0.0625!
        Me.TextBox9.MultiLine = False
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Text = "TextBox1"
        Me.TextBox9.Top = 7.875!
        Me.TextBox9.Width = 1.4375!
        '
        'TextBox10
        '
        Me.TextBox10.DataField = "Name"
        Me.TextBox10.Height = 0.2!
        Me.TextBox10.Left = 1.6875!
        Me.TextBox10.MultiLine = False
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Text = "TextBox1"
        Me.TextBox10.Top = 7.875!
        Me.TextBox10.Width = 3.0625!
        '
        'TextBox17
        '
        Me.TextBox17.DataField = "Phone"
        Me.TextBox17.Height = 0.2!
        Me.TextBox17.Left = 6.5!
        Me.TextBox17.MultiLine = False
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Text = "(555) 555-0100"
        Me.TextBox17.Top = 0.125!
        Me.TextBox17.Width = 1.4375!
        '
        'ReportLayout
        '
        Me.MasterReport = False
        ' Only the left margin is non-zero. The 0.3 margin plus the 8.0 PrintWidth gives 8.3,
        ' which fits the 8.5-inch paper width.
        Me.PageSettings.Margins.Bottom = 0.0!
        Me.PageSettings.Margins.Left = 0.3!
        Me.PageSettings.Margins.Right = 0.0!
        Me.PageSettings.Margins.Top = 0.0!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 8.0!
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.PageFooter)
        ' The Normal rule's CSS comes from the resource file. Heading1, Heading2 and Title name
        ' Normal as their parent, so they inherit its settings and override only font size, weight
        ' or style.
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("Normal.Style"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 10pt; font-weight: bold; font-style: italic", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 14pt; font-weight: bold", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 18pt", "Title", "Normal"))
        CType(Me.Picture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

End Class
