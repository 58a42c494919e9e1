Imports iSafeView

''' <summary>Jobs 1 to 5: start, card search, room check, card checks, password.</summary>
<Collection("ui")>
Public Class StartTests

    <Fact>
    Public Sub NoCard_CancelClosesWithoutAsking()
        Using ui As New Ui(noCard:=True)
            Ui.Answer("SDカードが見つかりません", DialogResult.Cancel)
            Assert.True(ui.Ended(), "the program did not close")
            Assert.Null(Ui.OpenBox(2))
        End Using
    End Sub

End Class
