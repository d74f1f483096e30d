' String constants: one database name and the section names under which settings are grouped,
' covering login, UI, editing, two width groups, item settings, recent items and recent item
' names.
Option Strict On
Namespace Define
    Public Class ConstString
        Public Const DBNAME_BASE As String = "GsFoundation"
        Public Const SETIONNAME_LOGIN As String = "LoginConfig"
        Public Const SETIONNAME_UI As String = "UIConfig"
        Public Const SETIONNAME_EDIT As String = "EditConfig"
        Public Const SETIONNAME_WIDTHGROUP_FOUNDATION As String = "WidthGroupFoundation"
        Public Const SETIONNAME_WIDTHGROUP_ITEM As String = "WidthGroupItem"
        Public Const SETIONNAME_ITEM_SETTING As String = "ItemSetting"
        Public Const SETIONNAME_RECENT_ITEMS As String = "RecentItems"
        Public Const SETIONNAME_RECENT_NAMES As String = "RecentItemsName"
    End Class
End Namespace
