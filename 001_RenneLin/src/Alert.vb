Imports System.Text.RegularExpressions
Imports System.Web.UI

Public Class Alert
    ''' <summary>
    ''' Shows a client-side JavaScript alert in the browser.
    ''' </summary>
    ''' <param name="pMessage">The message to appear in the alert.</param>
    Public Shared Sub Show(ByVal pMessage As String)
        Dim lcMsg As String = RemoveSingleQuotes(pMessage)

        Dim cstext As String = " <script language=javascript type=text/javascript> alert('" & lcMsg & "'); </script> "
        Dim ScriptPage As Page = System.Web.HttpContext.Current.CurrentHandler
        ' Only the first Show in a request appears; later calls find the "alert" key already
        ' registered and add nothing.
        If ((ScriptPage IsNot Nothing) AndAlso (Not ScriptPage.ClientScript.IsClientScriptBlockRegistered("alert"))) Then
            ScriptPage.ClientScript.RegisterClientScriptBlock(GetType(Alert), "alert", cstext)
        End If


    End Sub 'Show


    ''' <summary>
    ''' Puts a backslash before an apostrophe that follows a character or starts the text and is
    ''' followed by a non-apostrophe or ends the text, e.g. "it's ok" becomes "it\'s ok", so the text stays inside the
    ''' single-quoted alert string.
    ''' </summary>
    Public Shared Function RemoveSingleQuotes(ByVal pStringWithQuotes As String) As String

        ' Define the regular expression to select non-escaped apostrophes.
        Dim exp As New Regex("(^'|\w'|\s'|!'|@'|#'|\$'|%'|\^'|&'|\*'|\('|\)'|\-'|\+'|='|:'|;'|""'|,'|<'|\.'|>'|/'|\?'|\['|\]'|\{'|\}'|'')(?=[^\']|$)")

        ' Select all matching apostrophes.
        Dim match As MatchCollection = exp.Matches(pStringWithQuotes)
        For i As Integer = 0 To match.Count - 1
            ' For each apsotrophe, replace it with an escaped apostrophe.
            pStringWithQuotes = pStringWithQuotes.Replace(match(i).Value, match(i).Value.Replace("'", "\'"))
        Next
        Return pStringWithQuotes
    End Function 'RemoveSingleQuotes

End Class
