Option Strict On
Option Explicit On

Partial Public Class EditFile

    '''<summary>
    '''edit 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents edit As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''path 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents path As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txaContent 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txaContent As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''btnPost 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnPost As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''encoding 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents encoding As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
