using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Data.SqlClient;
using Xunit;

namespace CSharpParts.Tests
{
    [Collection("ui")]
    public class ConversionTests
    {
        internal static System.Collections.Generic.List<string> ClickStart(Action<Form> fill)
        {
            return Ui.Run(() =>
            {
                var form = new Test_Application.frmTest();
                form.Show();
                fill(form);
                Ui.Find<Button>(form, "btnSendToAO").PerformClick();
                form.Close();
            });
        }

        [Fact]
        public void Convert_from_2010_2011_with_fields_missing_asks_for_them()
        {
            var shown = ClickStart(f => Ui.Find<RadioButton>(f, "rb2011").Checked = true);

            Assert.Equal(new[] { "ArchiOffice Conversion: Please enter required data. All fields are required" }, shown);
        }

        [Fact]
        public void Convert_from_2010_2011_stops_at_the_OleDb_source_check()
        {
            var shown = ClickStart(f =>
            {
                Ui.Find<RadioButton>(f, "rb2011").Checked = true;
                Ui.Find<ComboBox>(f, "txtServer").Text = "127.0.0.1,1";
                Ui.Find<TextBox>(f, "txtDatabase").Text = "AOTarget";
            });

            Assert.Single(shown);
            Assert.StartsWith("AO Converter: AO Converter utility has detected that there is no user with all privileges.", shown[0]);
        }

        [Fact]
        public void StartConversion_stops_at_the_OleDb_connection_and_says_so()
        {
            string log = Path.GetTempFileName();
            var convert = new AOConvert.AOConvertMain(false) { g_ConvertFrom = 3 };
            bool result = true;
            using (convert.Errfile = new StreamWriter(log))
            {
                var shown = Ui.Run(() => result = convert.StartConversion());

                Assert.Equal(new[] { ": ArchiOffice 2015 was not able to connect to ArchiOffice 2013 datafile." }, shown);
            }
            Assert.False(result);
            Assert.Contains("Unable to establish connection with ArchiOffice 2013 datfile.", File.ReadAllText(log));
        }

        [Fact]
        public void Progress_cancel_raises_the_cancel_flag()
        {
            AOConvert.AOConvertMain.gb_cancelpressed = false;
            Ui.Run(() =>
            {
                var progress = new AOConvert.frmProgress();
                progress.Show();
                Ui.Find<Button>(progress, "btnCancel").PerformClick();
                progress.Close();
            });

            Assert.True(AOConvert.AOConvertMain.gb_cancelpressed);
            AOConvert.AOConvertMain.gb_cancelpressed = false;
        }
    }
}
