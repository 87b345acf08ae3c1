using FenteVio.Functions;
using Xunit;

namespace FenteVio.Tests
{
    public class ItemDataTests
    {
        [Fact]
        public void ToStringGivesTheText()
        {
            Assert.Equal("Fee", new ItemData("Fee", 3).ToString());
        }
    }
}
