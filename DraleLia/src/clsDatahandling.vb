Imports System.Configuration
Imports System.Data.SqlClient
Imports System.IO

Namespace DraleLia
''' <summary>
''' Data access of the admin pages on the connection string LPConnectionString, as Form1 of the
''' desktop report designer does it.
''' </summary>
Public Class clsDatahandling

    Private ReadOnly Connectionstring As String = ConfigurationManager.ConnectionStrings("LPConnectionString").ConnectionString

    ''' <summary>
    ''' The rows of a table, of a stored procedure or of an SQL text, in the table "Daten".
    ''' </summary>
    Public Function Get_Tabledata(Tablename As String, Optional StoredProc As Boolean = False, Optional is_SQL_String As Boolean = False) As DataSet
        Get_Tabledata = New DataSet
        Using Sqlconnection1 As New SqlConnection(Connectionstring)
            Sqlconnection1.Open()
            Dim Cmd As New SqlCommand With {.Connection = Sqlconnection1}
            If StoredProc Then
                Cmd.CommandType = CommandType.StoredProcedure
                Cmd.CommandText = Tablename
            Else
                Cmd.CommandType = CommandType.Text
                Cmd.CommandText = "Select * from " & Tablename
            End If
            If is_SQL_String Then Cmd.CommandText = Tablename
            Dim Da As New SqlDataAdapter(Cmd)
            Da.Fill(Get_Tabledata, "Daten")
        End Using
    End Function

    ''' <summary>The content of an option, or "" where there is none.</summary>
    Public Function Get_Option(onr As Integer) As String
        Try
            Using Sqlconnection1 As New SqlConnection(Connectionstring)
                Sqlconnection1.Open()
                Dim Cmd As New SqlCommand("Select * from optionen where optionnr=@onr", Sqlconnection1)
                Cmd.Parameters.AddWithValue("@onr", onr)
                Dim dset As New DataSet
                Dim Da As New SqlDataAdapter(Cmd)
                Da.Fill(dset, "Daten")
                Return dset.Tables(0).Rows(0).Item("Inhalt")
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>Keeps the text saved for a choice (the RTF file the editor wrote) in the database.</summary>
    Public Sub Save_Richtext(Auswahl As String, Dateiname As String, Text As String)
        Dim inhalt As String = If(File.Exists(Dateiname), File.ReadAllText(Dateiname), Text)
        Using Sqlconnection1 As New SqlConnection(Connectionstring)
            Sqlconnection1.Open()
            Dim Cmd As New SqlCommand("UPDATE web_text SET Inhalt = @inhalt WHERE Auswahl = @auswahl", Sqlconnection1)
            Cmd.Parameters.AddWithValue("@inhalt", inhalt)
            Cmd.Parameters.AddWithValue("@auswahl", Auswahl)
            If Cmd.ExecuteNonQuery() = 0 Then
                Cmd.CommandText = "INSERT INTO web_text (Auswahl, Inhalt) VALUES (@auswahl, @inhalt)"
                Cmd.ExecuteNonQuery()
            End If
        End Using
    End Sub

    ''' <summary>Writes the text saved for a choice to the file (an empty file where there is none).</summary>
    Public Sub Get_Richtext(Auswahl As String, Dateiname As String)
        Dim inhalt As String = ""
        Using Sqlconnection1 As New SqlConnection(Connectionstring)
            Sqlconnection1.Open()
            Dim Cmd As New SqlCommand("SELECT Inhalt FROM web_text WHERE Auswahl = @auswahl", Sqlconnection1)
            Cmd.Parameters.AddWithValue("@auswahl", Auswahl)
            Dim value As Object = Cmd.ExecuteScalar()
            If value IsNot Nothing AndAlso Not IsDBNull(value) Then inhalt = CStr(value)
        End Using
        File.WriteAllText(Dateiname, inhalt)
    End Sub

End Class
End Namespace
