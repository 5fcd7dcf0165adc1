' Stand-in for FastReport's report (not served). A report here is its layout file's text, the data
' registered with it and its parameters; rendering and designing are not rebuilt.
Imports System.ComponentModel

Namespace FastReport

    Public Class DataSourceBase
        Public Property Name As String
        Public Property Enabled As Boolean
        Public Property Table As DataTable
    End Class

    Public Class Report
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly _sources As New List(Of DataSourceBase)
        Private ReadOnly _parameters As New Dictionary(Of String, Object)

        ''' <summary>The layout (the text of the report file).</summary>
        Public Property ReportResourceString As String = ""
        Public Property FileName As String = ""

        Public ReadOnly Property DataSources As List(Of DataSourceBase)
            Get
                Return _sources
            End Get
        End Property

        Public ReadOnly Property Parameters As Dictionary(Of String, Object)
            Get
                Return _parameters
            End Get
        End Property

        ''' <summary>
        ''' Load here only reads the file's text into ReportResourceString, whereas FastReport's
        ''' Load parses the report file into its pages, objects and data sources.
        ''' </summary>
        Public Sub Load(fileName As String)
            ReportResourceString = File.ReadAllText(fileName)
            Me.FileName = fileName
        End Sub

        Public Sub Save(fileName As String)
            File.WriteAllText(fileName, ReportResourceString)
            Me.FileName = fileName
        End Sub

        Public Sub RegisterData(data As DataSet)
            For Each t As DataTable In data.Tables
                _sources.RemoveAll(Function(s) s.Name = t.TableName)
                _sources.Add(New DataSourceBase With {.Name = t.TableName, .Table = t})
            Next
        End Sub

        Public Function GetDataSource(name As String) As DataSourceBase
            Return _sources.Find(Function(s) s.Name = name)
        End Function

        Public Sub SetParameterValue(name As String, value As Object)
            _parameters(name) = value
        End Sub

        ''' <summary>Opens the designer window (modal) on this report.</summary>
        Public Sub Design()
            Using f As New Design.DesignerForm(Me)
                f.ShowDialog()
            End Using
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace FastReport.Utils
    Public Enum UIStyle
        Office2003
        Office2007Blue
        Office2007Silver
        Office2007Black
        VisualStudio2005
    End Enum
End Namespace
