/*
 * Tests shared helpers of iMESComSubroutine. TranslateMsg replaces each [%KEY%] marker with the
 * value stored under the upper-cased key in resource files chosen by language, in a named folder
 * under the program folder. Tests that need resources write them with ResourceWriter into a folder
 * of their own, and Dispose deletes it. The last test covers parsing compact digit dates,
 * recognizing yes/no words, and formatting numbers and dates.
 */
using System;
using System.IO;
using System.Resources;
using Xunit;
using velvaNex.Base;

public class ComSubroutineTests : IDisposable
{
    // A folder of its own under the program folder: ResourceFileHanlder caches by (language, folder).
    readonly string dirName = "Resource_" + Guid.NewGuid().ToString("N");
    string DirPath => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dirName);

    /// <summary>
    /// Takes alternating key and value arguments; disposing the writer writes the file out.
    /// </summary>
    void WriteResources(string fileName, params string[] keyValues)
    {
        Directory.CreateDirectory(DirPath);
        using (var w = new ResourceWriter(Path.Combine(DirPath, fileName)))
            for (int i = 0; i < keyValues.Length; i += 2)
                w.AddResource(keyValues[i], keyValues[i + 1]);
    }

    public void Dispose()
    {
        if (Directory.Exists(DirPath)) Directory.Delete(DirPath, true);
    }

    [Fact]
    public void TranslateMsg_without_resources_keeps_the_bare_key()
    {
        // With no resource folder, each marker loses its brackets and keeps its key as written.
        Assert.Equal("x SETTING NOT FOUND y", iMESComSubroutine.TranslateMsg("x [%SETTING NOT FOUND%] y", "en", "nodir"));
    }

    [Fact]
    public void TranslateMsg_replaces_markers_from_the_language_resource_file()
    {
        // Lookup upper-cases the marker, so "Not Found" finds the key "NOT FOUND".
        WriteResources("mesresource.zh-TW.resources", "NOT FOUND", "找不到", "FILE", "檔案");
        Assert.Equal("iMESLicenses.licx 找不到 檔案!",
            iMESComSubroutine.TranslateMsg("iMESLicenses.licx [%Not Found%] [%File%]!", "zh-TW", dirName));
    }

    [Fact]
    public void TranslateMsg_numbered_file_outranks_the_base_file_which_fills_missing_keys()
    {
        WriteResources("mesresource.en.resources", "LOT", "base lot", "QTY", "base qty");
        WriteResources("mesresource.en.resources01", "LOT", "Lot No");
        // The numbered file supplies LOT, and QTY falls back to the base file. Unknown is found in
        // neither, so it keeps its bare text.
        Assert.Equal("Lot No / base qty / Unknown", iMESComSubroutine.TranslateMsg("[%lot%] / [%QTY%] / [%Unknown%]", "en", dirName));
    }

    [Fact]
    public void TranslateMsg_stray_and_unclosed_markers()
    {
        WriteResources("mesresource.en.resources", "OK", "Done");
        // an outer "[%" with no close of its own is copied; the innermost marker is translated
        Assert.Equal("a [%b Done c", iMESComSubroutine.TranslateMsg("a [%b [%ok%] c", "en", dirName));
        // an unclosed marker leaves the rest as it is
        Assert.Equal("Done [%x", iMESComSubroutine.TranslateMsg("[%OK%] [%x", "en", dirName));
    }

    [Fact]
    public void Format_helpers_convert_EAI_dates_yes_no_words_and_numbers()
    {
        // Seventeen digits are read as date and time down to milliseconds, and eight digits as a
        // date alone. Four digits can't be parsed, so the given default is returned.
        Assert.Equal(new DateTime(2019, 4, 15, 8, 30, 15, 123), iMESComSubroutine.CDate_EAI("20190415083015123"));
        Assert.Equal(new DateTime(2019, 4, 15), iMESComSubroutine.CDate_EAI("20190415"));
        Assert.Equal(iMESConst.defNullDate, iMESComSubroutine.CDate_EAI("2019", iMESConst.defNullDate));

        string value = "unchanged";
        // The input is trimmed, and a recognized word sets value to "True" or "False" and returns
        // true. An unknown word returns false and leaves value as it was.
        Assert.True(iMESComSubroutine.IsBoolean(" off ", ref value));
        Assert.Equal("False", value);
        Assert.True(iMESComSubroutine.IsBoolean("是", ref value));
        Assert.Equal("True", value);
        value = "unchanged";
        Assert.False(iMESComSubroutine.IsBoolean("maybe", ref value));
        Assert.Equal("unchanged", value);

        // Numbers are formatted through the pattern, while a string that is not a number comes
        // back unchanged.
        Assert.Equal("0012.50", iMESComSubroutine.funTransVarFormat(12.5, "0000.00"));
        Assert.Equal("2020/07/03 14:05:59", iMESComSubroutine.iMES_Format_Date(new DateTime(2020, 7, 3, 14, 5, 59)));
        Assert.Equal("abc", iMESComSubroutine.funTransVarFormat("abc", "0.00"));
    }
}
