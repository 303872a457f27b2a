''' <summary>
''' A tree of items (each with an optional parent) and their page images, kept in an item table
''' and an image table. The book vault and the historical index are both stored this way.
''' </summary>
Public MustInherit Class ImageTreeProcessor
    Inherits BaseProcessor

    Private _itemTable, _itemKey, _imageTable, _imageKey As String

    Protected Sub New(itemTable As String, imageTable As String)
        _SetTables(itemTable, imageTable)
    End Sub

    Protected Sub New(connectionString As String, itemTable As String, imageTable As String)
        MyBase.New(connectionString)
        _SetTables(itemTable, imageTable)
    End Sub

    Private Sub _SetTables(itemTable As String, imageTable As String)
        _itemTable = itemTable
        _itemKey = itemTable & "_id"
        _imageTable = imageTable
        _imageKey = imageTable.TrimEnd("s"c) & "_id"
    End Sub

    ''' <summary>
    ''' The item's parent id; Nothing for a top item.
    ''' </summary>
    Public Function GetParentId(id As Integer) As Integer?
        Return ExecuteScalar(Of Integer?)($"SELECT parent_id FROM {_itemTable} WHERE {_itemKey} = @id", New With {id})
    End Function

    ''' <summary>
    ''' Stores a new item (id 0) or updates a stored one; returns its id.
    ''' </summary>
    Protected Function SaveItem(item As Object, id As Integer) As Integer
        Return _SaveRow(_itemTable, _itemKey, {"parent_id", "name", "is_removed", "is_private"}, item, id)
    End Function

    ''' <summary>
    ''' Stores a new image (id 0) or updates a stored one; returns its id.
    ''' </summary>
    Protected Function SaveImageRow(image As Object, id As Integer) As Integer
        Return _SaveRow(_imageTable, _imageKey, {_itemKey, "page_number", "file_name"}, image, id)
    End Function

    ''' <summary>
    ''' Each column is read from the entity property of the same name in PascalCase.
    ''' </summary>
    Private Function _SaveRow(table As String, key As String, columns As String(), entity As Object, id As Integer) As Integer
        If id = 0 Then
            Return ExecuteScalar(Of Integer)($"INSERT INTO {table} ({String.Join(", ", columns)}) VALUES ({String.Join(", ", columns.Select(AddressOf _Parameter))}) RETURNING {key}", entity)
        End If
        Execute($"UPDATE {table} SET {String.Join(", ", columns.Select(Function(column) column & " = " & _Parameter(column)))} WHERE {key} = {_Parameter(key)}", entity)
        Return id
    End Function

    Private Shared Function _Parameter(column As String) As String
        Return "@" & String.Concat(column.Split("_"c).Select(Function(part) Char.ToUpperInvariant(part(0)) & part.Substring(1)))
    End Function

    Public Sub UpdateRemovedFlag(id As Integer, removed As Boolean)
        Execute($"UPDATE {_itemTable} SET is_removed = @removed WHERE {_itemKey} = @id", New With {id, removed})
    End Sub

    Public Sub UpdateRestrictedFlag(id As Integer, isPrivate As Boolean)
        Execute($"UPDATE {_itemTable} SET is_private = @isPrivate WHERE {_itemKey} = @id", New With {id, isPrivate})
    End Sub

    Protected Sub UpdateItemName(id As Integer, name As String)
        Execute($"UPDATE {_itemTable} SET name = @name WHERE {_itemKey} = @id", New With {id, name})
    End Sub

    Protected Function GetItemsCount() As Integer
        Return ExecuteScalar(Of Integer)($"SELECT count(*) FROM {_itemTable}")
    End Function

    Public Function GetImagesCount() As Integer
        Return ExecuteScalar(Of Integer)($"SELECT count(*) FROM {_imageTable}")
    End Function

    ''' <summary>
    ''' Empties the item and image tables.
    ''' </summary>
    Public Sub TruncateTables()
        Execute($"TRUNCATE {_imageTable}, {_itemTable} RESTART IDENTITY")
    End Sub

End Class
