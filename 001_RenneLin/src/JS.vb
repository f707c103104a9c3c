Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions

Public Class JS

  ''' <summary>
  ''' Returns no value of its own; the visible effect is the dialog script it registers on the
  ''' current page.
  ''' </summary>
  Public Shared Function Confirm(ByVal pMessage As String, ByVal hiddenField_name As String) As Boolean
    Dim str As String
    Dim sb As New System.Text.StringBuilder

    ' The message is escaped to fit a JavaScript double-quoted string: apostrophes by
    ' RemoveSingleQuotes, then double quotes, then CR and LF as \r and \n so the string stays on
    ' one line.
    str = RemoveSingleQuotes(pMessage)
    str = str.Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n")

    ' The hidden field starts at '0'; only clicking OK sets it to '1' and posts the first form, so
    ' the server reads '1' on that postback and '0' otherwise.
    sb.Append("<INPUT type=hidden value='0' name='" + hiddenField_name + "'>")
    sb.Append("<script language=javascript>")
    sb.Append(" if(confirm( """ + str + """ ))")
    sb.Append(" { ")
    sb.Append("document.forms[0]." + hiddenField_name + ".value='1';document.forms[0].submit(); }")
    sb.Append(" else { ")
    sb.Append("document.forms[0]." + hiddenField_name + ".value='0'; }")
    sb.Append("</script>")

    Dim page As Page
    page = HttpContext.Current.CurrentHandler
    ' Registered under the fixed key "Confirm", so a second call during the same request adds
    ' nothing.
    If Not (page Is Nothing) AndAlso Not (page.ClientScript.IsClientScriptBlockRegistered("Confirm")) Then
      page.ClientScript.RegisterClientScriptBlock(GetType(JS), "Confirm", sb.ToString)
    End If

  End Function

  ' ------------------------------------------------------------------------
  ' FUNCTION: RemoveSingleQuotes
  ' Removes the single quote within words but ignores the word at the end 
  ' of a sentence
  ' ------------------------------------------------------------------------
  Public Shared Function RemoveSingleQuotes(ByVal pStringWithQuotes As String) As String
    Dim re As Regex
    Dim mc As MatchCollection
    Dim intIndexCount As Integer


    ' Matches a word, space or punctuation character, then an apostrophe, then one non-apostrophe
    ' character; an apostrophe at the very end of the string has no following character and stays
    ' unescaped.
    re = New Regex("(\w'|\s'|!'|@'|#'|\$'|%'|\^'|&'|\*'|\('|\)'|\-'|\+'|='|:'|;'|""'|,'|<'|\.'|>'|/'|\?'|\['|\]'|\{'|\}'|'')[^\']")
    mc = re.Matches(pStringWithQuotes)

    ' Each match is replaced everywhere in the string, e.g. "don't won't" becomes "don\'t won\'t"
    ' on the first pass, and a later identical match then finds nothing left to change.
    For intIndexCount = 0 To mc.Count - 1
      pStringWithQuotes = pStringWithQuotes.Replace(mc.Item(intIndexCount).Value, _
      mc.Item(intIndexCount).Value.Replace("'", "\'"))
    Next

    Return pStringWithQuotes
  End Function
End Class
