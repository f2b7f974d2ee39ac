Imports System.ComponentModel
Imports Xunit

''' <summary>
''' Each test builds its own xcProperty and checks it only through public members: the type
''' converter, the ordering of PropertyOrderPair, the default values and the copy constructor.
''' </summary>
Public Class xcPropertyTests
    <Fact>
    Public Sub ConverterOrdersBrowsablePropertiesByPropertyOrder()
        Dim value As New Global.xcProperty.xcProperty()
        ' TypeDescriptor.GetConverter resolves the converter from the type's TypeConverter
        ' attribute, so this assert fails if that attribute no longer names xcPropertySorter.
        Dim converter As TypeConverter = TypeDescriptor.GetConverter(value)
        Assert.IsType(Of Global.xcProperty.xcPropertySorter)(converter)
        Assert.True(converter.GetPropertiesSupported(Nothing))
        Dim names As New List(Of String)
        ' The BrowsableAttribute.Yes filter keeps only browsable properties, so members such as
        ' Ver and xcImage must not appear in the result.
        For Each pd As PropertyDescriptor In converter.GetProperties(Nothing, value, New Attribute() {BrowsableAttribute.Yes})
            names.Add(pd.Name)
        Next
        ' The expected list is in PropertyOrder ranking, not by name: for example maIndex comes
        ' first and Area comes last.
        Assert.Equal(New String() {"maIndex", "maT", "maFa", "maBh", "maE", "Ix", "Iy", "Wx1", "Wx2", "Wy1", "Wy2", "Sx1", "Sx2", "Sy1", "Sy2", "Area"}, names)
    End Sub

    <Fact>
    Public Sub PairsCompareByOrderValueNotName()
        ' The names are chosen against the orders: "z" would sort after "a" by name, yet order 10
        ' against 20 gives a negative result, and equal orders give 0 even though the names
        ' differ.
        Dim first As New Global.xcProperty.PropertyOrderPair("z", 10)
        Assert.True(first.CompareTo(New Global.xcProperty.PropertyOrderPair("a", 20)) < 0)
        Assert.True(first.CompareTo(New Global.xcProperty.PropertyOrderPair("a", 5)) > 0)
        Assert.Equal(0, first.CompareTo(New Global.xcProperty.PropertyOrderPair("a", 10)))
    End Sub

    <Fact>
    Public Sub NewGivesAluminiumDefaults()
        Dim value As New Global.xcProperty.xcProperty()
        Assert.Equal("铝材", value.maIndex)
        Assert.Equal("v1", value.Ver)
        ' Assert.Equal compares these doubles exactly, so each default must be exactly the literal
        ' shown.
        Assert.Equal(85.4, value.maFa)
        Assert.Equal(49.6, value.maT)
        Assert.Equal(1.4, value.maBh)
        Assert.Equal(70000.0, value.maE)
        Assert.Equal(0.0, value.Area)
    End Sub

    <Fact>
    Public Sub CopyTakesValuesAndSharesImageArray()
        ' Each numeric property gets a distinct value from 1 to 15, so any two fields swapped in
        ' the copy constructor show up as a mismatch at the same position in the array comparison.
        Dim source As New Global.xcProperty.xcProperty() With {.Area = 1, .Ix = 2, .Iy = 3, .Wx1 = 4, .Wx2 = 5, .Wy1 = 6, .Wy2 = 7,
            .Sx1 = 8, .Sx2 = 9, .Sy1 = 10, .Sy2 = 11, .maIndex = "钢材", .maT = 12, .maFa = 13, .maBh = 14, .maE = 15,
            .xcImage = New Byte() {1, 2}}
        Dim copy As New Global.xcProperty.xcProperty(source)
        Assert.Equal(New Double() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15},
            New Double() {copy.Area, copy.Ix, copy.Iy, copy.Wx1, copy.Wx2, copy.Wy1, copy.Wy2, copy.Sx1, copy.Sx2, copy.Sy1, copy.Sy2, copy.maT, copy.maFa, copy.maBh, copy.maE})
        Assert.Equal("钢材", copy.maIndex)
        ' A change to the source array shows up in the copy, so the constructor keeps the same
        ' byte array reference rather than cloning it.
        source.xcImage(0) = 9
        Assert.Equal(9, copy.xcImage(0))
        ' A Nothing source raises NullReferenceException, so the copy constructor reads its
        ' argument without a null check.
        Assert.Throws(Of NullReferenceException)(Function() New Global.xcProperty.xcProperty(Nothing))
    End Sub
End Class
