Public Class LaunchTests
    <Fact>
    Public Sub LaunchArgumentGivesBackTheFourteenFields()
        Dim fields As String = "0||127.0.0.1||secret||5900||0||0||maria||PC-FINANCEIRO||0||42||7||11||3||1"
        Dim arg As String = EncodeString64(CrpEnptData(fields))
        Dim read() As String = Split(CrpEnptData(DecodeString64(arg)), "||")
        Assert.Equal(Split(fields, "||"), read)
    End Sub
End Class
