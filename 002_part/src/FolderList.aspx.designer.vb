Option Strict On
Option Explicit On

Partial Public Class FolderList

    '''<summary>
    '''حقل LinkButton1.
    '''</summary>
    '''<remarks>
    '''حقل يتم إنشاؤه بشكل تلقائي.
    '''لتعديله، انقل تعريف الحقل من ملف المصمم إلى ملف الشفرة الخلفية.
    '''</remarks>
    Protected WithEvents LinkButton1 As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''حقل tv.
    '''</summary>
    '''<remarks>
    '''حقل يتم إنشاؤه بشكل تلقائي.
    '''لتعديله، انقل تعريف الحقل من ملف المصمم إلى ملف الشفرة الخلفية.
    '''</remarks>
    Protected WithEvents tv As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''حقل form1.
    '''</summary>
    '''<remarks>
    '''حقل يتم إنشاؤه بشكل تلقائي.
    '''لتعديله، انقل تعريف الحقل من ملف المصمم إلى ملف الشفرة الخلفية.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
