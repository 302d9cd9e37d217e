/*
 * Checks that a CorrectingDoubleTextBox marks unparseable text invalid in red, accepts a number
 * again, and goes red once a corrector changes the value.
 */
using System.Drawing;
using BaseControls;
using Xunit;

namespace Controls.Tests
{
    public class BaseControlsTests
    {
        [Fact]
        public void CorrectingDoubleTextBoxMarksInvalidTextRedAndClearsItAgain()
        {
            var box = new CorrectingDoubleTextBox();
            box.Text = "1.5x";
            Assert.False(box.IsValid);
            Assert.Equal(Color.Red, box.ForeColor);

            box.Text = "2.25";
            Assert.True(box.IsValid);
            Assert.Equal(2.25, box.Value);
            Assert.NotEqual(Color.Red, box.ForeColor);

            // a corrector that moves the value makes it invalid
            box.SetCorrected(x => x * 2);
            // The corrector doubles the entered 2.25, giving 4.5.
            Assert.Equal(4.5, box.CorrectedValue);
            Assert.Equal(Color.Red, box.ForeColor);
        }
    }
}
