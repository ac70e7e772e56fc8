Public Class AesSimpleToolsTests

    ' The export encrypts the GDL text and Decrypt Files gives it back whole.
    <Fact>
    Public Sub DecryptStringGivesBackWhatEncryptStringWrote()
        Dim sText As String = "Rectangle Tank1 0 0 200 120" & Environment.NewLine & "Text Level ""Füllstand %"""
        Dim sHex As String = New Snapshot.AesSimpleTools("key").EncryptString(sText)

        Assert.Matches("^[0-9A-F]+$", sHex)
        Assert.Equal(sText, New Snapshot.AesSimpleTools("key").DecryptString(sHex))
    End Sub

    ' The activation loop catches exactly CryptographicException to try the next adapter address,
    ' and meets an empty text when there is no activation file.
    <Fact>
    Public Sub DecryptStringRefusesWrongPasswordAndEmptyText()
        Dim sHex As String = New Snapshot.AesSimpleTools("001122334455SnapshotGDL").EncryptString("[System]")

        Assert.Throws(Of CryptographicException)(Function() New Snapshot.AesSimpleTools("665544332211SnapshotGDL").DecryptString(sHex))
        Assert.Throws(Of CryptographicException)(Function() New Snapshot.AesSimpleTools("001122334455SnapshotGDL").DecryptString(""))
    End Sub

End Class
