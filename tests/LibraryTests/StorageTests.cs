/*
 * Checks galretiaEncrypt's string round trip and its handling of bad input, and how
 * ProjectLocalStorage describes a folder tree both as mappings and as a folder map. The tree lives
 * in a temporary directory deleted in finally.
 */
using dalneRio;

public class StorageTests
{
    [Fact]
    public void EncryptionRoundTrips()
    {
        var enc = new galretiaEncrypt();
        var secret = enc.EncryptString("Pa55 wörd");
        Assert.NotEqual("Pa55 wörd", secret);
        // Encrypting the same text twice gives different output, yet both results decrypt back, as
        // the next line checks for one of them.
        Assert.NotEqual(secret, enc.EncryptString("Pa55 wörd"));
        Assert.Equal("Pa55 wörd", enc.DecryptString(secret));
        Assert.Equal(0, enc.ctErrorCount);
    }

    [Fact]
    public void DecryptingTextThatIsNotCipherGivesEmptyAndAnError()
    {
        var enc = new galretiaEncrypt();
        // Text that is not base64 decrypts to an empty string and adds one error instead of
        // throwing.
        Assert.Equal("", enc.DecryptString("not base64!"));
        Assert.Equal(1, enc.ctErrorCount);
        // Whitespace-only input encrypts to an empty string.
        Assert.Equal("", enc.EncryptString("  "));
    }

    [Fact]
    public void LocalStorageMapsListTheRootAndEachFolder()
    {
        // A random name under the temp path keeps separate runs from colliding.
        var root = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Directory.CreateDirectory(Path.Combine(root, "Letters"));
        File.WriteAllText(Path.Combine(root, "a.txt"), "x");
        File.WriteAllText(Path.Combine(root, "Letters", "b.rtf"), "y");
        try
        {
            var store = new ProjectLocalStorage();
            var maps = store.GetLocalStorageMappings(root);
            // The first mapping is named after the root's last path segment, and one mapping
            // follows for each subfolder.
            Assert.Equal(new[] { Path.GetFileName(root), "Letters" }, maps.Select(m => m.Name));
            Assert.Equal("a.txt", maps[0].Items.Single().Name);
            Assert.Equal("b.rtf", maps[1].Items.Single().Name);
            var map = store.GetLocalFolderMap(root);
            // The folder map lists only a.txt at the root and puts b.rtf under its single
            // subfolder.
            Assert.Equal(new[] { "a.txt" }, map.RootFiles);
            Assert.Equal(new[] { "b.rtf" }, map.RootFolders.Single().Files);
            // A missing folder gives an empty list of mappings but a null folder map.
            Assert.Empty(store.GetLocalStorageMappings(Path.Combine(root, "none")));
            Assert.Null(store.GetLocalFolderMap(Path.Combine(root, "none")));
        }
        finally { Directory.Delete(root, true); }
    }
}
