Public Class FileTests

    Private Shared Function InitFile() As String
        OBJ_ProjVerz.Verzeichniss_ermitteln()
        Return Path.Combine(OBJ_ProjVerz.Verzeichniss, "DAT", "FS_2008DINIT.BWINIT")
    End Function

    <Fact>
    Public Sub InitFileIsReadAndWrittenBackLineForLine()
        Dim file As String = InitFile()
        Dim shipped() As String = IO.File.ReadAllLines(file)
        Dim lines() As String = {"VERS_0x0001", "02.08.2026", "03.08.2026", "300", "ENGLISH", "5", _
                                 "/dev/ttyUSB4", "0", "1", "9.8.7.6"}
        Try
            IO.File.WriteAllLines(file, lines)
            OBJ_Init.InitLaden()
            Assert.Equal("ENGLISH", OBJ_Init.InitSprache)
            Assert.Equal("5", OBJ_Init.InitKanal)
            Assert.Equal("/dev/ttyUSB4", OBJ_Init.ComNummer)
            Assert.Equal("9.8.7.6", OBJ_Init.USBserial)

            OBJ_Init.ComNummer = "/dev/ttyUSB5"
            OBJ_Init.InitSchreiben()
            lines(6) = "/dev/ttyUSB5"
            Assert.Equal(lines, IO.File.ReadAllLines(file))
        Finally
            IO.File.WriteAllLines(file, shipped)
        End Try
    End Sub

    <Fact>
    Public Sub LanguageFileFollowsInitLanguage()
        InitFile()
        OBJ_Init.InitSprache = "ENGLISH"
        OBJ_TxT.TxtLaden()
        Assert.Equal("SydeZa - Dongle scan", OBJ_TxT(0))

        ' An unknown language falls back to German.
        OBJ_Init.InitSprache = "KLINGONISCH"
        OBJ_TxT.TxtLaden()
        Assert.Equal("SydeZa - Dongle-Suche", OBJ_TxT(0))
    End Sub

End Class
