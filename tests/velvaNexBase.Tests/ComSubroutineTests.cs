using Xunit;
using velvaNex.Base;

public class ComSubroutineTests
{
    [Fact]
    public void TranslateMsg_without_resources_keeps_the_bare_key()
    {
        Assert.Equal("x SETTING NOT FOUND y", iMESComSubroutine.TranslateMsg("x [%SETTING NOT FOUND%] y", "en", "nodir"));
    }
}
