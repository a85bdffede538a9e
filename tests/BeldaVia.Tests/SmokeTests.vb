Public Class SmokeTests
    <Fact>
    Public Sub DestinationHasSeedRows()
        Using db As New TestDatabase
            Assert.Equal(2, CInt(db.Scalar("SELECT COUNT(*) FROM Departments")))
            Assert.Equal(1, GlobalMethods.GetDocID(db.Connection, "x") + 1)
        End Using
    End Sub
End Class
