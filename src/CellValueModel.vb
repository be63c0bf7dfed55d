' Binds a value model to one cell of a DataRow and keeps a cached copy of that cell. Writes to
' Value go to both the cache and the row. Edits made to the row elsewhere arrive through the
' table's RowChanged event and are fed into Value, which notifies subscribers.
Imports System.Data
Imports System.Xml.Serialization

Public Class CellValueModel
  Inherits ValueModelImplementation

#Region " Private Members "
  Private _cellValue As Object

#End Region

#Region " Constructor "
  Public Sub New(ByVal dataRow As System.Data.DataRow,
                 ByVal columnName As String)
    _DataRow = dataRow
    _ColumnName = columnName
    AddHandler dataRow.Table.RowChanged, AddressOf DataTable_OnRowChanged
    _cellValue = DataRow(ColumnName)
  End Sub

#End Region

#Region " Properties "

  Private _DataRow As DataRow
  Public ReadOnly Property DataRow() As DataRow
    Get
      Return _DataRow
    End Get
  End Property

  Private _ColumnName As String
  Public ReadOnly Property ColumnName() As String
    Get
      Return _ColumnName
    End Get
  End Property

#End Region

#Region " Methods "

  Sub [DataTable_OnRowChanged](ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
    If e.Row IsNot DataRow Then Exit Sub
    If e.Row.RowState = DataRowState.Detached OrElse _
        e.Row.RowState = DataRowState.Deleted Then Exit Sub
    ' Example: another caller changes the cell from 3 to 4 while the cache holds 3, so Value is
    ' set to 4, which caches it, rewrites the row and raises ValueChanged.
    If AreEqual(_cellValue, DataRow(ColumnName)) Then Exit Sub
    Value = DataRow(ColumnName)
  End Sub

#End Region

#Region " ValueModelImplementation "
  Protected Overrides Function Primitive_Get() As Object
    Return _cellValue
  End Function
  Protected Overrides Sub Primitive_Set(ByVal value As Object)
    ' Cached first, so the RowChanged this write raises finds the cell equal and stops.
    _cellValue = value
    DataRow(ColumnName) = value
  End Sub

#End Region
End Class
