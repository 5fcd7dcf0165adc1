' Stand-in for FastReport's desktop designer (not served): a plain window that shows the layout
' file, the parameters and the rows of the enabled data sources, and saves the layout.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace FastReport.Design.StandardDesigner

    Public Class DesignerControl
        Inherits UserControl
        Implements ISupportInitialize

        Public Property AskSave As Boolean
        Public Property LayoutState As String
        Public Property UIStyle As FastReport.Utils.UIStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace FastReport.Design

    Public Class DesignerForm
        Inherits Form

        Private ReadOnly _report As Report
        Private ReadOnly _layout As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Name = "Layout"}

        ''' <summary>
        ''' This stub's designer is a plain window with a text box of the layout's raw text, the
        ''' parameter list and a grid of only the first enabled data source, whereas FastReport's
        ''' designer edits the report visually.
        ''' </summary>
        Public Sub New(report As Report)
            _report = report
            Text = "Report designer - " & report.FileName
            Name = "DesignerForm"
            Size = New Size(900, 600)
            _layout.Text = report.ReportResourceString

            Dim parameters As New ListBox With {.Dock = DockStyle.Top, .Height = 60, .Name = "Parameters"}
            For Each p In report.Parameters
                parameters.Items.Add(p.Key & " = " & Convert.ToString(p.Value))
            Next
            Dim grid As New DataGridView With {.Dock = DockStyle.Bottom, .Height = 260, .Name = "Data", .ReadOnly = True}
            Dim source = report.DataSources.Find(Function(s) s.Enabled)
            If source IsNot Nothing Then grid.DataSource = source.Table
            Dim save As New Button With {.Text = "Save", .Dock = DockStyle.Bottom, .Name = "Save"}
            AddHandler save.Click, Sub()
                                       _report.ReportResourceString = _layout.Text
                                       If _report.FileName <> "" Then _report.Save(_report.FileName)
                                   End Sub
            KeyPreview = True
            AddHandler KeyDown, Sub(sender, e) If e.KeyCode = Keys.Escape Then Close()
            Controls.Add(_layout)
            Controls.Add(parameters)
            Controls.Add(save)
            Controls.Add(grid)
        End Sub
    End Class

End Namespace
