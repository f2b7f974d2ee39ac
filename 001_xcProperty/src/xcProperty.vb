' Holds the section and material values of one profile so that a PropertyGrid can show and edit
' them, along with an image and a version string that are kept out of the grid. The type converter
' on the class supplies the grid's property list through xcPropertySorter. That sorter reads each
' PropertyOrder attribute, sorts the matching names through PropertyOrderPair, and reorders the
' descriptor collection by that list. The parameterless constructor presets the material values,
' and the copy constructor copies every field from another instance.
Imports System
Imports System.ComponentModel
Imports System.CodeDom

''' <summary>
''' Tying the converter to the class makes any grid that displays an xcProperty ask xcPropertySorter
''' for the property list, so the PropertyOrder numbers below decide the display sequence.
''' </summary>
<TypeConverterAttribute(GetType(xcPropertySorter))> _
Public Class xcProperty
#Region "截面属性"
    Private _area As Double
    ''' <summary>
    ''' Area carries the highest order value (30), so although it is declared first it sorts after
    ''' Ix at 20 through Sy2 at 29; the material group uses 10, 11 and 13 to 15.
    ''' </summary>
    <PropertyOrder(30), Category("截面属性"), DisplayName("截面积"), Description("型材截面积A(cm^2)")> _
    Public Property Area() As Double
        Get
            Return _area
        End Get
        Set(ByVal value As Double)
            _area = value
        End Set
    End Property
    Private _ix As Double
    <PropertyOrder(20), Category("截面属性"), DisplayName("惯性矩Ix"), Description("X方向惯性矩Ix(cm^4)")> _
    Public Property Ix() As Double
        Get
            Return _ix
        End Get
        Set(ByVal value As Double)
            _ix = value
        End Set
    End Property
    Private _iy As Double
    <PropertyOrder(21), Category("截面属性"), DisplayName("惯性矩Iy"), Description("Y方向惯性矩Iy(cm^4)")> _
    Public Property Iy() As Double
        Get
            Return _iy
        End Get
        Set(ByVal value As Double)
            _iy = value
        End Set
    End Property
    Private _wx1 As Double
    <PropertyOrder(22), Category("截面属性"), DisplayName("抵抗矩Wx1"), Description("X方向抵抗矩一Wx1(cm^3)")> _
    Public Property Wx1() As Double
        Get
            Return _wx1
        End Get
        Set(ByVal value As Double)
            _wx1 = value
        End Set
    End Property
    Private _wx2 As Double
    <PropertyOrder(23), Category("截面属性"), DisplayName("抵抗矩Wx2"), Description("X方向抵抗矩二Wx2(cm^3)")> _
    Public Property Wx2() As Double
        Get
            Return _wx2
        End Get
        Set(ByVal value As Double)
            _wx2 = value
        End Set
    End Property
    Private _wy1 As Double
    <PropertyOrder(24), Category("截面属性"), DisplayName("抵抗矩Wy1"), Description("Y方向抵抗矩一Wy1(cm^3)")> _
    Public Property Wy1() As Double
        Get
            Return _wy1
        End Get
        Set(ByVal value As Double)
            _wy1 = value
        End Set
    End Property
    Private _wy2 As Double
    <PropertyOrder(25), Category("截面属性"), DisplayName("抵抗矩Wy2"), Description("Y方向抵抗矩二Wy2(cm^3)")> _
    Public Property Wy2() As Double
        Get
            Return _wy2
        End Get
        Set(ByVal value As Double)
            _wy2 = value
        End Set
    End Property
    Private _sx1 As Double
    <PropertyOrder(26), Category("截面属性"), DisplayName("面积矩Sx1"), Description("X方向面积矩一Sx1(cm^3)")> _
    Public Property Sx1() As Double
        Get
            Return _sx1
        End Get
        Set(ByVal value As Double)
            _sx1 = value
        End Set
    End Property
    Private _sx2 As Double
    <PropertyOrder(27), Category("截面属性"), DisplayName("面积矩Sx2"), Description("X方向面积矩二Sx2(cm^3)")> _
    Public Property Sx2() As Double
        Get
            Return _sx2
        End Get
        Set(ByVal value As Double)
            _sx2 = value
        End Set
    End Property
    Private _sy1 As Double
    <PropertyOrder(28), Category("截面属性"), DisplayName("面积矩Sy1"), Description("Y方向面积矩一Sy1(cm^3)")> _
    Public Property Sy1() As Double
        Get
            Return _sy1
        End Get
        Set(ByVal value As Double)
            _sy1 = value
        End Set
    End Property
    Private _sy2 As Double
    <PropertyOrder(29), Category("截面属性"), DisplayName("面积矩Sy2"), Description("Y方向面积矩二Sy2(cm^3)")> _
    Public Property Sy2() As Double
        Get
            Return _sy2
        End Get
        Set(ByVal value As Double)
            _sy2 = value
        End Set
    End Property
#End Region
#Region "材料特性"
    Private _maIndex As String
    <PropertyOrder(10), Category("材料特性"), DisplayName("材料种类"), Description("材料的种类,钢或铝等")> _
    Public Property maIndex() As String
        Get
            Return _maIndex
        End Get
        Set(ByVal value As String)
            _maIndex = value
        End Set
    End Property
    Private _maT As Double
    <PropertyOrder(11), Category("材料特性"), DisplayName("剪力设计值"), Description("材料的抗剪设计值(N/mm^2)")> _
Public Property maT() As Double
        Get
            Return _maT
        End Get
        Set(ByVal value As Double)
            _maT = value
        End Set
    End Property
    Private _maFa As Double
    <PropertyOrder(13), Category("材料特性"), DisplayName("强度设计值"), Description("材料的强度设计值(N/mm^2)")> _
    Public Property maFa() As Double
        Get
            Return _maFa
        End Get
        Set(ByVal value As Double)
            _maFa = value
        End Set
    End Property
    Private _maBh As Double
    <PropertyOrder(14), Category("材料特性"), DisplayName("壁厚"), Description("材料的抗剪壁厚(mm)")> _
    Public Property maBh() As Double
        Get
            Return _maBh
        End Get
        Set(ByVal value As Double)
            _maBh = value
        End Set
    End Property
    Private _maE As Double
    <PropertyOrder(15), Category("材料特性"), DisplayName("弹性模量"), Description("材料的弹性模量(N/mm^2)")> _
    Public Property maE() As Double
        Get
            Return _maE
        End Get
        Set(ByVal value As Double)
            _maE = value
        End Set
    End Property
#End Region
#Region "型材图片类信息"
    Private _image As Byte()
    ''' <summary>
    ''' Browsable(False) keeps the raw image bytes out of the grid, while the property stays
    ''' readable and writable from code.
    ''' </summary>
    <Browsable(False)> _
    Public Property xcImage() As Byte()
        Get
            Return _image
        End Get
        Set(ByVal value As Byte())
            _image = value
        End Set
    End Property
#End Region
#Region "series file ver"
    Private _ver As String
    <Browsable(False)> _
    Public Property Ver() As String
        Get
            Return _ver
        End Get
        Set(ByVal value As String)
            _ver = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Every field is taken from source, including the hidden version and image. A Nothing source
    ''' throws on the first member read inside the With block.
    ''' </summary>
    Public Sub New(ByVal source As xcProperty)
        With source
            _area = .Area
            _ix = .Ix
            _iy = .Iy
            _wx1 = .Wx1
            _wx2 = .Wx2
            _wy1 = .Wy1
            _wy2 = .Wy2
            _sx1 = .Sx1
            _sx2 = .Sx2
            _sy1 = .Sy1
            _sy2 = .Sy2
            _maIndex = .maIndex
            ' The array is assigned, not cloned, so the copy and the source hold the same byte
            ' array afterwards, and a change to its bytes shows in both.
            _image = .xcImage
            _maT = .maT
            _maFa = .maFa
            _maBh = .maBh
            _maE = .maE
            _ver = .Ver
        End With
    End Sub
    ''' <summary>
    ''' Only the material fields and the version get starting values. The section properties stay at
    ''' 0 and the image stays Nothing until they are set, and each preset uses the unit named in its
    ''' property's Description.
    ''' </summary>
    Public Sub New()
        _maIndex = "铝材"
        _ver = "v1"
        _maFa = 85.4
        _maT = 49.6
        _maBh = 1.4
        _maE = 70000
    End Sub
End Class

''' <summary>
''' AttributeUsage limits this attribute to properties. The number it stores serves only as a sort
''' key, so the values need not be consecutive.
''' </summary>
<System.AttributeUsage(System.AttributeTargets.Property)> _
    Public Class PropertyOrderAttribute
    Inherits System.Attribute
    Public Sub New(ByVal orderValue As Integer)
        _order = orderValue
    End Sub
    Private _order As Integer
    Public ReadOnly Property Order() As Integer
        Get
            Return _order
        End Get
    End Property
End Class
    ''' <summary>
    ''' Inheriting ExpandableObjectConverter keeps the object expandable in the grid, and returning
    ''' True from GetPropertiesSupported tells callers to use the GetProperties override below.
    ''' </summary>
    Public Class xcPropertySorter
        Inherits System.ComponentModel.ExpandableObjectConverter
        Public Overloads Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' Properties that carry a PropertyOrderAttribute come first, in its order; any others follow
        ''' by name.
        ''' </summary>
        Public Overloads Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
            ' The caller's attribute filter is applied here, so any property it excludes never
            ' reaches the ordering step.
            Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(value, attributes)
            Dim orderedProperties As New List(Of PropertyOrderPair)
            For Each pd As PropertyDescriptor In pdc
                ' A property without the attribute returns Nothing and is left out of the name
                ' list, which is why the final Sort places it after the ordered ones.
                Dim orderAttribute As PropertyOrderAttribute = pd.Attributes(GetType(PropertyOrderAttribute))
                If orderAttribute IsNot Nothing Then
                    orderedProperties.Add(New PropertyOrderPair(pd.Name, orderAttribute.Order))
                End If
            Next
            ' List.Sort uses PropertyOrderPair's IComparable implementation, so the sequence of
            ' the name list depends on how the pairs compare.
            orderedProperties.Sort()
            Dim propertyNames As New List(Of String)
            For Each pop As PropertyOrderPair In orderedProperties
                propertyNames.Add(pop.Name)
            Next
            ' PropertyDescriptorCollection.Sort returns a new collection with the named
            ' descriptors first, in array order, followed by the rest alphabetically. With an
            ' empty name list, the whole set is sorted by name.
            Return pdc.Sort(propertyNames.ToArray())
        End Function
    End Class
    Partial Public Class PropertyOrderPair
        Implements System.IComparable
        ''' <summary>
        ''' Holds only the name and the order value, which is all GetProperties needs to build the
        ''' name array it passes to pdc.Sort.
        ''' </summary>
        Public Sub New(ByVal propertyName As String, ByVal orderValue As Integer)
            _order = orderValue
            _name = propertyName
        End Sub
        Private _name As String
        Private _order As Integer
        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property
    End Class
