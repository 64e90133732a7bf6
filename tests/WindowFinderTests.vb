''' <summary>
''' mdlGetHnd's finders on the sample desktop of stubs/desktop.txt, whose handles the
''' asserts name: the main window 1000 and the rooms 2000 (Coffee House) and 3000 (Night Owls
''' Lounge), each with its controls numbered from the room's handle.
''' </summary>
Public Class WindowFinderTests

    Private Const RoomClass As String = "DlgGroupChat Window Class"

    <Fact>
    Public Sub ControlIsFoundByClassOrCaptionAndOneBasedIndexUnderEachKindOfMainWindow()
        Assert.Equal(1001, SubFormHndByClassNameWithMWCaption("Paltalk", "systreeview32", 1))
        Assert.Equal(1001, SubFormHndByCaptionWithMWCaption("paltalk", "PALS", 1))
        ' The first window of the class is the first room; its fourth RichEdit20A, depth first.
        Assert.Equal(2009, SubFormHndByClassNameWithMWClass(RoomClass, "RichEdit20A", 4))
        Assert.Equal(2010, SubFormHndByCaptionWithMWClass(RoomClass, "send", 1))
        Assert.Equal(3006, SubFormHndByClassNameWithMWClassWithPartialMWCaption(RoomClass, "OWLS", "SysListView32", 1))
        Assert.Equal(3007, SubFormHndByClassNameWithMWClassWithMWCaption(RoomClass, "Night Owls Lounge - Voice Group Chat", "WTL_SplitterWindow", 4))
        Assert.Equal(3013, SubFormHndByCaptionWithMWClassWithMWCaption(RoomClass, "night owls lounge - voice group chat", "Close", 1))
        Assert.Equal(3011, SubFormHndByClassNameWithMWHnd(3000, "Internet Explorer_Server", 1))
        Assert.Equal(2013, SubFormHndByCaptionWithMWHnd(2000, "Close", 1))
    End Sub

    <Fact>
    Public Sub IndexZeroMissingMainWindowOrMissingControlFindsNothing()
        Assert.Equal(0, SubFormHndByClassNameWithMWHnd(2000, "RichEdit20A", 0))
        ' With no main window nothing is searched, not even the top-level rooms.
        Assert.Equal(0, SubFormHndByClassNameWithMWCaption("No Such Window", RoomClass, 1))
        Assert.Equal(0, SubFormHndByCaptionWithMWClass("NoSuchClass", "Night Owls Lounge - Voice Group Chat", 1))
        Assert.Equal(0, SubFormHndByClassNameWithMWClassWithPartialMWCaption(RoomClass, "No Such Room", "SysListView32", 1))
        Assert.Equal(0, SubFormHndByClassNameWithMWClassWithPartialMWCaption("SEINFELD_SUPERMAN", "Coffee", "SysListView32", 1))
        Assert.Equal(0, SubFormHndByClassNameWithMWClassWithPartialMWCaption(RoomClass, "", "SysListView32", 1))
    End Sub

    <Fact>
    Public Sub TopLevelWindowsAreListedByPartialCaptionOrClass()
        Assert.Equal(New Integer() {2000, 3000}, MWPartialCap("VOICE group"))
        Assert.Equal(New Integer() {0}, MWPartialCap("No Such Room"))
        Assert.Equal(New Integer() {0}, MWPartialCap(""))
        Assert.Equal(New Integer() {2000, 3000}, GetAllMWByClass("dlggroupchat window class"))
        Assert.Equal(New Integer() {0}, GetAllMWByClass("SysListView32"))
    End Sub

End Class
