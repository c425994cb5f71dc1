''' <summary>
''' clsMemoGroupBuilder, which the window does not reach, as a caller runs it.
''' </summary>
Public Class MemoGroupBuilderTests

    <Fact>
    Public Sub AddFeldWertCollectsTheLinesOfEachGroup()
        Dim oMemo As New clsMemoGroupBuilder
        Dim sGruppe As String = ""
        oMemo.AddFeldWert(" Gewässer ", "Breite", " 3 m ")
        oMemo.AddFeldWert("gewässer", "Trüb", "")
        oMemo.AddFeldWert("Wetter", "Wind", "schwach")
        oMemo.AddFeldWert("", "Ohne", "Gruppe")

        ' The count is three because the first two calls share one group, their names being
        ' trimmed and matched without regard to case, and the call with an empty group name still
        ' makes a group of its own.
        Assert.Equal(3, oMemo.GetCountGroup)
        ' Groups are counted from 1, the first spelling seen names the group, and a field with an
        ' empty value gives its name alone, without a colon.
        Assert.Equal("Breite: 3 m" & Environment.NewLine & "Trüb" & Environment.NewLine, oMemo.GetBlock(1, sGruppe))
        Assert.Equal("Gewässer", sGruppe)
        Assert.Equal("Wetter", oMemo.GetGroup(2))
    End Sub

End Class
