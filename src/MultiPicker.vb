' A dialog that lets the user check items from a MultiSelectType list, with a search box that
' narrows the visible list. Each keystroke restarts a timer, and only its tick rebuilds the list,
' so filtering waits until typing pauses. Checked items hidden by the filter are held in
' removedItems. Both the selection and the all-selected test count the visible checked items and
' these held ones.
Imports System.Collections
Public Class MultiPicker
   'allows the user pick one ore more items. This class is used when there 
   'are more than a few items on the list.
   Public multiSelectObj As MultiSelectType
   ''' <summary>
   ''' Holds the checked items that the current filter hides.
   ''' </summary>
   Private removedItems As New ArrayList


   ''' <summary>
   ''' Returns an empty list both when every item is checked and when none is, so callers tell the
   ''' two cases apart with IsAllItemsSelected.
   ''' </summary>
   Public ReadOnly Property SelectedItems() As ArrayList
      Get
         Dim selection As New ArrayList
         'only include checked items if not all items are checked
         If IsAllItemsSelected() = False Then
            For Each item As String In chkItems.CheckedItems
               selection.Add(item)
            Next
            selection.AddRange(removedItems)
         End If
         Return selection
      End Get
   End Property

   Public ReadOnly Property IsAllItemsSelected() As Boolean
      Get
         ' Example: AllItems has 10 items, the filter shows 4 with 3 checked, and removedItems
         ' holds 5 hidden checked ones. That gives 3 + 5 = 8, so the result is False.
         If chkItems.CheckedItems.Count + removedItems.Count = multiSelectObj.AllItems.Count Then
            Return True
         Else
            Return False
         End If
      End Get
   End Property

   ''' <summary>
   ''' Every entry of value.SelectedItems must also be in AllItems; otherwise IndexOf gives -1 and
   ''' SetItemChecked throws.
   ''' </summary>
   Public Sub New(ByVal value As MultiSelectType)
      InitializeComponent()
      multiSelectObj = value

      For Each item As String In value.AllItems
         chkItems.Items.Add(item)
      Next

      For Each item As String In value.SelectedItems
         chkItems.SetItemChecked(chkItems.Items.IndexOf(item), True)
      Next

   End Sub

   Private Sub bttnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnOK.Click
      DialogResult = Windows.Forms.DialogResult.OK
      Me.Close()
   End Sub

   ''' <summary>
   ''' These links change only the visible items, so hidden checked items in removedItems stay
   ''' checked.
   ''' </summary>
   Private Sub All_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles All.LinkClicked
      For i As Integer = 0 To chkItems.Items.Count - 1
         chkItems.SetItemChecked(i, True)
      Next
   End Sub

   Private Sub lnkNone_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkNone.LinkClicked
      For i As Integer = 0 To chkItems.Items.Count - 1
         chkItems.SetItemChecked(i, False)
      Next
   End Sub

   Private Sub lnkInvert_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkInvert.LinkClicked
      For i As Integer = 0 To chkItems.Items.Count - 1
         chkItems.SetItemChecked(i, Not chkItems.GetItemChecked(i))
      Next
   End Sub

   Private Sub bttnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnCancel.Click
      Me.Close()
   End Sub

   Private Sub txtSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearch.TextChanged
      ' The list stays disabled until the tick rebuilds it. Switching Enabled off and on restarts
      ' the timer's interval on each keystroke.
      chkItems.Enabled = False
      Timer1.Enabled = False
      Timer1.Enabled = True
   End Sub

   Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
      ' removedItems keeps the checked items the search hides, so each item keeps its checkmark.
      removedItems.AddRange(chkItems.CheckedItems)
      chkItems.Items.Clear()
      Dim searchStr As String = txtSearch.Text
      For Each item As String In multiSelectObj.AllItems
         ' Matching ignores case through ToUpper, and an empty search text matches every item,
         ' which restores the full list.
         If item.ToUpper.Contains(searchStr.ToUpper) Then
            ' Each shown item takes its checkmark from removedItems and is then dropped from it,
            ' so only checked items that are still hidden remain there.
            chkItems.Items.Add(item, removedItems.Contains(item))
            removedItems.Remove(item)
         End If
      Next
      chkItems.Enabled = True
      Timer1.Enabled = False
   End Sub

   
End Class
