' Stand-in for ADODB (Microsoft ActiveX Data Objects), a COM library with no COM to run on here: a disconnected
' Recordset kept in a System.Data DataTable, with a DataView for Filter and Sort, saved and opened as XML with
' its schema.
Namespace ADODB
    Public Enum CursorTypeEnum
        adOpenDynamic = 2
    End Enum

    Public Enum LockTypeEnum
        adLockBatchOptimistic = 4
    End Enum

    Public Enum PersistFormatEnum
        adPersistXML = 1
    End Enum

    Public Enum DataTypeEnum
        adDate = 7
        adVarWChar = 202
        adLongVarWChar = 203
    End Enum

    Public Class Field
        Private ReadOnly Owner As Recordset
        Private ReadOnly Column As DataColumn

        Friend Sub New(Owner As Recordset, Column As DataColumn)
            Me.Owner = Owner
            Me.Column = Column
        End Sub

        Public Property Value As Object
            Get
                Dim v As Object = Owner.CurrentRow(Column)
                Return If(IsDBNull(v), Nothing, v)
            End Get
            Set(v As Object)
                Owner.CurrentRow(Column) = If(v, DBNull.Value)
            End Set
        End Property
    End Class

    Public Class Fields
        Private ReadOnly Owner As Recordset

        Friend Sub New(Owner As Recordset)
            Me.Owner = Owner
        End Sub

        ''' <summary>
        ''' DefinedSize is ignored here, and every type other than adDate becomes a string column.
        ''' ADO keeps the declared type and size.
        ''' </summary>
        Public Sub Append(Name As String, Type As DataTypeEnum, Optional DefinedSize As Integer = 0)
            Owner.Table.Columns.Add(Name, If(Type = DataTypeEnum.adDate, GetType(DateTime), GetType(String)))
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                If TypeOf Index Is String Then Return New Field(Owner, Owner.Table.Columns(CStr(Index)))
                Return New Field(Owner, Owner.Table.Columns(CInt(Index)))
            End Get
        End Property
    End Class

    Public Class Recordset
        Friend Table As New DataTable("Recordset")
        Private View As DataView
        Private Position As Integer
        Private Added As DataRow
        Public ReadOnly Fields As Fields

        Public Sub New()
            Fields = New Fields(Me)
        End Sub

        ' 1 when open, 0 when closed
        Public ReadOnly Property State As Integer
            Get
                Return If(View Is Nothing, 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' ActiveConnection, CursorType and LockType are ignored in this stub. A non-empty Source
        ''' is read only as an XML file with its schema.
        ''' </summary>
        Public Sub Open(Optional Source As String = "", Optional ActiveConnection As Object = Nothing, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenDynamic, Optional LockType As LockTypeEnum = LockTypeEnum.adLockBatchOptimistic)
            If Source <> "" Then
                Table = New DataTable()
                Table.ReadXml(Source)
            End If
            View = New DataView(Table)
            MoveFirst()
        End Sub

        Friend ReadOnly Property CurrentRow As DataRow
            Get
                If Added IsNot Nothing Then Return Added
                If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
                Return View(Position).Row
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return Added Is Nothing AndAlso Position >= View.Count
            End Get
        End Property

        Public Property Filter As String
            Get
                Return View.RowFilter
            End Get
            Set(value As String)
                View.RowFilter = value
                MoveFirst()
            End Set
        End Property

        Public Property Sort As String
            Get
                Return View.Sort
            End Get
            Set(value As String)
                View.Sort = value
                MoveFirst()
            End Set
        End Property

        Private Sub MoveFirst()
            Added = Nothing
            Position = 0
        End Sub

        ''' <summary>
        ''' Here MoveNext only raises the position, even past the end. ADO raises an error when
        ''' MoveNext is called while EOF is already True.
        ''' </summary>
        Public Sub MoveNext()
            Added = Nothing
            Position += 1
        End Sub

        Public Sub AddNew()
            Added = Table.NewRow()
            Table.Rows.Add(Added)
        End Sub

        Public Sub Update()
            Table.AcceptChanges()
        End Sub

        Public Sub Save(FileName As String, PersistFormat As PersistFormatEnum)
            Table.WriteXml(FileName, XmlWriteMode.WriteSchema)
        End Sub

        Public Sub Close()
            View = Nothing
        End Sub
    End Class
End Namespace
