''' <summary>
''' mdlSysListView on the nick list of the sample's Night Owls Lounge room (handle 3006),
''' whose rows hold the nicks @Moonlight, Eve, Frank and Grace in column 2.
''' </summary>
Public Class NickListTests

    Private Const NickList As Integer = 3006

    <Fact>
    Public Sub NickIsFoundInAnyCaseWithOrWithoutAt()
        Dim ItemIndex As Integer = -5
        Assert.True(SLVItemIndex(NickList, "FRANK", ItemIndex))
        Assert.Equal(2, ItemIndex)
        Assert.True(SLVItemIndex(NickList, "moonlight", ItemIndex))
        Assert.Equal(0, ItemIndex)
    End Sub

    <Fact>
    Public Sub MissingNickOrListGivesFalseAndLeavesItemIndex()
        Dim ItemIndex As Integer = 7
        Assert.False(SLVItemIndex(NickList, "Zed", ItemIndex))
        Assert.False(SLVItemIndex(NickList, "", ItemIndex))
        Assert.False(SLVItemIndex(0, "Eve", ItemIndex))
        Assert.Equal(7, ItemIndex)
    End Sub

    <Fact>
    Public Sub HighlightedRowIsReadBackAsSelected()
        Assert.True(HighLightSLVItem(NickList, 3))
        Assert.Equal("Grace", GetSLVSelectedItem(NickList))
        ' A window of no process cannot be opened.
        Assert.False(HighLightSLVItem(0, 1))
    End Sub

End Class
