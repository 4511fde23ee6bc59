using System.Linq;
using LandaRen.Core.Flags.DataAccess;
using LandaRen.Core.Utilities;
using LandaRen.TraceVoice.Lib.ServiceObjects;
using Xunit;

namespace LandaRenCore.Tests
{
    public class FlagDataSetTests
    {
        [Fact]
        public void FlagsTravelInsideALoginResponseAndAreFoundByName()
        {
            var flags = new FlagDataSet().ApplicationFlags;
            foreach (var flag in new[] { new[] { "TV-AutoRecord", "True" }, new[] { "TV-PauseTimeoutSeconds", "30" } })
            {
                var row = (FlagDataSet.ApplicationFlagsRow)flags.NewRow();
                row.FlagName = flag[0];
                row.Value_1 = flag[1];
                flags.Rows.Add(row);
            }

            var response = (LoginResponse)FileUtility.DeserializeObject(FileUtility.SerializeObject(new LoginResponse { UserID = "jdoe", UserAndTeamFlags = flags }));

            Assert.Equal(2, response.UserAndTeamFlags.Count);
            Assert.Equal("30", response.UserAndTeamFlags.Where(row => row.FlagName == "TV-PauseTimeoutSeconds").First().Value_1);
        }
    }
}
