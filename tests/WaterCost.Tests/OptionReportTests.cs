using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using option_report;
using Xunit;

namespace WaterCost.Tests
{
    public class OptionReportTests
    {
        // A report's option object goes to bytes and back with the user's choices intact.
        [Fact]
        public void ReportOptionsSurviveTheBinaryRoundTrip()
        {
            var pars = new frm_Table_Pars { IsPrintPercentChangne = true, Level = 3 };
            var stream = new MemoryStream();
            new BinaryFormatter().Serialize(stream, pars);
            stream.Position = 0;
            var back = (frm_Table_Pars)new BinaryFormatter().Deserialize(stream);
            Assert.True(back.IsPrintPercentChangne);
            Assert.Equal(3, back.Level);
        }
    }
}
