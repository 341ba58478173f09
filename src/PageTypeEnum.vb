' 输出的页面类型枚举
Public Enum PageArticleExportTypes
    SingleArticle = 0
    MutiArticle = 1
    MutiArticleList = 2
    SearchArticle = 3
End Enum

''' <summary>
''' Each member has an explicit value from 0 to 5, so reordering the members keeps every stored
''' number.
''' </summary>
Public Enum PageArticleListTypes
    DefaultPage = 0
    Category = 1
    Author = 2
    MonthArchive = 3
    Tag = 4
    SearchResult = 5
End Enum
