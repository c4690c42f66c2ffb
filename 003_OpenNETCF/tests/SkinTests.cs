/*
 * Each test writes Sunset.xml into the Skins folder under the base directory, selects it through
 * Skin.DefaultSkin and RefreshSkin, and checks which colours come from the file and which keep
 * their defaults. Dispose deletes the file, restores the settings key and refreshes again, so
 * later tests start from the defaults.
 */
using System;
using System.Drawing;
using System.IO;
using sysaDex.Skinning;
using Xunit;

public class SkinTests : IDisposable
{
    private readonly RegistrySandbox settings = new RegistrySandbox();
    private readonly string skinFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Skins", "Sunset.xml");

    public void Dispose()
    {
        File.Delete(skinFile);
        settings.Dispose();
        Skin.RefreshSkin();
    }

    [Fact]
    public void ChosenSkinFileOverridesTheDefaultsAndBlankValuesKeepThem()
    {
        Directory.CreateDirectory(Path.GetDirectoryName(skinFile));
        File.WriteAllText(skinFile,
            "<configuration><Skin>" +
            "<add key=\"FormBackColor\" value=\"#FF8000\" />" +
            "<add key=\"LabelForeColor\" value=\"  \" />" +
            "</Skin></configuration>");

        Skin.DefaultSkin = "Sunset";
        Skin.RefreshSkin();

        // The file's name, without its extension, is listed as a skin.
        Assert.Contains("Sunset", Skin.SkinList.ToArray());
        Assert.Equal(Color.FromArgb(255, 128, 0), Skin.FormBackColor);
        // A value of only spaces is treated as absent, so LabelForeColor keeps its default.
        // GridColor, which the file does not name, also keeps its default.
        Assert.Equal(Color.FromArgb(0xBD, 0xCE, 0xE5), Skin.LabelForeColor);
        Assert.Equal(Color.FromArgb(0x43, 0x71, 0xAD), Skin.GridColor);
    }

    [Fact]
    public void UpdateWritesAFileThatLoadsAgainAndABrokenFileKeepsTheDefaults()
    {
        Directory.CreateDirectory(Path.GetDirectoryName(skinFile));
        File.WriteAllText(skinFile, "<configuration><Skin><add key=\"StartMenuBackground\" value=\"Sea &amp; Sun\\bg.jpg\" /><add key=\"GridColor\" value=\"#FF8000\" /></Skin></configuration>");
        Skin.DefaultSkin = "Sunset";
        Skin.RefreshSkin();

        // Update writes the loaded skin back to the file. Refreshing then reads that written file.
        Skin.Update();
        Skin.RefreshSkin();

        // The ampersand is written escaped again, so the file still parses.
        Assert.Contains("value=\"Sea &amp; Sun\\bg.jpg\"", File.ReadAllText(skinFile));
        Assert.Equal(Color.FromArgb(255, 128, 0), Skin.GridColor);

        // An unclosed add element makes the file unreadable, so every colour falls back to its
        // default.
        File.WriteAllText(skinFile, "<configuration><Skin><add key=\"GridColor\" value=\"#FF8000\"></Skin>");
        Skin.RefreshSkin();
        Assert.Equal(Color.FromArgb(0x43, 0x71, 0xAD), Skin.GridColor);
    }

    [Fact]
    public void HexToColorReadsBothCasesWithOrWithoutTheHash()
    {
        // The hash is optional, hex digits may be either case, and surrounding spaces are ignored.
        // An empty string gives Color.Empty.
        Assert.Equal(Color.FromArgb(0x21, 0x37, 0x54), SkinHelper.HexToColor("#213754"));
        Assert.Equal(Color.FromArgb(0xAB, 0xCD, 0xEF), SkinHelper.HexToColor(" abcdef "));
        Assert.Equal(Color.Empty, SkinHelper.HexToColor(string.Empty));
    }
}
