''' <summary>
''' Tests CategoryManager on a TestDatabase shared by this class's tests. Post fills in each
''' category's ID, which later categories use as their ParentID, so parents are posted first. Del is
''' expected to throw NotEmptyCategoryException for a category that has a child or an article, the
''' article being inserted straight into blog_Article. An empty category is deleted, and
''' LoadInfoByID then fails for it. GetTreeViewCategories must list only top categories at the root,
''' nesting children and grandchildren through Childs, with an empty list at the leaf.
''' </summary>
Public Class CategoryTests
    Implements IClassFixture(Of TestDatabase)

    Private ReadOnly db As TestDatabase

    Public Sub New(ByVal db As TestDatabase)
        Me.db = db
    End Sub

    <Fact>
    Public Sub DelRefusesACategoryWithArticlesOrChildrenAndTakesAnEmptyOne()
        Dim cm As New CategoryManager
        Dim parent As New TCategory With {.Name = "parent", .Order = "1"}
        Assert.True(cm.Post(parent))
        Dim child As New TCategory With {.Name = "child", .Order = "2", .ParentID = parent.ID}
        Assert.True(cm.Post(child))
        Assert.Throws(Of NotEmptyCategoryException)(Function() cm.Del(parent.ID))
        db.Exec("INSERT INTO blog_Article (log_CateID, log_Level) VALUES (@p0, 4)", child.ID)
        Assert.Throws(Of NotEmptyCategoryException)(Function() cm.Del(child.ID))
        Dim empty As New TCategory With {.Name = "empty"}
        cm.Post(empty)
        Assert.True(cm.Del(empty.ID))
        Assert.False(cm.LoadInfoByID(empty.ID, New TCategory))
    End Sub

    <Fact>
    Public Sub TreeViewHoldsTopCategoriesWithChildrenAndGrandchildren()
        Dim cm As New CategoryManager
        Dim top As New TCategory With {.Name = "top"}
        cm.Post(top)
        Dim mid As New TCategory With {.Name = "mid", .ParentID = top.ID}
        cm.Post(mid)
        Dim leaf As New TCategory With {.Name = "leaf", .ParentID = mid.ID}
        cm.Post(leaf)
        Dim tree As TCategory() = cm.GetTreeViewCategories()
        Assert.DoesNotContain(tree, Function(c) c.ID = mid.ID OrElse c.ID = leaf.ID)
        Dim t As TCategory = Assert.Single(tree, Function(c) c.ID = top.ID)
        Assert.Equal(mid.ID, Assert.Single(t.Childs).ID)
        Assert.Equal(leaf.ID, Assert.Single(t.Childs(0).Childs).ID)
        Assert.Empty(t.Childs(0).Childs(0).Childs)
    End Sub
End Class
