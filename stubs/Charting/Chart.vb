' Stand-in for System.Web.UI.DataVisualization.Charting (the ASP.NET chart control, which Mono
' does not have): a plain web control holding the series, points, areas and titles that the code
' sets, and rendering them as HTML tables, so a chart page shows the numbers the code computed.
' Only the types and members that the program calls are here; style settings are kept, not drawn.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace System.Web.UI.DataVisualization.Charting

    Public Enum SeriesChartType
        Point
        FastPoint
        Bubble
        Line
        Spline
        StepLine
        FastLine
        Bar
        StackedBar
        StackedBar100
        Column
        StackedColumn
        StackedColumn100
        Area
        SplineArea
        StackedArea
        StackedArea100
        Pie
        Doughnut
    End Enum

    Public Enum GradientStyle
        None
        LeftRight
        TopBottom
        Center
        DiagonalLeft
        DiagonalRight
        HorizontalCenter
        VerticalCenter
    End Enum

    Public Enum Docking
        Top
        Right
        Bottom
        Left
    End Enum

    ''' <summary>A named collection: items by position or by their Name. One indexer only (by
    ''' Object), so that the page parser finds the item type of a collection written in markup.</summary>
    Public Class NamedCollection(Of T As {ChartNamedElement})
        Implements IList, IEnumerable(Of T)

        Private ReadOnly mItems As New List(Of T)

        Default Public ReadOnly Property Item(ByVal key As Object) As T
            Get
                If TypeOf key Is String Then
                    Dim found As T = FindByName(CStr(key))
                    If found Is Nothing Then Throw New ArgumentException("A chart element with the name '" & CStr(key) & "' could not be found in the '" & GetType(T).Name & "' collection.")
                    Return found
                End If
                Return mItems(CInt(key))
            End Get
        End Property

        Private Function FindByName(ByVal name As String) As T
            For Each e As T In mItems
                If String.Equals(e.Name, name, StringComparison.OrdinalIgnoreCase) Then Return e
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Add keeps each item as given, so two items may share a name, and the name lookup then
        ''' returns the first match; the library's chart collections reject a name that is already
        ''' present.
        ''' </summary>
        Public Sub Add(ByVal item As T)
            mItems.Add(item)
        End Sub

        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                Return mItems.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return mItems.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function

        Private Function IList_Add(ByVal value As Object) As Integer Implements IList.Add
            mItems.Add(DirectCast(value, T))
            Return mItems.Count - 1
        End Function

        Private Sub IList_Clear() Implements IList.Clear
            mItems.Clear()
        End Sub

        Private Function IList_Contains(ByVal value As Object) As Boolean Implements IList.Contains
            Return mItems.Contains(TryCast(value, T))
        End Function

        Private Function IList_IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
            Return mItems.IndexOf(TryCast(value, T))
        End Function

        Private Sub IList_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            mItems.Insert(index, DirectCast(value, T))
        End Sub

        Private Sub IList_Remove(ByVal value As Object) Implements IList.Remove
            mItems.Remove(TryCast(value, T))
        End Sub

        Private Sub IList_RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
            mItems.RemoveAt(index)
        End Sub

        Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                Return mItems(index)
            End Get
            Set(value As Object)
                mItems(index) = DirectCast(value, T)
            End Set
        End Property

        Private ReadOnly Property IList_IsReadOnly As Boolean Implements IList.IsReadOnly
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property IList_IsFixedSize As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Private Sub ICollection_CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
            DirectCast(mItems, ICollection).CopyTo(array, index)
        End Sub

        Private ReadOnly Property ICollection_SyncRoot As Object Implements ICollection.SyncRoot
            Get
                Return DirectCast(mItems, ICollection).SyncRoot
            End Get
        End Property

        Private ReadOnly Property ICollection_IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property
    End Class

    Public MustInherit Class ChartNamedElement
        Public Property Name As String = ""
    End Class

    Public Class SeriesCollection
        Inherits NamedCollection(Of Series)
    End Class

    Public Class ChartAreaCollection
        Inherits NamedCollection(Of ChartArea)
    End Class

    Public Class TitleCollection
        Inherits NamedCollection(Of Title)
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Public Property YValues As Double() = New Double() {0}
        Friend AxisLabel As String = ""
        Public Property ToolTip As String = ""
        Public Property Label As String = ""
        Public Property IsValueShownAsLabel As Boolean

        ''' <summary>Sets X (a number, a date, or any other value shown as the axis label) and the Y values.</summary>
        Public Sub SetValueXY(ByVal xValue As Object, ByVal ParamArray yValue As Object())
            If TypeOf xValue Is Date Then
                Me.XValue = CDate(xValue).ToOADate()
                Me.AxisLabel = CDate(xValue).ToShortDateString()
            ElseIf xValue IsNot Nothing AndAlso Not TypeOf xValue Is String AndAlso IsNumeric(xValue) Then
                Me.XValue = CDbl(xValue)
            Else
                Me.AxisLabel = If(xValue Is Nothing OrElse IsDBNull(xValue), "", xValue.ToString())
            End If
            Dim ys As New List(Of Double)
            For Each y As Object In yValue
                If TypeOf y Is Double() Then
                    ys.AddRange(DirectCast(y, Double()))
                ElseIf y Is Nothing OrElse IsDBNull(y) Then
                    ys.Add(0)
                Else
                    ys.Add(CDbl(y))
                End If
            Next
            Me.YValues = ys.ToArray()
        End Sub

        ''' <summary>The text shown for X: the axis label, else the number.</summary>
        Friend Function XText() As String
            If AxisLabel <> "" Then Return AxisLabel
            Return XValue.ToString()
        End Function
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)

        ''' <summary>Adds a point and returns its index.</summary>
        Public Function AddXY(ByVal xValue As Object, ByVal ParamArray yValue As Object()) As Integer
            Dim p As New DataPoint()
            p.SetValueXY(xValue, yValue)
            Me.Add(p)
            Return Me.Count - 1
        End Function

    End Class

    <ParseChildren(True), PersistChildren(False)>
    Public Class Series
        Inherits ChartNamedElement

        Private ReadOnly mPoints As New DataPointCollection()

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Points As DataPointCollection
            Get
                Return mPoints
            End Get
        End Property

        Public Property ChartType As SeriesChartType = SeriesChartType.Column
        Public Property XValueMember As String = ""
        Public Property YValueMembers As String = ""
        Public Property ToolTip As String = ""
        Public Property MarkerSize As Integer = 5
        Public Property BorderColor As Color = Color.Empty
        Public Property BorderWidth As Integer = 1
        Public Property Color As Color = Color.Empty
        Public Property BackSecondaryColor As Color = Color.Empty
        Public Property BackGradientStyle As GradientStyle = GradientStyle.None
        Public Property LabelAngle As Integer
    End Class

    Public Class Grid
        Public Property Enabled As Boolean = True
        Public Property LineColor As Color = Color.Black
    End Class

    Public Class TickMark
        Inherits Grid
    End Class

    Public Class LabelStyle
        Public Property ForeColor As Color = Color.Black
        Public Property Angle As Integer
        Public Property Interval As Double
    End Class

    Public Class Axis
        Public ReadOnly Property MajorGrid As New Grid()
        Public ReadOnly Property MajorTickMark As New TickMark()
        Public ReadOnly Property LabelStyle As New LabelStyle()
    End Class

    Public Class ChartArea
        Inherits ChartNamedElement

        Public ReadOnly Property AxisX As New Axis()
        Public ReadOnly Property AxisY As New Axis()
    End Class

    Public Class Title
        Inherits ChartNamedElement

        Public Property Text As String = ""
        Public Property Docking As Docking = Docking.Top
        ''' <summary>
        ''' Font stays Nothing in this stub until the code sets it, whereas the library's Title
        ''' starts with a default font.
        ''' </summary>
        Public Property Font As Font
        Public Property ForeColor As Color = Color.Black

        Public Sub New()
        End Sub

        Public Sub New(ByVal text As String, ByVal docking As Docking, ByVal font As Font, ByVal color As Color)
            Me.Text = text
            Me.Docking = docking
            Me.Font = font
            Me.ForeColor = color
        End Sub
    End Class

    ''' <summary>The chart control: series declared in markup or added by code, bound from DataSource
    ''' through XValueMember/YValueMembers, rendered as one HTML table per series.</summary>
    <ParseChildren(True), PersistChildren(False)>
    Public Class Chart
        Inherits DataBoundControl

        Private ReadOnly mSeries As New SeriesCollection()
        Private ReadOnly mChartAreas As New ChartAreaCollection()
        Private ReadOnly mTitles As New TitleCollection()

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Series As SeriesCollection
            Get
                Return mSeries
            End Get
        End Property

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property ChartAreas As ChartAreaCollection
            Get
                Return mChartAreas
            End Get
        End Property

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Titles As TitleCollection
            Get
                Return mTitles
            End Get
        End Property

        ' Where the drawn image would be kept; the table rendering has no image, so it is only kept.
        Public Property ImageLocation As String = ""

        ''' <summary>Each series with a YValueMembers gets one point per data row.</summary>
        Protected Overrides Sub PerformDataBinding(ByVal data As IEnumerable)
            MyBase.PerformDataBinding(data)
            If data Is Nothing Then Return
            For Each s As Series In mSeries
                If s.YValueMembers = "" Then Continue For
                s.Points.Clear()
                Dim members As String() = s.YValueMembers.Split(","c)
                Dim n As Integer = 0
                For Each row As Object In data
                    n += 1
                    Dim x As Object = If(s.XValueMember = "", CObj(n), DataBinder.GetPropertyValue(row, s.XValueMember))
                    Dim ys As New List(Of Object)
                    For Each m As String In members
                        ys.Add(DataBinder.GetPropertyValue(row, m.Trim()))
                    Next
                    s.Points.AddXY(x, ys.ToArray())
                Next
            Next
        End Sub

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            ' All titles are written first, above every series table, whatever their Docking says;
            ' the library places each title at the edge its Docking names.
            For Each t As Title In mTitles
                writer.RenderBeginTag(HtmlTextWriterTag.Strong)
                writer.WriteEncodedText(t.Text)
                writer.RenderEndTag()
                writer.WriteBreak()
            Next
            For Each s As Series In mSeries
                If s.ToolTip <> "" Then writer.AddAttribute(HtmlTextWriterAttribute.Title, s.ToolTip)
                writer.RenderBeginTag(HtmlTextWriterTag.Table)
                writer.RenderBeginTag(HtmlTextWriterTag.Caption)
                writer.WriteEncodedText(s.Name)
                writer.RenderEndTag()
                For Each p As DataPoint In s.Points
                    If p.ToolTip <> "" Then writer.AddAttribute(HtmlTextWriterAttribute.Title, p.ToolTip)
                    writer.RenderBeginTag(HtmlTextWriterTag.Tr)
                    writer.RenderBeginTag(HtmlTextWriterTag.Th)
                    writer.WriteEncodedText(p.XText())
                    writer.RenderEndTag()
                    For Each y As Double In p.YValues
                        writer.RenderBeginTag(HtmlTextWriterTag.Td)
                        writer.WriteEncodedText(y.ToString())
                        writer.RenderEndTag()
                    Next
                    If p.Label <> "" Then
                        writer.RenderBeginTag(HtmlTextWriterTag.Td)
                        writer.WriteEncodedText(p.Label)
                        writer.RenderEndTag()
                    End If
                    writer.RenderEndTag()
                Next
                writer.RenderEndTag()
            Next
        End Sub
    End Class

End Namespace
