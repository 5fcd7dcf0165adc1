' Stand-in for the rich text editor RTE.Editor (not served): a text area with a save button, which
' saves and loads its text as an RTF file.
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace RTE

    Public Class Editor
        Inherits WebControl
        Implements IPostBackDataHandler, IPostBackEventHandler

        Public Event SaveButtonClick As EventHandler

        Public Property Text As String
            Get
                Return If(CStr(ViewState("Text")), "")
            End Get
            Set(value As String)
                ViewState("Text") = value
            End Set
        End Property

        ''' <summary>Writes the text as an RTF document.</summary>
        Public Sub SaveRTF(fileName As String)
            Dim sb As New StringBuilder("{\rtf1\ansi\deff0 ")
            For Each c As Char In Text.Replace(vbCrLf, vbLf)
                Select Case c
                    Case "\"c, "{"c, "}"c : sb.Append("\"c).Append(c)
                    Case vbLf(0) : sb.Append("\par ")
                    Case Else
                        If AscW(c) < 128 Then sb.Append(c) Else sb.Append("\u").Append(CShort(AscW(c) - If(AscW(c) > 32767, 65536, 0))).Append("?")
                End Select
            Next
            sb.Append("}")
            File.WriteAllText(fileName, sb.ToString(), Encoding.ASCII)
        End Sub

        ''' <summary>Reads the text of an RTF document (the text of a plain file stays as it is).</summary>
        Public Sub LoadRTF(fileName As String)
            Dim rtf As String = File.ReadAllText(fileName)
            If Not rtf.StartsWith("{\rtf") Then Text = rtf : Return
            Dim sb As New StringBuilder()
            Dim body As String = rtf.Substring(1, rtf.Length - 2)
            For Each m As Match In Regex.Matches(body, "\\([\\{}])|\\u(-?\d+)\??|\\par ?|\\[a-z]+-?\d* ?|[{}]|[^\\{}]+")
                If m.Groups(1).Success Then
                    sb.Append(m.Groups(1).Value)
                ElseIf m.Groups(2).Success Then
                    Dim n As Integer = CInt(m.Groups(2).Value)
                    sb.Append(ChrW(If(n < 0, n + 65536, n)))
                ElseIf m.Value.StartsWith("\par") Then
                    sb.Append(vbLf)
                ElseIf Not m.Value.StartsWith("\") AndAlso m.Value <> "{" AndAlso m.Value <> "}" Then
                    sb.Append(m.Value)
                End If
            Next
            Text = sb.ToString()
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            Page.RegisterRequiresPostBack(Me)
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String = postCollection(UniqueID & "$text")
            If posted IsNot Nothing Then Text = posted.Replace(vbCrLf, vbLf)
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            If eventArgument = "save" Then RaiseEvent SaveButtonClick(Me, EventArgs.Empty)
        End Sub

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub RenderContents(w As HtmlTextWriter)
            w.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID & "$text")
            w.AddAttribute(HtmlTextWriterAttribute.Rows, "10")
            w.AddAttribute(HtmlTextWriterAttribute.Cols, "80")
            w.RenderBeginTag(HtmlTextWriterTag.Textarea)
            w.WriteEncodedText(Text)
            w.RenderEndTag()
            w.AddAttribute(HtmlTextWriterAttribute.Type, "button")
            w.AddAttribute(HtmlTextWriterAttribute.Value, "Save")
            w.AddAttribute(HtmlTextWriterAttribute.Onclick, Page.ClientScript.GetPostBackEventReference(Me, "save"))
            w.RenderBeginTag(HtmlTextWriterTag.Input)
            w.RenderEndTag()
        End Sub
    End Class

End Namespace
