' Stand-in for Telerik UI for ASP.NET AJAX (not served): the controls the admin pages use, built on
' ASP.NET's own controls, with only the members the pages call.
Namespace Telerik.Web.UI

    ''' <summary>Script manager: nothing to render here.</summary>
    Public Class RadScriptManager
        Inherits Control
    End Class

    ''' <summary>Ajax manager: the pages post back in full instead.</summary>
    Public Class RadAjaxManager
        Inherits Control
    End Class

    Public Class RadTextBox
        Inherits TextBox
    End Class

    Public Class RadListBox
        Inherits ListBox
    End Class

    Public Class RadComboBoxItem
        Public Property Text As String
        Public Property Value As String
    End Class

    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs
        Public Property Text As String
        Public Property Value As String
    End Class

    Public Delegate Sub RadComboBoxSelectedIndexChangedEventHandler(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

    ''' <summary>A drop-down list whose change event carries the chosen text and value.</summary>
    Public Class RadComboBox
        Inherits DropDownList

        Public Shadows Event SelectedIndexChanged As RadComboBoxSelectedIndexChangedEventHandler

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs With {.Text = SelectedItem?.Text, .Value = SelectedValue})
        End Sub

        Public Function FindItemByValue(value As String) As RadComboBoxItem
            Dim item As ListItem = Items.FindByValue(value)
            If item Is Nothing Then Return Nothing
            Return New RadComboBoxItem With {.Text = item.Text, .Value = item.Value}
        End Function
    End Class

End Namespace
