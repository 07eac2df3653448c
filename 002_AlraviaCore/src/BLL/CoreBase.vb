' Abstract layer between BizObject and the per-provider base classes; it declares no members of
' its own.
Imports System.Web
Imports System.Web.Caching
Imports Alravia.Base
Imports Alravia.Base.Configuration

Namespace BLL
    Public MustInherit Class CoreBase

        Inherits BizObject

#Region "Constructor"

#End Region

#Region "Methods"

#End Region

    End Class

End Namespace
