Imports SytaTra.Helper.Utils
Imports Xunit

Public Class DynamicEntityTests
    ''' <summary>
    ''' The table has columns but no rows, so the reader offers only the schema that
    ''' funGet_DynamicEntity turns into a type.
    ''' </summary>
    Private Shared Function funGet_Reader(ParamArray p_arrColumns() As DataColumn) As IDataReader
        Dim objTable As New DataTable()
        objTable.Columns.AddRange(p_arrColumns)
        Return objTable.CreateDataReader()
    End Function

    <Fact>
    Public Sub ReaderSchemaBecomesAClassWithTypedProperties()
        ' The last two arguments become the namespace and class name of the generated type, so its
        ' FullName is "Dyn.Product".
        Dim objEntity = Common.funGet_DynamicEntity(funGet_Reader(New DataColumn("Id", GetType(Integer)), New DataColumn("Unit Price", GetType(Decimal)), New DataColumn("Name", GetType(String))), "Dyn", "Product")

        Dim objType As Type = objEntity.GetType()
        Assert.Equal("Dyn.Product", objType.FullName)
        Assert.Equal(GetType(Integer), objType.GetProperty("Id").PropertyType)
        ' "Unit Price" cannot be a property name as it stands. The space becomes an underscore,
        ' and the column's Decimal type is kept.
        Assert.Equal(GetType(Decimal), objType.GetProperty("Unit_Price").PropertyType)
        Assert.Equal(GetType(String), objType.GetProperty("Name").PropertyType)
        ' The generated type works with the same reflection helpers as a normal class, and the
        ' value set is read back unchanged.
        Common.proSet_Value(objEntity, "Unit_Price", 9.5D)
        Assert.Equal(9.5D, Common.funGet_Value(objEntity, "Unit_Price"))

        ' SQLite gives a computed column no base column name.
        Using objConnection As New Mono.Data.Sqlite.SqliteConnection("Data Source=:memory:")
            objConnection.Open()
            Dim objCommand = objConnection.CreateCommand()
            objCommand.CommandText = "CREATE TABLE Product(Id INTEGER, Price REAL)"
            objCommand.ExecuteNonQuery()
            objCommand.CommandText = "SELECT Id, Price * 2 AS Total FROM Product"
            Using objReader = objCommand.ExecuteReader()
                ' The computed column still becomes a property, taking its name from the alias
                ' "Total".
                Assert.NotNull(Common.funGet_DynamicEntity(objReader, "Dyn", "Sale").GetType().GetProperty("Total"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ColumnThatCannotBeAPropertyGivesNothing()
        ' A hyphen gives no usable property name. The expected result is Nothing, not an
        ' exception.
        Assert.Null(Common.funGet_DynamicEntity(funGet_Reader(New DataColumn("Order-Id", GetType(Integer))), "Dyn", "Order"))
    End Sub
End Class
