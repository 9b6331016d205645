Imports System.Reflection
Imports Xunit

''' <summary>
''' The rules behind the presence list's grouping and sorting menus and its search box.
''' </summary>
Public Class PresenceTests
  ''' <summary>
  ''' Reads a property by reflection, public or not. A name that is no property makes GetProperty
  ''' give Nothing, and the GetValue call then throws.
  ''' </summary>
  Private Shared Function Member(o As Object, sName As String) As Object
    Return o.GetType().GetProperty(sName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o)
  End Function

  ''' <summary>
  ''' Feeds three devices through the private Devices_Added handler. Their order (ids 2, 3, 1;
  ''' numbers 202, 203, 201; equipment C, A, B) matches no sort, so every sort below visibly
  ''' reorders the rows.
  ''' </summary>
  Private Shared Function NewList() As PresenceList
    Dim lst As New PresenceList
    Dim add As MethodInfo = GetType(PresenceList).GetMethod("Devices_Added", BindingFlags.Instance Or BindingFlags.NonPublic)
    For Each sPeer As String In {"Id=2,Name=Bob,Department=Sales,ShortName=202,Equipment=PBX C", "Id=3,Name=Alice,Department=Sales,ShortName=203,Equipment=PBX A", "Id=1,Name=Carl,Department=Admin,ShortName=201,Equipment=PBX B"}
      Dim p As New dbPacket("Device", sPeer)
      ' Type is set after construction; the handler gets the packet's own Id as its key.
      p.Attribute("Type") = "DEVICE"
      add.Invoke(lst, New Object() {p.Id, p})
    Next
    Return lst
  End Function

  ''' <summary>The names down the grid, visible rows only; group headers show the group name.</summary>
  Private Shared Function Shown(lst As PresenceList) As String
    ' The grid is a non-public property of the list, cast without a check.
    Dim grid As DataGridView = Member(lst, "Grid")
    Dim s As String = ""
    For Each r As DataGridViewRow In grid.Rows
      ' Header rows hold the group name in colName, so the string mixes headers and peers in
      ' display order. Hidden rows, those the search filters out, are left out.
      If r.Visible Then s &= r.Cells("colName").Value & ";"
    Next
    Return s
  End Function

  <Fact> Public Sub GroupAndSortMenusOrderTheRowsAndSearchFilters()
    Dim lst As PresenceList = NewList()
    CType(Member(lst, "mnuGroupDept"), ToolStripMenuItem).PerformClick()
    CType(Member(lst, "mnuSortName"), ToolStripMenuItem).PerformClick()
    ' Grouped by department and named within each group: Admin with its one peer (201), then Sales
    ' with 203 before 202 because of their names.
    Assert.Equal("Admin;Carl;Sales;Alice;Bob;", Shown(lst))
    ' The sort items behave as one choice: clicking one checks it and unchecks the others.
    Assert.True(CType(Member(lst, "mnuSortName"), ToolStripMenuItem).Checked)
    Assert.False(CType(Member(lst, "mnuSortTel"), ToolStripMenuItem).Checked)

    ' Without grouping, the sort by number decides alone.
    CType(Member(lst, "mnuGroupNone"), ToolStripMenuItem).PerformClick()
    CType(Member(lst, "mnuSortTel"), ToolStripMenuItem).PerformClick()
    ' With the headers gone, the numbers 201, 202, 203 give this order.
    Assert.Equal("Carl;Bob;Alice;", Shown(lst))

    ' The Equipment item sorts by the equipment column and takes the check from the others.
    CType(Member(lst, "mnuSortEquipment"), ToolStripMenuItem).PerformClick()
    ' Equipment values A, B, C belong to 203, 201 and 202, hence this order.
    Assert.Equal("Alice;Carl;Bob;", Shown(lst))
    Assert.True(CType(Member(lst, "mnuSortEquipment"), ToolStripMenuItem).Checked)
    Assert.False(CType(Member(lst, "mnuSortTel"), ToolStripMenuItem).Checked)

    ' The search box keeps the peers whose name or number holds the text.
    Dim search As ToolStripTextBox = Member(lst, "tsSearch")
    search.ForeColor = Drawing.Color.Black
    search.Text = "20"
    ' All three numbers contain 20, so the filter keeps every row, and the equipment order stays.
    Assert.Equal("Alice;Carl;Bob;", Shown(lst))
    search.Text = "ali"
    ' "ali" matches a name that starts with a capital, so the match ignores case. None of the
    ' numbers contain it.
    Assert.Equal("Alice;", Shown(lst))
  End Sub

  <Fact> Public Sub PresenceItemShowsTheNewestContactState()
    Dim item As New Presence
    ' Style is a non-public property of an enum type, so the value is parsed by name into that
    ' type before it is set.
    Dim style As PropertyInfo = GetType(Presence).GetProperty("Style", BindingFlags.Instance Or BindingFlags.NonPublic)
    style.SetValue(item, [Enum].Parse(style.PropertyType, "ContactName"))
    item.Redraw(New dbPacket("Device", "Id=7,ShortName=207,ContactState=Anna Berg"))
    ' The second packet carries only Id and ContactState, a partial update. The second line must
    ' show its state, not keep the first one.
    item.Redraw(New dbPacket("Device", "Id=7,ContactState=Ben Carter"))
    Assert.Equal("Ben Carter", CType(Member(item, "txtSecondLine"), Label).Text)
  End Sub

  <Fact> Public Sub CustomViewKeepsAPeerWhoseIdEndsAnotherAndItsRowsOnRebuild()
    Dim view As New PresenceView2
    Dim f As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
    ' The private entity type is forced to CUSTOM by reflection, so AddPeer takes the custom
    ' view's path.
    GetType(PresenceView2).GetField("m_EntityType", f).SetValue(view, "CUSTOM")
    view.AddPeer("12")
    ' Id 2 is a suffix of 12, yet both must end up as separate rows.
    view.AddPeer("2")
    Dim list As ListView = Member(view, "ListView1")
    Assert.Equal(2, list.Items.Count)
    ' A rebuild must give the same two rows, with none dropped and none doubled.
    view.RebuildRows()
    Assert.Equal(2, list.Items.Count)
  End Sub
End Class
