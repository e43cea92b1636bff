Option Strict On
Option Explicit On

Partial Public MustInherit Class SummaryProjectCross

    '''<summary>
    '''hypNotes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hypNotes As System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''plhMain control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents plhMain As System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''dsProject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dsProject As ProjectFolder
End Class
