using Business;
using VbLibrary.DataLayer;
using Xunit;

namespace WaterCost.Tests
{
    public class StartTests
    {
        [Fact]
        public void AdminSignsInAndANewProjectOpensAtTheCurrentVersion()
        {
            PrjModule module = TheProgram.OpenProject("起步测试");
            Assert.Equal("admin", FoundationConnstr.UserName);
            Assert.True(module.Version > 0);
        }
    }
}
