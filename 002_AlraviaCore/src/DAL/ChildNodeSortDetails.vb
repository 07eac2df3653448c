' Holds one child-node sort type record: its id, name, description and sort position. The base
' class supplies the audit fields the constructor also fills.
Namespace DAL
    Public Class ChildNodeSortDetails
        Inherits Alravia.Base.DAL.DetailsBase


        ''' <summary>
        ''' The only constructor, so Visual Basic generates no parameterless one and every instance
        ''' must be built with all seven values. created_date, last_modified_date and
        ''' last_modified_by are not declared in this class, so they are set on members inherited
        ''' from DetailsBase.
        ''' </summary>
        Public Sub New(ByVal child_sort_type_id As Integer, ByVal Name As String, ByVal Description As String, ByVal sort_order As Integer, ByVal created_date As DateTime, ByVal last_modified_date As DateTime, ByVal last_modified_by As String)
            Me.child_sort_type_id = child_sort_type_id
            Me.Name = Name
            Me.Description = Description
            Me.sort_order = sort_order
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by
        End Sub


        Private _child_sort_type_id As Integer
        Public Property child_sort_type_id() As Integer
            Get
                Return Me._child_sort_type_id
            End Get
            Set(ByVal value As Integer)
                Me._child_sort_type_id = value
            End Set
        End Property
        Private _Name As String
        Public Property Name() As String
            Get
                Return Me._Name
            End Get
            Set(ByVal value As String)
                Me._Name = value
            End Set
        End Property
        Private _Description As String
        Public Property Description() As String
            Get
                Return Me._Description
            End Get
            Set(ByVal value As String)
                Me._Description = value
            End Set
        End Property
        Private _sort_order As Integer
        ''' <summary>
        ''' Plain stored integer. Nothing here checks its range or uniqueness, so any ordering rule
        ''' is left to whatever sorts these records.
        ''' </summary>
        Public Property sort_order() As Integer
            Get
                Return Me._sort_order
            End Get
            Set(ByVal value As Integer)
                Me._sort_order = value
            End Set
        End Property


    End Class

End Namespace
