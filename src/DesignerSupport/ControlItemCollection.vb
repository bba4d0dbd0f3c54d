' ControlItemCollection keeps an ordered list of TabPanel controls and mirrors every insert and
' remove onto the host's Controls collection and onto the item store's label images, then asks the
' host to Render. The IList members cast their Object arguments to TabPanel and pass them to the
' typed methods, so every route into the collection runs the same steps. GradientSettings holds a
' start color, an end color and a GradientMode. Each setter raises Changed, and each
' ShouldSerialize method reports a value that differs from the white, white, vertical defaults.
Namespace DesignerSupport

    Public Class ControlItemCollection
        Implements IEnumerable, ICollection, IList

        ''' <summary>
        ''' Each inserted panel becomes a child control of the host, and the host is asked to Render
        ''' after every insert or remove.
        ''' </summary>
        Private _host As ItemHost
        Private _list As ArrayList
        ''' <summary>
        ''' The store's label images are kept in step with _list by index, because InsertItem passes
        ''' the panel's list position to InsertLabelImages.
        ''' </summary>
        Private _store As ItemStore

        Public Sub New(ByVal host As ItemHost, ByVal store As ItemStore)
            _host = host
            _list = New ArrayList()
            _store = store
        End Sub

        ''' <summary>
        ''' Appends by inserting at Count, so the panel is docked, hidden, added to the host and the
        ''' store, and rendered exactly as InsertItem does it.
        ''' </summary>
        Public Sub AddItem(ByVal panel As TabPanel)
            InsertItem(Count, panel)
        End Sub

        ''' <summary>
        ''' Removes from the front through RemoveAt, so each panel leaves both the host and the
        ''' store and triggers its own render; three panels mean three renders, and an empty
        ''' collection returns at once.
        ''' </summary>
        Public Sub Clear() Implements IList.Clear
            While Count > 0
                RemoveAt(0)
            End While
        End Sub

        Public Function ContainsItem(ByVal panel As TabPanel) As Boolean
            Return _list.Contains(panel)
        End Function

        Public Function IndexOfItem(ByVal panel As TabPanel) As Integer
            Return _list.IndexOf(panel)
        End Function

        ''' <summary>
        ''' The index must lie between 0 and Count. Otherwise ArrayList.Insert throws before the
        ''' host or the store is touched. The new panel fills the host but starts hidden.
        ''' </summary>
        Public Sub InsertItem(ByVal index As Integer, ByVal panel As TabPanel)
            _list.Insert(index, panel)
            panel.Dock = DockStyle.Fill
            panel.SetPanelVisible(False)
            _host.Controls.Add(panel)
            _store.InsertLabelImages(index, panel.GetTabItem())
            _host.Render()
        End Sub

        ''' <summary>
        ''' If the panel is not in the list, ArrayList.Remove leaves _list unchanged, but the host
        ''' and store calls and the render still run.
        ''' </summary>
        Public Sub RemoveItem(ByVal panel As TabPanel)
            _host.Controls.Remove(panel)
            _list.Remove(panel)
            _store.RemoveLabelImages(panel.GetTabItem())
            _host.Render()
        End Sub

        Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
            ' An out-of-range index throws from the ArrayList indexer before anything is removed.
            RemoveItem(CType(_list(index), TabPanel))
        End Sub

        ''' <summary>
        ''' Enumerates the live internal list, so adding or removing during enumeration invalidates
        ''' the enumerator; Clear loops on Count rather than enumerating.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function

        Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Function GetItem(ByVal index As Integer) As TabPanel
            Return CType(_list(index), TabPanel)
        End Function

        ''' <summary>
        ''' Replaces an item by removing the old panel and inserting the new one at the same index,
        ''' which renders twice; the index must name an existing item.
        ''' </summary>
        Public Sub SetItem(ByVal index As Integer, ByVal panel As TabPanel)
            RemoveAt(index)
            InsertItem(index, panel)
        End Sub

        Public ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                Return _list.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns the first index of the panel after appending, so a panel that was already
        ''' present earlier reports that earlier position; a non-TabPanel value fails the cast.
        ''' </summary>
        Private Function IList_Add(ByVal value As Object) As Integer Implements IList.Add
            AddItem(CType(value, TabPanel))
            Return IndexOfItem(CType(value, TabPanel))
        End Function

        Private Function IList_Contains(ByVal value As Object) As Boolean Implements IList.Contains
            Return ContainsItem(CType(value, TabPanel))
        End Function

        Private Function IList_IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
            Return IndexOfItem(CType(value, TabPanel))
        End Function

        Private Sub IList_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            InsertItem(index, CType(value, TabPanel))
        End Sub

        Private ReadOnly Property IList_IsFixedSize() As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Private Sub IList_Remove(ByVal value As Object) Implements IList.Remove
            RemoveItem(CType(value, TabPanel))
        End Sub

        Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                Return GetItem(index)
            End Get
            Set(ByVal value As Object)
                SetItem(index, CType(value, TabPanel))
            End Set
        End Property

        ''' <summary>
        ''' Copies the panel references straight from the internal list into the target array,
        ''' starting at index.
        ''' </summary>
        Private Sub ICollection_CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
            _list.CopyTo(array, index)
        End Sub

        Private ReadOnly Property ICollection_IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ICollection_SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                ' The collection itself serves as the lock object.
                Return Me
            End Get
        End Property
    End Class

    ''' <summary>
    ''' An empty Color passed to either color setter is stored as white.
    ''' </summary>
    Public Class GradientSettings

        Private _startColor As Color
        Private _endColor As Color
        Private _style As GradientMode

        Public Event Changed As EventHandler

        ''' <summary>
        ''' Both colors default to white and the mode to vertical, which matches what the
        ''' ShouldSerialize methods treat as the defaults.
        ''' </summary>
        Public Sub New()
            _endColor = Color.White
            _startColor = _endColor
            _style = GradientMode.Vertical
        End Sub

        Public Sub New(ByVal startColor As Color, ByVal endColor As Color)
            _startColor = startColor
            _endColor = endColor
            _style = GradientMode.Vertical
        End Sub

        Public Sub New(ByVal startColor As Color, ByVal endColor As Color, ByVal style As GradientMode)
            _startColor = startColor
            _endColor = endColor
            _style = style
        End Sub

        Public Function GetStartColor() As Color
            Return _startColor
        End Function

        ''' <summary>
        ''' Replacing Color.Empty with white means that after this call GetStartColor never returns
        ''' an empty color. Changed is raised even when the value did not change.
        ''' </summary>
        Public Sub SetStartColor(ByVal value As Color)
            If value.IsEmpty Then
                value = Color.White
            End If
            _startColor = value
            OnChanged(EventArgs.Empty)
        End Sub

        Protected Overridable Function ShouldSerializeStartColor() As Boolean
            ' Compares ARGB values, so a named White and an unnamed color with the same value both
            ' count as the default.
            Return Not (_startColor.ToArgb() = Color.White.ToArgb())
        End Function

        Public Function GetEndColor() As Color
            Return _endColor
        End Function

        ''' <summary>
        ''' Same empty-to-white rule and unconditional Changed event as SetStartColor.
        ''' </summary>
        Public Sub SetEndColor(ByVal value As Color)
            If value.IsEmpty Then
                value = Color.White
            End If
            _endColor = value
            OnChanged(EventArgs.Empty)
        End Sub

        Protected Overridable Function ShouldSerializeEndColor() As Boolean
            Return Not (_endColor.ToArgb() = Color.White.ToArgb())
        End Function

        Public Function GetStyle() As GradientMode
            Return _style
        End Function

        ''' <summary>
        ''' No check that the value differs; listeners are notified on every call.
        ''' </summary>
        Public Sub SetStyle(ByVal value As GradientMode)
            _style = value
            OnChanged(EventArgs.Empty)
        End Sub

        Protected Overridable Function ShouldSerializeStyle() As Boolean
            Return Not (_style = GradientMode.Vertical)
        End Function

        ''' <summary>
        ''' Subclasses can override this to react before or instead of raising Changed.
        ''' </summary>
        Protected Overridable Sub OnChanged(ByVal e As EventArgs)
            RaiseEvent Changed(Me, e)
        End Sub

    End Class

End Namespace
