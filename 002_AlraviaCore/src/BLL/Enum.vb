Namespace BLL
''' <summary>
''' Values start at 1, so a default of 0 names no member.
''' </summary>
Public Enum ChildSortType
    PublishDateDESC = 1
    PublishDateASC = 2
    MenuItemTextASC = 3
    MenuItemTextDESC = 4
    PageLinkTextASC = 5
    PageLinkTextDESC = 6
    ManualNodesInsertedFirst = 7
    ManualNodesInsertedLast = 8
End Enum

''' <summary>
''' These lowercase names match the sitemap protocol's changefreq values.
''' </summary>
Public Enum SitemapChangeFrequency
    hourly
    daily
    weekly
    monthly
    yearly
    never
    always
End Enum

Public Enum NodeType
    WebPage = 1
    Folder = 2
    ExternalUrl = 3
    LocalFile = 4
    ''' <summary>
    ''' No seeded node type row has this id; the admin header hides the preview link for it.
    ''' </summary>
    Control_Module = 5
End Enum

Public Enum PublishTaskAction
    setmasterpage
    setnodetoarchived
    assertnodepublishdisplay
End Enum
End Namespace
