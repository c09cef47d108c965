' A stand-in for the Infragistics WPF data grid (XamDataGrid), written from the viewer's own calls.
' WPF's DataGrid shows the rows; only the members that the viewer and its main window use are here.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input

Namespace Global.Infragistics.Windows.DataPresenter

    Public Enum FieldGroupByMode
        [Default] = 0
        [Date] = 1
        Month = 8
        Quarter = 10
        Year = 14
    End Enum

    Public Class FieldSettings
        Public Property GroupByMode As FieldGroupByMode
    End Class

    ''' <summary>
    ''' One column: bound to the data column Name, headed by Label (else Name), shown through
    ''' Converter and ConverterParameter as they are when the grid's DataSource is set.
    ''' </summary>
    Public Class Field
        Public Property Name As String
        Public Property Label As String
        Public Property Converter As IValueConverter
        Public Property ConverterParameter As Object
        Public Property Settings As New FieldSettings
    End Class

    Public Class FieldCollection
        Inherits Collection(Of Field)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As Field
            Get
                Return Me.FirstOrDefault(Function(f) f.Name = name)
            End Get
        End Property
    End Class

    Public Class FieldSortDescription
        Public Property FieldName As String
        Public Property Direction As ListSortDirection
        Public Property IsGroupBy As Boolean
    End Class

    ''' <summary>
    ''' SortedFields holds the grid's sorting and grouping: the grid shows its rows in that order, so
    ''' SortedFields.Clear() removes all of it.
    ''' </summary>
    Public Class FieldLayout
        Public ReadOnly Property Fields As New FieldCollection
        Public ReadOnly Property SortedFields As New ObservableCollection(Of FieldSortDescription)
    End Class

    Public NotInheritable Class DataPresenterCommands
        Public Shared ReadOnly RecordPrevious As New RoutedCommand("RecordPrevious", GetType(DataPresenterCommands))
        Public Shared ReadOnly RecordNext As New RoutedCommand("RecordNext", GetType(DataPresenterCommands))
    End Class

    ''' <summary>
    ''' A row of the grid, found by its data item.
    ''' </summary>
    Public Class Record
        Protected ReadOnly m_Grid As XamDataGrid
        Friend ReadOnly m_Item As Object

        Friend Sub New(ByVal grid As XamDataGrid, ByVal item As Object)
            m_Grid = grid
            m_Item = item
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return m_Grid.Items.IndexOf(m_Item)
            End Get
        End Property

        Public Property IsSelected As Boolean
            Get
                Return CType(m_Grid, DataGrid).SelectedItems.Contains(m_Item)
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    m_Grid.SelectedItem = m_Item
                ElseIf IsSelected Then
                    m_Grid.UnselectAll()
                End If
            End Set
        End Property
    End Class

    Public Class DataRecord
        Inherits Record

        Friend Sub New(ByVal grid As XamDataGrid, ByVal item As Object)
            MyBase.New(grid, item)
        End Sub

        ''' <summary>
        ''' The cell of the row's data column at that position: 0 is the table's first column.
        ''' </summary>
        Public ReadOnly Property Cells(ByVal index As Integer) As Cell
            Get
                Return Cells(CType(m_Item, DataRowView).Row.Table.Columns(index).ColumnName)
            End Get
        End Property

        Public ReadOnly Property Cells(ByVal name As String) As Cell
            Get
                Return New Cell(CType(m_Item, DataRowView)(name), m_Grid.FieldLayouts(0).Fields(name))
            End Get
        End Property
    End Class

    Public Class Cell
        Private ReadOnly m_Field As Field

        Friend Sub New(ByVal value As Object, ByVal field As Field)
            Me.Value = value
            m_Field = field
        End Sub

        Public ReadOnly Property Value As Object

        ''' <summary>
        ''' Value as the field of the same name shows it, or Value itself where no field converts it.
        ''' </summary>
        Public ReadOnly Property ConvertedValue As Object
            Get
                If m_Field Is Nothing OrElse m_Field.Converter Is Nothing Then Return Value
                Return m_Field.Converter.Convert(Value, GetType(Object), m_Field.ConverterParameter, CultureInfo.CurrentCulture)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The rows of a list of the grid's (all rows in their shown order, or the selected ones) as
    ''' records. An index outside the list throws.
    ''' </summary>
    Public Class RecordCollection
        Implements IEnumerable(Of Record)

        Protected ReadOnly m_Grid As XamDataGrid
        Private ReadOnly m_List As IList

        Friend Sub New(ByVal grid As XamDataGrid, ByVal list As IList)
            m_Grid = grid
            m_List = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Record
            Get
                Return New DataRecord(m_Grid, m_List(index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Record) Implements IEnumerable(Of Record).GetEnumerator
            Return Enumerable.Range(0, Count).Select(Function(i) Item(i)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class SelectedRecordCollection
        Inherits RecordCollection

        Friend Sub New(ByVal grid As XamDataGrid)
            MyBase.New(grid, CType(grid, DataGrid).SelectedItems)
        End Sub

        Public Sub Clear()
            m_Grid.UnselectAll()
        End Sub
    End Class

    Public Class SelectedItemHolder
        Public ReadOnly Property Records As SelectedRecordCollection

        Friend Sub New(ByVal grid As XamDataGrid)
            Records = New SelectedRecordCollection(grid)
        End Sub
    End Class

    ''' <summary>
    ''' A read-only grid with one selected row at most. A header click sorts by that field, or, while
    ''' IsGroupByAreaExpanded is True, groups the rows by it. The active record is the current row,
    ''' which need not be selected.
    ''' </summary>
    Public Class XamDataGrid
        Inherits DataGrid

        Public Event SelectedItemsChanged(ByVal sender As Object, ByVal e As Events.SelectedItemsChangedEventArgs)

        Public ReadOnly Property FieldLayouts As New ObservableCollection(Of FieldLayout)
        Public Property IsGroupByAreaExpanded As Boolean
        Public ReadOnly Property Records As RecordCollection
        Public Shadows ReadOnly Property SelectedItems As SelectedItemHolder

        Public Sub New()
            IsReadOnly = True
            AutoGenerateColumns = False
            SelectionMode = DataGridSelectionMode.Single
            SelectionUnit = DataGridSelectionUnit.FullRow
            IsSynchronizedWithCurrentItem = False
            Records = New RecordCollection(Me, Items)
            SelectedItems = New SelectedItemHolder(Me)
            CommandBindings.Add(New CommandBinding(DataPresenterCommands.RecordPrevious, Sub(s, e) MoveActiveRecord(-1)))
            CommandBindings.Add(New CommandBinding(DataPresenterCommands.RecordNext, Sub(s, e) MoveActiveRecord(1)))
            AddHandler FieldLayouts.CollectionChanged, Sub(s, e)
                                                           For Each layout As FieldLayout In e.NewItems
                                                               AddHandler layout.SortedFields.CollectionChanged, Sub(s2, e2) ApplySortedFields()
                                                           Next
                                                       End Sub
            Dim header As New FrameworkElementFactory(GetType(TextBlock))
            header.SetBinding(TextBlock.TextProperty, New Binding("Name"))
            header.SetValue(TextBlock.FontWeightProperty, FontWeights.Bold)
            GroupStyle.Add(New GroupStyle With {.HeaderTemplate = New DataTemplate With {.VisualTree = header}})
        End Sub

        ''' <summary>
        ''' Shows the rows of the list, one column per field of the first layout.
        ''' </summary>
        Public Property DataSource As IEnumerable
            Get
                Return ItemsSource
            End Get
            Set(ByVal value As IEnumerable)
                Columns.Clear()
                For Each fld As Field In FieldLayouts(0).Fields
                    Columns.Add(New DataGridTextColumn With {
                        .Header = If(fld.Label, fld.Name),
                        .SortMemberPath = fld.Name,
                        .Binding = New Binding(fld.Name) With {.Converter = fld.Converter, .ConverterParameter = fld.ConverterParameter}})
                Next
                ItemsSource = value
                ApplySortedFields()
            End Set
        End Property

        Public Property ActiveRecord As Record
            Get
                If CurrentItem Is Nothing Then Return Nothing
                Return New DataRecord(Me, CurrentItem)
            End Get
            Set(ByVal value As Record)
                CurrentItem = value.m_Item
                ScrollIntoView(value.m_Item)
            End Set
        End Property

        ''' <summary>
        ''' The next or previous row becomes active; while a row is selected, it is selected instead.
        ''' </summary>
        Private Sub MoveActiveRecord(ByVal offset As Integer)
            Dim index As Integer = Items.IndexOf(CurrentItem) + offset
            If index < 0 OrElse index >= Items.Count Then Exit Sub
            Dim record As Record = Records(index)
            Dim wasSelected As Boolean = MyBase.SelectedItems.Count > 0
            ActiveRecord = record
            If wasSelected Then record.IsSelected = True
        End Sub

        Protected Overrides Sub OnSelectionChanged(ByVal e As SelectionChangedEventArgs)
            MyBase.OnSelectionChanged(e)
            RaiseEvent SelectedItemsChanged(Me, New Events.SelectedItemsChangedEventArgs)
        End Sub

        ''' <summary>
        ''' A header click adds its field to SortedFields, in the direction opposite to the one it has
        ''' there: as a group while IsGroupByAreaExpanded, else as the one sort beside the groups.
        ''' </summary>
        Protected Overrides Sub OnSorting(ByVal e As DataGridSortingEventArgs)
            e.Handled = True
            Dim sorted As ObservableCollection(Of FieldSortDescription) = FieldLayouts(0).SortedFields
            Dim name As String = e.Column.SortMemberPath
            Dim existing As FieldSortDescription = sorted.FirstOrDefault(Function(f) f.FieldName = name)
            Dim groupBy As Boolean = IsGroupByAreaExpanded OrElse (existing IsNot Nothing AndAlso existing.IsGroupBy)
            Dim direction As ListSortDirection = ListSortDirection.Ascending
            If existing IsNot Nothing AndAlso existing.Direction = ListSortDirection.Ascending Then direction = ListSortDirection.Descending
            For Each f As FieldSortDescription In sorted.Where(Function(s) s.FieldName = name OrElse (Not groupBy AndAlso Not s.IsGroupBy)).ToList()
                sorted.Remove(f)
            Next
            sorted.Add(New FieldSortDescription With {.FieldName = name, .Direction = direction, .IsGroupBy = groupBy})
        End Sub

        ''' <summary>
        ''' Orders the rows by the groups first, then by the sorted fields, and marks the headers.
        ''' </summary>
        Private Sub ApplySortedFields()
            Dim sorted As ObservableCollection(Of FieldSortDescription) = FieldLayouts(0).SortedFields
            Using Items.DeferRefresh()
                Items.SortDescriptions.Clear()
                Items.GroupDescriptions.Clear()
                For Each f As FieldSortDescription In sorted.OrderBy(Function(s) Not s.IsGroupBy)
                    Items.SortDescriptions.Add(New SortDescription(f.FieldName, f.Direction))
                    If f.IsGroupBy Then Items.GroupDescriptions.Add(New PropertyGroupDescription(f.FieldName, New GroupKeyConverter With {.Mode = FieldLayouts(0).Fields(f.FieldName).Settings.GroupByMode}))
                Next
            End Using
            For Each column As DataGridColumn In Columns
                Dim f As FieldSortDescription = sorted.FirstOrDefault(Function(s) s.FieldName = column.SortMemberPath)
                column.SortDirection = If(f Is Nothing, New ListSortDirection?, f.Direction)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The group that a value falls in: a date by its day, month, quarter or year; else the value.
    ''' </summary>
    Friend Class GroupKeyConverter
        Implements IValueConverter

        Public Property Mode As FieldGroupByMode

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
            If Not TypeOf value Is Date Then Return value
            Dim d As Date = CDate(value)
            Select Case Mode
                Case FieldGroupByMode.Date
                    Return d.ToShortDateString()
                Case FieldGroupByMode.Month
                    Return d.ToString("MMMM yyyy")
                Case FieldGroupByMode.Quarter
                    Return d.Year & " Q" & ((d.Month + 2) \ 3)
                Case FieldGroupByMode.Year
                    Return d.Year
                Case Else
                    Return value
            End Select
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function
    End Class

End Namespace

Namespace Global.Infragistics.Windows.DataPresenter.Events

    Public Class SelectedItemsChangedEventArgs
        Inherits EventArgs
    End Class

End Namespace
