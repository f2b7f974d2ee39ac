Partial Public Class PropertyOrderPair
    ''' <summary>
    ''' Pairs compare by their order value alone, so sorting a list of pairs puts them in
    ''' PropertyOrder.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Return _order.CompareTo(CType(obj, PropertyOrderPair)._order)
    End Function
End Class
