Imports System.IO
Imports System.Xml
Imports SytaTra.Helper.Utils
Imports Xunit

''' <summary>
''' Stock is nullable so that Banana, which never gets a value, can show how a missing value is kept
''' through XML.
''' </summary>
Public Class Product
    Public Property Id As Integer
    Public Property Name As String
    Public Property Price As Decimal
    Public Property Stock As Integer?
End Class

Public Class CommonTests
    Private Shared Function funGet_Products() As List(Of Product)
        ' The products come in Id order 1 to 3 at positions 0 to 2, and only Banana has no Stock
        ' and contains "an" in its name, so each case below singles out a known item.
        Return New List(Of Product) From {
            New Product With {.Id = 1, .Name = "Apple", .Price = 5D, .Stock = 4},
            New Product With {.Id = 2, .Name = "Banana", .Price = 12D},
            New Product With {.Id = 3, .Name = "Pineapple", .Price = 20D, .Stock = 9}}
    End Function

    Private Shared Function funGet_Ids(p_lstProducts As List(Of Product)) As Integer()
        Return p_lstProducts.Select(Function(p) p.Id).ToArray()
    End Function

    <Fact>
    Public Sub IndexByFieldOrByConditions()
        Dim lstProducts = funGet_Products()
        ' The result is a zero-based position in the list, not the Id, so Id 2 (Banana) gives 1.
        Assert.Equal(1, Common.funGet_Index(lstProducts, "Id", 2))
        ' Both conditions must hold. Price above 10 keeps Banana (12) and Pineapple (20), and
        ' "APPLE" is expected to match only "Pineapple" ignoring case, so the result is position
        ' 2.
        Assert.Equal(2, Common.funGet_Index(lstProducts, New Common.stField("Price", 10D, , Common.Operators.HigherThan), New Common.stField("Name", "APPLE", , Common.Operators.Likes)))
        ' No match and an empty list both give -1 rather than an exception.
        Assert.Equal(-1, Common.funGet_Index(lstProducts, "Id", 9))
        Assert.Equal(-1, Common.funGet_Index(New List(Of Product), "Id", 1))
    End Sub

    <Fact>
    Public Sub SubListsAndDeletion()
        Dim lstProducts = funGet_Products()
        Assert.Equal({2}, funGet_Ids(Common.funGet_SubList(lstProducts, "Id", 2)))
        ' HigherOrEqualThan includes the edge value, so Banana at exactly 12 is kept along with
        ' Pineapple.
        Assert.Equal({2, 3}, funGet_Ids(Common.funGet_SubList(lstProducts, New Common.stField("Price", 12D, , Common.Operators.HigherOrEqualThan))))
        ' NotLikes "an" drops Banana only, since neither "Apple" nor "Pineapple" contains that
        ' text.
        Assert.Equal({1, 3}, funGet_Ids(Common.funGet_SubList(lstProducts, New List(Of Common.stField) From {New Common.stField("Name", "an", , Common.Operators.NotLikes)})))
        Assert.Equal({1, 3}, funGet_Ids(Common.funDelete_SubList(lstProducts, "Id", 2)))
        ' The list passed to funDelete_SubList still holds all three items, so the deletion lives
        ' only in the returned list.
        Assert.Equal(3, lstProducts.Count)
        Assert.Empty(Common.funGet_SubList(New List(Of Product), "Id", 1))
    End Sub

    <Fact>
    Public Sub ValuesAreReadAndConvertedOnSet()
        Dim objProduct As New Product With {.Id = 1, .Name = "Apple"}
        Assert.Equal("Apple", Common.funGet_Value(objProduct, "Name"))
        Common.proSet_Value(objProduct, "Id", "42")
        Common.proSet_Value(objProduct, "Stock", "7")
        ' "forty" cannot become an Integer. The test expects no exception and Id stays 42 from the
        ' earlier call.
        Common.proSet_Value(objProduct, "Id", "forty")
        Assert.Equal(42, objProduct.Id)
        ' The string "7" is also converted when the target is a Nullable Integer.
        Assert.Equal(7, objProduct.Stock)
    End Sub

    <Fact>
    Public Sub XmlRoundTripsEntities()
        ' With True, a single entity's XML starts with an XML declaration.
        Assert.StartsWith("<?xml", Common.funGet_XMLString(funGet_Products()(0), True))
        Dim strXml = Common.funGet_XMLString(funGet_Products(), "Products")
        Dim objDocument As New XmlDocument()
        objDocument.LoadXml(strXml)

        Dim lstRead = Common.funGet_EntityXML(Of Product)(objDocument.SelectNodes("/Products/Product"))
        ' Reading the nodes back and writing them again must give exactly the same text, so no
        ' property is lost or formatted differently.
        Assert.Equal(strXml, Common.funGet_XMLString(lstRead, "Products"))
        ' Banana's missing Stock must come back as Nothing, not as 0.
        Assert.Null(lstRead(1).Stock)
    End Sub

    <Fact>
    Public Sub FilesAndStreams()
        Dim strFile = Path.GetTempFileName()
        Assert.True(Common.funSave_TextFile("Año — ñandú", strFile))
        ' Text with ñ and an em dash must read back unchanged, so saving and reading must agree on
        ' the encoding.
        Assert.Equal("Año — ñandú", Common.funGet_TextFile(strFile))
        File.Delete(strFile)
        ' ThrowsAny also accepts types derived from IOException, such as the error for a file that
        ' no longer exists.
        Assert.ThrowsAny(Of IOException)(Function() Common.funGet_TextFile(strFile))
        Assert.Equal(New Byte() {1, 2, 3}, Common.funGet_StreamToByte(New MemoryStream(New Byte() {1, 2, 3})))
    End Sub
End Class
