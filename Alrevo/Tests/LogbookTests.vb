Imports Alrevo.Logbook
Imports Xunit

Public Class LogbookTests

    <Fact>
    Public Sub BuddyGroupsCompareByTheirLinkedBuddies()
        Dim Group As New BuddyGroup("Ann, Bob", "3,7")
        Assert.Equal("3,7", Group.ToIDString)
        ' Two groups built separately are equal because = compares their linked ID strings
        ' ("3,7"), not their references. A group never equals Nothing.
        Assert.True(Group = New BuddyGroup("Ann, Bob", "3,7"))
        Assert.False(Group = Nothing)
        Assert.True(Group <> Nothing)
        Assert.False(Group.Equals(CType(Nothing, BuddyGroup)))

        ' A dive without buddies has neither names nor IDs.
        Dim NoBuddies As New BuddyGroup("", "")
        ' The empty ID string makes AddBuddyString add nothing, so the list stays empty and Linked
        ' is False.
        Assert.Empty(NoBuddies.Buddies)
        Assert.False(NoBuddies.Linked)
    End Sub

End Class
