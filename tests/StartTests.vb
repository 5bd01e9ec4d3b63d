Imports Info = BQ_BEI_Downloader.My.MyProject

Public Class StartTests

    <Fact>
    Sub StartShowsTitleAndStoredSettings()
        Dim version = Info.Application.Info.Version
        Dim title = $"NorvaFen BEI Downloader V{version.Major}.{version.Minor}.{version.Build}"
        Using New SavedSettings("BEIWebTimeOut", "BEIAddJKSuffix", "BEIDownloaderTargetFolder")
            ' This first start runs before any SetRegSetting call, so the form must show the
            ' fallback values: a timeout of 180, the suffix unchecked and an empty folder.
            RunBehindTicketCheck(
                Sub(main, dialog)
                    Assert.Equal(title, main.Text)
                    Assert.Equal("180", main.TbWebTimeout.Text)
                    Assert.False(main.CkJKSuffix.Checked)
                    Assert.Equal("", main.TbTargetFolder.Text)
                    Assert.NotNull(main.BtTargetFolder.BackgroundImage)
                End Sub)
            SetRegSetting("BEIWebTimeOut", "25")
            ' The flag is stored as the text of True.ToString, and the checked box in the second
            ' start shows that this text is read back as a Boolean.
            SetRegSetting("BEIAddJKSuffix", True.ToString)
            SetRegSetting("BEIDownloaderTargetFolder", "/tmp")
            ' A second start after the three writes must show the stored values, so the form reads
            ' the settings each time it starts.
            RunBehindTicketCheck(
                Sub(main, dialog)
                    Assert.Equal("25", main.TbWebTimeout.Text)
                    Assert.True(main.CkJKSuffix.Checked)
                    Assert.Equal("/tmp", main.TbTargetFolder.Text)
                End Sub)
        End Using
    End Sub

    <Fact>
    Sub HelpAboutShowsTheAssemblyTexts()
        Dim texts As String() = Nothing
        RunBehindTicketCheck(
            Sub(main, dialog)
                ' The handler is registered before the menu click because that click shows the
                ' about form, and clicking OK closes it again.
                WhenShown(Of FrmAbout)(
                    Sub(about)
                        texts = {about.Text, about.LabelProductName.Text, about.LabelVersion.Text, about.LabelCopyright.Text,
                                 about.LabelCompanyName.Text, about.TextBoxDescription.Text}
                        Assert.NotNull(about.LogoPictureBox.Image)
                        about.OKButton.PerformClick()
                    End Sub)
                main.AboutToolStripMenuItem.PerformClick()
            End Sub)
        ' The texts are captured inside the handler and checked only after the run. The first five
        ' are compared exactly, while the description is matched by its prefix only.
        Assert.Equal({"About NorvaFen BEI Downloader", "NorvaFen BEI Downloader", "Version 1.0.0", "Copyright © NorvaFen", "NorvaFen"}, texts.Take(5))
        Assert.StartsWith("Aplikasi ini digunakan untuk mendownload file data transaksi EOD", texts(5))
    End Sub

    <Fact>
    Sub FileExitEndsTheProgram()
        ' Nothing is passed for the main-form check, and the Exit menu item is clicked through the
        ' refused callback instead.
        RunBehindTicketCheck(Nothing, refused:=Sub(main) main.ExitToolStripMenuItem.PerformClick())
    End Sub

    <Fact>
    Sub SettingsFallBackOnTheDefaultAndReadBackWhatIsSaved()
        Using New SavedSettings("BEIWebTimeOut")
            Assert.Equal("180", GetRegSetting("BEIWebTimeOut", "180"))
            ' Writing an empty value still reports success, but reading it back gives the default,
            ' so an empty value counts as unset.
            Assert.True(SetRegSetting("BEIWebTimeOut", ""))
            Assert.Equal("180", GetRegSetting("BEIWebTimeOut", "180"))
            Assert.True(SetRegSetting("BEIWebTimeOut", "42"))
            Assert.Equal("42", GetRegSetting("BEIWebTimeOut", "180"))
        End Using
    End Sub

End Class
