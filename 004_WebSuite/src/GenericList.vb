''' <summary>
''' Wraps a List(Of T) and passes every IList(Of T) operation straight to it. The public methods
''' without a suffix do the work. The members ending in "1" satisfy the interface contracts by
''' calling those methods. The one exception is the interface Item property, which, like the default
''' Item1 property, indexes the inner list directly. Because the inner list is created once and
''' never replaced, all calls act on the same storage.
''' </summary>
Public Class GenericList(Of T)
    Implements IList(Of T)

#Region " MEMBERS "
    ''' <summary>
    ''' Created in the constructor and never reassigned, so every member reads and writes this same
    ''' list.
    ''' </summary>
    Private ReadOnly _list As IList(Of T)
#End Region
#Region " CONSTRUCTOR "

    ''' <summary>
    ''' ctor
    ''' </summary>
    Public Sub New()
        Me._list = New List(Of T)
    End Sub

#End Region
#Region " METHODS "

    ''' <summary>
    ''' GetEnumerator
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of T)
        ' Enumerates the inner list directly, so changing the list during a For Each makes the
        ' enumerator throw on its next step.
        Return Me._list.GetEnumerator()
    End Function

    ''' <summary>
    ''' GetEnumerator (IEnumerable)
    ''' </summary>
    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' The generic enumerator also implements the non-generic IEnumerator, so one enumerator
        ' serves both interfaces.
        Return Me.GetEnumerator()
    End Function

    ''' <summary>
    ''' Add
    ''' </summary>
    Public Sub Add(ByVal item As T)
        Me._list.Add(item)
    End Sub

    ''' <summary>
    ''' AddRange
    ''' </summary>
    Public Sub AddRange(ByVal collection As IEnumerable(Of T))
        ' Items are appended one at a time in enumeration order, so a partly read source leaves
        ' the earlier items added. A Nothing collection throws before anything is added.
        For Each item As T In collection
            Me._list.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Clear
    ''' </summary>
    Public Sub Clear()
        Me._list.Clear()
    End Sub

    ''' <summary>
    ''' Contains
    ''' </summary>
    Public Function Contains(ByVal item As T) As Boolean
        Return Me._list.Contains(item)
    End Function

    ''' <summary>
    ''' CopyTo
    ''' </summary>
    Public Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Int32)
        ' The array needs Count free slots starting at arrayIndex. For example, with 3 items and
        ' arrayIndex 2 the array length must be at least 5.
        Me._list.CopyTo(array, arrayIndex)
    End Sub

    ''' <summary>
    ''' Remove
    ''' </summary>
    Public Function Remove(ByVal item As T) As Boolean
        ' Removes only the first matching item and returns False when there is no match.
        Return Me._list.Remove(item)
    End Function

    ''' <summary>
    ''' IndexOf
    ''' </summary>
    Public Function IndexOf(ByVal item As T) As Integer
        ' Returns -1 when the item is absent.
        Return Me._list.IndexOf(item)
    End Function

    ''' <summary>
    ''' Insert
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal item As T)
        ' The index may equal Count, which appends the item. Anything outside 0 to Count throws.
        Me._list.Insert(index, item)
    End Sub

    ''' <summary>
    ''' RemoveAt
    ''' </summary>
    Public Sub RemoveAt(ByVal index As Integer)
        Me._list.RemoveAt(index)
    End Sub

#End Region
#Region " PROPERTIES "

    ''' <summary>
    ''' Item
    ''' </summary>
    Default Public Property Item1(ByVal index As Integer) As T
        Get
            ' The index must be in 0 to Count-1. Reading past the end throws rather than returning
            ' a default value.
            Return Me._list(index)
        End Get
        Set(ByVal value As T)
            Me._list(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Count
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return Me._list.Count
        End Get
    End Property

    ''' <summary>
    ''' IsReadOnly
    ''' </summary>
    Public ReadOnly Property IsReadOnly As Boolean
        Get
            ' The inner list is a List(Of T), which reports False here, so the wrapper never
            ' claims to be read-only.
            Return Me._list.IsReadOnly
        End Get
    End Property

#End Region
#Region " INTERFACE MEMBERS "

    Public Sub Add1(ByVal item As T) Implements ICollection(Of T).Add
        Me.Add(item)
    End Sub

    Public Sub Clear1() Implements ICollection(Of T).Clear
        Me.Clear()
    End Sub

    Public Function Contains1(ByVal item As T) As Boolean Implements ICollection(Of T).Contains
        Return Me.Contains(item)
    End Function

    Public Sub CopyTo1(ByVal array() As T, ByVal arrayIndex As Integer) Implements ICollection(Of T).CopyTo
        Me.CopyTo(array, arrayIndex)
    End Sub

    ''' <summary>
    ''' Private, so callers reach this property only through an ICollection(Of T) reference. The
    ''' public Count serves direct callers.
    ''' </summary>
    Private ReadOnly Property Count1 As Integer Implements ICollection(Of T).Count
        Get
            Return Me.Count
        End Get
    End Property

    Private ReadOnly Property IsReadOnly1 As Boolean Implements ICollection(Of T).IsReadOnly
        Get
            Return Me.IsReadOnly
        End Get
    End Property

    Public Function Remove1(ByVal item As T) As Boolean Implements ICollection(Of T).Remove
        Return Me.Remove(item)
    End Function

    Public Function GetEnumerator1() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return Me.GetEnumerator()
    End Function

    Public Function IndexOf1(ByVal item As T) As Integer Implements IList(Of T).IndexOf
        Return Me.IndexOf(item)
    End Function

    Public Sub Insert1(ByVal index As Integer, ByVal item As T) Implements IList(Of T).Insert
        Me.Insert(index, item)
    End Sub

    Public Property Item(ByVal index As Integer) As T Implements IList(Of T).Item
        Get
            Return Me._list(index)
        End Get
        Set(ByVal value As T)
            Me._list(index) = value
        End Set
    End Property

    Public Sub RemoveAt1(ByVal index As Integer) Implements IList(Of T).RemoveAt
        Me.RemoveAt(index)
    End Sub

#End Region

End Class
