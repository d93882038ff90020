using ArchiOfficeAdmin;
using Xunit;

namespace CSharpParts.Tests
{
    /// <summary>
    /// The licence check through 006's TimeLockRegLic with the native licence library in place
    /// (stubs/licence, found through LD_LIBRARY_PATH): no key passes and the time lock holds.
    /// </summary>
    public class LicenceTests
    {
        [Fact]
        public void A_registration_key_is_refused_and_the_time_lock_holds()
        {
            Assert.Equal(-1, TimeLockRegLic.gf_ValidateAndSaveRegKey("ANY-KEY", "Company", "AO2015E", "2015V160"));
            Assert.Equal(999, TimeLockRegLic.gf_CheckTimeLock("Company", "AO2015", "ArchiOffice2015", "2015V160"));
        }
    }
}
