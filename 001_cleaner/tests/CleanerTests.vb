Imports Microsoft.Win32

''' <summary>
''' Runs cleaner.exe as frmPre does: the install folder and the data folder as its two arguments.
''' The test run gives it its own HOME and Mono registry.
''' </summary>
<TestFixture> Public Class CleanerTests
    ''' <summary>
    ''' MakeInstall creates these four HKLM keys and the first test expects each to be gone. The
    ''' uninstall key gets a child "Sub", so the cleaner must remove a whole key tree and not just
    ''' an empty key.
    ''' </summary>
    Private Const UninstallKey As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall\{B489E3A6-B50A-445A-9D13-66A8D262E7BA}"
    Private Const ProductsKey As String = "Software\Classes\Installer\Products\6A3E984BA05BA544D931668A2D267EAB"
    Private Const FeaturesKey As String = "Software\Classes\Installer\Features\6A3E984BA05BA544D931668A2D267EAB"
    Private Const UpgradeKey As String = "Software\Classes\Installer\UpgradeCodes\33C018A16D5B60748BB7AA05C7453051"

    ''' <summary>
    ''' Builds temp\random\vendor\product with one program file, then adds the registry keys, a
    ''' desktop shortcut and a Programs folder. Each call uses a fresh random folder, so the tests
    ''' do not share files.
    ''' </summary>
    Private Function MakeInstall() As String
        Dim vendor As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "Tortetro")
        Dim install As String = Path.Combine(vendor, "Windows Search index analyzer")
        Directory.CreateDirectory(install)
        File.WriteAllText(Path.Combine(install, "WSIA.exe"), "program")
        For Each key As String In {UninstallKey & "\Sub", ProductsKey, FeaturesKey, UpgradeKey}
            Registry.LocalMachine.CreateSubKey(key).Close()
        Next
        Dim desktop As String = My.Computer.FileSystem.SpecialDirectories.Desktop
        File.WriteAllText(Path.Combine(desktop, "WSia.lnk"), "shortcut")
        Directory.CreateDirectory(Path.Combine(My.Computer.FileSystem.SpecialDirectories.Programs, "WSia"))
        ' The trailing separator means the first GetDirectoryName only strips it. Callers
        ' therefore take GetDirectoryName twice to reach the vendor folder: ...\vendor\product\
        ' becomes ...\vendor\product and then ...\vendor.
        Return install & Path.DirectorySeparatorChar
    End Function

    Private Sub RunCleaner(install As String)
        Dim exe As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "cleaner.exe")
        ' Each argument is quoted because the install path contains spaces, and the second
        ' argument is the temp folder, which stands in the place of the data folder.
        Using p As Process = Process.Start("mono", """" & exe & """ """ & install & """ """ & Path.GetTempPath() & """")
            ' WaitForExit returns False after 60 seconds, so a cleaner that hangs fails the test
            ' instead of blocking the run.
            Assert.That(p.WaitForExit(60000), "cleaner.exe did not end")
        End Using
    End Sub

    <Test> Public Sub RemovesInstallShortcutsKeysAndEmptyVendorFolder()
        Dim install As String = MakeInstall()
        RunCleaner(install)
        ' The vendor folder held only this product, so once the product folder is gone the vendor
        ' folder must go too.
        Assert.That(Directory.Exists(Path.GetDirectoryName(Path.GetDirectoryName(install))), [Is].False, "Tortetro")
        For Each key As String In {UninstallKey, ProductsKey, FeaturesKey, UpgradeKey}
            Assert.That(Registry.LocalMachine.OpenSubKey(key), [Is].Null, key)
        Next
        Assert.That(File.Exists(Path.Combine(My.Computer.FileSystem.SpecialDirectories.Desktop, "WSia.lnk")), [Is].False)
        Assert.That(Directory.Exists(Path.Combine(My.Computer.FileSystem.SpecialDirectories.Programs, "WSia")), [Is].False)
    End Sub

    <Test> Public Sub KeepsVendorFolderHoldingAnotherProduct()
        Dim install As String = MakeInstall()
        ' A sibling of the product folder keeps the vendor folder non-empty, so the vendor folder
        ' must survive while the install is removed.
        Dim other As String = Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(install)), "Other product")
        Directory.CreateDirectory(other)
        RunCleaner(install)
        Assert.That(Directory.Exists(install), [Is].False)
        Assert.That(Directory.Exists(other), [Is].True)
    End Sub
End Class
