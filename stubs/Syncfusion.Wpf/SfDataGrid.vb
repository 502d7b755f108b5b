' Stand-in for Syncfusion's WPF SfDataGrid (paid, not served): WPF's DataGrid with the members 027 uses.
' SelectionController.SelectedRows lists the selected items as rows; CellTapped is raised when a mouse button
' is released over a cell, after the grid has selected its row.

Namespace Syncfusion.UI.Xaml.Grid

    Public Class GridRowInfo
        Public Sub New(rowData As Object)
            Me.RowData = rowData
        End Sub

        Public ReadOnly Property RowData As Object
    End Class

    Public Class GridSelectionController
        Private ReadOnly grid As SfDataGrid

        Public Sub New(grid As SfDataGrid)
            Me.grid = grid
        End Sub

        Public ReadOnly Property SelectedRows As List(Of GridRowInfo)
            Get
                Return grid.SelectedItems.Cast(Of Object).Select(Function(item) New GridRowInfo(item)).ToList()
            End Get
        End Property
    End Class

    Public Class GridCellTappedEventArgs
        Inherits EventArgs

        Public Sub New(changedButton As MouseButton)
            Me.ChangedButton = changedButton
        End Sub

        Public ReadOnly Property ChangedButton As MouseButton
    End Class

    Public Class SfDataGrid
        Inherits DataGrid

        Public Event CellTapped(sender As Object, e As GridCellTappedEventArgs)

        Public Sub New()
            SelectionController = New GridSelectionController(Me)
        End Sub

        Public ReadOnly Property SelectionController As GridSelectionController

        Public Property AllowSorting As Boolean
            Get
                Return CanUserSortColumns
            End Get
            Set(value As Boolean)
                CanUserSortColumns = value
            End Set
        End Property

        ''' <summary>Kept for the XAML; the stand-in has no filter row.</summary>
        Public Property AllowFiltering As Boolean

        Public Overloads Sub SelectAll(canFocus As Boolean)
            If canFocus Then Focus()
            SelectAll()
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseButtonEventArgs)
            MyBase.OnMouseUp(e)
            Dim source = TryCast(e.OriginalSource, DependencyObject)
            While source IsNot Nothing AndAlso Not TypeOf source Is DataGridCell
                source = If(TypeOf source Is System.Windows.Media.Visual, System.Windows.Media.VisualTreeHelper.GetParent(source), Nothing)
            End While
            If source IsNot Nothing Then RaiseEvent CellTapped(Me, New GridCellTappedEventArgs(e.ChangedButton))
        End Sub
    End Class

End Namespace
